Namespace Passwordstate

    Public Class Authenticate

        ''' <summary>
        ''' Copies the user's five OTP columns into the session under their column names through
        ''' QueryIntoSession. When no row matches, the session keeps its earlier values, and a NULL
        ''' column becomes an empty string.
        ''' </summary>
        Public Shared Sub QueryUsersOTPSettings(ByVal UserID As String)
            QueryIntoSession("SELECT OTPType, TOTPTimeStep, HOTPUserCounter, HOTPOTPDigits, TOTPClockDrift FROM Users WHERE UserID = @p0", UserID)
        End Sub

        Public Shared Sub UpdateUsersOTPSettings(ByVal UserID As String, ByVal OTPType As String, ByVal TOTPTimeStep As String, ByVal HOTPUserCounter As String, ByVal HOTPOTPDigits As String, ByVal OTPSecretKey As String)
            Execute("UPDATE Users SET OTPType = @p1, TOTPTimeStep = @p2, HOTPUserCounter = @p3, HOTPOTPDigits = @p4, OTPSecretKey = @p5 WHERE UserID = @p0", UserID, OTPType, TOTPTimeStep, HOTPUserCounter, HOTPOTPDigits, OTPSecretKey)
        End Sub

        Public Shared Sub UpdateUsersTOTPClockDrift(ByVal UserID As String, ByVal TOTPClockDrift As String)
            Execute("UPDATE Users SET TOTPClockDrift = @p1 WHERE UserID = @p0", UserID, TOTPClockDrift)
        End Sub

        ''' <summary>
        ''' Only the counter changes; the tests read back the counter of the code that was accepted.
        ''' </summary>
        Public Shared Sub UpdateUsersHOTPCounter(ByVal UserID As String, ByVal HOTPUserCounter As String)
            Execute("UPDATE Users SET HOTPUserCounter = @p1 WHERE UserID = @p0", UserID, HOTPUserCounter)
        End Sub

        ''' <summary>
        ''' Reloads the user's directory details into the session. The directory is a host not here:
        ''' the users table's columns stand in for it.
        ''' </summary>
        Public Shared Sub QueryADAuthenticationDetails(ByVal UserID As String, ByVal blnOption1 As Boolean, ByVal blnOption2 As Boolean)
            QueryIntoSession("SELECT FullName, EmailAddress FROM Users WHERE UserID = @p0", UserID)
        End Sub

        ''' <summary>Mails the alert address of the system settings, when one is set.</summary>
        Public Shared Sub SendFailedLoginAttemptAlert(ByVal UserID As String, ByVal strFailedStep As String)
            Dim strAddress As String = HttpContext.Current.Session("FailedLoginAlertEmail")
            ' The session value comes from QuerySystemSettings, which stores a NULL column as an
            ' empty string. VB's = also treats Nothing as equal to an empty string, so an unset
            ' address sends no mail.
            If strAddress = "" Then Return

            Using mail As New MailMessage(), client As New SmtpClient()
                ' Mono's SmtpClient does not take the delivery method and pickup folder from web.config.
                Dim smtp As SmtpSection = ConfigurationManager.GetSection("system.net/mailSettings/smtp")
                client.DeliveryMethod = smtp.DeliveryMethod
                client.PickupDirectoryLocation = smtp.SpecifiedPickupDirectory.PickupDirectoryLocation
                mail.To.Add(strAddress)
                mail.Subject = "Failed login attempt"
                ' The step name and the server's local time from Common.GetCurrentDateTime fill
                ' the body, and the tests look for the user ID in the delivered message.
                mail.Body = String.Format("The user {0} failed the {1} step of a login at {2}.", UserID, strFailedStep, Common.GetCurrentDateTime())
                client.Send(mail)
            End Using
        End Sub

    End Class

End Namespace
