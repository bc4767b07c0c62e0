Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

' What the HTTP tests do as a browser: keeps the cookies (the session), follows redirects, and
' posts the form of the page last read with its hidden fields (__VIEWSTATE, __EVENTVALIDATION,
' __VIEWSTATEGENERATOR), the fields typed in and the submit button's name and value.
Public Class Browser
    Public Shared ReadOnly Root As String = "http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("PORT"), "8090") & "/"
    Private ReadOnly cookies As New CookieContainer()
    ' Where the last request landed, after the redirects, and the page it got there.
    Public Url As String
    Public Html As String

    Public Function [Get](ByVal path As String) As String
        Return Send(New Uri(New Uri(Root), path), Nothing)
    End Function

    ' fields are name, value, name, value ...
    Public Function Post(ByVal button As String, ByVal ParamArray fields() As String) As String
        Dim form As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input[^>]*>", RegexOptions.IgnoreCase)
            If Attr(m.Value, "type") = "hidden" Then form(Attr(m.Value, "name")) = Attr(m.Value, "value")
        Next
        For i As Integer = 0 To fields.Length - 2 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        form(button) = Attr(Regex.Match(Html, "<input[^>]*\sname=""" & Regex.Escape(button) & """[^>]*>").Value, "value")
        Dim body As New StringBuilder()
        For Each kv In form
            body.Append(If(body.Length = 0, "", "&")).Append(Uri.EscapeDataString(kv.Key)).Append("=").Append(Uri.EscapeDataString(kv.Value))
        Next
        Dim action As String = Attr(Regex.Match(Html, "<form[^>]*>", RegexOptions.IgnoreCase).Value, "action")
        Return Send(New Uri(New Uri(Url), action), body.ToString())
    End Function

    Private Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(tag, "\s" & name & "=""([^""]*)""", RegexOptions.IgnoreCase).Groups(1).Value)
    End Function

    Private Function Send(ByVal address As Uri, ByVal body As String) As String
        Dim request As HttpWebRequest = CType(WebRequest.Create(address), HttpWebRequest)
        request.CookieContainer = cookies
        request.AllowAutoRedirect = True
        request.Timeout = 300000
        If body IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(body)
            request.ContentLength = bytes.Length
            Using s As Stream = request.GetRequestStream()
                s.Write(bytes, 0, bytes.Length)
            End Using
        End If
        Dim response As HttpWebResponse
        Try
            response = CType(request.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            ' An error page (500) is read like any other: the tests look at what it says.
            response = CType(ex.Response, HttpWebResponse)
        End Try
        Using reader As New StreamReader(response.GetResponseStream(), Encoding.UTF8)
            Url = response.ResponseUri.AbsoluteUri
            Html = reader.ReadToEnd()
        End Using
        response.Close()
        Return Html
    End Function
End Class
