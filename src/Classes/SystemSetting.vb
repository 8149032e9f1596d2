Namespace Passwordstate

    Public Class SystemSetting

        ''' <summary>Loads the one row of system settings into the session under the column names.</summary>
        Public Shared Sub QuerySystemSettings()
            QueryIntoSession("SELECT * FROM SystemSettings")
        End Sub

        ''' <summary>While maintenance mode is on, a plain notice is sent in place of the page.</summary>
        Public Shared Sub CheckMaintenanceModeStatus(ByVal blnOption As Boolean)
            If HttpContext.Current.Session("MaintenanceMode") = 1 Then
                Dim response As HttpResponse = HttpContext.Current.Response
                response.Clear()
                response.Write("The site is down for maintenance. Please try again later.")
                response.End()
            End If
        End Sub

    End Class

End Namespace
