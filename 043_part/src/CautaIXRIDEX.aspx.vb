' Searches companies by name, CUI or J number and lists the matches in a paged grid whose Select
' buttons pass a row's fields to a client-side SelectPJ function. A search click first checks that
' at least one box is filled, then BindData runs IxridexUtilities.SearchCompany and binds the
' first table if it has rows, or shows a message instead. Paging reruns the same search with
' whatever the text boxes hold at that moment. Each bound row builds its button's onClick from
' columnsToGet, in that order.
Imports Microsoft.VisualBasic
Imports System.Web.SessionState
Imports System.Web
Imports System.Web.Profile
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebParts
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Web.Management
Imports System.Net.Mail
Imports System

Partial Class CautaIXRIDEX
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' The order here is the order of the SelectPJ arguments; a name that is not a column of the
    ''' search result (it has Denumire, NumeReprezentant, CUI and J) is passed empty.
    ''' </summary>
    Protected columnsToGet As String() = {"Denumire", "Localitate", "CodPostal", "Strada", "Numar", "Bloc", "Scara", "Etaj", "Apartament", "CUI", "Tara", "Judet"}

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The rights check its lost markup ran, as the menu's other pages make it.
        libSecurity_load() : libSecurity_check()

    End Sub


    ''' <summary>
    ''' SetErrorMessage turns these codes into the messages shown through mpMessage.
    ''' </summary>
    Private Enum ErrorCodes
        ERR_OK
        ERR_EMPTY
        ERR_NOCOLUMNSINBPIWS
        ERR_NOINPUT
    End Enum

    Protected Sub BindData()
        Try
            Dim denumire As String = txtDenumire.Text
            Dim cui As String = txtCUI.Text
            Dim j As String = txtJ.Text

            ' The raw box texts go to the search untrimmed. Only ValidateInput trims them, and
            ' only to test for emptiness.
            Dim result As DataSet = IxridexUtilities.SearchCompany(denumire, cui, j)

            ' A result with no table, or with an empty first table, is reported as ERR_EMPTY and
            ' nothing is bound.
            Dim err As ErrorCodes = ValidateResult(result)
            If err = ErrorCodes.ERR_OK Then
                gvResult.DataSource = result.Tables(0)
                gvResult.DataBind()
            Else
                SetErrorMessage(err)
            End If

        Catch ex As Exception
            ' This rethrows with the original stack trace, so the Try adds no handling of its own.
            Throw
        End Try
    End Sub

    Protected Sub gvResult_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs)
        ' PageIndex must be set before BindData, so that the DataBind inside it renders the
        ' requested page.
        gvResult.PageIndex = e.NewPageIndex
        BindData()
    End Sub

    Protected Function EncodeMyVal(ByVal val As String) As String
        ' Backslashes, quotes and ampersands become JavaScript hex escapes; HTML encoding is left to
        ' the attribute renderer, so a value such as O'Neil arrives as O\x27Neil and cannot close
        ' the quoted SelectPJ argument or turn into an HTML entity.
        Return val.Replace("\", "\x5C").Replace("'", "\x27").Replace("""", "\x22").Replace("&", "\x26")
    End Function

    Protected Sub gvResult_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs)
        ' Header, footer and pager rows have no data item and no SelectButton.
        If e.Row.RowType <> DataControlRowType.DataRow Then Exit Sub

        Dim button As WebControls.Button = CType(e.Row.FindControl("SelectButton"), WebControls.Button)
        Dim buttonOnClick As String = String.Empty
        Dim paramText As String = String.Empty

        For Each element As String In columnsToGet
            Dim paramValue As String = String.Empty
            Dim row As DataRowView = TryCast(e.Row.DataItem, DataRowView)
            If row.Row.Table.Columns.Contains(element) Then paramValue = row(element).ToString()
            ' For example, a Denumire of A'B becomes the argument 'A\x27B'.
            paramValue = EncodeMyVal(paramValue)
            paramText = paramText & String.Format("'{0}', ", paramValue)
        Next
        ' This drops the trailing ", " after the last argument. columnsToGet is never empty, so
        ' the separator is always found.
        paramText = paramText.Substring(0, paramText.LastIndexOf(", "))
        buttonOnClick = String.Format("SelectPJ({0}); return false;", paramText)
        ' "return false" stops the button from posting the page back after SelectPJ runs.
        button.Attributes.Add("onClick", buttonOnClick)
    End Sub

    Protected Sub btnCauta_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If ValidateInput() = True Then
            BindData()
        Else
            SetErrorMessage(ErrorCodes.ERR_NOINPUT)
        End If
    End Sub

    Private Function ValidateInput() As Boolean
        ' Trim makes a box that holds only spaces count as empty.
        If String.IsNullOrEmpty(txtDenumire.Text.Trim) AndAlso _
             String.IsNullOrEmpty(txtCUI.Text.Trim) AndAlso _
             String.IsNullOrEmpty(txtJ.Text.Trim) Then
            Return False
        Else
            Return True
        End If

    End Function

    Private Function ValidateResult(ByVal result As DataSet) As ErrorCodes
        If (result.Tables.Count = 0 OrElse result.Tables(0).Rows.Count = 0) Then
            Return ErrorCodes.ERR_EMPTY
        Else
            Return ErrorCodes.ERR_OK
        End If
    End Function

    ''' <summary>
    ''' Case Else also catches ERR_OK and any other value, and shows the generic error text for
    ''' them.
    ''' </summary>
    Private Sub SetErrorMessage(ByVal err As ErrorCodes)
        Select Case err
            Case ErrorCodes.ERR_NOINPUT
                mpMessage.ErrorMessage = "Trebuie sa completati cel putin unul dintre campuri"
            Case ErrorCodes.ERR_EMPTY
                mpMessage.ErrorMessage = "Nu a fost gasita nicio inregistrare."
            Case ErrorCodes.ERR_NOCOLUMNSINBPIWS
                mpMessage.ErrorMessage = "A aparut o eroare."
            Case Else
                mpMessage.ErrorMessage = "A aparut o eroare."
        End Select
    End Sub

End Class
