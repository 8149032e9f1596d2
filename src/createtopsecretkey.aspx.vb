Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports OathNet
Imports Passwordstate

Partial Public Class logins_createtopsecretkey
    Inherits System.Web.UI.Page

    Protected WithEvents litHead As System.Web.UI.WebControls.Literal
    Protected WithEvents Head1 As System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents RadScriptManager1 As Telerik.Web.UI.RadScriptManager
    Protected WithEvents Timer1 As System.Web.UI.Timer
    Protected WithEvents RadAjaxManager1 As Telerik.Web.UI.RadAjaxManager
    Protected WithEvents DialogTitleLabel As System.Web.UI.WebControls.Label
    Protected WithEvents Logo As System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents OTPType As Telerik.Web.UI.RadComboBox
    Protected WithEvents TOTPTimeStep As System.Web.UI.WebControls.TextBox
    Protected WithEvents HOTPUserCounter As System.Web.UI.WebControls.TextBox
    Protected WithEvents HOTPOTPDigits As System.Web.UI.WebControls.TextBox
    Protected WithEvents OTPSecretKey As System.Web.UI.WebControls.TextBox
    Protected WithEvents GenerateOTPSecretButton As System.Web.UI.WebControls.LinkButton
    Protected WithEvents OTPBarcode As Telerik.Web.UI.RadBarcode
    Protected WithEvents QRCodeDiv As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents OneTimePassword As System.Web.UI.WebControls.TextBox
    Protected WithEvents LoginButton As System.Web.UI.WebControls.LinkButton
    Protected WithEvents StatusLabel As System.Web.UI.WebControls.Label
    Protected WithEvents HiddenOTPSecretKey As System.Web.UI.WebControls.TextBox
    Protected WithEvents RegularExpressionValidator4 As System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents RegularExpressionValidator5 As System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents RegularExpressionValidator6 As System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents RequiredFieldValidator2 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents RequiredFieldValidator3 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents RequiredFieldValidator4 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    ' Timer ticks since the last failed login, kept in this page's view state so each user counts their own
    Public Property Counter As Integer
        Get
            Return CInt(ViewState("Counter"))
        End Get
        Set(ByVal value As Integer)
            ViewState("Counter") = value
        End Set
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not Page.IsPostBack Then

            ' Change the background image if we have a custom one saved in the database
            Dim strCommonStyle As String = vbNewLine & Common.ReturnCSSStyling()
            If Not Session("BackgroundFileName") Is Nothing Then

                If Session("BackgroundFileName") <> "" Then
                    Dim mystrCustomStyle As String = "<style type=""text/css"">body { background: url('/images/logos/" & Session("BackgroundFileName") & "') no-repeat center center fixed; -webkit-background-size: cover; -moz-background-size: cover; -o-background-size: cover; background-size: cover; }</style>"
                    strCommonStyle += mystrCustomStyle
                End If

            End If
            litHead.Text = strCommonStyle      ' This is how we set the common CSS styling for the pages being returned

            SystemSetting.CheckMaintenanceModeStatus(False)

            Page.Title = HttpUtility.HtmlEncode(Session("PageTitle"))
            DialogTitleLabel.Text = HttpUtility.HtmlEncode(Session("DialogTitle"))

            If Not Session("DialogLogoFileName").ToString() = "" Then
                Logo.Attributes("src") = "/images/logos/" & Session("DialogLogoFileName").ToString()
            End If

            QueryOTPSettings()

        End If

    End Sub


    Sub QueryOTPSettings()

        Passwordstate.Authenticate.QueryUsersOTPSettings(Session("UserID"))

        OTPType.SelectedValue = Session("OTPType")
        TOTPTimeStep.Text = Session("TOTPTimeStep")
        HOTPUserCounter.Text = Session("HOTPUserCounter")
        HOTPOTPDigits.Text = Session("HOTPOTPDigits")

        If OTPType.SelectedValue = "0" Or OTPType.SelectedValue = "2" Then
            TOTPTimeStep.Enabled = True
            HOTPUserCounter.Enabled = False
            HOTPOTPDigits.Enabled = False
        Else
            TOTPTimeStep.Enabled = False
            HOTPUserCounter.Enabled = True
            HOTPOTPDigits.Enabled = True
        End If

        If OTPType.SelectedValue = "2" Then
            TOTPTimeStep.Text = "30"
        End If

    End Sub


    Protected Sub LoginButton_Click(sender As Object, e As EventArgs) Handles LoginButton.Click
        ' Make sure the One-Time Password Secret Key is not specified in hex before proceeding
        Dim blnCanContinue As Boolean = True

        If OTPSecretKey.Text <> "" And Common.IsHex(OTPSecretKey.Text) Then
            blnCanContinue = False
            RadAjaxManager1.Alert("The One-Time Password Secret Key appears to be specified in hexidecimal notation, whereas it must be specified as a Base32 string. Please check this on the 'Authentication Options' tab before proceeding.")
        End If

        If blnCanContinue Then

            If OTPType.SelectedValue = "0" Or OTPType.SelectedValue = "2" Then
                TOTPAuthentication()
            Else
                HOTPAuthentication()
            End If

            ' Next line needed for Modal Dialog position
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), "MyJavaScript", "RepositionDiv();", True)
        End If
    End Sub


    Private Sub GenerateOTPSecretButton_Click(sender As Object, e As EventArgs) Handles GenerateOTPSecretButton.Click

        OTPSecretKey.TextMode = TextBoxMode.SingleLine
        Dim strKey As String = ""

        If OTPType.SelectedValue = "2" Then
            strKey = RandomPassword.Generate(True, False, 16, 16, False, True, True, False, False, False, "", False, "", 1, 8, "P", "D", 0, "0189", False, "")
        Else
            strKey = RandomPassword.Generate(True, False, 32, 32, False, True, True, False, False, False, "", False, "", 1, 8, "P", "D", 0, "0189", False, "")
        End If

        OTPSecretKey.Text = strKey
        OTPSecretKey.Attributes.Add("value", strKey)

        ' Format the string needed for the QR Code
        Dim strQRCodeText As String
        Dim strUserName As String = "Passwordstate-" & Session("UserID")

        ' Substitue any slashes in the username with dashes
        strUserName = strUserName.Replace("\", "-")

        strQRCodeText = ""

        Select Case OTPType.SelectedValue
            Case "0" ' TOTP - Time-based
                strQRCodeText = String.Format("otpauth://totp/{0}?secret={1}&period={2}", strUserName, OTPSecretKey.Text, TOTPTimeStep.Text)
            Case "1" ' HOTP - Counter-based
                strQRCodeText = String.Format("otpauth://hotp/{0}?secret={1}&counter={2}&digits={3}", strUserName, OTPSecretKey.Text, HOTPUserCounter.Text, HOTPOTPDigits.Text)
            Case "2" ' Google
                strQRCodeText = String.Format("otpauth://totp/{0}?secret={1}", strUserName, OTPSecretKey.Text)
        End Select

        OTPBarcode.Text = strQRCodeText
        OTPBarcode.QRCodeSettings.ErrorCorrectionLevel = Telerik.Web.UI.Barcode.Modes.ErrorCorrectionLevel.M
        OTPBarcode.QRCodeSettings.Mode = Telerik.Web.UI.Barcode.Modes.CodeMode.Auto

        OTPBarcode.QRCodeSettings.Version = 6
        OTPBarcode.OutputType = Telerik.Web.UI.BarcodeOutputType.SVG_VML
        OTPBarcode.QRCodeSettings.DotSize = 5

        QRCodeDiv.Visible = True

        ' Next line needed for Modal Dialog position
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "MyJavaScript", "RepositionDiv();", True)

    End Sub


    Private Sub OTPType_SelectedIndexChanged(sender As Object, e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles OTPType.SelectedIndexChanged

        If OTPType.SelectedValue = "0" Or OTPType.SelectedValue = "2" Then
            TOTPTimeStep.Enabled = True
            HOTPUserCounter.Enabled = False
            HOTPOTPDigits.Enabled = False
        Else
            TOTPTimeStep.Enabled = False
            HOTPUserCounter.Enabled = True
            HOTPOTPDigits.Enabled = True
        End If

        If OTPType.SelectedValue = "2" Then
            TOTPTimeStep.Text = "30"
        End If

    End Sub


    Sub TOTPAuthentication()

        Dim intMaxClockDrift As Integer
        Dim strMessage As String
        Dim blnLoginOK As Boolean

        strMessage = ""
        blnLoginOK = False

        intMaxClockDrift = Session("TOTPMaxClockDrift")

        Dim intAllowedClockDrift As Integer = Session("TOTPClockDrift")

        Dim intUserTimeStep As Integer
        intUserTimeStep = TOTPTimeStep.Text

        For i As Integer = (0 + intAllowedClockDrift) To (intMaxClockDrift + intAllowedClockDrift)

            Dim blnPasswordValid As Boolean = TOTPPasswordValid(intUserTimeStep, (i * 60))

            ' Did the password validate ?
            If blnPasswordValid Then
                If i = intAllowedClockDrift Or i = (intAllowedClockDrift + 1) Then
                    ' Don't do anything with the sys admins clock drift - we want to keep our clock drift as small as possible
                Else
                    Passwordstate.Authenticate.UpdateUsersTOTPClockDrift(Session("UserID"), i.ToString())
                End If

                blnLoginOK = True
                Exit For
            End If

        Next

        If blnLoginOK Then
            Session("Authenticated") = True
            Session("LoginFailureCount") = 0	' Reset the login failure count

            ' If any of the options for Two-factor authentication have changed, update them now
            Passwordstate.Authenticate.UpdateUsersOTPSettings(Session("UserID"), OTPType.SelectedValue, TOTPTimeStep.Text, HOTPUserCounter.Text, HOTPOTPDigits.Text, OTPSecretKey.Text)

            ' Need to reload some Active Directory user details ...
            Passwordstate.Authenticate.QueryADAuthenticationDetails(Session("UserID"), True, True)

            ' Setting used to define what members in this group can do with their own Active Directory groups
            Passwordstate.SystemSetting.QuerySystemSettings()

            ' set last login date/time
            Passwordstate.User.UpdateLastLoginDate(Session("UserID"))  ' this could be set in global.asax ? 

            ' Is there a refferal URL we need to redirect back too ?
            If Request.QueryString.ToString() = "" Then
                Response.Redirect("/")
            Else
                Response.Redirect("/default.aspx?" & Request.QueryString.ToString())
            End If
        Else
            Passwordstate.Authenticate.SendFailedLoginAttemptAlert(Session("UserID"), "One-Time Password")   ' Send an e-mail if it's been configured to do so - overkill ?
            strMessage = "Login failed - One-Time Password is incorrect."

            Session("Authenticated") = ""
            Session("HomePage_Records") = Nothing
            Counter = 0

            StatusLabel.ForeColor = System.Drawing.Color.Red
            Timer1.Enabled = True   ' we will keep firing until 6 seconds after failed password
        End If

        ' Encode the message (bug - 2494)
        StatusLabel.Text = HttpUtility.HtmlEncode(strMessage)

    End Sub

    Function TOTPPasswordValid(ByVal TimeStep As Integer, ByVal ClockDrift As Integer) As Boolean

        Dim strSecret As String = OTPSecretKey.Text
        Dim strEnteredOTP As String = OneTimePassword.Text

        Dim intWindow As Integer
        Dim datCurrentTime As DateTime

        Dim blnFoundOTP As Boolean = False

        Dim key As OathNet.Key = New Key(strSecret)
        Dim intOTPSize As Integer = 6
        Dim totp As OathNet.TimeBasedOtpGenerator = New TimeBasedOtpGenerator(key, intOTPSize)

        ' allow 1 window of extra time to allow for client and server clocks to be non-synchronized 
        Dim intAllowGraceWindow As Integer
        intAllowGraceWindow = 60

        ' data for the OTP calc is normally just unix epoc time but with optional ClockDrift
        datCurrentTime = Common.GetCurrentDateTime()
        datCurrentTime = datCurrentTime.ToUniversalTime.AddSeconds(ClockDrift)
        ' IMPORTANT - Of note here is that despite it's name, we need to remember the DateTime object is a struct not a class. This is why the returned DateTime object from AddSeconds
        ' needs to be assigned to a new DateTime object and why it appears that nothing happens we don't assign.

        Dim TotalSeconds As TimeSpan = TimeSpan.FromSeconds(TimeStep) ' careful about this....

        ' now loop around for the +- window
        For intWindow = -intAllowGraceWindow To intAllowGraceWindow Step 15

            blnFoundOTP = totp.ValidateOtp(strEnteredOTP, datCurrentTime.AddSeconds(intWindow), TotalSeconds, TimeStep)

            If blnFoundOTP Then
                Exit For
            End If

        Next

        Return blnFoundOTP
    End Function


    Sub HOTPAuthentication()

        Dim strMessage As String
        Dim blnLoginOK As Boolean

        strMessage = ""
        blnLoginOK = False

        Dim strSecret As String = OTPSecretKey.Text
        Dim strEnteredOTP As String = OneTimePassword.Text

        Dim blnFoundOTP As Boolean = False
        Dim CurrentOTP As String = ""

        Dim key As OathNet.Key = New Key(strSecret)
        Dim hotp As OathNet.CounterBasedOtpGenerator
        Dim intOTPSize As Integer

        intOTPSize = HOTPOTPDigits.Text    ' should we get this from a drop down box - we can't as once this is configured the user should not be able to change it because it will be out-of-sync with google

        ' There will be a lookahead window to increment the counter if needed to re-sync
        Dim intLookAheadWindowSize As Integer = Session("HOTPLookAheadWindowSize")
        Dim intUserCounter As Integer = HOTPUserCounter.Text

        ' loop around for the X+ window
        For intThisHOTPCounter As Integer = (0 + intUserCounter) To (intLookAheadWindowSize + intUserCounter) Step 1

            If blnFoundOTP = False Then

                hotp = New CounterBasedOtpGenerator(key, intOTPSize)
                CurrentOTP = hotp.GenerateOtp(intThisHOTPCounter)

                If strEnteredOTP = CurrentOTP Then
                    blnLoginOK = True
                    blnFoundOTP = True

                    Passwordstate.Authenticate.UpdateUsersHOTPCounter(Session("UserID"), intThisHOTPCounter.ToString())
                    HOTPUserCounter.Text = intThisHOTPCounter.ToString()    ' so that the settings stored below keep the matched counter
                    Exit For
                End If

            End If

        Next

        ' Final step, drop the admin a mesage if the login is not successful
        If blnLoginOK Then
            Session("Authenticated") = True
            Session("LoginFailureCount") = 0	' Reset the login failure count

            ' If any of the options for Two-factor authentication have changed, update them now
            Passwordstate.Authenticate.UpdateUsersOTPSettings(Session("UserID"), OTPType.SelectedValue, TOTPTimeStep.Text, HOTPUserCounter.Text, HOTPOTPDigits.Text, OTPSecretKey.Text)

            ' Need to reload some Active Directory user details ...
            Passwordstate.Authenticate.QueryADAuthenticationDetails(Session("UserID"), True, True)

            ' Setting used to define what members in this group can do with their own Active Directory groups
            Passwordstate.SystemSetting.QuerySystemSettings()

            Passwordstate.User.UpdateLastLoginDate(Session("UserID"))
            ' Is there a refferal URL we need to redirect back too ?
            If Request.QueryString.ToString() = "" Then
                Response.Redirect("/")
            Else
                Response.Redirect("/default.aspx?" & Request.QueryString.ToString())
            End If

        Else
            Passwordstate.Authenticate.SendFailedLoginAttemptAlert(Session("UserID"), "One-Time Password")   ' Send an e-mail if it's been configured to do so - overkill ?
            strMessage = "Login failed - One-Time Password is incorrect."

            Session("Authenticated") = ""
            Session("HomePage_Records") = Nothing
            Counter = 0

            StatusLabel.ForeColor = System.Drawing.Color.Red
            Timer1.Enabled = True   ' we will keep firing until 6 seconds after failed password
        End If

        ' Encode the message (bug - 2494)
        StatusLabel.Text = HttpUtility.HtmlEncode(strMessage)

    End Sub

#Region "Timer1_Tick"

    Protected Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        Counter = Counter + 1
        If Counter = 6 Then
            StatusLabel.Text = "Status: Awaiting Login"
            StatusLabel.ForeColor = System.Drawing.Color.FromArgb(&H77, &H77, &H77)
        End If
    End Sub

#End Region

End Class
