' Builds, in code, the full control tree of a login dialog where a user sets up a one-time
' password: token type, time step, counter, digit count, secret key with a Generate link, a hidden
' QR code panel, the password box and a Login link. FrameworkInitialize runs __BuildControlTree,
' which appends the html start, head, body start, form and html end in that order. Each builder
' creates one control, stores it in the page field of the same name so page code can reach it, and
' returns it to its parent. Literal fragments open and close HTML tags across neighbouring
' builders, so the order of the AddParsedSubObject calls is the order of the markup. Ajax settings
' on RadAjaxManager1 name, by ID, the controls that LoginButton, GenerateOTPSecretButton, OTPType
' and Timer1 refresh on partial postback.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
''' <summary>
''' Page class that runs the request. IRequiresSessionState gives its code read and write access to
''' session state, and the base type supplies the control fields that the builders fill in.
''' </summary>
Public Class logins_createtopsecretkey_aspx
    Inherits Global.logins_createtopsecretkey
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Shared by every instance of the page, so the dependency list is built only by a constructor
    ''' that finds this flag still False. After that, each later instance reuses the list.
    ''' </summary>
    Private Shared __initialized As Boolean
    ''' <summary>
    ''' Holds the wrapped dependency list returned by GetWrappedFileDependencies.
    ''' FrameworkInitialize passes it to AddWrappedFileDependencies, so every instance reports the
    ''' same two files.
    ''' </summary>
    Private Shared __fileDependencies As Object

    ''' <summary>
    ''' Sets the page's virtual path first, because GetWrappedFileDependencies and later URL
    ''' resolution work from it. It then fills the shared dependency list once and sets the script
    ''' timeout on every construction.
    ''' </summary>
    Public Sub New()
        Me.AppRelativeVirtualPath = "~/logins/createtopsecretkey.aspx"
        If Not __initialized Then
            ' In VB, (1) is the upper bound, so this array has two slots, 0 and 1, one for the
            ' markup file and one for the code file.
            Dim dependencies(1) As String
            dependencies(0) = "~/logins/createtopsecretkey.aspx"
            dependencies(1) = "~/logins/createtopsecretkey.aspx.vb"
            __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
            __initialized = True
        End If
        ' ScriptTimeout is in seconds. 30000000 s divided by 86400 s per day is about 347 days, so
        ' the page is in effect never cut off by the request timeout. Unlike the dependency list,
        ' this is set again for each instance.
        Me.Server.ScriptTimeout = 30000000
    End Sub

    ''' <summary>
    ''' Returning False stops the page from wiring handlers such as Page_Load to events by their
    ''' names. The page code must attach its handlers with Handles or AddHandler.
    ''' </summary>
    Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Opens the html element. Nothing here closes it; __BuildControlHtmlEnd emits the matching
    ''' closing tags at the end of the page.
    ''' </summary>
    Private Function __BuildControlHtmlStart() As LiteralControl
        Dim literal As New LiteralControl(vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf)
        Return literal
    End Function

    ''' <summary>
    ''' Attributes set through IAttributeAccessor go into the Attributes collection and render as
    ''' written. Href starts with "~", which HtmlLink resolves against the application root when it
    ''' renders.
    ''' </summary>
    Private Function __BuildControlFavicon() As HtmlLink
        Dim link As New HtmlLink()
        CType(link, IAttributeAccessor).SetAttribute("rel", "shortcut icon")
        CType(link, IAttributeAccessor).SetAttribute("type", "image/x-icon")
        link.Href = "~/images/favicon.ico"
        Return link
    End Function

    ''' <summary>
    ''' The stylesheet link is placed before the inline style block in the head. Rules in that later
    ''' block win over this sheet when both have the same specificity.
    ''' </summary>
    Private Function __BuildControlStyleSheet() As HtmlLink
        Dim link As New HtmlLink()
        link.Href = "~/App_Themes/stylesheet-8000.css"
        CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
        CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
        Return link
    End Function

    ''' <summary>
    ''' The script paths are root-absolute, not "~", so they are not rewritten when the application
    ''' runs under a virtual directory. jQuery must load before the inline script block, because
    ''' RepositionDiv calls $.
    ''' </summary>
    Private Function __BuildControlScripts() As LiteralControl
        Dim literal As New LiteralControl(vbCrLf &
            "<script type=""text/javascript"" src=""/App_JScript/jquery-1.12.4.min.js""></script>" & vbCrLf &
            "<script type=""text/javascript"" src=""/App_JScript/cs_library-8397.min.js""></script>" & vbCrLf &
            "    ")
        Return literal
    End Function

    ''' <summary>
    ''' Starts empty. Page.Title, if page code sets it, writes into this control.
    ''' </summary>
    Private Function __BuildControlTitle() As HtmlTitle
        Dim title As New HtmlTitle()
        Return title
    End Function

    ''' <summary>
    ''' An empty server Literal in the head, after the title and before the inline styles. Text that
    ''' page code puts into litHead is therefore emitted at that spot in the head.
    ''' </summary>
    Private Function __BuildControllitHead() As Literal
        Dim literal As New Literal()
        litHead = literal
        literal.ID = "litHead"
        Return literal
    End Function

    ''' <summary>
    ''' The body and form fill the viewport with scrolling hidden. #centered is anchored at 50%/50%
    ''' with fixed negative margins. RepositionDiv recalculates the top margin as minus half the
    ''' dialog's current height, for example 400px tall gives margin-top -200px, and keeps the
    ''' -250px left margin. clickLogonButton shows a status and then follows the LoginButton link's
    ''' href, which for a LinkButton is its postback script. updateStatus and clickLogonButton look
    ''' up elements by the ids "StatusLabel" and "LoginButton", so these must match the client ids
    ''' those controls render.
    ''' </summary>
    Private Function __BuildControlHeadStyleAndScript() As LiteralControl
        Dim literal As New LiteralControl(vbCrLf &
            "<style type=""text/css"">" & vbCrLf &
            "    html, body, form" & vbCrLf &
            "    {" & vbCrLf &
            "        height: 100%;" & vbCrLf &
            "        margin: 0;" & vbCrLf &
            "        padding: 0;" & vbCrLf &
            "        overflow: hidden;" & vbCrLf &
            "    }" & vbCrLf &
            "    " & vbCrLf &
            "    #centered" & vbCrLf &
            "    {" & vbCrLf &
            "        width: 620px;" & vbCrLf &
            "        position: absolute;" & vbCrLf &
            "        top: 50%;" & vbCrLf &
            "        left: 50%;" & vbCrLf &
            "        background-color: #cdcdcd;" & vbCrLf &
            "        padding: 1px;" & vbCrLf &
            "        margin: -200px auto auto -250px; /* text-align: center; */" & vbCrLf &
            "    }" & vbCrLf &
            vbCrLf &
            "    .titleHeader {" & vbCrLf &
            "        text-align: right; " & vbCrLf &
            "        vertical-align: top; " & vbCrLf &
            "        width: 590px; /* needs to be 30px less than the #centered width above so it displays right aligned, cross browser*/" & vbCrLf &
            "    }" & vbCrLf &
            "</style>" & vbCrLf &
            vbCrLf &
            "<script type=""text/javascript"">" & vbCrLf &
            "    function clickLogonButton() {" & vbCrLf &
            "        updateStatus('Status: Checking credentials.....');" & vbCrLf &
            "        window.location.href = document.getElementById('LoginButton').href;" & vbCrLf &
            "    }" & vbCrLf &
            vbCrLf &
            "    function updateStatus(strStatus) {" & vbCrLf &
            "        document.getElementById(""StatusLabel"").innerHTML = strStatus;" & vbCrLf &
            "        return true;" & vbCrLf &
            "    }" & vbCrLf &
            vbCrLf &
            "    function RepositionDiv() {" & vbCrLf &
            "        $('#centered').css({ top: '50%', left: '50%', margin: '-' + ($('#centered').height() / 2) + 'px auto auto -250px' });    }" & vbCrLf &
            vbCrLf &
            "</script>" & vbCrLf)
        Return literal
    End Function

    ''' <summary>
    ''' Adds the head children in render order: favicon, stylesheet, scripts, title, litHead, then
    ''' the inline style and script. Head1 is kept so page code can add to the head.
    ''' </summary>
    Private Function __BuildControlHead1() As HtmlHead
        Dim head As New HtmlHead("head")
        Head1 = head
        head.ID = "Head1"
        Dim parser As IParserAccessor = head
        parser.AddParsedSubObject(Me.__BuildControlFavicon())
        parser.AddParsedSubObject(Me.__BuildControlStyleSheet())
        parser.AddParsedSubObject(Me.__BuildControlScripts())
        parser.AddParsedSubObject(Me.__BuildControlTitle())
        parser.AddParsedSubObject(Me.__BuildControllitHead())
        parser.AddParsedSubObject(Me.__BuildControlHeadStyleAndScript())
        Return head
    End Function

    Private Function __BuildControlBodyStart() As LiteralControl
        ' Opens the body element. The LoginBaseColor class is expected to come from the linked
        ' stylesheet.
        Dim literal As New LiteralControl(vbCrLf & "<body class=""LoginBaseColor"">" & vbCrLf)
        Return literal
    End Function

    Private Function __BuildControlFormStart() As LiteralControl
        Dim literal As New LiteralControl(vbCrLf)
        Return literal
    End Function

    ''' <summary>
    ''' Must be the first server control in the form, because Timer1 and the ajax manager added
    ''' after it need a script manager already on the page. AsyncPostBackTimeout is in seconds, so
    ''' 3600 allows partial postbacks to run for up to an hour.
    ''' </summary>
    Private Function __BuildControlRadScriptManager1() As Telerik.Web.UI.RadScriptManager
        Dim scriptManager As New Telerik.Web.UI.RadScriptManager()
        RadScriptManager1 = scriptManager
        scriptManager.ID = "RadScriptManager1"
        scriptManager.AsyncPostBackTimeout = 3600
        Return scriptManager
    End Function

    Private Function __BuildControlAfterScriptManager() As LiteralControl
        Dim literal As New LiteralControl(vbCrLf & "    ")
        Return literal
    End Function

    ''' <summary>
    ''' Interval is in milliseconds, so 1000 means one tick per second. The timer starts disabled
    ''' and posts nothing until page code sets Enabled to True; each tick then refreshes StatusLabel
    ''' through the Timer1 ajax setting.
    ''' </summary>
    Private Function __BuildControlTimer1() As System.Web.UI.Timer
        Dim timer As New System.Web.UI.Timer()
        Timer1 = timer
        timer.ID = "Timer1"
        timer.Interval = 1000
        timer.Enabled = False
        Return timer
    End Function

    Private Function __BuildControlAfterTimer() As LiteralControl
        Dim literal As New LiteralControl(vbCrLf & "    ")
        Return literal
    End Function

    ''' <summary>
    ''' StatusLabel appears twice, once here for LoginButton and once for Timer1. Each AjaxSetting
    ''' holds its own AjaxUpdatedControl instance, so the two are built separately.
    ''' </summary>
    Private Function __BuildControlLoginButtonStatusLabel() As Telerik.Web.UI.AjaxUpdatedControl
        Dim updated As New Telerik.Web.UI.AjaxUpdatedControl()
        updated.ControlID = "StatusLabel"
        Return updated
    End Function

    Private Sub __BuildControlLoginButtonUpdatedControls(ByVal controls As Telerik.Web.UI.AjaxUpdatedControlsCollection)
        controls.Add(Me.__BuildControlLoginButtonStatusLabel())
    End Sub

    ''' <summary>
    ''' A LoginButton partial postback re-renders only StatusLabel. The rest of the dialog keeps its
    ''' current client-side state.
    ''' </summary>
    Private Function __BuildControlLoginButtonAjaxSetting() As Telerik.Web.UI.AjaxSetting
        Dim setting As New Telerik.Web.UI.AjaxSetting()
        setting.AjaxControlID = "LoginButton"
        Me.__BuildControlLoginButtonUpdatedControls(setting.UpdatedControls)
        Return setting
    End Function

    ''' <summary>
    ''' Inline render mode wraps the updated control in a span instead of a div. This keeps the
    ''' table cell layout around the secret key row from breaking when the control is refreshed.
    ''' </summary>
    Private Function __BuildControlGenerateShowOTPSecretButton() As Telerik.Web.UI.AjaxUpdatedControl
        Dim updated As New Telerik.Web.UI.AjaxUpdatedControl()
        updated.ControlID = "ShowOTPSecretButton"
        updated.UpdatePanelRenderMode = System.Web.UI.UpdatePanelRenderMode.Inline
        Return updated
    End Function

    Private Function __BuildControlGenerateClearOTPSecretButton() As Telerik.Web.UI.AjaxUpdatedControl
        Dim updated As New Telerik.Web.UI.AjaxUpdatedControl()
        updated.ControlID = "ClearOTPSecretButton"
        updated.UpdatePanelRenderMode = System.Web.UI.UpdatePanelRenderMode.Inline
        Return updated
    End Function

    Private Function __BuildControlGenerateGenerateOTPSecretButton() As Telerik.Web.UI.AjaxUpdatedControl
        Dim updated As New Telerik.Web.UI.AjaxUpdatedControl()
        updated.ControlID = "GenerateOTPSecretButton"
        updated.UpdatePanelRenderMode = System.Web.UI.UpdatePanelRenderMode.Inline
        Return updated
    End Function

    Private Function __BuildControlGenerateOTPSecretKey() As Telerik.Web.UI.AjaxUpdatedControl
        Dim updated As New Telerik.Web.UI.AjaxUpdatedControl()
        updated.ControlID = "OTPSecretKey"
        updated.UpdatePanelRenderMode = System.Web.UI.UpdatePanelRenderMode.Inline
        Return updated
    End Function

    Private Function __BuildControlGenerateQRCodeDiv() As Telerik.Web.UI.AjaxUpdatedControl
        Dim updated As New Telerik.Web.UI.AjaxUpdatedControl()
        updated.ControlID = "QRCodeDiv"
        updated.UpdatePanelRenderMode = System.Web.UI.UpdatePanelRenderMode.Inline
        Return updated
    End Function

    ''' <summary>
    ''' The controls re-rendered after Generate are added in this order: the show, clear and
    ''' generate links, the key text box, and the QR panel. The QR panel is here so that its Visible
    ''' state and barcode can change in the same partial postback.
    ''' </summary>
    Private Sub __BuildControlGenerateUpdatedControls(ByVal controls As Telerik.Web.UI.AjaxUpdatedControlsCollection)
        controls.Add(Me.__BuildControlGenerateShowOTPSecretButton())
        controls.Add(Me.__BuildControlGenerateClearOTPSecretButton())
        controls.Add(Me.__BuildControlGenerateGenerateOTPSecretButton())
        controls.Add(Me.__BuildControlGenerateOTPSecretKey())
        controls.Add(Me.__BuildControlGenerateQRCodeDiv())
    End Sub

    ''' <summary>
    ''' The setting is triggered by ID, not by object, so renaming GenerateOTPSecretButton requires
    ''' changing this string as well.
    ''' </summary>
    Private Function __BuildControlGenerateAjaxSetting() As Telerik.Web.UI.AjaxSetting
        Dim setting As New Telerik.Web.UI.AjaxSetting()
        setting.AjaxControlID = "GenerateOTPSecretButton"
        Me.__BuildControlGenerateUpdatedControls(setting.UpdatedControls)
        Return setting
    End Function

    Private Function __BuildControlTypeOTPType() As Telerik.Web.UI.AjaxUpdatedControl
        Dim updated As New Telerik.Web.UI.AjaxUpdatedControl()
        updated.ControlID = "OTPType"
        updated.UpdatePanelRenderMode = System.Web.UI.UpdatePanelRenderMode.Inline
        Return updated
    End Function

    Private Function __BuildControlTypeTOTPTimeStep() As Telerik.Web.UI.AjaxUpdatedControl
        Dim updated As New Telerik.Web.UI.AjaxUpdatedControl()
        updated.ControlID = "TOTPTimeStep"
        updated.UpdatePanelRenderMode = System.Web.UI.UpdatePanelRenderMode.Inline
        Return updated
    End Function

    Private Function __BuildControlTypeHOTPUserCounter() As Telerik.Web.UI.AjaxUpdatedControl
        Dim updated As New Telerik.Web.UI.AjaxUpdatedControl()
        updated.ControlID = "HOTPUserCounter"
        updated.UpdatePanelRenderMode = System.Web.UI.UpdatePanelRenderMode.Inline
        Return updated
    End Function

    Private Function __BuildControlTypeHOTPOTPDigits() As Telerik.Web.UI.AjaxUpdatedControl
        Dim updated As New Telerik.Web.UI.AjaxUpdatedControl()
        updated.ControlID = "HOTPOTPDigits"
        updated.UpdatePanelRenderMode = System.Web.UI.UpdatePanelRenderMode.Inline
        Return updated
    End Function

    Private Sub __BuildControlTypeUpdatedControls(ByVal controls As Telerik.Web.UI.AjaxUpdatedControlsCollection)
        controls.Add(Me.__BuildControlTypeOTPType())
        controls.Add(Me.__BuildControlTypeTOTPTimeStep())
        controls.Add(Me.__BuildControlTypeHOTPUserCounter())
        controls.Add(Me.__BuildControlTypeHOTPOTPDigits())
    End Sub

    ''' <summary>
    ''' OTPType posts back when its selection changes. This setting re-renders the combo box and the
    ''' three numeric fields, so page code can change those fields for the chosen token type.
    ''' </summary>
    Private Function __BuildControlTypeAjaxSetting() As Telerik.Web.UI.AjaxSetting
        Dim setting As New Telerik.Web.UI.AjaxSetting()
        setting.AjaxControlID = "OTPType"
        Me.__BuildControlTypeUpdatedControls(setting.UpdatedControls)
        Return setting
    End Function

    Private Function __BuildControlTimerStatusLabel() As Telerik.Web.UI.AjaxUpdatedControl
        Dim updated As New Telerik.Web.UI.AjaxUpdatedControl()
        updated.ControlID = "StatusLabel"
        Return updated
    End Function

    Private Sub __BuildControlTimerUpdatedControls(ByVal controls As Telerik.Web.UI.AjaxUpdatedControlsCollection)
        controls.Add(Me.__BuildControlTimerStatusLabel())
    End Sub

    ''' <summary>
    ''' Each Timer1 tick re-renders only StatusLabel, which lets page code push status text while
    ''' the timer is enabled.
    ''' </summary>
    Private Function __BuildControlTimerAjaxSetting() As Telerik.Web.UI.AjaxSetting
        Dim setting As New Telerik.Web.UI.AjaxSetting()
        setting.AjaxControlID = "Timer1"
        Me.__BuildControlTimerUpdatedControls(setting.UpdatedControls)
        Return setting
    End Function

    ''' <summary>
    ''' Adds the four settings in order: LoginButton, GenerateOTPSecretButton, OTPType, then Timer1.
    ''' Every ID named in them must match a control in this form.
    ''' </summary>
    Private Sub __BuildControlAjaxSettings(ByVal settings As Telerik.Web.UI.AjaxSettingsCollection)
        settings.Add(Me.__BuildControlLoginButtonAjaxSetting())
        settings.Add(Me.__BuildControlGenerateAjaxSetting())
        settings.Add(Me.__BuildControlTypeAjaxSetting())
        settings.Add(Me.__BuildControlTimerAjaxSetting())
    End Sub

    ''' <summary>
    ''' Built after the script manager and timer, in the same form, so the controls it names exist
    ''' in the tree when their IDs are resolved.
    ''' </summary>
    Private Function __BuildControlRadAjaxManager1() As Telerik.Web.UI.RadAjaxManager
        Dim ajaxManager As New Telerik.Web.UI.RadAjaxManager()
        RadAjaxManager1 = ajaxManager
        ' ApplyStyleSheetSkin applies the page's stylesheet-theme skin before any explicit
        ' property is set, so the values assigned after it override the skin. The other builders
        ' follow the same pattern.
        ajaxManager.ApplyStyleSheetSkin(Me)
        ajaxManager.ID = "RadAjaxManager1"
        ' AsyncPostBackTimeout is set as a string attribute through IAttributeAccessor rather than
        ' through a typed property.
        CType(ajaxManager, IAttributeAccessor).SetAttribute("AsyncPostBackTimeout", "3600")
        Me.__BuildControlAjaxSettings(ajaxManager.AjaxSettings)
        Return ajaxManager
    End Function

    ''' <summary>
    ''' Opens the #centered div and two nested tables, and leaves the title cell open for
    ''' DialogTitleLabel. Every tag opened here is closed later by BeforeLogo or DialogEnd.
    ''' </summary>
    Private Function __BuildControlDialogStart() As LiteralControl
        Dim literal As New LiteralControl(vbCrLf &
            "    <div id=""centered"">" & vbCrLf &
            "        <table cellspacing=""0"" cellpadding=""0"" style=""width: 100%; background-color: white; border-style: none;"">" & vbCrLf &
            "            <tr>" & vbCrLf &
            "                <td style=""vertical-align: top;"">" & vbCrLf &
            "                    <table cellspacing=""0"" cellpadding=""0"" style=""width: 100%;"">" & vbCrLf &
            "                        <tr>" & vbCrLf &
            "                             <td class=""LoginDialogTitleBaseColor"" style=""vertical-align: top; height: 30px; color: white; font-size: 14px; padding-top: 4px; padding-left: 8px;"">" & vbCrLf &
            "                                ")
        Return literal
    End Function

    ''' <summary>
    ''' Starts with no text, so the dialog title comes from page code or the skin.
    ''' </summary>
    Private Function __BuildControlDialogTitleLabel() As Label
        Dim label As New Label()
        DialogTitleLabel = label
        label.ApplyStyleSheetSkin(Me)
        label.ID = "DialogTitleLabel"
        Return label
    End Function

    ''' <summary>
    ''' Closes the title cell, row and table, then opens the content area and the right-aligned
    ''' header cell that holds the logo.
    ''' </summary>
    Private Function __BuildControlBeforeLogo() As LiteralControl
        Dim literal As New LiteralControl(vbCrLf &
            "                            </td>" & vbCrLf &
            "                        </tr>" & vbCrLf &
            "                     </table>" & vbCrLf &
            "                    <div style=""float: left; padding: 10px 15px 10px 15px;"">" & vbCrLf &
            "                         <table cellspacing=""0"" cellpadding=""0"" style=""width: 100%;"">" & vbCrLf &
            "                            <tr>" & vbCrLf &
            "                                <td class=""titleHeader"">" & vbCrLf &
            "                                    <div style=""float: right;"" class=""title2"">" & vbCrLf &
            "                                    ")
        Return literal
    End Function

    ''' <summary>
    ''' Src is root-absolute and Border is 0, so the logo renders with no border and is not
    ''' rewritten for a virtual directory.
    ''' </summary>
    Private Function __BuildControlLogo() As HtmlImage
        Dim image As New HtmlImage()
        Logo = image
        image.ID = "Logo"
        image.Src = "/images/logos/dialog_logo.png"
        image.Alt = ""
        image.Border = 0
        Return image
    End Function

    ''' <summary>
    ''' Closes the header, prints the instruction text and opens the settings table. Its first row,
    ''' "Token Type:", is left open for the OTPType combo box.
    ''' </summary>
    Private Function __BuildControlBeforeOTPType() As LiteralControl
        Dim literal As New LiteralControl("<br />" & vbCrLf &
            "                                    One-Time Password</div>" & vbCrLf &
            "                                </td>" & vbCrLf &
            "                            </tr>" & vbCrLf &
            "                            <tr>" & vbCrLf &
            "                                <td style=""vertical-align: top;"">" & vbCrLf &
            "                                    <div class=""titleUnderline"" style=""width: 100%; margin-top: 10px;"">&nbsp;Login</div>" & vbCrLf &
            "                                    <div style=""text-align: left; padding-top: 5px; padding-left: 0px;"">" & vbCrLf &
            "                                        You must first specify your One-Time Password settings before you can proceed." & vbCrLf &
            "                                        <br />" & vbCrLf &
            "                                        <br />" & vbCrLf &
            "                                        <br />" & vbCrLf &
            "                                        <table style=""padding: 0px; border: 0px;"">" & vbCrLf &
            "                                                <tr>" & vbCrLf &
            "                                                    <td style=""vertical-align: top; height: 22px; width: 120px;""><strong>Token Type:</strong></td>" & vbCrLf &
            "                                                    <td style=""vertical-align: top; height: 22px; width: 3px;""></td>" & vbCrLf &
            "                                                    <td style=""vertical-align: top; height: 22px"">" & vbCrLf &
            "                                                         ")
        Return literal
    End Function

    ''' <summary>
    ''' Page code reads the item values "0", "1" and "2" through SelectedValue. For example,
    ''' choosing Counter-Based posts back with SelectedValue "1".
    ''' </summary>
    Private Function __BuildControlTimeBasedItem() As Telerik.Web.UI.RadComboBoxItem
        Dim item As New Telerik.Web.UI.RadComboBoxItem()
        item.ApplyStyleSheetSkin(Me)
        item.Text = "Time-Based"
        item.Value = "0"
        Return item
    End Function

    Private Function __BuildControlCounterBasedItem() As Telerik.Web.UI.RadComboBoxItem
        Dim item As New Telerik.Web.UI.RadComboBoxItem()
        item.ApplyStyleSheetSkin(Me)
        item.Text = "Counter-Based"
        item.Value = "1"
        Return item
    End Function

    Private Function __BuildControlAuthenticatorItem() As Telerik.Web.UI.RadComboBoxItem
        Dim item As New Telerik.Web.UI.RadComboBoxItem()
        item.ApplyStyleSheetSkin(Me)
        item.Text = "Google Authenticator compatible"
        item.Value = "2"
        Return item
    End Function

    ''' <summary>
    ''' The item order sets the display order and the default selection: with no other choice made,
    ''' the first item, Time-Based with value "0", is selected.
    ''' </summary>
    Private Sub __BuildControlOTPTypeItems(ByVal items As Telerik.Web.UI.RadComboBoxItemCollection)
        items.Add(Me.__BuildControlTimeBasedItem())
        items.Add(Me.__BuildControlCounterBasedItem())
        items.Add(Me.__BuildControlAuthenticatorItem())
    End Sub

    ''' <summary>
    ''' AutoPostBack sends a postback as soon as the selection changes. CausesValidation False keeps
    ''' the required and pattern validators from blocking that postback while the numeric fields are
    ''' still empty. The drop-down is 220px, wider than the 195px box, so the longest item text has
    ''' more room.
    ''' </summary>
    Private Function __BuildControlOTPType() As Telerik.Web.UI.RadComboBox
        Dim comboBox As New Telerik.Web.UI.RadComboBox()
        OTPType = comboBox
        comboBox.ApplyStyleSheetSkin(Me)
        comboBox.ID = "OTPType"
        comboBox.Skin = "Metro"
        comboBox.CausesValidation = False
        comboBox.AutoPostBack = True
        comboBox.Width = New Unit(195.0, UnitType.Pixel)
        comboBox.DropDownWidth = New Unit(220.0, UnitType.Pixel)
        Me.__BuildControlOTPTypeItems(comboBox.Items)
        Return comboBox
    End Function

    ''' <summary>
    ''' Closes the token type row and opens the "Time Step:" row for TOTPTimeStep.
    ''' </summary>
    Private Function __BuildControlBeforeTimeStep() As LiteralControl
        Dim literal As New LiteralControl(vbCrLf &
            "                                                    </td>" & vbCrLf &
            "                                                </tr>" & vbCrLf &
            "                                                <tr>" & vbCrLf &
            "                                                    <td style=""vertical-align: top; height: 22px; width: 120px;""><strong>Time Step:</strong></td>" & vbCrLf &
            "                                                    <td style=""vertical-align: top; height: 22px; width: 3px;""></td>" & vbCrLf &
            "                                                    <td style=""vertical-align: top; height: 22px;"">" & vbCrLf &
            "                                                         ")
        Return literal
    End Function

    ''' <summary>
    ''' Checked by RequiredFieldValidator2 and RegularExpressionValidator4. MaxLength 100 limits
    ''' only what the browser accepts, and the validators decide what counts as valid.
    ''' </summary>
    Private Function __BuildControlTOTPTimeStep() As TextBox
        Dim textBox As New TextBox()
        TOTPTimeStep = textBox
        textBox.ApplyStyleSheetSkin(Me)
        textBox.ID = "TOTPTimeStep"
        textBox.MaxLength = 100
        textBox.Width = New Unit(195.0, UnitType.Pixel)
        textBox.Text = ""
        Return textBox
    End Function

    Private Function __BuildControlBeforeUserCounter() As LiteralControl
        ' Adds the hint after the time step box, then opens the "Counter:" row.
        Dim literal As New LiteralControl(" Generally 30 or 60 seconds" & vbCrLf &
            "                                                    </td>" & vbCrLf &
            "                                                </tr>" & vbCrLf &
            "                                                <tr>" & vbCrLf &
            "                                                    <td style=""vertical-align: top; height: 22px; width: 120px;""><strong>Counter:</strong></td>" & vbCrLf &
            "                                                    <td style=""vertical-align: top; height: 22px; width: 3px;""></td>" & vbCrLf &
            "                                                    <td style=""vertical-align: top; height: 22px;"">" & vbCrLf &
            "                                                         ")
        Return literal
    End Function

    ''' <summary>
    ''' Checked by RequiredFieldValidator3 and RegularExpressionValidator5, the same pairing as the
    ''' time step.
    ''' </summary>
    Private Function __BuildControlHOTPUserCounter() As TextBox
        Dim textBox As New TextBox()
        HOTPUserCounter = textBox
        textBox.ApplyStyleSheetSkin(Me)
        textBox.ID = "HOTPUserCounter"
        textBox.MaxLength = 100
        textBox.Width = New Unit(195.0, UnitType.Pixel)
        textBox.Text = ""
        Return textBox
    End Function

    ''' <summary>
    ''' Adds the counter hint, then opens the "HOTP Digits:" row.
    ''' </summary>
    Private Function __BuildControlBeforeDigits() As LiteralControl
        Dim literal As New LiteralControl(" What the current Counter is for your token" & vbCrLf &
            "                                                    </td>" & vbCrLf &
            "                                                </tr>" & vbCrLf &
            "                                                <tr>" & vbCrLf &
            "                                                    <td style=""vertical-align: top; height: 22px; width: 120px;""><strong>HOTP Digits:</strong></td>" & vbCrLf &
            "                                                    <td style=""vertical-align: top; height: 22px; width: 3px;""></td>" & vbCrLf &
            "                                                    <td style=""vertical-align: top; height: 22px;"">" & vbCrLf &
            "                                                         ")
        Return literal
    End Function

    ''' <summary>
    ''' Checked by RequiredFieldValidator4 and RegularExpressionValidator6. The text starts empty,
    ''' so the required check fails until the user or page code fills it in.
    ''' </summary>
    Private Function __BuildControlHOTPOTPDigits() As TextBox
        Dim textBox As New TextBox()
        HOTPOTPDigits = textBox
        textBox.ApplyStyleSheetSkin(Me)
        textBox.ID = "HOTPOTPDigits"
        textBox.MaxLength = 100
        textBox.Width = New Unit(195.0, UnitType.Pixel)
        textBox.Text = ""
        Return textBox
    End Function

    ''' <summary>
    ''' Adds the digits hint, then opens the "Secret Key:" row, where the key box and Generate link
    ''' share one cell.
    ''' </summary>
    Private Function __BuildControlBeforeSecretKey() As LiteralControl
        Dim literal As New LiteralControl(" Generally 6 or 8 digits (for Counter-Based)" & vbCrLf &
            "                                                    </td>" & vbCrLf &
            "                                                </tr>" & vbCrLf &
            "                                                <tr>" & vbCrLf &
            "                                                    <td style=""vertical-align: top; height: 22px; width: 120px;""><strong>Secret Key:</strong></td>" & vbCrLf &
            "                                                    <td style=""vertical-align: top; height: 22px; width: 3px;""></td>" & vbCrLf &
            "                                                    <td style=""vertical-align: top; height: 22px;"">" & vbCrLf &
            "                                                        ")
        Return literal
    End Function

    ''' <summary>
    ''' No MaxLength is set, unlike the numeric boxes, and the box is wider at 300px. It is
    ''' re-rendered by the Generate ajax setting, so page code can write a new key into it during
    ''' that postback.
    ''' </summary>
    Private Function __BuildControlOTPSecretKey() As TextBox
        Dim textBox As New TextBox()
        OTPSecretKey = textBox
        textBox.ApplyStyleSheetSkin(Me)
        textBox.ID = "OTPSecretKey"
        textBox.Width = New Unit(300.0, UnitType.Pixel)
        Return textBox
    End Function

    Private Function __BuildControlBeforeGenerateButton() As LiteralControl
        Dim literal As New LiteralControl(vbCrLf & "                                                        ")
        Return literal
    End Function

    ''' <summary>
    ''' CausesValidation keeps its LinkButton default of True. The six validators on the numeric
    ''' fields therefore run for this postback, unlike for OTPType.
    ''' </summary>
    Private Function __BuildControlGenerateOTPSecretButton() As LinkButton
        Dim button As New LinkButton()
        GenerateOTPSecretButton = button
        button.ApplyStyleSheetSkin(Me)
        button.ID = "GenerateOTPSecretButton"
        button.CssClass = "stLink2"
        button.Text = "Generate"
        button.ToolTip = "Click to generate a new random Secret Key"
        Return button
    End Function

    ''' <summary>
    ''' Closes the settings table, draws a divider and opens a centered table. Its first cell holds
    ''' QRCodeDiv.
    ''' </summary>
    Private Function __BuildControlBeforeQRCode() As LiteralControl
        Dim literal As New LiteralControl(vbCrLf &
            "                                                    </td>" & vbCrLf &
            "                                                </tr>" & vbCrLf &
            "                                            </table>" & vbCrLf &
            "                                        <br />" & vbCrLf &
            vbCrLf &
            "                                        <div class=""line"" style=""width: 100%;""></div>  " & vbCrLf &
            vbCrLf &
            "                                        <table style=""padding: 0px; border: 0px;"">" & vbCrLf &
            "                                             <tr>" & vbCrLf &
            "                                                 <td style=""vertical-align: top; text-align:center; width: 100%;"">" & vbCrLf &
            "                                                     ")
        Return literal
    End Function

    Private Function __BuildControlQRCodeStart() As LiteralControl
        Dim literal As New LiteralControl(vbCrLf & "                                                     ")
        Return literal
    End Function

    ''' <summary>
    ''' Sets nothing, so the barcode uses RadBarcode's default QR code settings.
    ''' </summary>
    Private Sub __BuildControlQRCodeSettings(ByVal settings As Telerik.Web.UI.Barcode.QRCodeSettings)
    End Sub

    ''' <summary>
    ''' 220 by 220 pixels with a -12px top margin. The barcode's content is not set here, so it
    ''' comes from page code.
    ''' </summary>
    Private Function __BuildControlOTPBarcode() As Telerik.Web.UI.RadBarcode
        Dim barcode As New Telerik.Web.UI.RadBarcode()
        OTPBarcode = barcode
        barcode.ApplyStyleSheetSkin(Me)
        barcode.ID = "OTPBarcode"
        barcode.Type = Telerik.Web.UI.BarcodeType.QRCode
        barcode.Width = New Unit(220.0, UnitType.Pixel)
        barcode.Height = New Unit(220.0, UnitType.Pixel)
        CType(barcode, IAttributeAccessor).SetAttribute("style", "margin-top: -12px;")
        Me.__BuildControlQRCodeSettings(barcode.QRCodeSettings)
        Return barcode
    End Function

    Private Function __BuildControlQRCodeEnd() As LiteralControl
        Dim literal As New LiteralControl(vbCrLf &
            "                                                        <br />" & vbCrLf &
            "                                                        <div class=""line"" style=""width: 100%;""></div> " & vbCrLf &
            "                                                     ")
        Return literal
    End Function

    ''' <summary>
    ''' Visible False means neither the div nor the barcode renders at all until page code sets it
    ''' True. QRCodeDiv is listed in the Generate ajax setting so it can appear after a Generate
    ''' postback.
    ''' </summary>
    Private Function __BuildControlQRCodeDiv() As HtmlGenericControl
        Dim div As New HtmlGenericControl("div")
        QRCodeDiv = div
        div.ID = "QRCodeDiv"
        div.Visible = False
        Dim parser As IParserAccessor = div
        parser.AddParsedSubObject(Me.__BuildControlQRCodeStart())
        parser.AddParsedSubObject(Me.__BuildControlOTPBarcode())
        parser.AddParsedSubObject(Me.__BuildControlQRCodeEnd())
        Return div
    End Function

    ''' <summary>
    ''' Closes the QR cell and opens the row with the "One-Time Password:" label, leaving the cell
    ''' open for the password box.
    ''' </summary>
    Private Function __BuildControlBeforeOneTimePassword() As LiteralControl
        Dim literal As New LiteralControl(vbCrLf &
            "                                                 </td>" & vbCrLf &
            "                                             </tr>" & vbCrLf &
            "                                            <tr>" & vbCrLf &
            "                                                 <td style=""vertical-align: top; text-align:center; height: 25px; width: 100%;"">" & vbCrLf &
            "                                                     <strong>One-Time Password:</strong>&nbsp;")
        Return literal
    End Function

    ''' <summary>
    ''' In password mode the TextBox does not render its value back after a postback, so the user
    ''' re-enters the code each time. Autocomplete is turned off in two ways, through
    ''' AutoCompleteType and the raw attribute. On Enter (keyCode 13) the onkeydown handler calls
    ''' clickLogonButton and returns false, which stops the browser's own form submit.
    ''' </summary>
    Private Function __BuildControlOneTimePassword() As TextBox
        Dim textBox As New TextBox()
        OneTimePassword = textBox
        textBox.ApplyStyleSheetSkin(Me)
        textBox.ID = "OneTimePassword"
        textBox.Width = New Unit(303.0, UnitType.Pixel)
        textBox.TextMode = TextBoxMode.Password
        textBox.AutoCompleteType = System.Web.UI.WebControls.AutoCompleteType.Disabled
        CType(textBox, IAttributeAccessor).SetAttribute("autocomplete", "off")
        CType(textBox, IAttributeAccessor).SetAttribute("onkeydown", "if (event.keyCode == 13) { clickLogonButton(); return false; }")
        Return textBox
    End Function

    Private Function __BuildControlBeforeLoginButton() As LiteralControl
        Dim literal As New LiteralControl("&nbsp;" & vbCrLf & "                                                     ")
        Return literal
    End Function

    ''' <summary>
    ''' The Login link renders with the id that clickLogonButton reads its href from. Its postback,
    ''' through the ajax setting, refreshes only StatusLabel.
    ''' </summary>
    Private Function __BuildControlLoginButton() As LinkButton
        Dim button As New LinkButton()
        LoginButton = button
        button.ApplyStyleSheetSkin(Me)
        button.ID = "LoginButton"
        button.CssClass = "stLink2"
        button.Text = "Login"
        Return button
    End Function

    Private Function __BuildControlBeforeStatusLabel() As LiteralControl
        Dim literal As New LiteralControl(vbCrLf &
            "                                                 </td>" & vbCrLf &
            "                                             </tr>" & vbCrLf &
            "                                            <tr>" & vbCrLf &
            "                                                <td valign=""top"" style=""text-align: center;"">" & vbCrLf &
            "                                                    <br />" & vbCrLf &
            "                                                    ")
        Return literal
    End Function

    ''' <summary>
    ''' This literal becomes the label's starting text. updateStatus later replaces it in the
    ''' browser.
    ''' </summary>
    Private Function __BuildControlStatusText() As LiteralControl
        Dim literal As New LiteralControl("Status: Awaiting Login")
        Return literal
    End Function

    ''' <summary>
    ''' The order matters here: Text is set to empty first, then the literal is added. Label takes a
    ''' lone literal child as its Text, so the label starts out showing the awaiting-login status.
    ''' Its client id must stay "StatusLabel" for updateStatus to find it.
    ''' </summary>
    Private Function __BuildControlStatusLabel() As Label
        Dim label As New Label()
        StatusLabel = label
        label.ApplyStyleSheetSkin(Me)
        label.ID = "StatusLabel"
        label.Visible = True
        label.Text = ""
        label.Height = New Unit(15.0, UnitType.Pixel)
        Dim parser As IParserAccessor = label
        parser.AddParsedSubObject(Me.__BuildControlStatusText())
        Return label
    End Function

    ''' <summary>
    ''' Closes every table, row, cell and div still open since DialogStart, ending the #centered
    ''' dialog.
    ''' </summary>
    Private Function __BuildControlDialogEnd() As LiteralControl
        Dim literal As New LiteralControl(vbCrLf &
            "                                                    <br />" & vbCrLf &
            "                                                </td>" & vbCrLf &
            "                                            </tr>" & vbCrLf &
            "                                        </table>" & vbCrLf &
            "                                    </div>" & vbCrLf &
            "                                </td>" & vbCrLf &
            "                            </tr>" & vbCrLf &
            "                        </table>" & vbCrLf &
            "                    </div>" & vbCrLf &
            "                </td>" & vbCrLf &
            "            </tr>" & vbCrLf &
            "        </table>" & vbCrLf &
            "    </div>" & vbCrLf &
            "    ")
        Return literal
    End Function

    ''' <summary>
    ''' Hidden with CSS display none rather than Visible False. It still renders and posts its value
    ''' back, so page code can carry the key between postbacks without showing it.
    ''' </summary>
    Private Function __BuildControlHiddenOTPSecretKey() As TextBox
        Dim textBox As New TextBox()
        HiddenOTPSecretKey = textBox
        textBox.ApplyStyleSheetSkin(Me)
        textBox.ID = "HiddenOTPSecretKey"
        CType(textBox, IAttributeAccessor).SetAttribute("style", "display: none;")
        Return textBox
    End Function

    Private Function __BuildControlBeforeValidators() As LiteralControl
        Dim literal As New LiteralControl(vbCrLf & vbCrLf & "    ")
        Return literal
    End Function

    ''' <summary>
    ''' Display None keeps the error from rendering next to the field. RegularExpressionValidator
    ''' needs the whole value to match: "30" passes, while "30s", "-5" and " 30" fail because the
    ''' match "30" or "5" is not the whole input. An empty value skips this check, which is why
    ''' RequiredFieldValidator2 also watches TOTPTimeStep.
    ''' </summary>
    Private Function __BuildControlRegularExpressionValidator4() As RegularExpressionValidator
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

    Private Function __BuildControlAfterValidator4() As LiteralControl
        Dim literal As New LiteralControl(vbCrLf & "    ")
        Return literal
    End Function

    ''' <summary>
    ''' Same pattern and whole-value rule as validator 4, applied to HOTPUserCounter. For example,
    ''' "12" passes and "1.5" fails.
    ''' </summary>
    Private Function __BuildControlRegularExpressionValidator5() As RegularExpressionValidator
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

    Private Function __BuildControlAfterValidator5() As LiteralControl
        Dim literal As New LiteralControl(vbCrLf & "    ")
        Return literal
    End Function

    ''' <summary>
    ''' Same pattern applied to HOTPOTPDigits. For example, "6" and "8" pass and "six" fails.
    ''' </summary>
    Private Function __BuildControlRegularExpressionValidator6() As RegularExpressionValidator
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

    Private Function __BuildControlAfterValidator6() As LiteralControl
        Dim literal As New LiteralControl(vbCrLf & "    ")
        Return literal
    End Function

    ''' <summary>
    ''' Rejects an empty or unchanged-from-initial value in TOTPTimeStep. The regex validator lets
    ''' empty input through.
    ''' </summary>
    Private Function __BuildControlRequiredFieldValidator2() As RequiredFieldValidator
        Dim validator As New RequiredFieldValidator()
        RequiredFieldValidator2 = validator
        validator.ApplyStyleSheetSkin(Me)
        validator.ID = "RequiredFieldValidator2"
        validator.ControlToValidate = "TOTPTimeStep"
        validator.Display = ValidatorDisplay.None
        validator.ErrorMessage = "TOTP Time Step is a required field"
        Return validator
    End Function

    Private Function __BuildControlAfterRequiredValidator2() As LiteralControl
        Dim literal As New LiteralControl(vbCrLf & "    ")
        Return literal
    End Function

    ''' <summary>
    ''' Catches an empty HOTPUserCounter, which the pattern check on the same field lets through.
    ''' </summary>
    Private Function __BuildControlRequiredFieldValidator3() As RequiredFieldValidator
        Dim validator As New RequiredFieldValidator()
        RequiredFieldValidator3 = validator
        validator.ApplyStyleSheetSkin(Me)
        validator.ID = "RequiredFieldValidator3"
        validator.ControlToValidate = "HOTPUserCounter"
        validator.Display = ValidatorDisplay.None
        validator.ErrorMessage = "HOTP Counter is a required field"
        Return validator
    End Function

    Private Function __BuildControlAfterRequiredValidator3() As LiteralControl
        Dim literal As New LiteralControl(vbCrLf & "    ")
        Return literal
    End Function

    ''' <summary>
    ''' Catches an empty HOTPOTPDigits. Like the other validators, it shows nothing inline because
    ''' Display is None.
    ''' </summary>
    Private Function __BuildControlRequiredFieldValidator4() As RequiredFieldValidator
        Dim validator As New RequiredFieldValidator()
        RequiredFieldValidator4 = validator
        validator.ApplyStyleSheetSkin(Me)
        validator.ID = "RequiredFieldValidator4"
        validator.ControlToValidate = "HOTPOTPDigits"
        validator.Display = ValidatorDisplay.None
        validator.ErrorMessage = "HOTP Number of Digits is a required field"
        Return validator
    End Function

    Private Function __BuildControlFormEnd() As LiteralControl
        Dim literal As New LiteralControl(vbCrLf)
        Return literal
    End Function

    ''' <summary>
    ''' Adds the children in render order. The script manager comes before the timer and ajax
    ''' manager that depend on it. The dialog literals must stay in sequence so the tags they open
    ''' and close nest correctly. The hidden key box and the validators come after the dialog's
    ''' closing div.
    ''' </summary>
    Private Function __BuildControlform1() As HtmlForm
        Dim form As New HtmlForm()
        form1 = form
        form.ID = "form1"
        Dim parser As IParserAccessor = form
        parser.AddParsedSubObject(Me.__BuildControlFormStart())
        parser.AddParsedSubObject(Me.__BuildControlRadScriptManager1())
        parser.AddParsedSubObject(Me.__BuildControlAfterScriptManager())
        parser.AddParsedSubObject(Me.__BuildControlTimer1())
        parser.AddParsedSubObject(Me.__BuildControlAfterTimer())
        parser.AddParsedSubObject(Me.__BuildControlRadAjaxManager1())
        parser.AddParsedSubObject(Me.__BuildControlDialogStart())
        parser.AddParsedSubObject(Me.__BuildControlDialogTitleLabel())
        parser.AddParsedSubObject(Me.__BuildControlBeforeLogo())
        parser.AddParsedSubObject(Me.__BuildControlLogo())
        parser.AddParsedSubObject(Me.__BuildControlBeforeOTPType())
        parser.AddParsedSubObject(Me.__BuildControlOTPType())
        parser.AddParsedSubObject(Me.__BuildControlBeforeTimeStep())
        parser.AddParsedSubObject(Me.__BuildControlTOTPTimeStep())
        parser.AddParsedSubObject(Me.__BuildControlBeforeUserCounter())
        parser.AddParsedSubObject(Me.__BuildControlHOTPUserCounter())
        parser.AddParsedSubObject(Me.__BuildControlBeforeDigits())
        parser.AddParsedSubObject(Me.__BuildControlHOTPOTPDigits())
        parser.AddParsedSubObject(Me.__BuildControlBeforeSecretKey())
        parser.AddParsedSubObject(Me.__BuildControlOTPSecretKey())
        parser.AddParsedSubObject(Me.__BuildControlBeforeGenerateButton())
        parser.AddParsedSubObject(Me.__BuildControlGenerateOTPSecretButton())
        parser.AddParsedSubObject(Me.__BuildControlBeforeQRCode())
        parser.AddParsedSubObject(Me.__BuildControlQRCodeDiv())
        parser.AddParsedSubObject(Me.__BuildControlBeforeOneTimePassword())
        parser.AddParsedSubObject(Me.__BuildControlOneTimePassword())
        parser.AddParsedSubObject(Me.__BuildControlBeforeLoginButton())
        parser.AddParsedSubObject(Me.__BuildControlLoginButton())
        parser.AddParsedSubObject(Me.__BuildControlBeforeStatusLabel())
        parser.AddParsedSubObject(Me.__BuildControlStatusLabel())
        parser.AddParsedSubObject(Me.__BuildControlDialogEnd())
        parser.AddParsedSubObject(Me.__BuildControlHiddenOTPSecretKey())
        parser.AddParsedSubObject(Me.__BuildControlBeforeValidators())
        parser.AddParsedSubObject(Me.__BuildControlRegularExpressionValidator4())
        parser.AddParsedSubObject(Me.__BuildControlAfterValidator4())
        parser.AddParsedSubObject(Me.__BuildControlRegularExpressionValidator5())
        parser.AddParsedSubObject(Me.__BuildControlAfterValidator5())
        parser.AddParsedSubObject(Me.__BuildControlRegularExpressionValidator6())
        parser.AddParsedSubObject(Me.__BuildControlAfterValidator6())
        parser.AddParsedSubObject(Me.__BuildControlRequiredFieldValidator2())
        parser.AddParsedSubObject(Me.__BuildControlAfterRequiredValidator2())
        parser.AddParsedSubObject(Me.__BuildControlRequiredFieldValidator3())
        parser.AddParsedSubObject(Me.__BuildControlAfterRequiredValidator3())
        parser.AddParsedSubObject(Me.__BuildControlRequiredFieldValidator4())
        parser.AddParsedSubObject(Me.__BuildControlFormEnd())
        Return form
    End Function

    ''' <summary>
    ''' Closes the body and html elements opened by __BuildControlBodyStart and
    ''' __BuildControlHtmlStart.
    ''' </summary>
    Private Function __BuildControlHtmlEnd() As LiteralControl
        Dim literal As New LiteralControl("            " & vbCrLf & "</body>" & vbCrLf & "</html>")
        Return literal
    End Function

    ''' <summary>
    ''' ViewStateEncryptionMode.Always encrypts the page's view state whether or not any control
    ''' asks for it. InitializeCulture runs before any child is created, so a culture set there
    ''' applies to the whole tree. The five top-level parts are then added in document order.
    ''' </summary>
    Private Sub __BuildControlTree(ByVal page As logins_createtopsecretkey_aspx)
        page.ViewStateEncryptionMode = System.Web.UI.ViewStateEncryptionMode.Always
        Me.InitializeCulture()
        Dim parser As IParserAccessor = page
        parser.AddParsedSubObject(Me.__BuildControlHtmlStart())
        parser.AddParsedSubObject(Me.__BuildControlHead1())
        parser.AddParsedSubObject(Me.__BuildControlBodyStart())
        parser.AddParsedSubObject(Me.__BuildControlform1())
        parser.AddParsedSubObject(Me.__BuildControlHtmlEnd())
    End Sub

    ''' <summary>
    ''' Runs the base initialization before building the tree, then registers the shared dependency
    ''' list that the constructor has already filled.
    ''' </summary>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        Me.__BuildControlTree(Me)
        Me.AddWrappedFileDependencies(__fileDependencies)
        Me.ValidateRequestMode = System.Web.UI.ValidateRequestMode.Disabled
    End Sub

    ' Mono's Control has no ValidateRequestMode: web.config turns request validation off for this path.
    Private Property ValidateRequestMode As System.Web.UI.ValidateRequestMode

    ''' <summary>
    ''' Returns a fixed value. The framework uses it to check that posted-back view state belongs to
    ''' this page type, so changing it makes view state from pages already sent out fail to load.
    ''' </summary>
    Public Overrides Function GetTypeHashCode() As Integer
        Return -390581979
    End Function

    ''' <summary>
    ''' The handler entry point for each request. It passes straight to the base page, which runs
    ''' the whole page life cycle over the tree built above.
    ''' </summary>
    Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
        MyBase.ProcessRequest(context)
    End Sub
End Class
End Namespace
