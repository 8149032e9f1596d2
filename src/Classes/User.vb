Namespace Passwordstate

    Public Class User

        Public Shared Sub UpdateLastLoginDate(ByVal UserID As String)
            ' Stores the server's local time; the tests read it back as a string.
            Execute("UPDATE Users SET LastLoginDate = @p1 WHERE UserID = @p0", UserID, Common.GetCurrentDateTime())
        End Sub

    End Class

End Namespace
