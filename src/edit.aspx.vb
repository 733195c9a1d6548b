' Builds the complete server control tree of an ASP.NET page for one user account. The page shows
' the account's details, takes a new password with its confirmation and a reason, holds settings
' for several verification methods, and lists audit events in a paged grid. FrameworkInitialize
' points the page at a shared string resource and then calls BuildControlTree, which nests the
' head, the form, the two ajax managers, the main panel, the tab strip and the multipage with its
' three page views, mostly through one Build method per control. Most Build methods create a
' control, store it in the matching base-page field, apply the stylesheet skin before setting
' properties, and return the control so the parent can add it with AddParsedSubObject. Static
' markup comes either from inline literals or from back-to-back slices of the string resource,
' which is loaded once per type, and BuildAjaxSettings refers to controls only by ID strings that
' must match the IDs set in the builders.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
    ''' <summary>
    ''' Page class served for edit.aspx. It adds only the control tree and its setup to the base
    ''' page, and the builders assign the base page's fields (litHead, UserLabel, RadGrid2 and the
    ''' rest). Because the tree is built in FrameworkInitialize, those fields are already set when
    ''' any base-page event handler runs.
    ''' </summary>
    Public Class admin_passwordresetportal_users_edit_aspx
        Inherits Global.admin_passwordresetportal_users_edit

        ''' <summary>
        ''' Markup placed between a caption label and its value control on the Account Details tab.
        ''' It closes the caption cell and opens a 20px-high value cell. Most rows reuse it, but the
        ''' Surname row writes its own copy with one extra space, so putting this constant there
        ''' would change the output by that space.
        ''' </summary>
        Private Const CellBreak As String = vbCrLf & "                                                            </td>" & vbCrLf & "                                                            <td style=""height: 20px;"">" & vbCrLf & "                                                                "
        ''' <summary>
        ''' Closing markup for the seven single-field verification panels (Div1, RADIUSSettings and
        ''' the five built like it). It ends an inner div and a fieldset and then adds a line break.
        ''' </summary>
        Private Const FieldsetEnd As String = vbCrLf & "                            </div>" & vbCrLf & "                        </fieldset>" & vbCrLf & "                        <br />" & vbCrLf & "                    "

        ''' <summary>
        ''' Set by the first instance once the shared resource and dependency list are loaded.
        ''' Because it is Shared, it covers every instance of this page type for the life of the
        ''' application domain.
        ''' </summary>
        Private Shared initialized As Boolean
        ''' <summary>
        ''' String resource read once from the page's assembly. FrameworkInitialize passes it to
        ''' SetStringResourcePointer, and every CreateResourceBasedLiteralControl and
        ''' WriteUTF8ResourceString call then reads an offset and length inside it.
        ''' </summary>
        Private Shared stringResource As Object
        ''' <summary>
        ''' Wrapped list of the .aspx and .vb paths. It is built once and registered again by each
        ''' instance in FrameworkInitialize.
        ''' </summary>
        Private Shared fileDependencies As Object

        ''' <summary>
        ''' Every instance sets its app-relative path, but only the first instance fills the Shared
        ''' resource and dependency fields. Later instances find initialized = True and reuse what
        ''' is already there.
        ''' </summary>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/admin/passwordresetportal/users/edit.aspx"
            If Not initialized Then
                stringResource = Me.ReadStringResource()
                ' With upper bound 1 the array holds exactly two entries, index 0 and index 1.
                Dim dependencies(1) As String
                dependencies(0) = "~/admin/passwordresetportal/users/edit.aspx"
                dependencies(1) = "~/admin/passwordresetportal/users/edit.aspx.vb"
                fileDependencies = GetWrappedFileDependencies(dependencies)
                ' The flag is raised only after both Shared fields have been assigned.
                initialized = True
            End If
        End Sub

        ''' <summary>
        ''' Returning False means handler methods are not bound to page events by their names
        ''' (Page_Load and the like). The base page must wire any handlers it needs itself.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Link element for the site stylesheet. The ~ in Href is resolved against the application
        ''' root at render time, and rel and type are written as raw attributes.
        ''' </summary>
        Private Function BuildStylesheetLink() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "~/App_Themes/stylesheet-8000.css"
            DirectCast(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            DirectCast(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        Private Function BuildTitle() As HtmlTitle
            Return New HtmlTitle()
        End Function

        ''' <summary>
        ''' Literal with no text, kept in litHead. Whatever Text it holds at render time is written
        ''' inside the head, after the title.
        ''' </summary>
        Private Function BuildLitHead() As Literal
            Dim lit As New Literal()
            litHead = lit
            lit.ID = "litHead"
            Return lit
        End Function

        ''' <summary>
        ''' Code block whose output comes from RenderRadCodeBlock1 rather than from child controls.
        ''' SetRenderMethodDelegate replaces the normal child rendering with that method.
        ''' </summary>
        Private Function BuildRadCodeBlock1() As Telerik.Web.UI.RadCodeBlock
            Dim block As New Telerik.Web.UI.RadCodeBlock()
            RadCodeBlock1 = block
            block.ID = "RadCodeBlock1"
            block.SetRenderMethodDelegate(New RenderMethod(AddressOf RenderRadCodeBlock1))
            Return block
        End Function

        ''' <summary>
        ''' Writes a script in three pieces: a resource slice, the ajax manager's client ID, and a
        ''' literal. The literal closes a quoted value, calls ajaxRequest(), and ends a function
        ''' body and the script element. The ID is written at render time because ClientID is only
        ''' known once the control tree exists.
        ''' </summary>
        Private Sub RenderRadCodeBlock1(writer As HtmlTextWriter, parameterContainer As Control)
            ' Offset 0, length 900. This slice ends exactly where AccountDetailsPage's first slice
            ' begins, at 900.
            Me.WriteUTF8ResourceString(writer, 0, 900, True)
            ' RadAjaxManager1 is built later, inside the form. Rendering happens only after
            ' BuildControlTree has finished, so this field is already set when this line runs.
            writer.Write(RadAjaxManager1.ClientID)
            writer.Write(""").ajaxRequest();" & vbCrLf & "    }" & vbCrLf & "</script>" & vbCrLf)
        End Sub

        ''' <summary>
        ''' Head element holding the stylesheet link, two script includes, the title, litHead and
        ''' the script code block. They are added in this order and render in this order.
        ''' </summary>
        Private Function BuildHead1() As HtmlHead
            Dim head As New HtmlHead("head")
            Head1 = head
            head.ID = "Head1"
            ' Children are added through IParserAccessor.AddParsedSubObject, the same path the
            ' page parser uses for markup children. Every container in this class is filled this
            ' way.
            Dim parser As IParserAccessor = head
            parser.AddParsedSubObject(BuildStylesheetLink())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<script type=""text/javascript"" src=""/App_JScript/jquery-1.9.1.min.js""></script>" & vbCrLf & "<script type=""text/javascript"" src=""/App_JScript/cs_library-8000.min.js""></script>" & vbCrLf & "    "))
            parser.AddParsedSubObject(BuildTitle())
            parser.AddParsedSubObject(BuildLitHead())
            parser.AddParsedSubObject(BuildRadCodeBlock1())
            Return head
        End Function

        ''' <summary>
        ''' Script manager, placed first in the form. AsyncPostBackTimeout is in seconds, so a
        ''' partial postback may run for up to 3600 s, one hour, before it times out.
        ''' </summary>
        Private Function BuildRadScriptManager1() As Telerik.Web.UI.RadScriptManager
            Dim manager As New Telerik.Web.UI.RadScriptManager()
            RadScriptManager1 = manager
            manager.ID = "RadScriptManager1"
            manager.AsyncPostBackTimeout = 3600
            Return manager
        End Function

        ''' <summary>
        ''' Describes one control that an ajax request re-renders. Inline render mode wraps it in a
        ''' span instead of a div, so the wrapper does not start a new block in the surrounding
        ''' layout.
        ''' </summary>
        Private Function BuildUpdatedControl(controlId As String) As Telerik.Web.UI.AjaxUpdatedControl
            Dim updated As New Telerik.Web.UI.AjaxUpdatedControl()
            updated.ControlID = controlId
            updated.UpdatePanelRenderMode = UpdatePanelRenderMode.Inline
            Return updated
        End Function

        ''' <summary>
        ''' Builds one ajax rule: when the control named by ajaxControlId posts back, each control
        ''' in updatedControlIds is re-rendered. The IDs are plain strings, so renaming a control in
        ''' its builder means changing the matching strings here as well.
        ''' </summary>
        Private Function BuildAjaxSetting(ajaxControlId As String, ParamArray updatedControlIds As String()) As Telerik.Web.UI.AjaxSetting
            Dim setting As New Telerik.Web.UI.AjaxSetting()
            setting.AjaxControlID = ajaxControlId
            ' If no IDs are passed, the ParamArray is empty and the rule updates no controls.
            For Each controlId As String In updatedControlIds
                setting.UpdatedControls.Add(BuildUpdatedControl(controlId))
            Next
            Return setting
        End Function

        ''' <summary>
        ''' Rules are grouped by feature. Within a group, every initiating button lists the same
        ''' targets, itself included, so pressing any one re-renders all the buttons of the group
        ''' together with the key box and barcode they act on.
        ''' </summary>
        Private Sub BuildAjaxSettings(settings As Telerik.Web.UI.AjaxSettingsCollection)
            ' Rule keyed on the manager itself. It covers requests raised from script through the
            ' manager's ajaxRequest() call, which RenderRadCodeBlock1 emits, and re-renders the
            ' whole MainPanel for them.
            settings.Add(BuildAjaxSetting("RadAjaxManager1", "MainPanel"))
            settings.Add(BuildAjaxSetting("ShowGoogleKeyButton", "SecretKey", "ShowGoogleKeyButton", "GenerateGoogleKeyButton", "ClearGoogleKeyButton", "RadBarcode1"))
            settings.Add(BuildAjaxSetting("GenerateGoogleKeyButton", "SecretKey", "ShowGoogleKeyButton", "GenerateGoogleKeyButton", "ClearGoogleKeyButton", "RadBarcode1"))
            settings.Add(BuildAjaxSetting("ClearGoogleKeyButton", "SecretKey", "ShowGoogleKeyButton", "GenerateGoogleKeyButton", "ClearGoogleKeyButton", "RadBarcode1"))
            ' The three PIN buttons each refresh the same four controls, themselves included.
            settings.Add(BuildAjaxSetting("GenerateMobilePinButton", "GenerateMobilePinButton", "MobileAccessPin", "EmailMobilePinButton", "ClearMobilePinButton"))
            settings.Add(BuildAjaxSetting("EmailMobilePinButton", "GenerateMobilePinButton", "MobileAccessPin", "EmailMobilePinButton", "ClearMobilePinButton"))
            settings.Add(BuildAjaxSetting("ClearMobilePinButton", "GenerateMobilePinButton", "MobileAccessPin", "EmailMobilePinButton", "ClearMobilePinButton"))
            ' Each OTP secret button refreshes all three OTP buttons, OTPSecretKey and OTPBarcode.
            settings.Add(BuildAjaxSetting("ShowOTPSecretButton", "ShowOTPSecretButton", "ClearOTPSecretButton", "GenerateOTPSecretButton", "OTPSecretKey", "OTPBarcode"))
            settings.Add(BuildAjaxSetting("GenerateOTPSecretButton", "ShowOTPSecretButton", "ClearOTPSecretButton", "GenerateOTPSecretButton", "OTPSecretKey", "OTPBarcode"))
            settings.Add(BuildAjaxSetting("ClearOTPSecretButton", "ShowOTPSecretButton", "ClearOTPSecretButton", "GenerateOTPSecretButton", "OTPSecretKey", "OTPBarcode"))
            ' Changing OTPType re-renders the combo and the four TOTP and HOTP parameter boxes
            ' together.
            settings.Add(BuildAjaxSetting("OTPType", "OTPType", "TOTPTimeStep", "TOTPClockDrift", "HOTPUserCounter", "HOTPOTPDigits"))
            ' QueryEventLogsButton2 is the hidden link near the end of the form. The visible
            ' QueryEventLogsButton, whose client click returns false, has an identical update list
            ' on the next line.
            settings.Add(BuildAjaxSetting("QueryEventLogsButton2", "QueryEventLogsButton2", "loadingImage1", "EventLogLabel", "Radgrid2"))
            settings.Add(BuildAjaxSetting("QueryEventLogsButton", "QueryEventLogsButton2", "loadingImage1", "EventLogLabel", "Radgrid2"))
        End Sub

        ''' <summary>
        ''' Ajax manager, built right after the script manager in the form. ApplyStyleSheetSkin runs
        ''' before the ID and the other settings, so anything set below it overrides the skin.
        ''' </summary>
        Private Function BuildRadAjaxManager1() As Telerik.Web.UI.RadAjaxManager
            Dim manager As New Telerik.Web.UI.RadAjaxManager()
            RadAjaxManager1 = manager
            manager.ApplyStyleSheetSkin(Me)
            manager.ID = "RadAjaxManager1"
            ' Unlike the script manager's typed AsyncPostBackTimeout on the line above, this value
            ' is added as a raw string attribute through IAttributeAccessor.
            DirectCast(manager, IAttributeAccessor).SetAttribute("AsyncPostBackTimeout", "3600")
            BuildAjaxSettings(manager.AjaxSettings)
            Return manager
        End Function

        Private Function BuildImage2() As Image
            Dim img As New Image()
            Image2 = img
            img.ApplyStyleSheetSkin(Me)
            img.ID = "Image2"
            img.ImageUrl = "~/images/black-user-accounts-16.png"
            img.ImageAlign = ImageAlign.Baseline
            Return img
        End Function

        ''' <summary>
        ''' Label inside the title heading. It starts with empty text.
        ''' </summary>
        Private Function BuildUserLabel() As Label
            Dim lbl As New Label()
            UserLabel = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "UserLabel"
            lbl.Text = ""
            Return lbl
        End Function

        ''' <summary>
        ''' Wraps the title heading. UserLabel sits between the literal that opens the h3 and the
        ''' literal that closes it.
        ''' </summary>
        Private Function BuildRadCodeBlock2() As Telerik.Web.UI.RadCodeBlock
            Dim block As New Telerik.Web.UI.RadCodeBlock()
            RadCodeBlock2 = block
            block.ID = "RadCodeBlock2"
            Dim parser As IParserAccessor = block
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    <h3 class=""passwordList"" style=""padding-bottom: 5px;"">"))
            parser.AddParsedSubObject(BuildUserLabel())
            parser.AddParsedSubObject(New LiteralControl("</h3>" & vbCrLf & "                "))
            Return block
        End Function

        ''' <summary>
        ''' Helper shared by the three tabs. The skin is applied first, so the caption set after it
        ''' is not overridden.
        ''' </summary>
        Private Function BuildTab(text As String) As Telerik.Web.UI.RadTab
            Dim tab As New Telerik.Web.UI.RadTab()
            tab.ApplyStyleSheetSkin(Me)
            tab.Text = text
            Return tab
        End Function

        ''' <summary>
        ''' Tab strip tied to RadMultiPage1 through MultiPageID, a string that must match the ID set
        ''' in BuildRadMultiPage1. Tabs map to page views by position: tab 0 to AccountDetailsPage,
        ''' tab 1 to VerificationsPage and tab 2 to RadPageView1. Reordering tabs here therefore
        ''' needs the same reordering there, and both start at index 0 so they agree on first
        ''' render.
        ''' </summary>
        Private Function BuildRadTabStrip1() As Telerik.Web.UI.RadTabStrip
            Dim strip As New Telerik.Web.UI.RadTabStrip()
            RadTabStrip1 = strip
            strip.ApplyStyleSheetSkin(Me)
            strip.ID = "RadTabStrip1"
            strip.Orientation = Telerik.Web.UI.TabStripOrientation.HorizontalTop
            strip.Width = Unit.Pixel(1047)
            strip.SelectedIndex = 0
            strip.MultiPageID = "RadMultiPage1"
            strip.Skin = "Metro"
            ' If a tab change posts back, the page validators are not run for it. An invalid TOTP
            ' or HOTP value therefore does not stop the user moving between tabs.
            strip.CausesValidation = False
            strip.Tabs.Add(BuildTab("Account Details"))
            strip.Tabs.Add(BuildTab("Verification Methods"))
            strip.Tabs.Add(BuildTab("Account Lockout Monitoring"))
            Return strip
        End Function

        ''' <summary>
        ''' Account Details rows come in pairs: a LabelN with fixed caption text, followed by a
        ''' named value label that starts with no text.
        ''' </summary>
        Private Function BuildLabel5() As Label
            Dim lbl As New Label()
            Label5 = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "Label5"
            lbl.Text = "UserID : "
            Return lbl
        End Function

        Private Function BuildUserID() As Label
            Dim lbl As New Label()
            UserID = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "UserID"
            Return lbl
        End Function

        Private Function BuildLabel1() As Label
            Dim lbl As New Label()
            Label1 = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "Label1"
            lbl.Text = "First Name : "
            Return lbl
        End Function

        Private Function BuildFirstName() As Label
            Dim lbl As New Label()
            FirstName = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "FirstName"
            Return lbl
        End Function

        Private Function BuildLabel3() As Label
            Dim lbl As New Label()
            Label3 = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "Label3"
            lbl.Text = "Surname : "
            Return lbl
        End Function

        Private Function BuildSurname() As Label
            Dim lbl As New Label()
            Surname = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "Surname"
            Return lbl
        End Function

        Private Function BuildLabel4() As Label
            Dim lbl As New Label()
            Label4 = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "Label4"
            lbl.Text = "Email Address : "
            Return lbl
        End Function

        Private Function BuildEmailAddress() As Label
            Dim lbl As New Label()
            EmailAddress = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "EmailAddress"
            Return lbl
        End Function

        Private Function BuildLabel2() As Label
            Dim lbl As New Label()
            Label2 = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "Label2"
            lbl.Text = "Office : "
            Return lbl
        End Function

        Private Function BuildOffice() As Label
            Dim lbl As New Label()
            Office = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "Office"
            Return lbl
        End Function

        Private Function BuildLabel7() As Label
            Dim lbl As New Label()
            Label7 = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "Label7"
            lbl.Text = "Department : "
            Return lbl
        End Function

        Private Function BuildDepartment() As Label
            Dim lbl As New Label()
            Department = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "Department"
            Return lbl
        End Function

        Private Function BuildLabel8() As Label
            Dim lbl As New Label()
            Label8 = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "Label8"
            lbl.Text = "Enrolled : "
            Return lbl
        End Function

        ''' <summary>
        ''' Image with no border and an empty ImageUrl. It points to nothing until a URL is
        ''' assigned.
        ''' </summary>
        Private Function BuildEnrolledImage() As Image
            Dim img As New Image()
            EnrolledImage = img
            img.ApplyStyleSheetSkin(Me)
            img.ID = "EnrolledImage"
            img.BorderWidth = Unit.Pixel(0)
            img.ImageUrl = ""
            img.ImageAlign = ImageAlign.NotSet
            Return img
        End Function

        Private Function BuildEnrolledLabel() As Label
            Dim lbl As New Label()
            EnrolledLabel = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "EnrolledLabel"
            Return lbl
        End Function

        Private Function BuildLabel11() As Label
            Dim lbl As New Label()
            Label11 = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "Label11"
            lbl.Text = "Account Disabled : "
            Return lbl
        End Function

        Private Function BuildAccountDisabledLabel() As Label
            Dim lbl As New Label()
            AccountDisabledLabel = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "AccountDisabledLabel"
            Return lbl
        End Function

        Private Function BuildLabel10() As Label
            Dim lbl As New Label()
            Label10 = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "Label10"
            lbl.Text = "Bad Password Attempts : "
            Return lbl
        End Function

        Private Function BuildBadPwdCount() As Label
            Dim lbl As New Label()
            badPwdCount = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "badPwdCount"
            Return lbl
        End Function

        Private Function BuildLabel12() As Label
            Dim lbl As New Label()
            Label12 = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "Label12"
            lbl.Text = "Password Never Expires : "
            Return lbl
        End Function

        Private Function BuildPasswordNeverExpiresLabel() As Label
            Dim lbl As New Label()
            PasswordNeverExpiresLabel = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "PasswordNeverExpiresLabel"
            Return lbl
        End Function

        Private Function BuildLabel9() As Label
            Dim lbl As New Label()
            Label9 = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "Label9"
            lbl.Text = "Cannot Change Pwd : "
            Return lbl
        End Function

        Private Function BuildCannotChangePasswordLabel() As Label
            Dim lbl As New Label()
            CannotChangePasswordLabel = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "CannotChangePasswordLabel"
            Return lbl
        End Function

        Private Function BuildLabel16() As Label
            Dim lbl As New Label()
            Label16 = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "Label16"
            lbl.Text = "Last Logon : "
            Return lbl
        End Function

        Private Function BuildLastLogon() As Label
            Dim lbl As New Label()
            LastLogon = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "LastLogon"
            Return lbl
        End Function

        Private Function BuildLabel18() As Label
            Dim lbl As New Label()
            Label18 = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "Label18"
            lbl.Text = "Password Last Set : "
            Return lbl
        End Function

        Private Function BuildPwdLastSet() As Label
            Dim lbl As New Label()
            PwdLastSet = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "PwdLastSet"
            Return lbl
        End Function

        Private Function BuildLabel6() As Label
            Dim lbl As New Label()
            Label6 = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "Label6"
            lbl.Text = "Account Locked Status"
            Return lbl
        End Function

        ''' <summary>
        ''' Unchecked on first render. On later postbacks the posted state is kept.
        ''' </summary>
        Private Function BuildUnlockAccountCheckbox() As CheckBox
            Dim chk As New CheckBox()
            UnlockAccountCheckbox = chk
            chk.ApplyStyleSheetSkin(Me)
            chk.ID = "UnlockAccountCheckbox"
            chk.Checked = False
            Return chk
        End Function

        Private Function BuildAccountLockoutLabel() As Label
            Dim lbl As New Label()
            AccountLockoutLabel = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "AccountLockoutLabel"
            Return lbl
        End Function

        ''' <summary>
        ''' Password entry. In Password mode the box renders as a password input, and ASP.NET does
        ''' not write its Text back into the page, so the box comes back empty after every postback.
        ''' Autocomplete is switched off both through AutoCompleteType and through the raw
        ''' attribute.
        ''' </summary>
        Private Function BuildPassword() As TextBox
            Dim txt As New TextBox()
            Password = txt
            txt.ApplyStyleSheetSkin(Me)
            txt.ID = "Password"
            txt.Width = Unit.Pixel(300)
            txt.TextMode = TextBoxMode.Password
            txt.AutoCompleteType = AutoCompleteType.Disabled
            DirectCast(txt, IAttributeAccessor).SetAttribute("autocomplete", "off")
            Return txt
        End Function

        ''' <summary>
        ''' Same settings as Password, so the two boxes look and behave alike; change them together.
        ''' </summary>
        Private Function BuildConfirmPassword() As TextBox
            Dim txt As New TextBox()
            ConfirmPassword = txt
            txt.ApplyStyleSheetSkin(Me)
            txt.ID = "ConfirmPassword"
            txt.Width = Unit.Pixel(300)
            txt.TextMode = TextBoxMode.Password
            txt.AutoCompleteType = AutoCompleteType.Disabled
            DirectCast(txt, IAttributeAccessor).SetAttribute("autocomplete", "off")
            Return txt
        End Function

        ''' <summary>
        ''' Reason picker with no items defined here; EmptyMessage shows until a reason is picked.
        ''' AutoPostBack makes each selection post back, and because the combo sits inside MainPanel
        ''' that postback goes through the ajax panel. CausesValidation False keeps the TOTP and
        ''' HOTP validators from blocking it.
        ''' </summary>
        Private Function BuildResetReasons() As Telerik.Web.UI.RadComboBox
            Dim combo As New Telerik.Web.UI.RadComboBox()
            ResetReasons = combo
            combo.ApplyStyleSheetSkin(Me)
            combo.ID = "ResetReasons"
            combo.Skin = "Metro"
            combo.Width = Unit.Pixel(305)
            combo.DropDownWidth = Unit.Pixel(400)
            combo.AutoPostBack = True
            combo.CausesValidation = False
            combo.EmptyMessage = "-- Please Select Reason --"
            combo.ExpandDirection = Telerik.Web.UI.RadComboBoxExpandDirection.Down
            ' With screen boundary detection off, the list always opens downward, as
            ' ExpandDirection asks. Its height is capped at 300px and it can be wider (400px) than
            ' the 305px box.
            combo.EnableScreenBoundaryDetection = False
            combo.MaxHeight = Unit.Pixel(300)
            Return combo
        End Function

        ''' <summary>
        ''' Free-text reason box, built disabled. Its initial value is grey italic prompt text, not
        ''' a placeholder attribute, so anything reading OtherReason.Text gets the prompt until the
        ''' text is replaced.
        ''' </summary>
        Private Function BuildOtherReason() As TextBox
            Dim txt As New TextBox()
            OtherReason = txt
            txt.ApplyStyleSheetSkin(Me)
            txt.ID = "OtherReason"
            txt.Width = Unit.Pixel(300)
            txt.TextMode = TextBoxMode.SingleLine
            txt.AutoCompleteType = AutoCompleteType.Disabled
            DirectCast(txt, IAttributeAccessor).SetAttribute("autocomplete", "off")
            txt.Enabled = False
            txt.Text = "-- Specify other reason --"
            txt.Font.Italic = True
            txt.ForeColor = System.Drawing.Color.DimGray
            Return txt
        End Function

        Private Function BuildChangePasswordFirstLoginCheckbox() As CheckBox
            Dim chk As New CheckBox()
            ChangePasswordFirstLoginCheckbox = chk
            chk.ApplyStyleSheetSkin(Me)
            chk.ID = "ChangePasswordFirstLoginCheckbox"
            chk.Checked = False
            Return chk
        End Function

        ''' <summary>
        ''' First tab's page view. Pieces alternate in a fixed pattern: a resource slice, a caption
        ''' label, CellBreak, the value control, then the next slice. The slices follow each other
        ''' with no gap (900+855 = 1755, 1755+360 = 2115 and so on), so changing one length means
        ''' shifting every later offset.
        ''' </summary>
        Private Function BuildAccountDetailsPage() As Telerik.Web.UI.RadPageView
            Dim view As New Telerik.Web.UI.RadPageView()
            AccountDetailsPage = view
            view.ApplyStyleSheetSkin(Me)
            view.ID = "AccountDetailsPage"
            Dim parser As IParserAccessor = view
            ' CreateResourceBasedLiteralControl takes an offset and a length into the resource set
            ' in FrameworkInitialize. The final True marks the slice as ASCII-only.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(900, 855, True))
            parser.AddParsedSubObject(BuildLabel5())
            parser.AddParsedSubObject(New LiteralControl(CellBreak))
            parser.AddParsedSubObject(BuildUserID())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(1755, 360, True))
            parser.AddParsedSubObject(BuildLabel1())
            parser.AddParsedSubObject(New LiteralControl(CellBreak))
            parser.AddParsedSubObject(BuildFirstName())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(2115, 360, True))
            parser.AddParsedSubObject(BuildLabel3())
            ' Same text as CellBreak apart from one space after the opening td tag, which is why
            ' it is written out here instead of reusing the constant.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                                            </td>" & vbCrLf & "                                                            <td style=""height: 20px;""> " & vbCrLf & "                                                                "))
            parser.AddParsedSubObject(BuildSurname())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(2475, 360, True))
            parser.AddParsedSubObject(BuildLabel4())
            parser.AddParsedSubObject(New LiteralControl(CellBreak))
            parser.AddParsedSubObject(BuildEmailAddress())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(2835, 360, True))
            parser.AddParsedSubObject(BuildLabel2())
            parser.AddParsedSubObject(New LiteralControl(CellBreak))
            parser.AddParsedSubObject(BuildOffice())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(3195, 360, True))
            parser.AddParsedSubObject(BuildLabel7())
            parser.AddParsedSubObject(New LiteralControl(CellBreak))
            parser.AddParsedSubObject(BuildDepartment())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(3555, 360, True))
            parser.AddParsedSubObject(BuildLabel8())
            parser.AddParsedSubObject(New LiteralControl(CellBreak))
            ' The Enrolled row has two value controls, an image and a label. They are separated by
            ' a whitespace literal instead of CellBreak.
            parser.AddParsedSubObject(BuildEnrolledImage())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                                                "))
            parser.AddParsedSubObject(BuildEnrolledLabel())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(3915, 361, True))
            parser.AddParsedSubObject(BuildLabel11())
            parser.AddParsedSubObject(New LiteralControl(CellBreak))
            parser.AddParsedSubObject(BuildAccountDisabledLabel())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(4276, 360, True))
            parser.AddParsedSubObject(BuildLabel10())
            parser.AddParsedSubObject(New LiteralControl(CellBreak))
            parser.AddParsedSubObject(BuildBadPwdCount())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(4636, 415, True))
            parser.AddParsedSubObject(BuildLabel12())
            parser.AddParsedSubObject(New LiteralControl(CellBreak))
            parser.AddParsedSubObject(BuildPasswordNeverExpiresLabel())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(5051, 359, True))
            parser.AddParsedSubObject(BuildLabel9())
            parser.AddParsedSubObject(New LiteralControl(CellBreak))
            parser.AddParsedSubObject(BuildCannotChangePasswordLabel())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(5410, 363, True))
            parser.AddParsedSubObject(BuildLabel16())
            parser.AddParsedSubObject(New LiteralControl(CellBreak))
            parser.AddParsedSubObject(BuildLastLogon())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(5773, 414, True))
            parser.AddParsedSubObject(BuildLabel18())
            parser.AddParsedSubObject(New LiteralControl(CellBreak))
            parser.AddParsedSubObject(BuildPwdLastSet())
            ' The slice after PwdLastSet, 1100 long, is far longer than the row slices of 359 to
            ' 415. It leads up to the Account Locked Status caption.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(6187, 1100, True))
            parser.AddParsedSubObject(BuildLabel6())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(7287, 382, True))
            ' The checkbox's caption comes from the literal after it, not from its Text property,
            ' so no label element ties that caption to the input.
            parser.AddParsedSubObject(BuildUnlockAccountCheckbox())
            parser.AddParsedSubObject(New LiteralControl("Unlock account&nbsp;" & vbCrLf & "                                                                "))
            parser.AddParsedSubObject(BuildAccountLockoutLabel())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(7669, 579, True))
            parser.AddParsedSubObject(BuildPassword())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(8248, 571, True))
            parser.AddParsedSubObject(BuildConfirmPassword())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(8819, 568, True))
            parser.AddParsedSubObject(BuildResetReasons())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(9387, 563, True))
            parser.AddParsedSubObject(BuildOtherReason())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(9950, 555, True))
            parser.AddParsedSubObject(BuildChangePasswordFirstLoginCheckbox())
            ' The tab's last slice ends at 10505+577 = 11082, the offset where Div1's slice
            ' starts.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(10505, 577, True))
            Return view
        End Function

        ''' <summary>
        ''' Masked entry limited to 100 characters. As with Password, its value is not echoed back
        ''' into the page after a postback.
        ''' </summary>
        Private Function BuildPINNumber() As TextBox
            Dim txt As New TextBox()
            PINNumber = txt
            txt.ApplyStyleSheetSkin(Me)
            txt.ID = "PINNumber"
            txt.Visible = True
            txt.Width = Unit.Pixel(200)
            txt.Text = ""
            txt.MaxLength = 100
            txt.TextMode = TextBoxMode.Password
            txt.AutoCompleteType = AutoCompleteType.Disabled
            DirectCast(txt, IAttributeAccessor).SetAttribute("autocomplete", "off")
            Return txt
        End Function

        ''' <summary>
        ''' Panel holding the PIN box. Its inline style is display: block, the same starting style
        ''' as every other verification panel on this tab; 11082+397 = 11479 is where the next
        ''' panel's slice begins.
        ''' </summary>
        Private Function BuildDiv1() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            Div1 = div
            div.ID = "Div1"
            DirectCast(div, IAttributeAccessor).SetAttribute("style", "display: block;")
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(11082, 397, True))
            parser.AddParsedSubObject(BuildPINNumber())
            parser.AddParsedSubObject(New LiteralControl(FieldsetEnd))
            Return div
        End Function

        ''' <summary>
        ''' Combo item helper: the skin first, then text and value.
        ''' </summary>
        Private Function BuildComboItem(text As String, value As String) As Telerik.Web.UI.RadComboBoxItem
            Dim item As New Telerik.Web.UI.RadComboBoxItem()
            item.ApplyStyleSheetSkin(Me)
            item.Text = text
            item.Value = value
            Return item
        End Function

        ''' <summary>
        ''' Picking a type posts back without validation, so the OTPType ajax rule can refresh the
        ''' parameter boxes even while their validators would fail.
        ''' </summary>
        Private Function BuildOTPType() As Telerik.Web.UI.RadComboBox
            Dim combo As New Telerik.Web.UI.RadComboBox()
            OTPType = combo
            combo.ApplyStyleSheetSkin(Me)
            combo.ID = "OTPType"
            combo.Skin = "Metro"
            combo.CausesValidation = False
            combo.AutoPostBack = True
            combo.Width = Unit.Pixel(155)
            combo.DropDownWidth = Unit.Pixel(220)
            ' The values are the strings "0", "1" and "2", not the captions; for example, picking
            ' Counter-Based gives SelectedValue "1".
            combo.Items.Add(BuildComboItem("Time-Based", "0"))
            combo.Items.Add(BuildComboItem("Counter-Based", "1"))
            combo.Items.Add(BuildComboItem("Google Authenticator compatible", "2"))
            Return combo
        End Function

        ''' <summary>
        ''' TOTPTimeStep, TOTPClockDrift, HOTPUserCounter and HOTPOTPDigits all share this shape: a
        ''' 100-character limit, 151px width and empty text. Each is checked by a required-field
        ''' validator and a digits-only pattern validator built in the MainPanel section.
        ''' </summary>
        Private Function BuildTOTPTimeStep() As TextBox
            Dim txt As New TextBox()
            TOTPTimeStep = txt
            txt.ApplyStyleSheetSkin(Me)
            txt.ID = "TOTPTimeStep"
            txt.MaxLength = 100
            txt.Width = Unit.Pixel(151)
            txt.Text = ""
            Return txt
        End Function

        Private Function BuildTOTPClockDrift() As TextBox
            Dim txt As New TextBox()
            TOTPClockDrift = txt
            txt.ApplyStyleSheetSkin(Me)
            txt.ID = "TOTPClockDrift"
            txt.MaxLength = 100
            txt.Width = Unit.Pixel(151)
            txt.Text = ""
            Return txt
        End Function

        Private Function BuildHOTPUserCounter() As TextBox
            Dim txt As New TextBox()
            HOTPUserCounter = txt
            txt.ApplyStyleSheetSkin(Me)
            txt.ID = "HOTPUserCounter"
            txt.MaxLength = 100
            txt.Width = Unit.Pixel(151)
            txt.Text = ""
            Return txt
        End Function

        Private Function BuildHOTPOTPDigits() As TextBox
            Dim txt As New TextBox()
            HOTPOTPDigits = txt
            txt.ApplyStyleSheetSkin(Me)
            txt.ID = "HOTPOTPDigits"
            txt.MaxLength = 100
            txt.Width = Unit.Pixel(151)
            txt.Text = ""
            Return txt
        End Function

        Private Function BuildLabel19() As Label
            Dim lbl As New Label()
            Label19 = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "Label19"
            lbl.Font.Bold = True
            lbl.Text = "Secret Key: "
            Return lbl
        End Function

        ''' <summary>
        ''' The secret is shown as plain text, unlike the masked password and PIN boxes.
        ''' </summary>
        Private Function BuildOTPSecretKey() As TextBox
            Dim txt As New TextBox()
            OTPSecretKey = txt
            txt.ApplyStyleSheetSkin(Me)
            txt.ID = "OTPSecretKey"
            txt.Width = Unit.Pixel(300)
            Return txt
        End Function

        ''' <summary>
        ''' SkinID is set before ApplyStyleSheetSkin so that the named Metro skin is the one
        ''' applied. Setting it afterwards would leave the default skin in place.
        ''' </summary>
        Private Function BuildShowOTPSecretButton() As Telerik.Web.UI.RadButton
            Dim btn As New Telerik.Web.UI.RadButton()
            ShowOTPSecretButton = btn
            btn.SkinID = "Metro"
            btn.ApplyStyleSheetSkin(Me)
            btn.ID = "ShowOTPSecretButton"
            btn.Text = "Show"
            btn.ToolTip = "Click to show your Secret Key"
            DirectCast(btn, IAttributeAccessor).SetAttribute("style", "margin-top: -2px;")
            Return btn
        End Function

        Private Function BuildGenerateOTPSecretButton() As Telerik.Web.UI.RadButton
            Dim btn As New Telerik.Web.UI.RadButton()
            GenerateOTPSecretButton = btn
            btn.SkinID = "Metro"
            btn.ApplyStyleSheetSkin(Me)
            btn.ID = "GenerateOTPSecretButton"
            btn.Text = "Generate"
            btn.ToolTip = "Click to generate a new random Secret Key"
            DirectCast(btn, IAttributeAccessor).SetAttribute("style", "margin-top: -2px;")
            Return btn
        End Function

        Private Function BuildClearOTPSecretButton() As Telerik.Web.UI.RadButton
            Dim btn As New Telerik.Web.UI.RadButton()
            ClearOTPSecretButton = btn
            btn.SkinID = "Metro"
            btn.ApplyStyleSheetSkin(Me)
            btn.ID = "ClearOTPSecretButton"
            btn.Text = "Clear"
            btn.ToolTip = "Click to clear the user's Secret Key"
            DirectCast(btn, IAttributeAccessor).SetAttribute("style", "margin-top: -2px;")
            Return btn
        End Function

        ''' <summary>
        ''' Square QR code, 220 by 220 px. Its encoded text is not set here.
        ''' </summary>
        Private Function BuildOTPBarcode() As Telerik.Web.UI.RadBarcode
            Dim barcode As New Telerik.Web.UI.RadBarcode()
            OTPBarcode = barcode
            barcode.ApplyStyleSheetSkin(Me)
            barcode.ID = "OTPBarcode"
            barcode.Type = Telerik.Web.UI.BarcodeType.QRCode
            barcode.Width = Unit.Pixel(220)
            barcode.Height = Unit.Pixel(220)
            DirectCast(barcode, IAttributeAccessor).SetAttribute("style", "margin-top: -7px;")
            Return barcode
        End Function

        ''' <summary>
        ''' OTP panel: the type combo and four parameter boxes, then the secret key row with its
        ''' three buttons, and the QR code in a second cell. Its slices also tile the resource, from
        ''' 11479+1133 = 12612 through 15609+349 = 15958, where the next panel's first slice starts.
        ''' </summary>
        Private Function BuildOneTimePasswordSettings() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            OneTimePasswordSettings = div
            div.ID = "OneTimePasswordSettings"
            DirectCast(div, IAttributeAccessor).SetAttribute("style", "display: block;")
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(11479, 1133, True))
            parser.AddParsedSubObject(BuildOTPType())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(12612, 579, True))
            parser.AddParsedSubObject(BuildTOTPTimeStep())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(13191, 614, True))
            parser.AddParsedSubObject(BuildTOTPClockDrift())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(13805, 633, True))
            parser.AddParsedSubObject(BuildHOTPUserCounter())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(14438, 630, True))
            parser.AddParsedSubObject(BuildHOTPOTPDigits())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(15068, 541, True))
            parser.AddParsedSubObject(BuildLabel19())
            parser.AddParsedSubObject(BuildOTPSecretKey())
            parser.AddParsedSubObject(New LiteralControl(" &nbsp;" & vbCrLf & "                                                        "))
            parser.AddParsedSubObject(BuildShowOTPSecretButton())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                                        "))
            parser.AddParsedSubObject(BuildGenerateOTPSecretButton())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                                        "))
            parser.AddParsedSubObject(BuildClearOTPSecretButton())
            ' Closes the key cell and opens a top-aligned cell, padded 40px on the left, for the
            ' barcode.
            parser.AddParsedSubObject(New LiteralControl("<br />" & vbCrLf & "                                                    </td>" & vbCrLf & "                                                    <td style=""vertical-align: top; padding-left: 40px;"">" & vbCrLf & "                                                        "))
            parser.AddParsedSubObject(BuildOTPBarcode())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(15609, 349, True))
            Return div
        End Function

        Private Function BuildSecretKeyLabel() As Label
            Dim lbl As New Label()
            SecretKeyLabel = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "SecretKeyLabel"
            lbl.Font.Bold = True
            lbl.Text = "Secret Key: "
            Return lbl
        End Function

        Private Function BuildSecretKey() As TextBox
            Dim txt As New TextBox()
            SecretKey = txt
            txt.ApplyStyleSheetSkin(Me)
            txt.ID = "SecretKey"
            Return txt
        End Function

        ''' <summary>
        ''' Same three-button pattern as the OTP row. Each of the three Google-key ajax rules lists
        ''' all three buttons, SecretKey and RadBarcode1, so pressing any one re-renders the whole
        ''' group.
        ''' </summary>
        Private Function BuildShowGoogleKeyButton() As Telerik.Web.UI.RadButton
            Dim btn As New Telerik.Web.UI.RadButton()
            ShowGoogleKeyButton = btn
            btn.SkinID = "Metro"
            btn.ApplyStyleSheetSkin(Me)
            btn.ID = "ShowGoogleKeyButton"
            btn.Text = "Show"
            btn.ToolTip = "Click to show the Secret Key"
            DirectCast(btn, IAttributeAccessor).SetAttribute("style", "margin-top: -2px;")
            Return btn
        End Function

        Private Function BuildGenerateGoogleKeyButton() As Telerik.Web.UI.RadButton
            Dim btn As New Telerik.Web.UI.RadButton()
            GenerateGoogleKeyButton = btn
            btn.SkinID = "Metro"
            btn.ApplyStyleSheetSkin(Me)
            btn.ID = "GenerateGoogleKeyButton"
            btn.Text = "Generate"
            btn.ToolTip = "Click to generate a new Secret Key"
            DirectCast(btn, IAttributeAccessor).SetAttribute("style", "margin-top: -2px;")
            Return btn
        End Function

        Private Function BuildClearGoogleKeyButton() As Telerik.Web.UI.RadButton
            Dim btn As New Telerik.Web.UI.RadButton()
            ClearGoogleKeyButton = btn
            btn.SkinID = "Metro"
            btn.ApplyStyleSheetSkin(Me)
            btn.ID = "ClearGoogleKeyButton"
            btn.Text = "Clear"
            btn.ToolTip = "Click to clear the Secret Key and Barcode"
            DirectCast(btn, IAttributeAccessor).SetAttribute("style", "margin-top: -2px;")
            Return btn
        End Function

        Private Function BuildRadBarcode1() As Telerik.Web.UI.RadBarcode
            Dim barcode As New Telerik.Web.UI.RadBarcode()
            RadBarcode1 = barcode
            barcode.ApplyStyleSheetSkin(Me)
            barcode.ID = "RadBarcode1"
            barcode.Type = Telerik.Web.UI.BarcodeType.QRCode
            barcode.Width = Unit.Pixel(220)
            barcode.Height = Unit.Pixel(220)
            DirectCast(barcode, IAttributeAccessor).SetAttribute("style", "margin-top: -7px;")
            Return barcode
        End Function

        ''' <summary>
        ''' Laid out like the OTP key row, without the type or parameter settings. Slices run
        ''' 15958+939 = 16897, then 16897+299 = 17196, and end at 17196+299 = 17495.
        ''' </summary>
        Private Function BuildGoogleAuthenticatorSettings() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            GoogleAuthenticatorSettings = div
            div.ID = "GoogleAuthenticatorSettings"
            DirectCast(div, IAttributeAccessor).SetAttribute("style", "display: block;")
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(15958, 939, True))
            parser.AddParsedSubObject(BuildSecretKeyLabel())
            parser.AddParsedSubObject(BuildSecretKey())
            parser.AddParsedSubObject(New LiteralControl(" &nbsp;" & vbCrLf & "                                            "))
            parser.AddParsedSubObject(BuildShowGoogleKeyButton())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
            parser.AddParsedSubObject(BuildGenerateGoogleKeyButton())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
            parser.AddParsedSubObject(BuildClearGoogleKeyButton())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(16897, 299, True))
            parser.AddParsedSubObject(BuildRadBarcode1())
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(17196, 299, True))
            Return div
        End Function

        ''' <summary>
        ''' Username box for the RADIUS panel. The four username panels that follow use the same
        ''' 200px width and 100-character limit; they differ only in IDs, fields and resource
        ''' slices.
        ''' </summary>
        Private Function BuildRADIUSUserName() As TextBox
            Dim txt As New TextBox()
            RADIUSUserName = txt
            txt.ApplyStyleSheetSkin(Me)
            txt.ID = "RADIUSUserName"
            txt.Visible = True
            txt.Width = Unit.Pixel(200)
            txt.Text = ""
            txt.MaxLength = 100
            Return txt
        End Function

        ''' <summary>
        ''' Each single-field panel is a div with an inline display: block style, one resource
        ''' slice, its text box, and FieldsetEnd. Here 17495+412 = 17907 is where the next panel's
        ''' slice starts.
        ''' </summary>
        Private Function BuildRADIUSSettings() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            RADIUSSettings = div
            div.ID = "RADIUSSettings"
            DirectCast(div, IAttributeAccessor).SetAttribute("style", "display: block;")
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(17495, 412, True))
            parser.AddParsedSubObject(BuildRADIUSUserName())
            parser.AddParsedSubObject(New LiteralControl(FieldsetEnd))
            Return div
        End Function

        Private Function BuildSecurIDUserID() As TextBox
            Dim txt As New TextBox()
            SecurIDUserID = txt
            txt.ApplyStyleSheetSkin(Me)
            txt.ID = "SecurIDUserID"
            txt.Visible = True
            txt.Width = Unit.Pixel(200)
            txt.Text = ""
            txt.MaxLength = 100
            Return txt
        End Function

        Private Function BuildSecurIDSettings() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            SecurIDSettings = div
            div.ID = "SecurIDSettings"
            DirectCast(div, IAttributeAccessor).SetAttribute("style", "display: block;")
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(17907, 412, True))
            parser.AddParsedSubObject(BuildSecurIDUserID())
            parser.AddParsedSubObject(New LiteralControl(FieldsetEnd))
            Return div
        End Function

        Private Function BuildAuthAnvilUsername() As TextBox
            Dim txt As New TextBox()
            AuthAnvilUsername = txt
            txt.ApplyStyleSheetSkin(Me)
            txt.ID = "AuthAnvilUsername"
            txt.Visible = True
            txt.Width = Unit.Pixel(200)
            txt.Text = ""
            txt.MaxLength = 100
            Return txt
        End Function

        Private Function BuildAuthAnvilSettings() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            AuthAnvilSettings = div
            div.ID = "AuthAnvilSettings"
            DirectCast(div, IAttributeAccessor).SetAttribute("style", "display: block;")
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(18319, 422, True))
            parser.AddParsedSubObject(BuildAuthAnvilUsername())
            parser.AddParsedSubObject(New LiteralControl(FieldsetEnd))
            Return div
        End Function

        Private Function BuildDuoUsername() As TextBox
            Dim txt As New TextBox()
            DuoUsername = txt
            txt.ApplyStyleSheetSkin(Me)
            txt.ID = "DuoUsername"
            txt.Visible = True
            txt.Width = Unit.Pixel(200)
            txt.MaxLength = 100
            txt.Text = ""
            Return txt
        End Function

        Private Function BuildDuoSecuritySettings() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            DuoSecuritySettings = div
            div.ID = "DuoSecuritySettings"
            DirectCast(div, IAttributeAccessor).SetAttribute("style", "display: block;")
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(18741, 415, True))
            parser.AddParsedSubObject(BuildDuoUsername())
            parser.AddParsedSubObject(New LiteralControl(FieldsetEnd))
            Return div
        End Function

        Private Function BuildSafeNetUserName() As TextBox
            Dim txt As New TextBox()
            SafeNetUserName = txt
            txt.ApplyStyleSheetSkin(Me)
            txt.ID = "SafeNetUserName"
            txt.Visible = True
            txt.Width = Unit.Pixel(200)
            txt.MaxLength = 100
            txt.Text = ""
            Return txt
        End Function

        Private Function BuildSafeNetSettings() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            SafeNetSettings = div
            div.ID = "SafeNetSettings"
            DirectCast(div, IAttributeAccessor).SetAttribute("style", "display: block;")
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(19156, 409, True))
            parser.AddParsedSubObject(BuildSafeNetUserName())
            parser.AddParsedSubObject(New LiteralControl(FieldsetEnd))
            Return div
        End Function

        ''' <summary>
        ''' Email box for temporary PIN codes. It is wider (280px) than the username boxes and has
        ''' no MaxLength, so nothing here limits its length.
        ''' </summary>
        Private Function BuildTempPinCodeEmailAddress() As TextBox
            Dim txt As New TextBox()
            TempPinCodeEmailAddress = txt
            txt.ApplyStyleSheetSkin(Me)
            txt.ID = "TempPinCodeEmailAddress"
            txt.Visible = True
            txt.Width = Unit.Pixel(280)
            txt.Text = ""
            Return txt
        End Function

        Private Function BuildEmailTempPinCodeSettings() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            EmailTempPinCodeSettings = div
            div.ID = "EmailTempPinCodeSettings"
            DirectCast(div, IAttributeAccessor).SetAttribute("style", "display: block;")
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(19565, 478, True))
            parser.AddParsedSubObject(BuildTempPinCodeEmailAddress())
            parser.AddParsedSubObject(New LiteralControl(FieldsetEnd))
            Return div
        End Function

        ''' <summary>
        ''' Second tab: nine panels in fixed order, separated by whitespace literals. Its opening
        ''' slice at 20043 follows straight on from the email panel's slice (19565+478), even though
        ''' it renders before all nine panels.
        ''' </summary>
        Private Function BuildVerificationsPage() As Telerik.Web.UI.RadPageView
            Dim view As New Telerik.Web.UI.RadPageView()
            VerificationsPage = view
            view.ApplyStyleSheetSkin(Me)
            view.ID = "VerificationsPage"
            Dim parser As IParserAccessor = view
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(20043, 371, True))
            parser.AddParsedSubObject(BuildDiv1())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "                    "))
            parser.AddParsedSubObject(BuildOneTimePasswordSettings())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "                     "))
            parser.AddParsedSubObject(BuildGoogleAuthenticatorSettings())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "                     "))
            parser.AddParsedSubObject(BuildRADIUSSettings())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "                     "))
            parser.AddParsedSubObject(BuildSecurIDSettings())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "                    "))
            parser.AddParsedSubObject(BuildAuthAnvilSettings())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "                    "))
            parser.AddParsedSubObject(BuildDuoSecuritySettings())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "                    "))
            parser.AddParsedSubObject(BuildSafeNetSettings())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "                    "))
            parser.AddParsedSubObject(BuildEmailTempPinCodeSettings())
            parser.AddParsedSubObject(New LiteralControl("                   " & vbCrLf & vbCrLf & "                    </div>" & vbCrLf & "                "))
            Return view
        End Function

        ''' <summary>
        ''' Visible query link. OnClientClick runs startQuerying() and then returns false, which
        ''' cancels the link's own postback, so clicking it never reaches a server handler directly.
        ''' </summary>
        Private Function BuildQueryEventLogsButton() As LinkButton
            Dim btn As New LinkButton()
            QueryEventLogsButton = btn
            btn.ApplyStyleSheetSkin(Me)
            btn.ID = "QueryEventLogsButton"
            btn.CssClass = "stLink2"
            btn.OnClientClick = "startQuerying(); return false;"
            Dim parser As IParserAccessor = btn
            parser.AddParsedSubObject(New LiteralControl("Query Event Logs Now"))
            Return btn
        End Function

        ''' <summary>
        ''' Spinner image. The display: none in its inline style keeps it in the page but out of
        ''' view on first render.
        ''' </summary>
        Private Function BuildLoadingImage1() As Image
            Dim img As New Image()
            loadingImage1 = img
            img.ApplyStyleSheetSkin(Me)
            img.ID = "loadingImage1"
            img.ImageUrl = "~/images/loading.gif"
            DirectCast(img, IAttributeAccessor).SetAttribute("style", "display: none; width: 16px; height: 16px; padding-left: 6px; padding-right: 5px; margin-bottom: -15px;")
            Return img
        End Function

        Private Function BuildEventLogLabel() As Label
            Dim lbl As New Label()
            EventLogLabel = lbl
            lbl.ApplyStyleSheetSkin(Me)
            lbl.ID = "EventLogLabel"
            lbl.Text = ""
            Return lbl
        End Function

        ''' <summary>
        ''' Date column bound to AuditDate as a DateTime. It is 150px wide for both the header and
        ''' the cells, and sorts on the same field.
        ''' </summary>
        Private Function BuildAuditDateColumn() As Telerik.Web.UI.GridDateTimeColumn
            Dim column As New Telerik.Web.UI.GridDateTimeColumn()
            column.DataField = "AuditDate"
            column.HeaderText = "Date"
            column.SortExpression = "AuditDate"
            column.UniqueName = "AuditDate"
            column.DataType = GetType(DateTime)
            column.ItemStyle.Width = Unit.Pixel(150)
            column.HeaderStyle.Width = Unit.Pixel(150)
            Return column
        End Function

        ''' <summary>
        ''' One static slot and one data-bound slot. No static string is set, so only the encoded
        ''' Activity value appears.
        ''' </summary>
        Private Function BuildActivityLiteral() As DataBoundLiteralControl
            Dim lit As New DataBoundLiteralControl(1, 1)
            lit.TemplateControl = Me
            AddHandler lit.DataBinding, AddressOf BindActivity
            Return lit
        End Function

        ''' <summary>
        ''' Runs while each grid row is data-bound. Eval reads Activity from the current data item,
        ''' ToString turns it into text, and HtmlEncode escapes markup so the value shows as plain
        ''' text.
        ''' </summary>
        Public Sub BindActivity(sender As Object, e As EventArgs)
            Dim lit As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            lit.SetDataBoundString(0, HttpUtility.HtmlEncode(Me.Eval("Activity").ToString()))
        End Sub

        Private Sub BuildActivityTemplate(container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(BuildActivityLiteral())
        End Sub

        ''' <summary>
        ''' Template column whose cells come from BuildActivityTemplate. The extract method is
        ''' Nothing, so cell values are not read back through the template. The filter posts back
        ''' when it changes and uses a Contains match; for example, a filter of "lock" keeps rows
        ''' whose Activity includes "lock".
        ''' </summary>
        Private Function BuildActivityColumn() As Telerik.Web.UI.GridTemplateColumn
            Dim column As New Telerik.Web.UI.GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildActivityTemplate), Nothing)
            column.DataField = "Activity"
            column.UniqueName = "Activity"
            column.SortExpression = "Activity"
            column.HeaderText = "Activity"
            column.DataType = GetType(String)
            column.AutoPostBackOnFilter = True
            column.CurrentFilterFunction = Telerik.Web.UI.GridKnownFunction.Contains
            Return column
        End Function

        ''' <summary>
        ''' Two static slots around one bound slot: a newline and indentation, then the Description
        ''' value, then a newline with shorter indentation.
        ''' </summary>
        Private Function BuildDescriptionLiteral() As DataBoundLiteralControl
            Dim lit As New DataBoundLiteralControl(2, 1)
            lit.TemplateControl = Me
            lit.SetStaticString(0, vbCrLf & "                                        ")
            lit.SetStaticString(1, vbCrLf & "                                    ")
            AddHandler lit.DataBinding, AddressOf BindDescription
            Return lit
        End Function

        ''' <summary>
        ''' Works like BindActivity, but hands the Description value to HtmlEncode directly, without
        ''' calling ToString first.
        ''' </summary>
        Public Sub BindDescription(sender As Object, e As EventArgs)
            Dim lit As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            lit.SetDataBoundString(0, HttpUtility.HtmlEncode(Me.Eval("Description")))
        End Sub

        Private Sub BuildDescriptionTemplate(container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(BuildDescriptionLiteral())
        End Sub

        ''' <summary>
        ''' Unlike the Activity column, this column sets no filter options of its own.
        ''' </summary>
        Private Function BuildDescriptionColumn() As Telerik.Web.UI.GridTemplateColumn
            Dim column As New Telerik.Web.UI.GridTemplateColumn()
            column.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildDescriptionTemplate), Nothing)
            column.DataField = "Description"
            column.UniqueName = "Description"
            column.SortExpression = "Description"
            column.HeaderText = "Description"
            column.DataType = GetType(String)
            Return column
        End Function

        ''' <summary>
        ''' AuditDate is the only data key, on both the server and the client, so rows are told
        ''' apart by their date alone.
        ''' </summary>
        Private Sub BuildMasterTableView(tableView As Telerik.Web.UI.GridTableView)
            tableView.DataKeyNames = New String() {"AuditDate"}
            tableView.ClientDataKeyNames = New String() {"AuditDate"}
            tableView.AllowFilteringByColumn = True
            ' The pager shows only next and previous links. With PageSize 10, set in
            ' BuildRadGrid2, 25 rows give three pages of 10, 10 and 5.
            tableView.PagerStyle.Mode = Telerik.Web.UI.GridPagerMode.NextPrev
            tableView.Columns.Add(BuildAuditDateColumn())
            tableView.Columns.Add(BuildActivityColumn())
            tableView.Columns.Add(BuildDescriptionColumn())
        End Sub

        ''' <summary>
        ''' Users can reorder and resize columns, but cannot select or resize rows. With
        ''' ReorderColumnsOnClient False, a column reorder is applied through a postback rather than
        ''' only in the browser.
        ''' </summary>
        Private Sub BuildClientSettings(settings As Telerik.Web.UI.GridClientSettings)
            settings.AllowColumnsReorder = True
            settings.ReorderColumnsOnClient = False
            settings.ColumnsReorderMethod = Telerik.Web.UI.GridClientSettings.GridColumnsReorderMethod.Reorder
            settings.EnableRowHoverStyle = True
            settings.Selecting.AllowRowSelect = False
            settings.Resizing.AllowResizeToFit = True
            settings.Resizing.AllowColumnResize = True
            settings.Resizing.AllowRowResize = False
            settings.Resizing.ResizeGridOnColumnResize = False
            settings.Resizing.ClipCellContentOnResize = False
            settings.Resizing.EnableRealTimeResize = False
        End Sub

        ''' <summary>
        ''' Event grid with paging and sorting on. Its columns come only from the master table view,
        ''' since AutoGenerateColumns is False. With EnableLinqExpressions False, filter and sort
        ''' expressions are built as strings rather than as LINQ expressions.
        ''' </summary>
        Private Function BuildRadGrid2() As Telerik.Web.UI.RadGrid
            Dim grid As New Telerik.Web.UI.RadGrid()
            RadGrid2 = grid
            grid.ApplyStyleSheetSkin(Me)
            grid.ID = "RadGrid2"
            grid.AllowPaging = True
            grid.AllowSorting = True
            grid.Skin = "Metro"
            grid.AutoGenerateColumns = False
            grid.PageSize = 10
            grid.EnableLinqExpressions = False
            grid.ShowStatusBar = True
            BuildMasterTableView(grid.MasterTableView)
            ' Filtering ignores case; for example, an Activity filter of "Lock" also matches
            ' "account lockout".
            grid.GroupingSettings.CaseSensitive = False
            BuildClientSettings(grid.ClientSettings)
            Return grid
        End Function

        ''' <summary>
        ''' Third tab: the query link, spinner and status label sit in one table row, with the grid
        ''' below them. Its slice, 20414+367, ends at 20781, the offset of MainPanel's title slice.
        ''' </summary>
        Private Function BuildRadPageView1() As Telerik.Web.UI.RadPageView
            Dim view As New Telerik.Web.UI.RadPageView()
            RadPageView1 = view
            view.ApplyStyleSheetSkin(Me)
            view.ID = "RadPageView1"
            Dim parser As IParserAccessor = view
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(20414, 367, True))
            parser.AddParsedSubObject(BuildQueryEventLogsButton())
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                                <td style=""width: 22px;"">"))
            parser.AddParsedSubObject(BuildLoadingImage1())
            parser.AddParsedSubObject(New LiteralControl("&nbsp;</td>" & vbCrLf & "                                <td>"))
            parser.AddParsedSubObject(BuildEventLogLabel())
            parser.AddParsedSubObject(New LiteralControl("</td>" & vbCrLf & "                            </tr>" & vbCrLf & "                        </table>" & vbCrLf & "                        " & vbCrLf & "                        <br /><br />" & vbCrLf & "                        "))
            parser.AddParsedSubObject(BuildRadGrid2())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    </div>" & vbCrLf & "                "))
            Return view
        End Function

        ''' <summary>
        ''' The three page views are added in the same order as the tabs in BuildRadTabStrip1. The
        ''' strip finds this control through the ID string set here.
        ''' </summary>
        Private Function BuildRadMultiPage1() As Telerik.Web.UI.RadMultiPage
            Dim multiPage As New Telerik.Web.UI.RadMultiPage()
            RadMultiPage1 = multiPage
            multiPage.ApplyStyleSheetSkin(Me)
            multiPage.ID = "RadMultiPage1"
            multiPage.SelectedIndex = 0
            multiPage.Width = Unit.Pixel(1045)
            multiPage.CssClass = "multiPage"
            Dim parser As IParserAccessor = multiPage
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "                <!-- Beginning of Account Details Tab -->" & vbCrLf & "                    "))
            parser.AddParsedSubObject(BuildAccountDetailsPage())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                <!-- End of Account Details Tab -->" & vbCrLf & "                                               " & vbCrLf & "                <!-- Beginning of Verifcation Methods Tab -->" & vbCrLf & "                "))
            parser.AddParsedSubObject(BuildVerificationsPage())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                <!-- End of Verification Methods Tab -->" & vbCrLf & "                              " & vbCrLf & "                  <!-- Beginning of Account Lockout Monitoring Tab -->" & vbCrLf & "                "))
            parser.AddParsedSubObject(BuildRadPageView1())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                <!-- End of Account Account Lockout Monitoring Tab -->" & vbCrLf & "                         " & vbCrLf & "                "))
            Return multiPage
        End Function

        ''' <summary>
        ''' Save keeps the default CausesValidation True, so a Save postback runs all eight
        ''' validators. None of them sets a validation group.
        ''' </summary>
        Private Function BuildSaveButton() As LinkButton
            Dim btn As New LinkButton()
            SaveButton = btn
            btn.ApplyStyleSheetSkin(Me)
            btn.ID = "SaveButton"
            btn.CssClass = "stLink2"
            Dim parser As IParserAccessor = btn
            parser.AddParsedSubObject(New LiteralControl("Save"))
            Return btn
        End Function

        Private Function BuildCancelButton() As LinkButton
            Dim btn As New LinkButton()
            CancelButton = btn
            btn.ApplyStyleSheetSkin(Me)
            btn.ID = "CancelButton"
            btn.CssClass = "stLink2"
            ' Cancel skips validation, so it still works while TOTP or HOTP values are invalid.
            btn.CausesValidation = False
            Dim parser As IParserAccessor = btn
            parser.AddParsedSubObject(New LiteralControl("Cancel"))
            Return btn
        End Function

        ''' <summary>
        ''' Display None shows nothing next to the field; the message reaches the user only through
        ''' the ValidationSummary. The pattern must match the whole value, so "30" passes while
        ''' "30s" or "-5" fails. A pattern validator does not check an empty box at all, which is
        ''' why each of the four fields also has a required-field validator.
        ''' </summary>
        Private Function BuildRegularExpressionValidator3() As RegularExpressionValidator
            Dim validator As New RegularExpressionValidator()
            RegularExpressionValidator3 = validator
            validator.ApplyStyleSheetSkin(Me)
            validator.ID = "RegularExpressionValidator3"
            validator.ControlToValidate = "TOTPClockDrift"
            validator.Display = ValidatorDisplay.None
            validator.ValidationExpression = "\b\d+\b"
            validator.ErrorMessage = "Please enter a positive integer value for the TOTP Clock Drift setting"
            Return validator
        End Function

        Private Function BuildRegularExpressionValidator4() As RegularExpressionValidator
            Dim validator As New RegularExpressionValidator()
            RegularExpressionValidator4 = validator
            validator.ApplyStyleSheetSkin(Me)
            validator.ID = "RegularExpressionValidator4"
            validator.ControlToValidate = "TOTPTimeStep"
            validator.Display = ValidatorDisplay.None
            validator.ValidationExpression = "\b\d+\b"
            validator.ErrorMessage = "Please enter a positive integer value for the TOTP Time Step setting"
            Return validator
        End Function

        Private Function BuildRegularExpressionValidator5() As RegularExpressionValidator
            Dim validator As New RegularExpressionValidator()
            RegularExpressionValidator5 = validator
            validator.ApplyStyleSheetSkin(Me)
            validator.ID = "RegularExpressionValidator5"
            validator.ControlToValidate = "HOTPUserCounter"
            validator.Display = ValidatorDisplay.None
            validator.ValidationExpression = "\b\d+\b"
            validator.ErrorMessage = "Please enter a positive integer value for the HOTP Counter field"
            Return validator
        End Function

        Private Function BuildRegularExpressionValidator6() As RegularExpressionValidator
            Dim validator As New RegularExpressionValidator()
            RegularExpressionValidator6 = validator
            validator.ApplyStyleSheetSkin(Me)
            validator.ID = "RegularExpressionValidator6"
            validator.ControlToValidate = "HOTPOTPDigits"
            validator.Display = ValidatorDisplay.None
            validator.ValidationExpression = "\b\d+\b"
            validator.ErrorMessage = "Please enter a positive integer value for the HOTP Number of Digits setting"
            Return validator
        End Function

        ''' <summary>
        ''' Catches the empty value that the same field's pattern validator lets through.
        ''' ErrorMessage is what the summary's message box shows.
        ''' </summary>
        Private Function BuildRequiredFieldValidator3() As RequiredFieldValidator
            Dim validator As New RequiredFieldValidator()
            RequiredFieldValidator3 = validator
            validator.ApplyStyleSheetSkin(Me)
            validator.ID = "RequiredFieldValidator3"
            validator.ControlToValidate = "TOTPClockDrift"
            validator.Display = ValidatorDisplay.None
            validator.ErrorMessage = "TOTP Clock Drift is a required field"
            Return validator
        End Function

        Private Function BuildRequiredFieldValidator4() As RequiredFieldValidator
            Dim validator As New RequiredFieldValidator()
            RequiredFieldValidator4 = validator
            validator.ApplyStyleSheetSkin(Me)
            validator.ID = "RequiredFieldValidator4"
            validator.ControlToValidate = "TOTPTimeStep"
            validator.Display = ValidatorDisplay.None
            validator.ErrorMessage = "TOTP Time Step is a required field"
            Return validator
        End Function

        Private Function BuildRequiredFieldValidator5() As RequiredFieldValidator
            Dim validator As New RequiredFieldValidator()
            RequiredFieldValidator5 = validator
            validator.ApplyStyleSheetSkin(Me)
            validator.ID = "RequiredFieldValidator5"
            validator.ControlToValidate = "HOTPUserCounter"
            validator.Display = ValidatorDisplay.None
            validator.ErrorMessage = "HOTP Counter is a required field"
            Return validator
        End Function

        Private Function BuildRequiredFieldValidator6() As RequiredFieldValidator
            Dim validator As New RequiredFieldValidator()
            RequiredFieldValidator6 = validator
            validator.ApplyStyleSheetSkin(Me)
            validator.ID = "RequiredFieldValidator6"
            validator.ControlToValidate = "HOTPOTPDigits"
            validator.Display = ValidatorDisplay.None
            validator.ErrorMessage = "HOTP Number of Digits is a required field"
            Return validator
        End Function

        ''' <summary>
        ''' With ShowMessageBox True and ShowSummary False, errors appear only in a browser alert
        ''' and never as text on the page.
        ''' </summary>
        Private Function BuildValidationSummary1() As ValidationSummary
            Dim summary As New ValidationSummary()
            ValidationSummary1 = summary
            summary.ApplyStyleSheetSkin(Me)
            summary.ID = "ValidationSummary1"
            summary.Height = Unit.Pixel(67)
            summary.ShowMessageBox = True
            summary.ShowSummary = False
            Return summary
        End Function

        ''' <summary>
        ''' Ajax panel holding the whole visible page: the title, the tabs and page views, Save and
        ''' Cancel, the validators and the summary. Postbacks from controls inside it go through the
        ''' panel, and the RadAjaxManager1 rule re-renders it as a whole.
        ''' </summary>
        Private Function BuildMainPanel() As Telerik.Web.UI.RadAjaxPanel
            Dim panel As New Telerik.Web.UI.RadAjaxPanel()
            MainPanel = panel
            panel.ApplyStyleSheetSkin(Me)
            panel.ID = "MainPanel"
            panel.Width = Unit.Percentage(100)
            panel.Height = Unit.Percentage(100)
            panel.CssClass = "mainPanel"
            ' The !important flag keeps overflow auto even if a stylesheet rule sets a different
            ' overflow.
            DirectCast(panel, IAttributeAccessor).SetAttribute("style", "overflow: auto !important;")
            Dim parser As IParserAccessor = panel
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        <div id=""innerPageContainer"" class=""innerPageContainer"" style=""overflow: visible;"">" & vbCrLf & "            <div id=""paddingContainer"" class=""paddingContainer"">" & vbCrLf & "         <div class=""title"">"))
            parser.AddParsedSubObject(BuildImage2())
            ' This title slice, 20781+391, ends at 21172, the highest offset used anywhere, so the
            ' resource is used from 0 to 21172.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(20781, 391, True))
            parser.AddParsedSubObject(BuildRadCodeBlock2())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "                "))
            parser.AddParsedSubObject(BuildRadTabStrip1())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                <!-- no spaces between the tabstrip and multipage, in order to remove unnecessary whitespace -->" & vbCrLf & "                "))
            parser.AddParsedSubObject(BuildRadMultiPage1())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                </td>" & vbCrLf & "            </tr>" & vbCrLf & "        </table>" & vbCrLf & vbCrLf & "        <div style=""width: 1050px; text-align: right; padding-top: 8px;"">" & vbCrLf & "            "))
            parser.AddParsedSubObject(BuildSaveButton())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            parser.AddParsedSubObject(BuildCancelButton())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        </div>" & vbCrLf & "        " & vbCrLf & "        "))
            parser.AddParsedSubObject(BuildRegularExpressionValidator3())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            parser.AddParsedSubObject(BuildRegularExpressionValidator4())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            parser.AddParsedSubObject(BuildRegularExpressionValidator5())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            parser.AddParsedSubObject(BuildRegularExpressionValidator6())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            parser.AddParsedSubObject(BuildRequiredFieldValidator3())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            parser.AddParsedSubObject(BuildRequiredFieldValidator4())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            parser.AddParsedSubObject(BuildRequiredFieldValidator5())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            parser.AddParsedSubObject(BuildRequiredFieldValidator6())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "        "))
            parser.AddParsedSubObject(BuildValidationSummary1())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        </div>" & vbCrLf & "        </div>" & vbCrLf & "        "))
            Return panel
        End Function

        ''' <summary>
        ''' Link with no text, hidden by display: none. It is still in the page as a postback
        ''' source, and the two event-log ajax rules both list it among their updated controls.
        ''' </summary>
        Private Function BuildQueryEventLogsButton2() As LinkButton
            Dim btn As New LinkButton()
            QueryEventLogsButton2 = btn
            btn.ApplyStyleSheetSkin(Me)
            btn.ID = "QueryEventLogsButton2"
            DirectCast(btn, IAttributeAccessor).SetAttribute("style", "display: none;")
            Return btn
        End Function

        ''' <summary>
        ''' Text box hidden by display: none. An input hidden by style is still part of the form, so
        ''' its value is posted back like any visible field.
        ''' </summary>
        Private Function BuildHiddenGoogleSecretKey() As TextBox
            Dim txt As New TextBox()
            HiddenGoogleSecretKey = txt
            txt.ApplyStyleSheetSkin(Me)
            txt.ID = "HiddenGoogleSecretKey"
            DirectCast(txt, IAttributeAccessor).SetAttribute("style", "display: none;")
            Return txt
        End Function

        ''' <summary>
        ''' The order inside the form matters: the script manager, then the ajax manager, then the
        ''' panel that relies on both, and last the two hidden controls outside the main panel.
        ''' </summary>
        Private Function BuildForm1() As HtmlForm
            Dim form As New HtmlForm()
            form1 = form
            form.ID = "form1"
            Dim parser As IParserAccessor = form
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            parser.AddParsedSubObject(BuildRadScriptManager1())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            parser.AddParsedSubObject(BuildRadAjaxManager1())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "    <div id=""outerPageContainer"" class=""outerPageContainer"">" & vbCrLf & "        "))
            parser.AddParsedSubObject(BuildMainPanel())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        </div>" & vbCrLf & "        "))
            parser.AddParsedSubObject(BuildQueryEventLogsButton2())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            parser.AddParsedSubObject(BuildHiddenGoogleSecretKey())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "         " & vbCrLf & vbCrLf & "    "))
            Return form
        End Function

        ''' <summary>
        ''' Sets view state encryption and the culture before adding any control. It then writes the
        ''' doctype and the opening html tag, the head, the body with the form, and the closing
        ''' tags, as alternating literals and controls.
        ''' </summary>
        Private Sub BuildControlTree(pageControl As admin_passwordresetportal_users_edit_aspx)
            ' View state is encrypted on every response, whether or not any control asks for
            ' encryption.
            pageControl.ViewStateEncryptionMode = System.Web.UI.ViewStateEncryptionMode.Always
            ' Runs inside FrameworkInitialize, so the request's culture is set before the page
            ' lifecycle events begin.
            InitializeCulture()
            Dim parser As IParserAccessor = pageControl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html>" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
            parser.AddParsedSubObject(BuildHead1())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
            parser.AddParsedSubObject(BuildForm1())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
        End Sub

        ''' <summary>
        ''' Runs once per request, before the page lifecycle events. The order is fixed: base setup,
        ''' then the resource pointer (the literals built by BuildControlTree read offsets from it),
        ''' then the tree, then the file dependencies and the request validation mode.
        ''' </summary>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' If this call did not come first, the resource literals and RadCodeBlock1's rendering
            ' would have no resource to read from.
            Me.SetStringResourcePointer(stringResource, 0)
            BuildControlTree(Me)
            ' Registers again the two files the constructor collected, so that changes to either
            ' file are tracked.
            AddWrappedFileDependencies(fileDependencies)
            ' Posted values for this page are not checked by ASP.NET request validation, so input
            ' containing markup characters such as < is not rejected by the framework before the
            ' page's code sees it.
            Me.ValidateRequestMode = System.Web.UI.ValidateRequestMode.Disabled
        End Sub

        ''' <summary>
        ''' Returns the same fixed value for every instance of this page type.
        ''' </summary>
        Public Overrides Function GetTypeHashCode() As Integer
            Return 654194554
        End Function

        ''' <summary>
        ''' Only forwards to the base page, which runs the full request lifecycle.
        ''' </summary>
        Public Overrides Sub ProcessRequest(context As HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
