Imports System.Web

''' <summary>
''' The hidden fields a page writes into its divHiddenFields, so that the next post carries them
''' back (read with GetParamValue).
''' </summary>
Public Class clHiddenParametersList
    Private _fields As New List(Of KeyValuePair(Of String, String))

    Public Sub resetList()
        _fields.Clear()
    End Sub

    Public Sub add(ByVal name As String, ByVal value As Object)
        _fields.Add(New KeyValuePair(Of String, String)(name, Convert.ToString(value)))
    End Sub

    ''' <summary>
    ''' One input per field, in the order added, e.g. add("id_dosar", 5) gives
    ''' &lt;input type="hidden" id="id_dosar" name="id_dosar" value="5" /&gt;.
    ''' </summary>
    Public Function getHtmlHiddenFields() As String
        Dim html As New System.Text.StringBuilder
        For Each field As KeyValuePair(Of String, String) In _fields
            html.Append("<input type=""hidden"" id=""" & HttpUtility.HtmlAttributeEncode(field.Key) & """ name=""" & HttpUtility.HtmlAttributeEncode(field.Key) & """ value=""" & HttpUtility.HtmlAttributeEncode(field.Value) & """ />" & vbCrLf)
        Next
        Return html.ToString()
    End Function
End Class
