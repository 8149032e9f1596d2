Namespace Passwordstate

    Public Class Common

        ''' <summary>The login colours of the system settings as a style block.</summary>
        Public Shared Function ReturnCSSStyling() As String
            Dim session As SessionState.HttpSessionState = HttpContext.Current.Session
            ' Colours go in unencoded, and a NULL column, held as an empty string in the session,
            ' leaves an empty declaration. Session value #5f7f9f gives .LoginBaseColor {
            ' background-color: #5f7f9f; }.
            Return "<style type=""text/css"">.LoginBaseColor { background-color: " & session("LoginBaseColor") & "; } .LoginDialogTitleBaseColor { background-color: " & session("LoginDialogTitleBaseColor") & "; }</style>"
        End Function

        Public Shared Function IsHex(ByVal strText As String) As Boolean
            ' False for an empty string; "0123456789abcDEF" matches.
            Return Regex.IsMatch(strText, "^[0-9A-Fa-f]+$")
        End Function

        Public Shared Function GetCurrentDateTime() As DateTime
            Return DateTime.Now
        End Function

    End Class

End Namespace
