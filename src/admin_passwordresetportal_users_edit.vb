''' <summary>
''' Code-behind of the user edit page of the password reset portal. The page class compiled from
''' edit.aspx builds every control and stores it in these fields; the handlers below load the user
''' from the directory and the portal's store, and save, unlock, reset and query. Auto events are off,
''' so each handler is bound with Handles.
''' </summary>
Public Class admin_passwordresetportal_users_edit
    Inherits System.Web.UI.Page

    Protected WithEvents litHead As Literal
    Protected WithEvents RadCodeBlock1 As Telerik.Web.UI.RadCodeBlock
    Protected WithEvents Head1 As HtmlHead
    Protected WithEvents RadScriptManager1 As Telerik.Web.UI.RadScriptManager
    Protected WithEvents RadAjaxManager1 As Telerik.Web.UI.RadAjaxManager
    Protected WithEvents Image2 As Image
    Protected WithEvents UserLabel As Label
    Protected WithEvents RadCodeBlock2 As Telerik.Web.UI.RadCodeBlock
    Protected WithEvents RadTabStrip1 As Telerik.Web.UI.RadTabStrip
    Protected WithEvents Label5 As Label
    Protected WithEvents UserID As Label
    Protected WithEvents Label1 As Label
    Protected WithEvents FirstName As Label
    Protected WithEvents Label3 As Label
    Protected WithEvents Surname As Label
    Protected WithEvents Label4 As Label
    Protected WithEvents EmailAddress As Label
    Protected WithEvents Label2 As Label
    Protected WithEvents Office As Label
    Protected WithEvents Label7 As Label
    Protected WithEvents Department As Label
    Protected WithEvents Label8 As Label
    Protected WithEvents EnrolledImage As Image
    Protected WithEvents EnrolledLabel As Label
    Protected WithEvents Label11 As Label
    Protected WithEvents AccountDisabledLabel As Label
    Protected WithEvents Label10 As Label
    Protected WithEvents badPwdCount As Label
    Protected WithEvents Label12 As Label
    Protected WithEvents PasswordNeverExpiresLabel As Label
    Protected WithEvents Label9 As Label
    Protected WithEvents CannotChangePasswordLabel As Label
    Protected WithEvents Label16 As Label
    Protected WithEvents LastLogon As Label
    Protected WithEvents Label18 As Label
    Protected WithEvents PwdLastSet As Label
    Protected WithEvents Label6 As Label
    Protected WithEvents UnlockAccountCheckbox As CheckBox
    Protected WithEvents AccountLockoutLabel As Label
    Protected WithEvents Password As TextBox
    Protected WithEvents ConfirmPassword As TextBox
    Protected WithEvents ResetReasons As Telerik.Web.UI.RadComboBox
    Protected WithEvents OtherReason As TextBox
    Protected WithEvents ChangePasswordFirstLoginCheckbox As CheckBox
    Protected WithEvents AccountDetailsPage As Telerik.Web.UI.RadPageView
    Protected WithEvents PINNumber As TextBox
    Protected WithEvents Div1 As HtmlGenericControl
    Protected WithEvents OTPType As Telerik.Web.UI.RadComboBox
    Protected WithEvents TOTPTimeStep As TextBox
    Protected WithEvents TOTPClockDrift As TextBox
    Protected WithEvents HOTPUserCounter As TextBox
    Protected WithEvents HOTPOTPDigits As TextBox
    Protected WithEvents Label19 As Label
    Protected WithEvents OTPSecretKey As TextBox
    Protected WithEvents ShowOTPSecretButton As Telerik.Web.UI.RadButton
    Protected WithEvents GenerateOTPSecretButton As Telerik.Web.UI.RadButton
    Protected WithEvents ClearOTPSecretButton As Telerik.Web.UI.RadButton
    Protected WithEvents OTPBarcode As Telerik.Web.UI.RadBarcode
    Protected WithEvents OneTimePasswordSettings As HtmlGenericControl
    Protected WithEvents SecretKeyLabel As Label
    Protected WithEvents SecretKey As TextBox
    Protected WithEvents ShowGoogleKeyButton As Telerik.Web.UI.RadButton
    Protected WithEvents GenerateGoogleKeyButton As Telerik.Web.UI.RadButton
    Protected WithEvents ClearGoogleKeyButton As Telerik.Web.UI.RadButton
    Protected WithEvents RadBarcode1 As Telerik.Web.UI.RadBarcode
    Protected WithEvents GoogleAuthenticatorSettings As HtmlGenericControl
    Protected WithEvents RADIUSUserName As TextBox
    Protected WithEvents RADIUSSettings As HtmlGenericControl
    Protected WithEvents SecurIDUserID As TextBox
    Protected WithEvents SecurIDSettings As HtmlGenericControl
    Protected WithEvents AuthAnvilUsername As TextBox
    Protected WithEvents AuthAnvilSettings As HtmlGenericControl
    Protected WithEvents DuoUsername As TextBox
    Protected WithEvents DuoSecuritySettings As HtmlGenericControl
    Protected WithEvents SafeNetUserName As TextBox
    Protected WithEvents SafeNetSettings As HtmlGenericControl
    Protected WithEvents TempPinCodeEmailAddress As TextBox
    Protected WithEvents EmailTempPinCodeSettings As HtmlGenericControl
    Protected WithEvents VerificationsPage As Telerik.Web.UI.RadPageView
    Protected WithEvents QueryEventLogsButton As LinkButton
    Protected WithEvents loadingImage1 As Image
    Protected WithEvents EventLogLabel As Label
    Protected WithEvents RadGrid2 As Telerik.Web.UI.RadGrid
    Protected WithEvents RadPageView1 As Telerik.Web.UI.RadPageView
    Protected WithEvents RadMultiPage1 As Telerik.Web.UI.RadMultiPage
    Protected WithEvents SaveButton As LinkButton
    Protected WithEvents CancelButton As LinkButton
    Protected WithEvents RegularExpressionValidator3 As RegularExpressionValidator
    Protected WithEvents RegularExpressionValidator4 As RegularExpressionValidator
    Protected WithEvents RegularExpressionValidator5 As RegularExpressionValidator
    Protected WithEvents RegularExpressionValidator6 As RegularExpressionValidator
    Protected WithEvents RequiredFieldValidator3 As RequiredFieldValidator
    Protected WithEvents RequiredFieldValidator4 As RequiredFieldValidator
    Protected WithEvents RequiredFieldValidator5 As RequiredFieldValidator
    Protected WithEvents RequiredFieldValidator6 As RequiredFieldValidator
    Protected WithEvents ValidationSummary1 As ValidationSummary
    Protected WithEvents MainPanel As Telerik.Web.UI.RadAjaxPanel
    Protected WithEvents QueryEventLogsButton2 As LinkButton
    Protected WithEvents HiddenGoogleSecretKey As TextBox
    Protected WithEvents form1 As HtmlForm

    ''' <summary>
    ''' The page class turns request validation off through this property. Mono's System.Web has no
    ''' Control.ValidateRequestMode, so it is held here, and web.config turns validation off for the site.
    ''' </summary>
    Public Shadows Property ValidateRequestMode As ValidateRequestMode

    ''' <summary>
    ''' The text that OtherReason holds while it is disabled. It is never taken as a reason.
    ''' </summary>
    Private Const OtherReasonPlaceholder As String = "-- Specify other reason --"

    ''' <summary>
    ''' The UserID the page edits, from ?id= (the form posts back to the same address).
    ''' </summary>
    Private ReadOnly Property SelectedUserID As String
        Get
            Return If(Request.QueryString("id"), "")
        End Get
    End Property

    Private Function OpenDirectory() As DomainDirectory
        Return New DomainDirectory(Server.MapPath(WebConfigurationManager.AppSettings("DirectoryFile")))
    End Function

    Private requestStore As PortalStore

    ''' <summary>
    ''' The portal's store, read from its file once a request and shared by the handlers and the grid.
    ''' </summary>
    Private Function OpenStore() As PortalStore
        If requestStore Is Nothing Then requestStore = New PortalStore(Server.MapPath(WebConfigurationManager.AppSettings("PortalStoreFile")))
        Return requestStore
    End Function

    ''' <summary>
    ''' The verification settings shown in text boxes, by their column in the portal's store.
    ''' </summary>
    Private Function SettingBoxes() As Dictionary(Of String, TextBox)
        Return New Dictionary(Of String, TextBox) From {
            {"RADIUSUserName", RADIUSUserName}, {"SecurIDUserID", SecurIDUserID}, {"AuthAnvilUsername", AuthAnvilUsername},
            {"DuoUsername", DuoUsername}, {"SafeNetUserName", SafeNetUserName}, {"TempPinCodeEmailAddress", TempPinCodeEmailAddress},
            {"TOTPTimeStep", TOTPTimeStep}, {"TOTPClockDrift", TOTPClockDrift}, {"HOTPUserCounter", HOTPUserCounter}, {"HOTPOTPDigits", HOTPOTPDigits}}
    End Function

    Private Shared Function YesNo(value As Boolean) As String
        Return If(value, "Yes", "No")
    End Function

    Private Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not IsPostBack Then LoadUser()
    End Sub

    ''' <summary>
    ''' Shows the stored data: the directory account on Account Details and the portal's settings on
    ''' Verification Methods. Edits that were not saved are dropped; the PIN and the secrets are not shown.
    ''' </summary>
    Private Sub LoadUser()
        Dim store As PortalStore = OpenStore()
        ResetReasons.Items.Clear()
        For Each reason As DataRow In store.Data.Tables("ResetReasons").Rows
            ResetReasons.Items.Add(New Telerik.Web.UI.RadComboBoxItem With {.Text = reason("Reason"), .Value = reason("Reason")})
        Next
        ResetReasons.SelectedIndex = -1
        SetOtherReason(False)
        UnlockAccountCheckbox.Checked = False
        ChangePasswordFirstLoginCheckbox.Checked = False
        Dim account As DirectoryAccount = OpenDirectory().FindAccount(SelectedUserID)
        If account Is Nothing Then
            UserLabel.Text = "User not found: " & Server.HtmlEncode(SelectedUserID)
            Return
        End If
        UserLabel.Text = Server.HtmlEncode(account.FirstName & " " & account.Surname & " (" & account.UserID & ")")
        UserID.Text = Server.HtmlEncode(account.UserID)
        FirstName.Text = Server.HtmlEncode(account.FirstName)
        Surname.Text = Server.HtmlEncode(account.Surname)
        EmailAddress.Text = Server.HtmlEncode(account.EmailAddress)
        Office.Text = Server.HtmlEncode(account.Office)
        Department.Text = Server.HtmlEncode(account.Department)
        AccountDisabledLabel.Text = YesNo(account.Disabled)
        badPwdCount.Text = account.BadPasswordCount.ToString()
        PasswordNeverExpiresLabel.Text = YesNo(account.PasswordNeverExpires)
        CannotChangePasswordLabel.Text = YesNo(account.CannotChangePassword)
        LastLogon.Text = If(account.LastLogon.HasValue, account.LastLogon.Value.ToString(), "Never")
        PwdLastSet.Text = If(account.PasswordLastSet.HasValue, account.PasswordLastSet.Value.ToString(), "Must change at next logon")
        AccountLockoutLabel.Text = If(account.LockedOut, "Account is locked out", "Account is not locked out")

        Dim settings As DataRow = store.GetUser(account.UserID)
        EnrolledLabel.Text = YesNo(settings("Enrolled"))
        EnrolledImage.ImageUrl = If(settings("Enrolled"), "~/images/enrolled-16.png", "~/images/not-enrolled-16.png")
        For Each setting As KeyValuePair(Of String, TextBox) In SettingBoxes()
            setting.Value.Text = settings(setting.Key)
        Next
        OTPType.SelectedValue = settings("OTPType")
        EnableOTPFields()
        ViewState("OTPSecret") = settings("OTPSecret")
        OTPSecretKey.Text = ""
        OTPBarcode.Text = ""
        HiddenGoogleSecretKey.Text = settings("GoogleSecret")
        SecretKey.Text = ""
        RadBarcode1.Text = ""
    End Sub

    ''' <summary>
    ''' Only "Other" takes a typed reason: it enables the box empty and in plain text. Any other choice
    ''' disables it again with its placeholder.
    ''' </summary>
    Private Sub SetOtherReason(enabled As Boolean)
        OtherReason.Enabled = enabled
        OtherReason.Text = If(enabled, "", OtherReasonPlaceholder)
        OtherReason.Font.Italic = Not enabled
        OtherReason.ForeColor = If(enabled, System.Drawing.Color.Empty, System.Drawing.Color.DimGray)
    End Sub

    Private Sub ResetReasons_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ResetReasons.SelectedIndexChanged
        SetOtherReason(ResetReasons.SelectedValue = "Other")
    End Sub

    ''' <summary>
    ''' Time step and clock drift belong to the time-based type ("0"), counter and digits to the
    ''' counter-based type ("1"); the authenticator-compatible type ("2") uses none of them.
    ''' </summary>
    Private Sub EnableOTPFields()
        TOTPTimeStep.Enabled = OTPType.SelectedValue = "0"
        TOTPClockDrift.Enabled = TOTPTimeStep.Enabled
        HOTPUserCounter.Enabled = OTPType.SelectedValue = "1"
        HOTPOTPDigits.Enabled = HOTPUserCounter.Enabled
    End Sub

    Private Sub OTPType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles OTPType.SelectedIndexChanged
        EnableOTPFields()
    End Sub

    Private Sub Alert(message As String)
        ClientScript.RegisterStartupScript(GetType(admin_passwordresetportal_users_edit), "alert", "alert('" & HttpUtility.JavaScriptStringEncode(message) & "');", True)
    End Sub

    ''' <summary>
    ''' Saves once the validators pass: a password reset is checked first, and a failed check changes
    ''' nothing. Then the unlock, the reset (each with an audit row) and the verification settings.
    ''' </summary>
    Private Sub SaveButton_Click(sender As Object, e As EventArgs) Handles SaveButton.Click
        If Not IsValid Then Return
        Dim directory As DomainDirectory = OpenDirectory()
        Dim account As DirectoryAccount = directory.FindAccount(SelectedUserID)
        If account Is Nothing Then Return
        Dim reason As String = ResetReasons.SelectedValue
        If Password.Text <> "" OrElse ConfirmPassword.Text <> "" Then
            If Password.Text <> ConfirmPassword.Text Then
                Alert("The new password and its confirmation do not match.")
                Return
            End If
            If reason = "" Then
                Alert("Please select a reason for the password reset.")
                Return
            End If
            If reason = "Other" Then reason = OtherReason.Text.Trim()
            If reason = "" OrElse reason = OtherReasonPlaceholder Then
                Alert("Please specify the other reason for the password reset.")
                Return
            End If
        End If
        Dim store As PortalStore = OpenStore()
        If UnlockAccountCheckbox.Checked Then
            directory.Unlock(account.UserID)
            store.AddAudit(DateTime.Now, account.UserID, "Account Unlocked", "Unlocked by the service desk")
        End If
        If Password.Text <> "" Then
            directory.SetPassword(account.UserID, Password.Text, ChangePasswordFirstLoginCheckbox.Checked)
            store.AddAudit(DateTime.Now, account.UserID, "Password Reset", "Reason: " & reason)
        End If
        Dim settings As DataRow = store.GetUser(account.UserID)
        For Each setting As KeyValuePair(Of String, TextBox) In SettingBoxes()
            settings(setting.Key) = setting.Value.Text.Trim()
        Next
        settings("OTPType") = OTPType.SelectedValue
        If PINNumber.Text <> "" Then settings("PIN") = PINNumber.Text
        settings("OTPSecret") = ViewState("OTPSecret")
        settings("GoogleSecret") = HiddenGoogleSecretKey.Text
        store.Save()
        LoadUser()
    End Sub

    Private Sub CancelButton_Click(sender As Object, e As EventArgs) Handles CancelButton.Click
        LoadUser()
    End Sub

    Private Sub RadAjaxManager1_AjaxRequest(sender As Object, e As Telerik.Web.UI.AjaxRequestEventArgs) Handles RadAjaxManager1.AjaxRequest
        LoadUser()
    End Sub

    Private Shared Function NewSecret() As String
        Return Base32Encoding.ToString(KeyGeneration.GenerateRandomKey(20))
    End Function

    ''' <summary>
    ''' The OTP secret that Save stores is the one last shown, generated or cleared.
    ''' </summary>
    Private Sub ShowOTPSecret(secret As String)
        ViewState("OTPSecret") = secret
        OTPSecretKey.Text = secret
        Dim user As String = Uri.EscapeDataString(SelectedUserID)
        If secret = "" Then
            OTPBarcode.Text = ""
        ElseIf OTPType.SelectedValue = "1" Then
            OTPBarcode.Text = "otpauth://hotp/" & user & "?secret=" & secret & "&counter=" & HOTPUserCounter.Text & "&digits=" & HOTPOTPDigits.Text
        Else
            OTPBarcode.Text = "otpauth://totp/" & user & "?secret=" & secret & "&period=" & TOTPTimeStep.Text
        End If
    End Sub

    Private Sub ShowOTPSecretButton_Click(sender As Object, e As EventArgs) Handles ShowOTPSecretButton.Click
        ShowOTPSecret(ViewState("OTPSecret"))
    End Sub

    Private Sub GenerateOTPSecretButton_Click(sender As Object, e As EventArgs) Handles GenerateOTPSecretButton.Click
        ShowOTPSecret(NewSecret())
    End Sub

    Private Sub ClearOTPSecretButton_Click(sender As Object, e As EventArgs) Handles ClearOTPSecretButton.Click
        ShowOTPSecret("")
    End Sub

    ''' <summary>
    ''' The authenticator secret that Save stores is carried in HiddenGoogleSecretKey.
    ''' </summary>
    Private Sub ShowGoogleSecret(secret As String)
        HiddenGoogleSecretKey.Text = secret
        SecretKey.Text = secret
        RadBarcode1.Text = If(secret = "", "", "otpauth://totp/" & Uri.EscapeDataString(SelectedUserID) & "?secret=" & secret)
    End Sub

    Private Sub ShowGoogleKeyButton_Click(sender As Object, e As EventArgs) Handles ShowGoogleKeyButton.Click
        ShowGoogleSecret(HiddenGoogleSecretKey.Text)
    End Sub

    Private Sub GenerateGoogleKeyButton_Click(sender As Object, e As EventArgs) Handles GenerateGoogleKeyButton.Click
        ShowGoogleSecret(NewSecret())
    End Sub

    Private Sub ClearGoogleKeyButton_Click(sender As Object, e As EventArgs) Handles ClearGoogleKeyButton.Click
        ShowGoogleSecret("")
    End Sub

    ''' <summary>
    ''' Adds to the audit the account's lockout and bad-password events that it does not hold yet (an
    ''' event's date, activity and description are its key), then shows the audit again.
    ''' </summary>
    Private Sub QueryEventLogsButton2_Click(sender As Object, e As EventArgs) Handles QueryEventLogsButton2.Click
        Dim events As List(Of SecurityEvent) = OpenDirectory().GetLockoutEvents(SelectedUserID)
        Dim store As PortalStore = OpenStore()
        Dim added As Integer = 0
        For Each found As SecurityEvent In events
            If store.Audit.Select(PortalStore.UserFilter(SelectedUserID)).Any(Function(row) row("AuditDate") = found.EventDate AndAlso row("Activity") = found.Activity AndAlso row("Description") = found.Description) Then Continue For
            store.AddAudit(found.EventDate, SelectedUserID, found.Activity, found.Description)
            added += 1
        Next
        store.Save()
        EventLogLabel.Text = If(events.Count = 0, "No lockout or bad password events were found.", events.Count & " events found, " & added & " new.")
        RadGrid2.Rebind()
    End Sub

    ''' <summary>
    ''' The user's audit rows, newest first, with the columns the grid names.
    ''' </summary>
    Private Sub RadGrid2_NeedDataSource(sender As Object, e As EventArgs) Handles RadGrid2.NeedDataSource
        Dim view As New DataView(OpenStore().Audit, PortalStore.UserFilter(SelectedUserID), "AuditDate DESC", DataViewRowState.CurrentRows)
        RadGrid2.DataSource = view.ToTable(False, "AuditDate", "Activity", "Description")
    End Sub
End Class
