''' <summary>
''' The portal's own data, read and written through a DataSet as one XML file: a row of verification
''' settings per user (Users), the password reset reasons (ResetReasons) and the audit (Audit).
''' </summary>
Public Class PortalStore
    Private Shared ReadOnly fileLock As New Object()
    Private ReadOnly path As String

    Public ReadOnly Data As New DataSet("Portal")

    Public Sub New(path As String)
        Me.path = path
        Dim users As DataTable = Data.Tables.Add("Users")
        For Each name As String In {"UserID", "PIN", "OTPSecret", "GoogleSecret", "RADIUSUserName", "SecurIDUserID", "AuthAnvilUsername", "DuoUsername", "SafeNetUserName", "TempPinCodeEmailAddress"}
            users.Columns.Add(name).DefaultValue = ""
        Next
        users.Columns.Add("Enrolled", GetType(Boolean)).DefaultValue = False
        ' A user with no stored settings gets working OTP defaults: time-based, a 30 second step, one step
        ' of clock drift, counter 0 and 6 digits.
        users.Columns.Add("OTPType").DefaultValue = "0"
        users.Columns.Add("TOTPTimeStep").DefaultValue = "30"
        users.Columns.Add("TOTPClockDrift").DefaultValue = "1"
        users.Columns.Add("HOTPUserCounter").DefaultValue = "0"
        users.Columns.Add("HOTPOTPDigits").DefaultValue = "6"
        Data.Tables.Add("ResetReasons").Columns.Add("Reason")
        Dim audit As DataTable = Data.Tables.Add("Audit")
        audit.Columns.Add("AuditDate", GetType(DateTime))
        audit.Columns.Add("UserID")
        audit.Columns.Add("Activity")
        audit.Columns.Add("Description")
        SyncLock fileLock
            Data.ReadXml(path, XmlReadMode.IgnoreSchema)
        End SyncLock
        ' A setting the file leaves out takes its default.
        For Each row As DataRow In users.Rows
            For Each column As DataColumn In users.Columns
                If row.IsNull(column) Then row(column) = column.DefaultValue
            Next
        Next
    End Sub

    Public ReadOnly Property Audit As DataTable
        Get
            Return Data.Tables("Audit")
        End Get
    End Property

    ''' <summary>
    ''' The filter expression that keeps one user's rows of a table.
    ''' </summary>
    Public Shared Function UserFilter(userId As String) As String
        Return "UserID = '" & userId.Replace("'", "''") & "'"
    End Function

    ''' <summary>
    ''' The user's settings row; a user with none gets a new row of defaults, stored on the next Save.
    ''' </summary>
    Public Function GetUser(userId As String) As DataRow
        Dim users As DataTable = Data.Tables("Users")
        Dim rows As DataRow() = users.Select(UserFilter(userId))
        If rows.Length > 0 Then Return rows(0)
        Dim row As DataRow = users.NewRow()
        row("UserID") = userId
        users.Rows.Add(row)
        Return row
    End Function

    Public Sub AddAudit(auditDate As DateTime, userId As String, activity As String, description As String)
        Audit.Rows.Add(auditDate, userId, activity, description)
    End Sub

    Public Sub Save()
        SyncLock fileLock
            Data.WriteXml(path)
        End SyncLock
    End Sub
End Class
