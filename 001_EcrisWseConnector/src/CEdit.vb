''' <summary>
''' Writes a centered text input into the page's response, with name, value, width and any extra
''' attributes inserted verbatim into the markup.
''' </summary>
Public Class CEdit
    Private myPage As PageBase
    Public Sub New(ByRef _page As PageBase)
        myPage = _page

    End Sub
    Public Sub WriteEditEx(ByVal nume, ByVal valoare, ByVal lat, ByVal ceva)
        myPage.Response.Write("<input " & ceva & " type=""Text"" name=""" & nume & """ value=""" & valoare & """ size= """ & lat & """ style=""text-align:center; background-color: #FFFCF0;"">")
    End Sub
    Public Sub WriteEdit(ByVal nume, ByVal valoare, ByVal lat)
        WriteEditEx(nume, valoare, lat, "")
    End Sub

End Class
