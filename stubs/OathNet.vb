' Stand-in for OathNet, which no registry here serves: only the members the page calls, handing the
' OTP maths (RFC 4226 and RFC 6238) on to the Otp.NET package.
Namespace OathNet

    Public Class Key
        Friend ReadOnly Bytes As Byte()

        ''' <summary>The secret key as a Base32 string.</summary>
        Public Sub New(ByVal secret As String)
            Bytes = OtpNet.Base32Encoding.ToBytes(secret)
        End Sub
    End Class

    Public Class CounterBasedOtpGenerator
        Private ReadOnly _hotp As OtpNet.Hotp

        Public Sub New(ByVal secretKey As Key, ByVal digits As Integer)
            _hotp = New OtpNet.Hotp(secretKey.Bytes, OtpNet.OtpHashMode.Sha1, digits)
        End Sub

        Public Function GenerateOtp(ByVal counter As Long) As String
            Return _hotp.ComputeHOTP(counter)
        End Function
    End Class

    Public Class TimeBasedOtpGenerator
        Private ReadOnly _secretKey As Key
        Private ReadOnly _digits As Integer

        Public Sub New(ByVal secretKey As Key, ByVal digits As Integer)
            _secretKey = secretKey
            _digits = digits
        End Sub

        ''' <summary>
        ''' True when otp is the code of the time step that time (UTC) falls in. Both timeStep and
        ''' timeStepSeconds carry the length of a step; no window is added around it.
        ''' </summary>
        Public Function ValidateOtp(ByVal otp As String, ByVal time As DateTime, ByVal timeStep As TimeSpan, ByVal timeStepSeconds As Integer) As Boolean
            Dim totp As New OtpNet.Totp(_secretKey.Bytes, CInt(timeStep.TotalSeconds), OtpNet.OtpHashMode.Sha1, _digits, Nothing)
            Return totp.ComputeTotp(time) = otp
        End Function
    End Class

End Namespace
