''' <summary>
''' Each test drives the running site (the README's start command) over HTTP on a data file made
''' anew from the schema. One test for each thing the page does, then the rules those rest on.
''' </summary>
Public Class PageTests
    ''' <summary>
    ''' The Base32 secret the tests post as OTPSecretKey and also hand to Otp.NET, so the codes
    ''' computed here match the ones the site checks.
    ''' </summary>
    Private Const Key As String = "JBSWY3DPEHPK3PXP"
    ''' <summary>
    ''' The folder where delivered alert mails land as files; the mail test counts its files before
    ''' and after a failure.
    ''' </summary>
    Private Const MailFolder As String = "/tmp/otp-site-mail"
    ''' <summary>
    ''' Resolved from the test output directory, two levels up, into the site's App_Data, so the
    ''' tests and the running site share one site.db and schema.sql.
    ''' </summary>
    Private Shared ReadOnly DataFolder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../src/App_Data/")

    Public Sub New()
        ' xUnit builds a new instance for every test, so each test starts with both tables dropped
        ' and rebuilt from schema.sql with its seeded rows.
        Sql("DROP TABLE IF EXISTS Users; DROP TABLE IF EXISTS SystemSettings; " & File.ReadAllText(DataFolder & "schema.sql"))
    End Sub

    Private Shared Function Sql(ByVal text As String, ByVal ParamArray values() As Object) As Object
        Using connection As New SqliteConnection("Data Source=" & DataFolder & "site.db"), command As SqliteCommand = connection.CreateCommand()
            connection.Open()
            command.CommandText = text
            For i As Integer = 0 To values.Length - 1
                command.Parameters.AddWithValue("@p" & i, values(i))
            Next
            ' ExecuteScalar gives the first column of the first row. SQLite integers come back as
            ' Long (hence 0L, 3L), NULL as DBNull, and dates as strings.
            Return command.ExecuteScalar()
        End Using
    End Function

    Private Shared Function TotpCode(ByVal secondsFromNow As Integer) As String
        ' Uses Otp.NET's defaults (30 s step, 6 digits, SHA1). secondsFromNow shifts the clock, so
        ' TotpCode(345) is the code of the step about 345 s ahead.
        Return New Totp(Base32Encoding.ToBytes(Key)).ComputeTotp(DateTime.UtcNow.AddSeconds(secondsFromNow))
    End Function

    Private Shared Function HotpCode(ByVal counter As Integer) As String
        Return New Hotp(Base32Encoding.ToBytes(Key)).ComputeHOTP(counter)
    End Function

    Private Shared Sub AssertSignedIn(ByVal browser As Browser, ByVal location As String)
        ' A sign-in answers 302 Found. Browser does not follow redirects, so the Location header
        ' can be checked here.
        Assert.Equal(HttpStatusCode.Found, browser.Response.StatusCode)
        Assert.Equal(location, browser.Response.Headers.Location.OriginalString)
    End Sub

    Private Shared Sub AssertLoginFailed(ByVal browser As Browser)
        ' Matches only the red failure text, so the grey awaiting status never passes.
        Assert.Matches("<span id=""StatusLabel"" style=""[^""]*color:Red;[^""]*"">Login failed - One-Time Password is incorrect.</span>", browser.Html)
    End Sub

    <Fact>
    Public Sub OpenPage_ShowsSettingsAndTheUsersOTPSettings()
        ' A background file name is set so the url() path built from it can be checked below.
        Sql("UPDATE SystemSettings SET BackgroundFileName = 'back.jpg'")
        Dim bob As New Browser("bob")
        bob.Open()
        Assert.Matches("<title>\s*Password Vault\s*</title>", bob.Html)
        Assert.Contains("<span id=""DialogTitleLabel"">Password Vault Login</span>", bob.Html)
        Assert.Contains("src=""/images/logos/dialog_logo.png""", bob.Element("Logo"))
        Assert.Contains(".LoginBaseColor { background-color: #5f7f9f; }", bob.Html)
        Assert.Contains("url('/images/logos/back.jpg')", bob.Html)
        ' Bob's seeded row has type 1, which shows with the time step disabled and both counter
        ' fields enabled.
        Assert.Contains("<option value=""1"" selected=""selected"">", bob.Html)
        Assert.True(bob.IsDisabled("TOTPTimeStep"))
        Assert.False(bob.IsDisabled("HOTPUserCounter"))
        Assert.False(bob.IsDisabled("HOTPOTPDigits"))

        ' A stored type 2 (60 s in the data) shows with the 30 s step it forces.
        Dim carol As New Browser("carol")
        carol.Open()
        Assert.Contains("<option value=""2"" selected=""selected"">", carol.Html)
        Assert.Equal("30", carol.Value("TOTPTimeStep"))
        Assert.False(carol.IsDisabled("TOTPTimeStep"))
        Assert.True(carol.IsDisabled("HOTPUserCounter"))
    End Sub

    <Fact>
    Public Sub ChangeTokenType_EnablesItsFields()
        ' A non-default step shows that the page displays the stored value until the type changes,
        ' and then replaces it with 30.
        Sql("UPDATE Users SET TOTPTimeStep = 45 WHERE UserID = 'DOMAIN\bob'")
        Dim bob As New Browser("bob")
        bob.Open()
        Assert.Equal("45", bob.Value("TOTPTimeStep"))
        ' The target OTPType stands for the drop-down's change postback, and the field sends 2 in
        ' place of the selected option.
        bob.PostBack("OTPType", "OTPType", "2")
        Assert.Contains("<option value=""2"" selected=""selected"">", bob.Html)
        Assert.Equal("30", bob.Value("TOTPTimeStep"))
        Assert.False(bob.IsDisabled("TOTPTimeStep"))
        Assert.True(bob.IsDisabled("HOTPUserCounter"))
        Assert.True(bob.IsDisabled("HOTPOTPDigits"))
    End Sub

    <Fact>
    Public Sub GenerateKey_ShowsBase32KeyAndQRCode()
        Dim alice As New Browser("alice")
        alice.Open()
        Assert.DoesNotContain("QRCodeDiv", alice.Html)
        alice.PostBack("GenerateOTPSecretButton")
        ' 32 Base32 characters carry 32 × 5 = 160 bits.
        Assert.Matches("^[A-Z2-7]{32}$", alice.Value("OTPSecretKey"))
        Assert.Matches("<div id=""QRCodeDiv"">\s*<div id=""OTPBarcode""[^>]*>\s*<svg ", alice.Html)
    End Sub

    <Fact>
    Public Sub TimeBasedSignIn_WithAGeneratedKey_StoresSettingsAndRedirects()
        Dim alice As New Browser("alice")
        alice.Open()
        alice.PostBack("GenerateOTPSecretButton")
        Dim generated As String = alice.Value("OTPSecretKey")
        ' The code is computed from the key read back off the page, so the login succeeds only if
        ' the page kept the generated key across the postback.
        alice.PostBack("LoginButton", "OneTimePassword", New Totp(Base32Encoding.ToBytes(generated)).ComputeTotp())
        AssertSignedIn(alice, "/")
        Assert.Equal(generated, Sql("SELECT OTPSecretKey FROM Users WHERE UserID = 'DOMAIN\alice'"))
        ' A code from the current step stores a drift of 0.
        Assert.Equal(0L, Sql("SELECT TOTPClockDrift FROM Users WHERE UserID = 'DOMAIN\alice'"))
        Assert.IsType(Of String)(Sql("SELECT LastLoginDate FROM Users WHERE UserID = 'DOMAIN\alice'"))
    End Sub

    <Fact>
    Public Sub CounterBasedSignIn_StoresCounterAndRedirectsWithQuery()
        Dim bob As New Browser("bob")
        bob.Open("?page=vault")
        ' The posted counter 3 and the code for counter 3 are accepted and stored. The query
        ' string is carried over: "?page=vault" redirects to "/default.aspx?page=vault", while no
        ' query redirects to "/".
        bob.PostBack("LoginButton", "OTPSecretKey", Key, "HOTPUserCounter", "3", "OneTimePassword", HotpCode(3))
        AssertSignedIn(bob, "/default.aspx?page=vault")
        Assert.Equal(3L, Sql("SELECT HOTPUserCounter FROM Users WHERE UserID = 'DOMAIN\bob'"))
        Assert.IsType(Of String)(Sql("SELECT LastLoginDate FROM Users WHERE UserID = 'DOMAIN\bob'"))
    End Sub

    <Fact>
    Public Sub WrongCode_ShowsFailureAndMailsTheAlertAddress()
        Sql("UPDATE SystemSettings SET FailedLoginAlertEmail = 'security@example.com'")
        ' The folder may not exist before the first mail, and other tests may have left mails, so
        ' only the increase is checked.
        Dim before As Integer = If(Directory.Exists(MailFolder), Directory.GetFiles(MailFolder).Length, 0)
        Dim alice As New Browser("alice")
        alice.Open()
        alice.PostBack("GenerateOTPSecretButton")
        alice.PostBack("LoginButton", "OneTimePassword", "12345")
        AssertLoginFailed(alice)
        ' After a failure the page's timer is enabled, and its client setup carries
        ' "enabled":true; the timer test below relies on this.
        Assert.Contains("""enabled"":true", alice.Html)
        Dim mails() As String = Directory.GetFiles(MailFolder)
        Assert.Equal(before + 1, mails.Length)
        ' The file with the latest write time is the mail this failure sent.
        Dim newest As String = mails.OrderBy(Function(f) File.GetLastWriteTimeUtc(f)).Last()
        Assert.Contains("security@example.com", File.ReadAllText(newest))
        Assert.Contains("DOMAIN\alice", File.ReadAllText(newest))
        ' A failed login leaves LastLoginDate NULL.
        Assert.IsType(Of DBNull)(Sql("SELECT LastLoginDate FROM Users WHERE UserID = 'DOMAIN\alice'"))
    End Sub

    <Fact>
    Public Sub TimerTick_ResetsStatusOnTheSixthTick()
        Dim alice As New Browser("alice")
        alice.Open()
        alice.PostBack("LoginButton", "OTPSecretKey", Key, "OneTimePassword", "12345")
        ' The failure status survives five Timer1 postbacks; only the sixth resets it to the grey
        ' awaiting status.
        For tick As Integer = 1 To 5
            alice.PostBack("Timer1")
        Next
        AssertLoginFailed(alice)
        alice.PostBack("Timer1")
        Assert.Matches("<span id=""StatusLabel"" style=""[^""]*color:#777777;[^""]*"">Status: Awaiting Login</span>", alice.Html)
    End Sub

    <Fact>
    Public Sub HexKey_AlertsAndDoesNotSignIn()
        Dim alice As New Browser("alice")
        alice.Open()
        ' The key passes Common.IsHex. The page answers 200 with an alert, and the status stays
        ' "Awaiting Login" rather than reporting a failed code.
        alice.PostBack("LoginButton", "OTPSecretKey", "0123456789abcDEF", "OneTimePassword", TotpCode(0))
        Assert.Equal(HttpStatusCode.OK, alice.Response.StatusCode)
        Assert.Contains("alert(""The One-Time Password Secret Key appears to be specified in hexidecimal notation", alice.Html)
        Assert.Contains("Status: Awaiting Login", alice.Html)
    End Sub

    <Fact>
    Public Sub ClockDrift_TakesCodesUpToTheMaximumAndStoresTheDrift()
        ' TOTPMaxClockDrift is 5 minutes: each step of drift checks a minute either side.
        Dim alice As New Browser("alice")
        alice.Open()
        ' A code 405 s ahead lies beyond what the drift search reaches and fails. A code 345 s
        ' ahead is found at a drift of 5, which is then stored.
        alice.PostBack("LoginButton", "OTPSecretKey", Key, "OneTimePassword", TotpCode(405))
        AssertLoginFailed(alice)
        alice.PostBack("LoginButton", "OTPSecretKey", Key, "OneTimePassword", TotpCode(345))
        AssertSignedIn(alice, "/")
        Assert.Equal(5L, Sql("SELECT TOTPClockDrift FROM Users WHERE UserID = 'DOMAIN\alice'"))
    End Sub

    <Fact>
    Public Sub LookAheadWindow_TakesCodesUpToTheWindowAndStoresTheCounter()
        ' HOTPLookAheadWindowSize is 10.
        Dim bob As New Browser("bob")
        bob.Open()
        ' From bob's stored counter, counter 11 is past the window of 10 and fails. Counter 10 is
        ' inside it and becomes the stored counter.
        bob.PostBack("LoginButton", "OTPSecretKey", Key, "OneTimePassword", HotpCode(11))
        AssertLoginFailed(bob)
        bob.PostBack("LoginButton", "OTPSecretKey", Key, "OneTimePassword", HotpCode(10))
        AssertSignedIn(bob, "/")
        Assert.Equal(10L, Sql("SELECT HOTPUserCounter FROM Users WHERE UserID = 'DOMAIN\bob'"))
    End Sub

    <Fact>
    Public Sub GeneratedKey_IsSixteenCharactersForType2()
        Dim carol As New Browser("carol")
        carol.Open()
        carol.PostBack("GenerateOTPSecretButton")
        ' 16 Base32 characters carry 16 × 5 = 80 bits, half the 32-character key generated for
        ' alice.
        Assert.Matches("^[A-Z2-7]{16}$", carol.Value("OTPSecretKey"))
    End Sub

    <Fact>
    Public Sub MaintenanceMode_KeepsThePageShut()
        ' With MaintenanceMode 1, CheckMaintenanceModeStatus sends the plain notice in place of
        ' the page, so none of the form's markup appears.
        Sql("UPDATE SystemSettings SET MaintenanceMode = 1")
        Dim alice As New Browser("alice")
        alice.Open()
        Assert.Contains("down for maintenance", alice.Html)
        Assert.DoesNotContain("OTPSecretKey", alice.Html)
    End Sub
End Class
