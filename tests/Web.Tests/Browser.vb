Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

' What the HTTP tests do as a browser: keeps the cookies (the session), follows redirects, and
' posts the form of the page last read as a browser does: its hidden fields (__VIEWSTATE, ...),
' text fields, checked boxes, the chosen option of each list and the text areas, then the fields
' typed in (a Nothing value takes a field out, as unticking a box does) and the submit button's
' name and value, or the control a link posts back for (__EVENTTARGET, __EVENTARGUMENT), or a file.
Public Class Browser
    Public Shared ReadOnly Root As String = "http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("PORT"), "8090") & "/"
    Private ReadOnly cookies As New CookieContainer()
    ' Where the last request landed, after the redirects, the page it got there, its bytes and headers.
    Public Url As String
    Public Html As String
    Public Bytes As Byte()
    Public Headers As WebHeaderCollection
    Public Status As Integer
    ' Joins the values of a field sent more than once (a list of many choices): Browser.Many.
    Public Const Many As String = ChrW(0)

    ' A cookie the page's script would set (the test browser runs no script).
    Public Sub Cookie(ByVal name As String, ByVal value As String)
        cookies.Add(New Uri(Root), New System.Net.Cookie(name, value, "/"))
    End Sub

    Public Function [Get](ByVal path As String) As String
        Return Send(New Uri(New Uri(Root), path), Nothing, Nothing)
    End Function

    ' fields are name, value, name, value ...
    Public Function Post(ByVal button As String, ByVal ParamArray fields() As String) As String
        Dim form As Dictionary(Of String, String) = Fill(fields)
        If button IsNot Nothing Then form(button) = Attr(Regex.Match(Html, "<input[^>]*\sname=""" & Regex.Escape(button) & """[^>]*>").Value, "value")
        Return Submit(form, Nothing)
    End Function

    ' A link or a control that posts back: javascript:__doPostBack('target','argument').
    Public Function PostBack(ByVal target As String, ByVal argument As String, ByVal ParamArray fields() As String) As String
        Dim form As Dictionary(Of String, String) = Fill(fields)
        form("__EVENTTARGET") = target
        form("__EVENTARGUMENT") = argument
        Return Submit(form, Nothing)
    End Function

    ' Posts the form with a file chosen in the file field fileField, and the submit button.
    Public Function Upload(ByVal button As String, ByVal fileField As String, ByVal fileName As String, ByVal content As Byte(), ByVal ParamArray fields() As String) As String
        Dim form As Dictionary(Of String, String) = Fill(fields)
        If button IsNot Nothing Then form(button) = Attr(Regex.Match(Html, "<input[^>]*\sname=""" & Regex.Escape(button) & """[^>]*>").Value, "value")
        Return Submit(form, Tuple.Create(fileField, fileName, content))
    End Function

    ' The form's fields as the browser would send them, with the typed ones over them.
    Private Function Fill(ByVal fields() As String) As Dictionary(Of String, String)
        Dim form As New Dictionary(Of String, String)
        Dim html As String = Regex.Match(Me.Html, "<form[\s\S]*?</form>", RegexOptions.IgnoreCase).Value
        If html = "" Then html = Me.Html
        For Each m As Match In Regex.Matches(html, "<input[^>]*>|<select[\s\S]*?</select>|<textarea[^>]*>[\s\S]*?</textarea>", RegexOptions.IgnoreCase)
            Dim tag As String = Regex.Match(m.Value, "^<[^>]*>").Value
            Dim name As String = Attr(tag, "name")
            If name = "" OrElse Regex.IsMatch(tag, "\sdisabled(=|\s|>|/)", RegexOptions.IgnoreCase) Then Continue For
            If m.Value.StartsWith("<select", StringComparison.OrdinalIgnoreCase) Then
                Dim options As MatchCollection = Regex.Matches(m.Value, "<option([^>]*)>([^<]*)", RegexOptions.IgnoreCase)
                If Regex.IsMatch(tag, "\smultiple", RegexOptions.IgnoreCase) Then
                    ' A list of many choices sends each chosen one (joined here by Many), none when none is.
                    Dim values As New List(Of String)
                    For Each o As Match In options
                        If Regex.IsMatch(o.Groups(1).Value, "\sselected", RegexOptions.IgnoreCase) Then values.Add(Attr("<" & o.Groups(1).Value, "value"))
                    Next
                    If values.Count > 0 Then form(name) = String.Join(Many, values)
                    Continue For
                End If
                Dim chosen As Match = Nothing
                For Each o As Match In options
                    If chosen Is Nothing OrElse Regex.IsMatch(o.Groups(1).Value, "\sselected", RegexOptions.IgnoreCase) AndAlso Not Regex.IsMatch(chosen.Groups(1).Value, "\sselected", RegexOptions.IgnoreCase) Then chosen = o
                Next
                If chosen IsNot Nothing Then
                    form(name) = If(Regex.IsMatch(chosen.Groups(1).Value, "\svalue=", RegexOptions.IgnoreCase), Attr("<" & chosen.Groups(1).Value, "value"), WebUtility.HtmlDecode(chosen.Groups(2).Value.Trim()))
                End If
            ElseIf m.Value.StartsWith("<textarea", StringComparison.OrdinalIgnoreCase) Then
                form(name) = WebUtility.HtmlDecode(Regex.Replace(Regex.Replace(m.Value, "^<[^>]*>", ""), "</textarea>$", "", RegexOptions.IgnoreCase)).TrimStart(ChrW(10), ChrW(13))
            Else
                Dim type As String = Attr(tag, "type").ToLowerInvariant()
                Select Case type
                    Case "submit", "button", "image", "reset", "file"
                    Case "checkbox", "radio"
                        If Regex.IsMatch(tag, "\schecked", RegexOptions.IgnoreCase) Then form(name) = If(Regex.IsMatch(tag, "\svalue=", RegexOptions.IgnoreCase), Attr(tag, "value"), "on")
                    Case Else
                        form(name) = Attr(tag, "value")
                End Select
            End If
        Next
        For i As Integer = 0 To fields.Length - 2 Step 2
            If fields(i + 1) Is Nothing Then form.Remove(fields(i)) Else form(fields(i)) = fields(i + 1)
        Next
        Return form
    End Function

    Private Function Submit(ByVal form As Dictionary(Of String, String), ByVal file As Tuple(Of String, String, Byte())) As String
        Dim action As String = Attr(Regex.Match(Html, "<form[^>]*>", RegexOptions.IgnoreCase).Value, "action")
        Dim address As New Uri(New Uri(Url), action)
        If file Is Nothing Then
            Dim body As New StringBuilder()
            For Each kv In form
                For Each v As String In kv.Value.Split({Many}, StringSplitOptions.None)
                    body.Append(If(body.Length = 0, "", "&")).Append(Escape(kv.Key)).Append("=").Append(Escape(v))
                Next
            Next
            Return Send(address, Encoding.UTF8.GetBytes(body.ToString()), "application/x-www-form-urlencoded")
        End If
        Dim boundary As String = "----form" & DateTime.Now.Ticks.ToString("x")
        Dim ms As New MemoryStream()
        Dim put = Sub(s As String)
                      Dim b As Byte() = Encoding.UTF8.GetBytes(s)
                      ms.Write(b, 0, b.Length)
                  End Sub
        For Each kv In form
            For Each v As String In kv.Value.Split({Many}, StringSplitOptions.None)
                put("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""" & kv.Key & """" & vbCrLf & vbCrLf & v & vbCrLf)
            Next
        Next
        put("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=""" & file.Item1 & """; filename=""" & file.Item2 & """" & vbCrLf & "Content-Type: application/octet-stream" & vbCrLf & vbCrLf)
        ms.Write(file.Item3, 0, file.Item3.Length)
        put(vbCrLf & "--" & boundary & "--" & vbCrLf)
        Return Send(address, ms.ToArray(), "multipart/form-data; boundary=" & boundary)
    End Function

    ' Uri.EscapeDataString refuses long texts (a large __VIEWSTATE): they are escaped in pieces.
    Private Shared Function Escape(ByVal s As String) As String
        Dim sb As New StringBuilder()
        For i As Integer = 0 To s.Length - 1 Step 30000
            sb.Append(Uri.EscapeDataString(s.Substring(i, Math.Min(30000, s.Length - i))))
        Next
        Return sb.ToString()
    End Function

    Private Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        Dim m As Match = Regex.Match(tag, "\s" & name & "=(""([^""]*)""|'([^']*)')", RegexOptions.IgnoreCase)
        Return WebUtility.HtmlDecode(m.Groups(2).Value & m.Groups(3).Value)
    End Function

    Private Function Send(ByVal address As Uri, ByVal body As Byte(), ByVal contentType As String) As String
        Dim request As HttpWebRequest = CType(WebRequest.Create(address), HttpWebRequest)
        request.CookieContainer = cookies
        ' Redirects are followed below, as a browser does: it reads a Location's bytes as UTF-8.
        request.AllowAutoRedirect = False
        ' As a browser does, the page last read is the referrer of the next request.
        If Url IsNot Nothing Then request.Referer = Url
        request.UserAgent = "Mozilla/5.0 (Web.Tests)"
        request.Timeout = 300000
        If body IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = contentType
            request.ContentLength = body.Length
            Using s As Stream = request.GetRequestStream()
                s.Write(body, 0, body.Length)
            End Using
        End If
        Dim response As HttpWebResponse
        Try
            response = CType(request.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            ' An error page (500) is read like any other: the tests look at what it says.
            response = CType(ex.Response, HttpWebResponse)
        End Try
        Dim location As String = response.Headers("Location")
        If CInt(response.StatusCode) >= 300 AndAlso CInt(response.StatusCode) < 400 AndAlso location IsNot Nothing Then
            response.Close()
            Return Send(New Uri(address, Encoding.UTF8.GetString(Encoding.GetEncoding(28591).GetBytes(location))), Nothing, Nothing)
        End If
        Using ms As New MemoryStream()
            response.GetResponseStream().CopyTo(ms)
            Bytes = ms.ToArray()
        End Using
        Url = response.ResponseUri.AbsoluteUri
        Headers = response.Headers
        Status = CInt(response.StatusCode)
        Html = Encoding.UTF8.GetString(Bytes)
        response.Close()
        Return Html
    End Function
End Class
