' Runs an administration page that lists, adds, edits and deletes term types, each with a name and
' a start and stop day count. Page_Load reads the posted fields and, when an id is given with no
' action, fills the form from v_L_TipTermen. The button handlers then validate those values, call
' the L_TipTermen_Salveaza or L_TipTermen_Sterge procedure and rebind grdTermen. On success they
' clear the shared fields. Those fields are written as inputs at phCampuri during rendering, after
' any handler has run, so the form shows the values left by the handler.
Imports Microsoft.ApplicationBlocks.Data

Partial Public Class AdminTermenDistribuire
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState
    Protected rs As CSQL_sql
    ''' <summary>
    ''' Untyped, so it holds either the posted text or the value read from the database, and it is
    ''' set to "" after a successful save.
    ''' </summary>
    Protected zile_start
    Protected zile_stop
    ''' <summary>
    ''' Set only by btnSterge_Click when no entry is selected, and it stops that handler before the
    ''' delete runs.
    ''' </summary>
    Protected eroare As Boolean = False
    Protected c_nume As CTitlu_Camp_Form
    Protected c_zile_start As CTitlu_Camp_Form
    Protected c_zile_stop As CTitlu_Camp_Form
    Protected WithEvents phCampuri As Global.System.Web.UI.WebControls.PlaceHolder

    ''' <summary>
    ''' Runs before any button handler, so the handlers work on the values this method reads or
    ''' loads.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The administration's check and log of the request, as its lost markup made them.
        str_date = GetDataAsStringForLogInfo() : LoadAdminSecurity() : CheckAdminSecurity()
        rs = New CSQL_sql(Me.Page)
        c_nume = New CTitlu_Camp_Form(Me.Page)
        c_zile_start = New CTitlu_Camp_Form(Me.Page)
        c_zile_stop = New CTitlu_Camp_Form(Me.Page)
        'verificari
        c_nume.text = "Numele termenului"
        c_zile_start.text = "Zile start"
        c_zile_stop.text = "Zile stop"

        'incarcare date
        actiune = GetParamValue("actiune")
        id_tiptermen = ConvertToInt(GetParamValue("id_tiptermen"))

        ' A non-numeric day count is ignored and the field keeps its default, so ValidateInput has
        ' no posted number to accept.
        If IsNumeric(GetParamValue("zile_start")) Then
            zile_start = GetParamValue("zile_start")
        End If

        If IsNumeric(GetParamValue("zile_stop")) Then
            zile_stop = GetParamValue("zile_stop")
        End If

        nume = GetParamValue("nume")
        ' The fields are not written here but at render time, so a handler that clears the values
        ' changes what the form shows.
        phCampuri.SetRenderMethodDelegate(AddressOf ScrieCampuri)
        Try
            ' An id with an empty action means an entry was picked for editing, so the stored
            ' values replace the posted name and day counts.
            If Utilities.HasValue(id_tiptermen, True) And actiune = "" Then
                str_sql = "SELECT tiptermen, zile_start, zile_stop from v_L_TipTermen WITH(NOLOCK) WHERE " & _
                    "id_tiptermen = " & id_tiptermen
                rs.OpenX(str_sql)
                If Not rs.EOF Then
                    nume = Inloc(rs.Da("tiptermen"))
                    zile_start = rs.Da("zile_start")
                    zile_stop = rs.Da("zile_stop")
                End If
            End If
            ' Released here, so btnModifica_Click must create its own CSQL_sql before reading.
            rs = Nothing
            ' On a postback the grid is bound only by the handler that runs, since the handlers
            ' rebind after they make changes.
            If Not Page.IsPostBack Then
                GridDatabind()
            End If
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub btnAdauga_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If ValidateInput() Then
                Dim s As New CStoredProcSQL(Me.Page)
                s.ProcedureName = "L_TipTermen_Salveaza"
                ' A null id makes the save procedure treat the call as an insert rather than an
                ' update of an existing row.
                s.AddInt("id_tiptermen", DBNull.Value)
                s.AddVarChar("tiptermen", nume, 200)
                s.AddInt("zile_start", zile_start)
                s.AddInt("zile_stop", zile_stop)
                s.Run()
                ' A non-zero return value from the procedure means failure, and the form keeps the
                ' typed values so they can be corrected.
                If s.Param("RetVal") <> 0 Then
                    mpMessage.ErrorMessage = "Nu se poate adăuga termenul."
                Else
                    mpMessage.SuccesfulMessage = "Tipul de termen a fost adăugat."
                    Security_Check.LogAdminOperation(Me, "A", "tiptermen=" & nume & "&zile_start=" & zile_start & "&zile_stop=" & zile_stop)
                    GridDatabind()
                    ' Clearing the id and fields after success makes the form render empty and
                    ' drops the current selection.
                    actiune = ""
                    id_tiptermen = 0
                    nume = ""
                    zile_start = ""
                    zile_stop = ""
                End If

                s = Nothing
            End If
        Catch ex As Exception
            mpMessage.ErrorMessage = "Nu se poate adăuga termenul."
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub btnModifica_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            ' The stored values are read before the save, so the log entry can record both the old
            ' and the new values.
            Dim paramVechi As String = ""
            If Utilities.HasValue(id_tiptermen, True) Then
                str_sql = "SELECT tiptermen, zile_start, zile_stop from v_L_TipTermen WITH(NOLOCK) WHERE " & _
                    "id_tiptermen = " & id_tiptermen
                rs = New CSQL_sql(Me.Page)
                rs.OpenX(str_sql)
                If Not rs.EOF Then
                    paramVechi = "&tiptermen_vechi=" & Inloc(rs.Da("tiptermen")) & _
                        "&zile_start_vechi=" & rs.Da("zile_start") & _
                        "&zile_stop_vechi=" & rs.Da("zile_stop")
                End If
            End If

            ' The old values are read before validation, so a failed validation still costs one
            ' read, but nothing is saved or logged.
            If ValidateInput() Then
                Dim s As New CStoredProcSQL(Me.Page)
                s.ProcedureName = "L_TipTermen_Salveaza"
                s.AddInt("id_tiptermen", id_tiptermen)
                s.AddVarChar("tiptermen", nume, 200)
                s.AddInt("zile_start", zile_start)
                s.AddInt("zile_stop", zile_stop)
                s.Run()
                If s.Param("RetVal") <> 0 Then
                    mpMessage.ErrorMessage = "Nu se poate modifica termenul."
                Else
                    mpMessage.SuccesfulMessage = "Tipul de termen a fost modificat."
                    ' The log entry joins the id, the old values and the new values into one
                    ' query-string-like text marked "M".
                    Security_Check.LogAdminOperation(Me, "M", "id_tiptermen=" & id_tiptermen & paramVechi & "&tiptermen_nou=" & nume & "&zile_start_nou=" & zile_start & "&zile_stop_nou=" & zile_stop)
                    GridDatabind()
                    actiune = ""
                    id_tiptermen = 0
                    nume = ""
                    zile_start = ""
                    zile_stop = ""
                End If
                s = Nothing
            End If
        Catch ex As Exception
            mpMessage.ErrorMessage = "Nu se poate modifica termenul."
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub btnSterge_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' An id of 0, either posted or set after a clear, means nothing is selected, so the
            ' delete is refused with a message.
            If id_tiptermen = "0" Then
                mpMessage.ErrorMessage = "Selectaţi mai întâi o intrare din listă."
                eroare = True
            End If
            If Not eroare Then
                Dim s As New CStoredProcSQL(Me.Page)
                s.ProcedureName = "L_TipTermen_Sterge"
                s.AddInt("id_tiptermen", id_tiptermen)
                s.Run()
                If s.Param("RetVal") <> 0 Then
                    mpMessage.ErrorMessage = "Ştergerea a eşuat."
                Else
                    mpMessage.SuccesfulMessage = "Înregistrarea a fost ştearsă din baza de date."
                    GridDatabind()
                    actiune = ""
                    id_tiptermen = 0
                    nume = ""
                    zile_start = ""
                    zile_stop = ""
                End If

                s = Nothing
            End If
        Catch ex As Exception
            mpMessage.ErrorMessage = "Ştergerea a eşuat."
            mpMessage.ErrorMessage = ex.Message

        End Try
    End Sub

    ''' <summary>
    ''' Only clears the form and rebinds, with no database change, so the next render shows an empty
    ''' form.
    ''' </summary>
    Protected Sub btnReset_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            actiune = ""
            id_tiptermen = 0
            nume = ""
            zile_start = ""
            zile_stop = ""
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try

    End Sub

    Protected Sub btnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Rebinds with the same unfiltered query, and the grid applies the paging event to the fresh
    ''' data source.
    ''' </summary>
    Protected Sub grdFunctie_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdTermen.PageIndexChanging
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub grdTermen_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grdTermen.Sorting
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Private Sub GridDatabind()
        Dim strSql As String = "SELECT " & _
        "id_tiptermen, tiptermen, zile_start, zile_stop " & _
        "FROM v_L_TipTermen WITH(NOLOCK) "
        ' The query text, not the data, is stored in the session under "dataSetExport", and it is
        ' replaced on every bind.
        Session.Item("dataSetExport") = strSql
        ' Returns every row of the view with no filter, so the search, paging and sorting handlers
        ' all load the same set.
        grdTermen.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, strSql)
        grdTermen.DataBind()
    End Sub

    Private Function ValidateInput() As Boolean
        Dim blnValidate As Boolean = True
        ' Each empty field is marked on its own title, so several fields can be flagged in one
        ' pass.
        If nume = "" OrElse zile_start = "" OrElse zile_stop = "" Then
            mpMessage.ErrorMessage = "Completaţi toate câmpurile obligatorii."
            If nume = "" Then
                c_nume.eronat = True
            End If
            If zile_start = "" Then
                c_zile_start.eronat = True
            End If
            If zile_stop = "" Then
                c_zile_stop.eronat = True
            End If
            blnValidate = False
        End If

        ' This check runs even after the empty-field check fails. For example, start 10 and stop 5
        ' give 10 > 5, so both day fields are marked and the input is rejected, while start 5 and
        ' stop 5 pass.
        If ConvertToInt(zile_start) > ConvertToInt(zile_stop) Then
            mpMessage.ErrorMessage = "Numărul zilelor de start poate fi doar mai mic decât numărul zilelor de stop."
            c_zile_start.eronat = True
            c_zile_stop.eronat = True
            blnValidate = False
        End If
        Return blnValidate
    End Function

    ' The form's fields, written at phCampuri as the markup wrote them inline (the titles write into the response).
    Private Sub ScrieCampuri(ByVal w As HtmlTextWriter, ByVal container As Control)
        ' Writes one table row, with the field title first and then a text input named as the
        ' request parameter that Page_Load reads back.
        Dim camp = Sub(c As CTitlu_Camp_Form, name As String, value As Object)
                       w.Write("<tr><td>") : c.Scrie()
                       w.Write("</td><td><input type=""text"" name=""" & name & """ value=""" & Inloc(value) & """ /></td></tr>")
                   End Sub
        ' The hidden id carries the selected entry to the next request, and actiune is posted
        ' empty unless something fills it on the client.
        w.Write("<input type=""hidden"" name=""actiune"" /><input type=""hidden"" name=""id_tiptermen"" value=""" & id_tiptermen & """ /><table>")
        camp(c_nume, "nume", nume)
        camp(c_zile_start, "zile_start", zile_start)
        camp(c_zile_stop, "zile_stop", zile_stop)
        w.Write("</table>")
    End Sub

End Class
