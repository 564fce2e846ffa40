Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' Drives the site that the test command started (on PORT) as a browser does: a session cookie,
''' GETs, and postbacks that send back the form's fields with __EVENTTARGET and __EVENTARGUMENT.
''' Redirects are not followed: Location tells where one goes.
''' </summary>
Public Class Browser

    Private ReadOnly Cookies As New CookieContainer
    Private Url As String
    Public Html As String
    Public Location As String

    ''' <summary>Signs UserID in through the sign-in stand-in, when one is given.</summary>
    Public Sub New(Optional ByVal UserID As String = Nothing, Optional ByVal PassiveNode As Boolean = False)
        If UserID IsNot Nothing Then Open("/signin.axd?UserID=" & UserID & If(PassiveNode, "&PassiveNode=True", ""))
    End Sub

    Public Sub Open(ByVal Path As String)
        Url = "http://127.0.0.1:" & Environment.GetEnvironmentVariable("PORT") & Path
        Send(WebRequest.CreateHttp(Url))
    End Sub

    ''' <summary>Fields are given as name, value, name, value...</summary>
    Public Sub PostBack(ByVal Target As String, ByVal Argument As String, ByVal ParamArray Fields As String())
        Dim Form As New Dictionary(Of String, String)
        For Each Input As Match In Regex.Matches(Html, "<input[^>]*name=""([^""]*)""[^>]*>")
            If Input.Value.Contains("type=""radio""") AndAlso Not Input.Value.Contains("checked") Then Continue For
            Form(WebUtility.HtmlDecode(Input.Groups(1).Value)) = WebUtility.HtmlDecode(Regex.Match(Input.Value, "value=""([^""]*)""").Groups(1).Value)
        Next
        Form("__EVENTTARGET") = Target
        Form("__EVENTARGUMENT") = Argument
        For i As Integer = 0 To Fields.Length - 1 Step 2
            Form(Fields(i)) = Fields(i + 1)
        Next
        Dim Request As HttpWebRequest = WebRequest.CreateHttp(Url)
        Request.Method = "POST"
        Request.ContentType = "application/x-www-form-urlencoded"
        Dim Body As Byte() = Text.Encoding.UTF8.GetBytes(String.Join("&", Form.Select(Function(f) Uri.EscapeDataString(f.Key) & "=" & Uri.EscapeDataString(f.Value))))
        Request.GetRequestStream().Write(Body, 0, Body.Length)
        Send(Request)
    End Sub

    Private Sub Send(ByVal Request As HttpWebRequest)
        Request.CookieContainer = Cookies
        Request.AllowAutoRedirect = False
        Dim Response As WebResponse
        Try
            Response = Request.GetResponse()
        Catch ex As WebException When ex.Response IsNot Nothing
            Response = ex.Response
        End Try
        Location = Response.Headers("Location")
        Using Reader As New IO.StreamReader(Response.GetResponseStream())
            Html = Reader.ReadToEnd()
        End Using
    End Sub

End Class
