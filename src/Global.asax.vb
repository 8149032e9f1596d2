Public Class Global_asax
    Inherits System.Web.HttpApplication

    ''' <summary>
    ''' The host signs the user in (IIS hands the name on as LOGON_USER); the session starts with that
    ''' name and the system settings.
    ''' </summary>
    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        Session("UserID") = Request.ServerVariables("LOGON_USER")
        SystemSetting.QuerySystemSettings()
    End Sub

End Class
