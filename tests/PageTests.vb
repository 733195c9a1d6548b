''' <summary>
''' What the user edit page does, driven over HTTP through its compiled page class in the host, on fresh
''' copies of the sample data for each test.
''' </summary>
<Collection("Host")>
Public Class PageTests
    ''' <summary>
    ''' One fixture is shared by every test in the Host collection. xUnit builds a new PageTests for
    ''' each test, so the constructor's ResetData restores both data files before every test.
    ''' </summary>
    Private ReadOnly host As HostFixture

    Public Sub New(host As HostFixture)
        Me.host = host
        host.ResetData()
    End Sub

    Private Function Open(userId As String) As WebPage
        Return WebPage.Open(host.PageUrl & "?id=" & userId)
    End Function

    ''' <summary>
    ''' Single throws unless exactly one account element carries this userID attribute. A typo in a
    ''' test's id therefore fails loudly instead of reading another account.
    ''' </summary>
    Private Function Account(userId As String) As XElement
        Return XDocument.Load(host.DataFile("directory.xml")).Root.Elements("account").Single(Function(element) element.@userID = userId)
    End Function

    Private Function Settings(userId As String) As XElement
        ' Reads the stored verification settings for one user, matched on the UserID child
        ' element. As with Account, exactly one match is required.
        Return XDocument.Load(host.DataFile("portal.xml")).Root.Elements("Users").Single(Function(element) element.<UserID>.Value = userId)
    End Function

    ''' <summary>
    ''' Flattens every Audit row to "Activity: Description" joined by " | ". A Contains check can
    ''' then find one row's text, such as "Password Reset: Reason: Forgotten password".
    ''' </summary>
    Private Function AuditText() As String
        Return String.Join(" | ", XDocument.Load(host.DataFile("portal.xml")).Root.Elements("Audit").Select(Function(row) row.<Activity>.Value & ": " & row.<Description>.Value))
    End Function

    <Fact>
    Public Sub OpensAnAccountWithItsDetails()
        Dim page As WebPage = Open("jsmith")
        Assert.Equal("John Smith (jsmith)", page.Text("UserLabel"))
        ' The two arrays pair up by position, so each expected value must stay at the same index
        ' as the control whose text it checks.
        Assert.Equal({"jsmith", "John", "Smith", "john.smith@example.com", "London", "Finance", "Yes", "No", "5", "No", "No"},
                     {"UserID", "FirstName", "Surname", "EmailAddress", "Office", "Department", "EnrolledLabel", "AccountDisabledLabel", "badPwdCount", "PasswordNeverExpiresLabel", "CannotChangePasswordLabel"}.Select(AddressOf page.Text))
        Assert.Contains("enrolled-16.png", page.Tag("EnrolledImage"))
        Assert.NotEqual("", page.Text("LastLogon"))
        Assert.NotEqual("", page.Text("PwdLastSet"))
        Assert.Equal("Account is locked out", page.Text("AccountLockoutLabel"))
        Assert.Equal("Yes", Open("mjones").Text("AccountDisabledLabel"))
        For Each tab As String In {"Account Details", "Verification Methods", "Account Lockout Monitoring"}
            Assert.Contains(">" & tab & "</a>", page.Html)
        Next
    End Sub

    <Fact>
    Public Sub MarkupPiecesStandBetweenTheirControls()
        Dim page As WebPage = Open("jsmith")
        ' Whitespace is collapsed to single spaces first, so this pattern can span the lines
        ' between the function header and its __doPostBack call.
        Assert.Matches("function startQuerying\(\) \{.*__doPostBack\(""QueryEventLogsButton2"", """"\);", Regex.Replace(page.Html, "\s+", " "))
        Assert.Matches("\$find\(""RadAjaxManager1""\)\.ajaxRequest\(\);\s*\}\s*</script>\s*</head>", page.Html)
        Assert.Matches("id=""UserID"">jsmith</span>\s*</td>\s*</tr>\s*<tr>\s*<td style=""width: 200px; height: 20px;"">\s*<span id=""Label1"">First Name : </span>", page.Html)
        Assert.Matches("<legend>PIN</legend>[^<]*<div[^>]*>[^<]*<span class=""hint"">[^<]*</span><br />\s*PIN Number :&nbsp;<input[^>]*id=""PINNumber""[^>]*/>\s*</div>\s*</fieldset>", page.Html)
        Assert.Matches("(?s)<legend>RADIUS</legend>(?:(?!</fieldset>).)*id=""RADIUSUserName""", page.Html)
        Assert.Matches("<!-- End of Account Account Lockout Monitoring Tab -->\s*</div>\s*</td>\s*</tr>\s*</table>\s*<div[^>]*>\s*<a id=""SaveButton""", page.Html)
    End Sub

    <Fact>
    Public Sub AnUnknownOrMissingIdSaysSoAndSavesNothing()
        ' With no id at all, the label still shows its prefix, with nothing after the colon.
        Assert.Equal("User not found: nobody", Open("nobody").Text("UserLabel"))
        Dim page As WebPage = WebPage.Open(host.PageUrl)
        Assert.Equal("User not found: ", page.Text("UserLabel"))
        Dim before As String = File.ReadAllText(host.DataFile("portal.xml"))
        ' A save on a page with no user must leave portal.xml byte-for-byte unchanged, even with a
        ' changed RADIUS name in the form.
        page.Post("SaveButton", "", "RADIUSUserName", "someone")
        Assert.Equal(before, File.ReadAllText(host.DataFile("portal.xml")))
    End Sub

    <Fact>
    Public Sub TabsSwitchWithoutValidation()
        ' "not a number" would fail validation on a save. The tab switch still succeeds because
        ' the tab strip posts back without validating. Argument "2" selects the third tab, whose
        ' view is RadPageView1, and every other view renders with display:none.
        Dim page As WebPage = Open("jsmith").Post("RadTabStrip1", "2", "TOTPTimeStep", "not a number")
        Assert.DoesNotContain("display:none", page.Tag("RadPageView1"))
        Assert.Contains("display:none", page.Tag("AccountDetailsPage"))
        page = page.Post("RadTabStrip1", "1")
        Assert.DoesNotContain("display:none", page.Tag("VerificationsPage"))
        Assert.Contains("display:none", page.Tag("RadPageView1"))
    End Sub

    <Fact>
    Public Sub UnlocksALockedAccount()
        ' Unlocking also zeroes the bad password count shown on the page and sets lockedOut to
        ' false in directory.xml. The unlock is expected as the first audit grid row.
        Dim page As WebPage = Open("jsmith").Post("SaveButton", "", "UnlockAccountCheckbox", "on")
        Assert.Equal("Account is not locked out", page.Text("AccountLockoutLabel"))
        Assert.Equal("0", page.Text("badPwdCount"))
        Assert.Equal("false", Account("jsmith").@lockedOut)
        Assert.Contains("Account Unlocked", page.GridRows().First())
    End Sub

    <Fact>
    Public Sub ResetsThePasswordWithAReason()
        Dim page As WebPage = Open("jsmith").Post("SaveButton", "", "Password", "N3w-Secret!", "ConfirmPassword", "N3w-Secret!",
                                                  "ResetReasons", "Forgotten password", "ChangePasswordFirstLoginCheckbox", "on")
        ' The stored value must be two Base64 runs joined by a colon. The next line checks that
        ' the plain password appears nowhere in the file.
        Assert.Matches("^[A-Za-z0-9+/=]+:[A-Za-z0-9+/=]+$", Account("jsmith").@passwordHash)
        Assert.DoesNotContain("N3w-Secret!", File.ReadAllText(host.DataFile("directory.xml")))
        Assert.Equal("Must change at next logon", page.Text("PwdLastSet"))
        ' The password box must come back empty after the reset, so the new password is not sent
        ' back in the response.
        Assert.Equal("", page.Value("Password"))
        Assert.Contains("Password Reset: Reason: Forgotten password", AuditText())
        Assert.Contains("Reason: Forgotten password", page.GridRows().First())
    End Sub

    <Theory>
    <InlineData("N3w-Secret!", "Other-Secret1", "Forgotten password", "do not match")>
    <InlineData("", "N3w-Secret!", "Forgotten password", "do not match")>
    <InlineData("N3w-Secret!", "N3w-Secret!", "", "select a reason")>
    <InlineData("N3w-Secret!", "N3w-Secret!", "Other", "specify the other reason")>
    Public Sub RefusesAResetThatFailsItsChecksAndChangesNothing(password As String, confirmation As String, reason As String, message As String)
        ' Every case also asks for an unlock and a RADIUS change. Since both files stay unchanged,
        ' a refused reset blocks the whole save, not just the password. An empty password against
        ' a filled confirmation counts as a mismatch.
        Dim before As String = File.ReadAllText(host.DataFile("directory.xml"))
        Dim page As WebPage = Open("jsmith").Post("SaveButton", "", "Password", password, "ConfirmPassword", confirmation,
                                                  "ResetReasons", reason, "UnlockAccountCheckbox", "on", "RADIUSUserName", "changed")
        Assert.Matches("alert\('[^']*" & message, page.Html)
        Assert.Equal(before, File.ReadAllText(host.DataFile("directory.xml")))
        Assert.Equal("jsmith", Settings("jsmith").<RADIUSUserName>.Value)
    End Sub

    <Fact>
    Public Sub OtherReasonIsTypedOnlyWhenOtherIsPicked()
        ' The reason combo posts back on its own. Picking Other enables the free-text box, empties
        ' it and drops its italic placeholder styling.
        Dim page As WebPage = Open("jsmith").Post("ResetReasons", "", "ResetReasons", "Other")
        Assert.False(page.IsDisabled("OtherReason"))
        Assert.Equal("", page.Value("OtherReason"))
        Assert.DoesNotContain("italic", page.Tag("OtherReason"))
        ' Any other reason disables the box again and refills it with the placeholder text.
        Dim other As WebPage = page.Post("ResetReasons", "", "ResetReasons", "Password expired")
        Assert.True(other.IsDisabled("OtherReason"))
        Assert.Equal("-- Specify other reason --", other.Value("OtherReason"))
        ' The audit records the typed text as the reason in place of the word Other.
        page.Post("SaveButton", "", "Password", "N3w-Secret!", "ConfirmPassword", "N3w-Secret!", "OtherReason", "Phone stolen")
        Assert.Contains("Reason: Phone stolen", AuditText())
    End Sub

    <Fact>
    Public Sub CancelShowsTheStoredDataWithoutValidation()
        ' Cancel discards the posted RADIUS name, the empty time step and the unlock request. The
        ' page reloads the stored values and the account stays locked. The empty TOTPTimeStep does
        ' not block this, because Cancel skips validation.
        Dim page As WebPage = Open("jsmith").Post("CancelButton", "", "RADIUSUserName", "changed", "TOTPTimeStep", "", "UnlockAccountCheckbox", "on")
        Assert.Equal("jsmith", page.Value("RADIUSUserName"))
        Assert.Equal("30", page.Value("TOTPTimeStep"))
        Assert.Equal("Account is locked out", page.Text("AccountLockoutLabel"))
        Assert.Equal("jsmith", Settings("jsmith").<RADIUSUserName>.Value)
    End Sub

    <Fact>
    Public Sub RefreshReloadsThePageData()
        Dim page As WebPage = Open("jsmith")
        ' The file is changed behind the open page. This relies on the first account in the sample
        ' directory being jsmith.
        Dim directory As XDocument = XDocument.Load(host.DataFile("directory.xml"))
        directory.Root.<account>.First().@badPwdCount = "7"
        directory.Save(host.DataFile("directory.xml"))
        ' The RadAjaxManager1 postback must reread the files, so the count of 7 shows up without a
        ' save.
        Assert.Equal("7", page.Post("RadAjaxManager1", "", "RADIUSUserName", "unsaved").Text("badPwdCount"))
    End Sub

    <Fact>
    Public Sub SavesTheVerificationSettingsButNeverShowsThePin()
        ' Sets every verification field for pbrown in one save. The reopened page must show each
        ' value except the PIN.
        Open("pbrown").Post("SaveButton", "", "PINNumber", "4321", "RADIUSUserName", "pb-radius", "SecurIDUserID", "pb-securid", "AuthAnvilUsername", "pb-anvil",
                            "DuoUsername", "pb-duo", "SafeNetUserName", "pb-safenet", "TempPinCodeEmailAddress", "pb@example.com", "TOTPTimeStep", "60")
        Dim page As WebPage = Open("pbrown")
        Assert.Equal({"pb-radius", "pb-securid", "pb-anvil", "pb-duo", "pb-safenet", "pb@example.com", "60"},
                     {"RADIUSUserName", "SecurIDUserID", "AuthAnvilUsername", "DuoUsername", "SafeNetUserName", "TempPinCodeEmailAddress", "TOTPTimeStep"}.Select(AddressOf page.Value))
        Assert.Equal("4321", Settings("pbrown").<PIN>.Value)
        ' The PIN is stored but never rendered into the page.
        Assert.DoesNotContain("4321", page.Html)
        ' A later save with no PINNumber field keeps the stored PIN rather than blanking it.
        page.Post("SaveButton", "", "RADIUSUserName", "pb-radius2")
        Assert.Equal("4321", Settings("pbrown").<PIN>.Value)
    End Sub

    <Fact>
    Public Sub OtpTypeEnablesItsOwnFields()
        Dim page As WebPage = Open("jsmith")
        ' jsmith's stored OTP type enables the two TOTP fields and disables the HOTP ones. Type 1
        ' swaps this, and type 2 disables all four. Each Select yields flags in the order of the
        ' field names.
        Assert.Equal({False, False, True, True}, {"TOTPTimeStep", "TOTPClockDrift", "HOTPUserCounter", "HOTPOTPDigits"}.Select(AddressOf page.IsDisabled))
        page = page.Post("OTPType", "", "OTPType", "1")
        Assert.Equal({True, True, False, False}, {"TOTPTimeStep", "TOTPClockDrift", "HOTPUserCounter", "HOTPOTPDigits"}.Select(AddressOf page.IsDisabled))
        page = page.Post("OTPType", "", "OTPType", "2")
        Assert.Equal({True, True, True, True}, {"TOTPTimeStep", "TOTPClockDrift", "HOTPUserCounter", "HOTPOTPDigits"}.Select(AddressOf page.IsDisabled))
        page.Post("SaveButton", "")
        Assert.Equal("2", Settings("jsmith").<OTPType>.Value)
    End Sub

    <Theory>
    <InlineData("TOTPTimeStep", "3.5")>
    <InlineData("TOTPClockDrift", "")>
    Public Sub RefusesSaveWhileAnOtpNumberIsNotAWholeNumber(field As String, value As String)
        ' A time step of 3.5 or an empty clock drift must stop the whole save. The RADIUS name and
        ' the lock stay as stored, and the validation summary appears.
        Dim page As WebPage = Open("jsmith").Post("SaveButton", "", field, value, "RADIUSUserName", "changed", "UnlockAccountCheckbox", "on")
        Assert.Equal("jsmith", Settings("jsmith").<RADIUSUserName>.Value)
        Assert.Equal("true", Account("jsmith").@lockedOut)
        Assert.Contains("ValidationSummary1", page.Html)
    End Sub

    <Theory>
    <InlineData("OTPSecret", "OTPSecretKey", "OTPBarcode", "ShowOTPSecretButton", "GenerateOTPSecretButton", "ClearOTPSecretButton")>
    <InlineData("GoogleSecret", "SecretKey", "RadBarcode1", "ShowGoogleKeyButton", "GenerateGoogleKeyButton", "ClearGoogleKeyButton")>
    Public Sub SecretIsGeneratedShownClearedAndSaved(column As String, keyBox As String, barcode As String, show As String, generate As String, clear As String)
        ' Generate fills the key box with 32 characters from the Base32 alphabet (A–Z and 2–7),
        ' which is 160 bits, and renders the barcode as an inline PNG data URI.
        Dim page As WebPage = Open("jsmith").Post("", "", generate, "Generate")
        Dim secret As String = page.Value(keyBox)
        Assert.Matches("^[A-Z2-7]{32}$", secret)
        Assert.Contains("src=""data:image/png;base64,", page.Tag(barcode))
        page.Post("SaveButton", "")
        Assert.Equal(secret, Settings("jsmith").Element(column).Value)
        ' A freshly opened page keeps the saved secret hidden until Show is pressed.
        page = Open("jsmith")
        Assert.Equal("", page.Value(keyBox))
        page = page.Post("", "", show, "Show")
        Assert.Equal(secret, page.Value(keyBox))
        ' Clear empties the key box and removes the barcode, and saving after that stores an empty
        ' secret.
        page = page.Post("", "", clear, "Clear")
        Assert.Equal("", page.Value(keyBox))
        Assert.Equal("", page.Tag(barcode))
        page.Post("SaveButton", "")
        Assert.Equal("", Settings("jsmith").Element(column).Value)
    End Sub

    <Fact>
    Public Sub QueriesTheEventLogsIntoThePagedAuditGrid()
        ' 25 events with the grid's page size of 10 make three pages. Trace: rowCount 25 and size
        ' 10, so page index 2 covers rows 20 to 24, which is the final 5.
        Dim page As WebPage = Open("jsmith").Post("QueryEventLogsButton2", "")
        Assert.Equal("25 events found, 25 new.", page.Text("EventLogLabel"))
        Assert.Equal(10, page.GridRows().Count)
        Assert.Contains("4740 on DC01", page.GridRows().First())
        page = page.Post("RadGrid2", "Page$Next")
        Assert.Equal(10, page.GridRows().Count)
        page = page.Post("RadGrid2", "Page$Next")
        Assert.Equal(5, page.GridRows().Count)
        ' A repeat query finds the same 25 events but adds none. The upper-case id JSMITH reaches
        ' the same user's events, so nothing is new there either.
        Assert.Equal("25 events found, 0 new.", page.Post("QueryEventLogsButton2", "").Text("EventLogLabel"))
        Assert.Equal("25 events found, 0 new.", Open("JSMITH").Post("QueryEventLogsButton2", "").Text("EventLogLabel"))
        Assert.Equal("No lockout or bad password events were found.", Open("pbrown").Post("QueryEventLogsButton2", "").Text("EventLogLabel"))
        ' pbrown starts with no matching events. The unlock and the password reset in this save
        ' then give two new events for the next query.
        page = Open("pbrown").Post("SaveButton", "", "UnlockAccountCheckbox", "on", "Password", "N3w-Secret!", "ConfirmPassword", "N3w-Secret!", "ResetReasons", "Forgotten password")
        Assert.Equal("2 events found, 2 new.", page.Post("QueryEventLogsButton2", "").Text("EventLogLabel"))
    End Sub

    <Fact>
    Public Sub GridSortsAndFiltersTheAudit()
        ' SortOrder starts empty, so the first Sort$AuditDate click gives "AuditDate ASC" and puts
        ' the oldest event, a 4771, first. The second click turns it to DESC.
        Dim page As WebPage = Open("jsmith").Post("QueryEventLogsButton2", "").Post("RadGrid2", "Sort$AuditDate")
        Assert.Contains("4771 on DC01: Kerberos pre-authentication failed from WS-100", page.GridRows().First())
        page = page.Post("RadGrid2", "Sort$AuditDate")
        Assert.Contains("4740 on DC01", page.GridRows().First())
        ' The box's post name is the grid's naming prefix plus "Filter_" and the column's
        ' UniqueName. Typing in it sends the grid back to page 0. "LOCKED out" matches "Account
        ' Locked Out" only because the filter's LIKE follows the table's CaseSensitive setting, so
        ' the page must switch that setting off.
        page = page.Post("RadGrid2$Filter_Activity", "", "RadGrid2$Filter_Activity", "LOCKED out")
        Assert.Equal(5, page.GridRows().Count)
        Assert.All(page.GridRows(), Sub(row) Assert.Contains("Account Locked Out", row))
    End Sub
End Class
