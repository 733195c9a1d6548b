' Stand-in for Active Directory and the domain controllers' security event logs, which can't be had
' here: the user accounts with their attributes, unlock and password reset, and each account's lockout
' and bad-password events, all kept in one XML file (see sample-directory.xml).
Namespace DirectoryStandIn

    ''' <summary>
    ''' A user account as the directory holds it. PasswordLastSet is Nothing while the user must change
    ''' the password at the next logon; LastLogon is Nothing for an account never used.
    ''' </summary>
    Public Class DirectoryAccount
        Public Property UserID As String
        Public Property FirstName As String
        Public Property Surname As String
        Public Property EmailAddress As String
        Public Property Office As String
        Public Property Department As String
        Public Property Disabled As Boolean
        Public Property BadPasswordCount As Integer
        Public Property PasswordNeverExpires As Boolean
        Public Property CannotChangePassword As Boolean
        Public Property LockedOut As Boolean
        Public Property LastLogon As DateTime?
        Public Property PasswordLastSet As DateTime?
    End Class

    ''' <summary>
    ''' One entry of a domain controller's security event log about an account.
    ''' </summary>
    Public Class SecurityEvent
        Public Property EventDate As DateTime
        Public Property Activity As String
        Public Property Description As String
    End Class

    Public Class DomainDirectory
        Private Shared ReadOnly fileLock As New Object()
        Private ReadOnly path As String

        Public Sub New(path As String)
            Me.path = path
        End Sub

        Private Shared Function FindElement(document As XDocument, userId As String) As XElement
            Return document.Root.Elements("account").FirstOrDefault(Function(account) String.Equals(account.@userID, userId, StringComparison.OrdinalIgnoreCase))
        End Function

        Private Shared Function ReadDate(value As String) As DateTime?
            If String.IsNullOrEmpty(value) Then Return Nothing
            Return DateTime.Parse(value, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' The account with this UserID, whatever its case, or Nothing when there is none.
        ''' </summary>
        Public Function FindAccount(userId As String) As DirectoryAccount
            Dim account As XElement
            SyncLock fileLock
                account = FindElement(XDocument.Load(path), userId)
            End SyncLock
            If account Is Nothing Then Return Nothing
            Return New DirectoryAccount With {
                .UserID = account.@userID, .FirstName = account.@firstName, .Surname = account.@surname,
                .EmailAddress = account.@email, .Office = account.@office, .Department = account.@department,
                .Disabled = CBool(account.@disabled), .BadPasswordCount = CInt(account.@badPwdCount),
                .PasswordNeverExpires = CBool(account.@passwordNeverExpires), .CannotChangePassword = CBool(account.@cannotChangePassword),
                .LockedOut = CBool(account.@lockedOut), .LastLogon = ReadDate(account.@lastLogon), .PasswordLastSet = ReadDate(account.@pwdLastSet)}
        End Function

        ''' <summary>
        ''' Changes one account in the file and logs the change as a domain controller would.
        ''' </summary>
        Private Sub Change(userId As String, activity As String, description As String, apply As Action(Of XElement))
            SyncLock fileLock
                Dim document As XDocument = XDocument.Load(path)
                Dim account As XElement = FindElement(document, userId)
                apply(account)
                account.Add(<event date=<%= DateTime.Now.ToString("s") %> activity=<%= activity %> description=<%= description %>/>)
                document.Save(path)
            End SyncLock
        End Sub

        Public Sub Unlock(userId As String)
            Change(userId, "Account Unlocked", "Event 4767: A user account was unlocked.",
                   Sub(account)
                       account.@lockedOut = "false"
                       account.@badPwdCount = "0"
                   End Sub)
        End Sub

        ''' <summary>
        ''' Keeps only a salted SHA-256 hash of the new password, never the password itself.
        ''' </summary>
        Public Sub SetPassword(userId As String, password As String, mustChangeAtNextLogon As Boolean)
            Dim salt(15) As Byte
            Using random As RandomNumberGenerator = RandomNumberGenerator.Create()
                random.GetBytes(salt)
            End Using
            Dim hash As Byte()
            Using sha As SHA256 = SHA256.Create()
                hash = sha.ComputeHash(salt.Concat(Text.Encoding.UTF8.GetBytes(password)).ToArray())
            End Using
            Change(userId, "Password Reset", "Event 4724: An attempt was made to reset an account's password.",
                   Sub(account)
                       account.@passwordHash = Convert.ToBase64String(salt) & ":" & Convert.ToBase64String(hash)
                       account.@pwdLastSet = If(mustChangeAtNextLogon, "", DateTime.Now.ToString("s"))
                   End Sub)
        End Sub

        ''' <summary>
        ''' The account's lockout and bad-password events from the domain controllers' security logs.
        ''' </summary>
        Public Function GetLockoutEvents(userId As String) As List(Of SecurityEvent)
            Dim account As XElement
            SyncLock fileLock
                account = FindElement(XDocument.Load(path), userId)
            End SyncLock
            If account Is Nothing Then Return New List(Of SecurityEvent)
            Return account.<event>.Select(Function(entry) New SecurityEvent With {
                .EventDate = ReadDate(entry.@date).Value, .Activity = entry.@activity, .Description = entry.@description}).ToList()
        End Function
    End Class

End Namespace
