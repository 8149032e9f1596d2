''' <summary>
''' Drives the page as a browser does: signs in with Basic auth, keeps cookies, and posts back the
''' form's enabled fields with __EVENTTARGET set. Redirects are not followed.
''' </summary>
Public Class Browser
    Public Const PageUrl As String = "http://127.0.0.1:8080/logins/createtopsecretkey.aspx"

    Private ReadOnly _client As HttpClient
    Private _url As String
    Public Html As String
    Public Response As HttpResponseMessage

    Public Sub New(ByVal user As String)
        _client = New HttpClient(New HttpClientHandler() With {.CookieContainer = New CookieContainer(), .AllowAutoRedirect = False})
        Dim credentials As String = Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("DOMAIN\" & user & ":" & user))
        _client.DefaultRequestHeaders.Authorization = New Headers.AuthenticationHeaderValue("Basic", credentials)
    End Sub

    Public Sub Open(Optional ByVal query As String = "")
        _url = PageUrl & query
        Receive(_client.GetAsync(_url).Result)
    End Sub

    ''' <summary>Posts the form back as a click on target would, with fields given as name, value pairs.</summary>
    Public Sub PostBack(ByVal target As String, ByVal ParamArray fields() As String)
        Dim form As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(Html, "<input [^>]*>")
            If Not input.Value.Contains("disabled=") Then form(Attribute(input.Value, "name")) = WebUtility.HtmlDecode(Attribute(input.Value, "value"))
        Next
        Dim selected As Match = Regex.Match(Html, "<select name=""(\w+)""[\s\S]*?<option value=""(\w*)"" selected=")
        If selected.Success Then form(selected.Groups(1).Value) = selected.Groups(2).Value
        form("__EVENTTARGET") = target
        For i As Integer = 0 To fields.Length - 1 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        Receive(_client.PostAsync(_url, New FormUrlEncodedContent(form)).Result)
    End Sub

    Private Sub Receive(ByVal message As HttpResponseMessage)
        Response = message
        Html = message.Content.ReadAsStringAsync().Result
    End Sub

    ''' <summary>The opening tag of the element with that id.</summary>
    Public Function Element(ByVal id As String) As String
        Return Regex.Match(Html, "<\w+ [^>]*id=""" & id & """[^>]*>").Value
    End Function

    Public Function Value(ByVal id As String) As String
        Return Attribute(Element(id), "value")
    End Function

    Public Function IsDisabled(ByVal id As String) As Boolean
        Return Element(id).Contains("disabled=")
    End Function

    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        Return Regex.Match(tag, " " & name & "=""([^""]*)""").Groups(1).Value
    End Function
End Class
