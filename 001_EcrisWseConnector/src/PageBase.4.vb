Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Data.SqlClient
Imports ECRIS.Comm.Remoting

Partial Public Class PageBase
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Builds and renders one paged, sortable grid, driven by the shared fields cmd_str, count,
    ''' pos, show, order_by, sort_col and sort_asc that the InitList methods and the page set up.
    ''' The name of the row writer is passed in as text, and it also chooses which database the
    ''' count query runs against.
    ''' </summary>
    Public Sub RenderTable(ByVal writeMethodName As String)
        Dim sort, q

        ' The total is only computed on the "init" command; later commands reuse the stored count,
        ' and a new listing always starts from position 0.
        If cmd_str = "init" Then
            ' Only the archive dossier search counts against the archive; every other grid counts
            ' against the main database. A failed open ends the response at once, so no partial
            ' table is sent.
            If writeMethodName = "lst_arhivare_dosar_cautare_WriteLine" Then  'in Arhiva gasesc query-ul pentru numar
                If Not sql.OpenArhive(QueryCount) Then
                    Response.End()
                End If
            Else
                If Not sql.Open(QueryCount) Then  'in BD gasesc query-ul pentru numar
                    Response.End()
                End If
            End If

            ' The grid total is taken from the first column of the count query, so each QueryCount
            ' must put the number first; a column alias such as "numar" has no effect on this.
            count = sql.Da(0)
            pos = 0
        End If

        q = Query
        ' A new sort sends the listing back to the first page, so the old offset is not kept
        ' against a different ordering.
        If cmd_str = "sort" Then : pos = 0 : End If
        ' An explicit order_by, such as the default set by an InitList, takes priority. The header
        ' choice is only used when order_by is empty.
        If order_by = "" AndAlso sort_col <> "" Then
            If sort_asc = 1 Then
                ' sort_col is 1-based while the header sort lists are read 0-based, hence the
                ' minus one; sort_asc equal to 1 means ascending, and any other value means
                ' descending.
                sort = tbl.HeaderSortAsc(sort_col - 1)
            Else
                sort = tbl.HeaderSortDesc(sort_col - 1)
            End If
            ' When the chosen column has no sort text, the query sorts by its ordinal position
            ' instead, e.g. sort_col 3 with sort_asc 0 gives "3 DESC".
            If sort = "" Then
                sort = "" & sort_col
                If sort_asc = 1 Then
                    sort = sort & " ASC"
                Else
                    sort = sort & " DESC"
                End If
            End If
            order_by = sort
        End If

        q = Query
        ' The ORDER BY is appended after the WHERE clause that the InitList already put into
        ' Query, so Query must not carry its own ORDER BY.
        If order_by <> "" Then
            q = q & " ORDER BY " & order_by
        End If

        ' Paging state goes to the table before WriteTable runs, so the table knows the total, the
        ' page size and the starting row for this request.
        tbl.Count = count
        tbl.ShowCount = show
        tbl.Current = pos
        tbl.WriteTable(writeMethodName, "WriteHeader", q, 3)
    End Sub

#Region "Registre de executari penale"

    Public Sub lst_Executions_CreateSearch()
        ' The two names passed here must stay identical to the InitList and WriteLine method names
        ' below, so renaming either one must be mirrored in this call.
        lstmain("lst_Executions_CreateSearch_InitList", "lst_Executions_CreateSearch_WriteLine")
    End Sub

    Public Sub lst_Executions_CreateSearch_InitList()
        'order by 
        If DoDefaultSort() Then
            ' Default ordering is by execution number when DoDefaultSort reports that no other
            ' ordering applies.
            order_by = "ExecutionNumber asc"
        End If

        tbl.HeaderExtraFormating = " height=""60px"""

        ' The eleven columns are declared in the same order in which
        ' lst_Executions_CreateSearch_WriteLine emits its eleven cells. Adding or moving a column
        ' here needs the same change there.
        tbl.AddCol(1, " Registru", "RegistryBookName asc", "RegistryBookName desc")
        tbl.AddCol(1, " Nr.<br/>Executare", "ExecutionNumber asc", "ExecutionNumber desc")
        tbl.AddCol(1, " Nr. Dosar", "DossierNumarNational asc", "DossierNumarNational desc")
        tbl.AddCol(1, " Hotărâre", "SolutionDocumentTitle asc", "SolutionDocumentTitle desc")
        tbl.AddCol(1, " Data comunicării<br/>hotărârii", "CommunicationDate asc", "CommunicationDate desc")
        tbl.AddCol(1, " Căi de atac", "AttackStage asc", "AttackStage desc")
        ' The punishment column is built from several fields in the row writer, so it carries no
        ' sort expressions and is flagged 0.
        tbl.AddCol(0, " Pedeapsă finală/<br/>Sancţiune", "", "")
        tbl.AddCol(1, " Modalitate<br/>de executare", "WayOfExecution asc", "WayOfExecution desc")
        tbl.AddCol(1, " Data punerii<br/>în executare", "DateOfPlacement asc", "DateOfPlacement desc")
        tbl.AddCol(1, " Închis", "IsClosed", "IsClosed")
        tbl.AddCol(0, "", "", "")

        ' The same filter text goes into both the count and the row query, so the total shown
        ' matches the rows that can be paged through.
        If where <> "" Then
            wh = " WHERE " & where
        Else
            wh = ""
        End If

        'count, aceeasi parte WHERE de query
        QueryCount = "SELECT COUNT(id_execution) FROM v_Executions_Penal_GridList NOLOCK " & wh

        ' The select list must include every column the row writer reads, including Stage_Name for
        ' the row colour and the three document fields used for the caption.
        Query = "SELECT   id_execution, Dossier_ID," &
                " SedintaDosarDocument_ID, " &
                " DocumentTypeName, DocumentNumber, SessionDate, Stage_Name, Stage_ID, RegistryBookName," &
                " ExecutionNumber, DossierNumarNational, PersonFullName, CommunicationDate, AttackPeriodStartType," &
                " FinalPunishents_Years, FinalPunishents_Months, FinalPunishents_Days, FinalPunishents_MoneyAmount, FinalPunishents_MoneyCurrency, WayOfExecution_Name," &
                " IsClosed, DateOfPlacement, AttackStage" &
                " FROM v_Executions_Penal_GridList NOLOCK " & wh
    End Sub

    Public Sub lst_Executions_CreateSearch_WriteLine(sql As CSQL, rec_no As Object)
        Dim rowColor As String

        Dim finalPunishmentText As String
        Dim utilExecution As EcrisWseConnector.ExecutionsUtils

        ' A fresh helper is created per row with this page. It supplies the stage colour, the
        ' dossier and document links, and the document caption.
        utilExecution = New EcrisWseConnector.ExecutionsUtils(Me)

        ' The colour derived from the stage is applied to every data cell of the row except the
        ' registry cell and the closed flag, which have fixed colours.
        rowColor = utilExecution.GetExecutionStageColor(sql.Da("Stage_Name"))

        'Registry book name
        Response.Write("<TD style=""text-align:center; background-color: LightGrey; font-weight:bold; color:White"">" & Inloc(sql.Da("RegistryBookName")) & "</TD>")

        'Execution Number
        Response.Write("<TD style=""color:" & rowColor & "; text-align:center"">" & sql.Da("ExecutionNumber") & "</TD>")

        'dosar
        Response.Write("<TD style=""color:" & rowColor & "; text-align:center"">")
        ' The dossier number is wrapped in a link built from Dossier_ID, not from the displayed
        ' national number.
        Response.Write("<a href=""" & utilExecution.GetURLLinkOfDossier(sql.Da("Dossier_ID")) & """>")
        Response.Write(sql.Da("DossierNumarNational"))
        Response.Write("</a>")
        Response.Write("</TD>")

        'Solution Document
        Response.Write("<TD style=""color:" & rowColor & "; text-align:center"">")
        ' The solution document link uses SedintaDosarDocument_ID, while its caption combines the
        ' document type, number and session date.
        Response.Write("<a href=""" & utilExecution.GetURLLinkOfSolutionDocument(sql.Da("SedintaDosarDocument_ID")) & """>")
        Response.Write(utilExecution.GetCaptionForDocument(sql.Da("DocumentTypeName"), sql.Da("DocumentNumber"), sql.Da("SessionDate")))
        Response.Write("</a>")
        Response.Write("</TD>")

        'CommunicationDate
        Response.Write("<TD style=""color:" & rowColor & "; text-align:center"">" & sql.Da("CommunicationDate") & "</TD>")

        'Attack stage
        Response.Write("<TD style=""color:" & rowColor & "; text-align:center"">" & sql.Da("AttackStage") & "</TD>")

        'punishment
        finalPunishmentText = ""
        ' Each present part of the final punishment is appended, and a ", " separator is added
        ' only when text already exists. For example, 2 years, no months, 10 days and no money
        ' give "2 ani, 10 zile".
        If sql.HasValue("FinalPunishents_Years") Then
            finalPunishmentText = finalPunishmentText + (sql.Da("FinalPunishents_Years") & " ani")
        End If

        If sql.HasValue("FinalPunishents_Months") Then
            If Not String.IsNullOrEmpty(finalPunishmentText) Then
                finalPunishmentText = finalPunishmentText & ", "
            End If
            finalPunishmentText = finalPunishmentText + (sql.Da("FinalPunishents_Months") & " luni")
        End If

        If sql.HasValue("FinalPunishents_Days") Then
            If Not String.IsNullOrEmpty(finalPunishmentText) Then
                finalPunishmentText = finalPunishmentText & ", "
            End If
            finalPunishmentText = finalPunishmentText + (sql.Da("FinalPunishents_Days") & " zile")
        End If

        ' A money amount is followed by its currency text from the same row.
        If sql.HasValue("FinalPunishents_MoneyAmount") Then
            If Not String.IsNullOrEmpty(finalPunishmentText) Then
                finalPunishmentText = finalPunishmentText & ", "
            End If
            finalPunishmentText = finalPunishmentText + (sql.Da("FinalPunishents_MoneyAmount") & " " & sql.Da("FinalPunishents_MoneyCurrency"))
        End If
        ' When no part has a value, the cell is written empty.
        Response.Write("<TD style=""color:" & rowColor & "; text-align:center"">" & finalPunishmentText & "</TD>")

        'way of punishment
        Response.Write("<TD style=""color:" & rowColor & "; text-align:center"">" & sql.Da("WayOfExecution_Name") & "</TD>")

        'DateOfPlacement
        Response.Write("<TD style=""color:" & rowColor & "; text-align:center"">" & sql.Da("DateOfPlacement") & "</TD>")

        'IsClosed
        If CBool(sql.Da("IsClosed")) Then 'IsClosed
            ' The closed flag is shown as green "Da" or red "Nu" rather than in the stage colour.
            Response.Write("<TD style=""color:green; text-align:center""> Da </TD>")
        Else
            Response.Write("<TD style=""color:red; text-align:center""> Nu </TD>")
        End If

        'details
        Response.Write("<TD><input type=""button"" name=""btx1"" class=""but"" value=""Detalii"" title=""Detalii despre dosar ...""onclick=""javascript:window.parent.navigate('Executions_Details.aspx?id_execution=" & sql.Da("id_execution") & "');"">")

        'update
        Response.Write("<input type=""button"" name=""btx1"" class=""but"" value=""Modificare"" title=""Modificare executare ...""onclick=""javascript:window.parent.navigate('Executions_CreateSearch.aspx?id_execution=" & sql.Da("id_execution") & "');""></TD>")
    End Sub

#End Region

#Region "RAP - Raports"
    'ID    nume    descriere           sql_text                    header_text ordine_col_header   sql_param   store_procedure_param   auth_min_grup_id
    Public Sub lst_RAP_parametrii()
        ' The strings must match the method names below, as for the other grids in this file.
        lstmain("lst_RAP_parametrii_InitList", "lst_RAP_parametrii_WriteLine")
    End Sub

    Public Sub lst_RAP_parametrii_InitList()
        If DoDefaultSort() Then
            ' The default ordering is by parameter name.
            order_by = "nume"
        End If

        'tables
        tbl.AddCol(1, "Nume", "nume asc", "nume desc")
        ' The five declared columns match, in order, the five cells written by
        ' lst_RAP_parametrii_WriteLine.
        tbl.AddCol(1, "Ordine", "ordine asc", "ordine desc")
        tbl.AddCol(1, "Nume câmp", "nume_camp asc", "nume_camp desc")
        ' The mandatory column is declared unsortable with empty sort texts.
        tbl.AddCol(0, "Obligatoriu?", "", "")
        tbl.AddCol(1, "Condiţie", "conditia asc", "conditia desc")

        If where <> "" Then
            wh = " where " & where
        Else
            wh = ""
        End If

        'count, aceeasi parte WHERE de query
        QueryCount = "SELECT COUNT(*) AS numar FROM v_Rap_Parametru WITH(NOLOCK)" & wh

        ' SELECT * is used, so the row writer relies on the view exposing id_raport, id, nume,
        ' ordine, nume_camp, obligatoriu and conditia.
        Query = "SELECT * From v_Rap_Parametru WITH(NOLOCK)" & wh
    End Sub

    Public Sub lst_RAP_parametrii_WriteLine(sql, rec_no)
        Response.Write("<TD>")
        ' The edit link carries both the report id and the parameter id, so the target page can
        ' open one parameter within its report.
        Response.Write("<a href=""javascript:window.parent.afisare_pagina('RAP_parametrii.aspx?id_raport=" & sql.Da("id_raport") & "&id_parametru=" & sql.Da("id") & "');"">")
        Response.Write(sql.Da("nume"))
        Response.Write("</a>")
        Response.Write("</TD>")

        Response.Write("<TD>")
        Response.Write(sql.Da("ordine"))
        Response.Write("</TD>")

        Response.Write("<TD>")
        Response.Write(sql.Da("nume_camp"))
        Response.Write("</TD>")

        Response.Write("<TD>")
        ' Only a value of 1 marks the parameter mandatory (red DA); any other value shows green
        ' NU.
        If sql.Da("obligatoriu") = 1 Then
            Response.Write(" <font color=red>DA</font>")
        Else
            Response.Write(" <font color=green>NU</font>")
        End If
        Response.Write("</TD>")

        Response.Write("<TD>")
        Response.Write(sql.Da("conditia"))
        Response.Write("</TD>")
    End Sub

#End Region

#Region "Istoric repartizare dosare la sectii"
    'ID_Dosar  numar_dosar  Secţia                      Data_repartizare            Nume_personal  Automat   Operator Data_Dosar 
    Public Sub lst_istoric_repartizare_dosare_sectii()
        ' The names must stay in step with the two methods of this region.
        lstmain("lst_istoric_repartizare_dosare_sectii_InitList", "lst_istoric_repartizare_dosare_sectii_WriteLine")
    End Sub

    Public Sub lst_istoric_repartizare_dosare_sectii_InitList()
        If DoDefaultSort() Then
            ' The newest assignments come first; ties on the date are broken by department,
            ' descending.
            order_by = "data_repartizare desc, departament desc"
        End If

        tbl.AddCol(1, "Dată repartizare", "data_repartizare asc", "data_repartizare desc")
        tbl.AddCol(1, "Departament", "departament asc", "departament desc")
        tbl.AddCol(1, "Număr unic dosar", "numar_national asc", "numar_national desc")
        tbl.AddCol(1, "Dată dosar", "data_dosar asc", "data_dosar desc")
        tbl.AddCol(1, "Mod de repartizare", "automat asc", "automat desc")
        ' Sorting by user orders by surname and then first name in the same direction.
        tbl.AddCol(1, "Utilizator", "nume asc, prenume asc", "nume desc, prenume desc")

        If where <> "" Then
            wh = " WHERE " & where
        Else
            wh = ""
        End If

        QueryCount = "select count(*) from v_Dosar_Repartizare_Departament_Istoric NOLOCK " & wh

        ' isnull turns a missing name part into empty text before concatenation, so one NULL part
        ' does not blank the whole name, e.g. nume "A" with prenume NULL gives "A ".
        Query = "SELECT numar_national, data_repartizare, departament, " _
                & "isnull(nume,'') + ' ' + isnull(prenume,'') as personal, " _
                & "automat, data_dosar FROM v_Dosar_Repartizare_Departament_Istoric NOLOCK " & wh
    End Sub

    Public Sub lst_istoric_repartizare_dosare_sectii_WriteLine(sql As CSQL, rec_no As Object)
        Dim modRepartizare As String

        'data_repartizare
        Response.Write("<TD align='center'>")
        ' Both dates pass through Utilities.FormatDate, with the same empty second argument.
        Response.Write(Utilities.FormatDate(sql.Da("data_repartizare"), ""))
        Response.Write("</TD>")

        'departament
        Response.Write("<TD align='center'>")
        Response.Write(sql.Da("departament"))
        Response.Write("</TD>")

        'numar_unic
        Response.Write("<TD align='center'>")
        Response.Write(sql.Da("numar_national"))
        Response.Write("</TD>")

        'data_dosar
        Response.Write("<TD align='center'>")
        Response.Write(Utilities.FormatDate(sql.Da("data_dosar"), ""))
        Response.Write("</TD>")

        ' The flag is compared with True: a true value shows "Automat", and anything else shows
        ' "Manual".
        If sql.Da("automat") = True Then
            modRepartizare = "Automat"
        Else
            modRepartizare = "Manual"
        End If
        Response.Write("<TD width=10% align=center>" & modRepartizare & "</td>")

        'personal
        Response.Write("<TD>")
        ' "personal" is the alias built in the query from the two name parts.
        Response.Write(sql.Da("personal"))
        Response.Write("</TD>")

    End Sub

#End Region

#Region "COMPLETE"

    Public Sub lst_complete()
        ' The names must stay in step with the two methods of this region.
        lstmain("lst_complete_InitList", "lst_complete_WriteLine")
    End Sub

    Public Sub lst_complete_InitList()
        'order by 
        If DoDefaultSort() Then
            ' The default ordering groups panels by department and then by name.
            order_by = "departament asc, nume asc"
        End If

        tbl.AddCol(1, "Nume complet", "nume asc", "nume desc")
        tbl.AddCol(1, "Ora", "ora asc", "ora desc")
        tbl.AddCol(1, "Departament", "departament asc", "departament desc")
        ' The long headers use line breaks and non-breaking spaces so each one wraps onto several
        ' fixed lines.
        tbl.AddCol(1, "Număr maxim de dosare&nbsp;&nbsp; <br />&nbsp;&nbsp; nou intrate admis pe complet&nbsp;&nbsp; <br /> &nbsp;&nbsp;într-o şedinţă&nbsp;&nbsp;", "numar_dosare asc", "numar_dosare desc")
        tbl.AddCol(1, "Complexitate cumulată a dosarelor&nbsp;&nbsp; <br />&nbsp;&nbsp;nou intrate admisă pe complet <br />într-o şedinţă&nbsp;&nbsp;", "complexitate_cumulata asc", "complexitate_cumulata desc")
        tbl.AddCol(1, "Complexitate anuala a dosarelor&nbsp;&nbsp; <br />&nbsp;&nbsp;aflate in faza de acte premergatoare <br />(fără prim termen)&nbsp;&nbsp;", "complexitate_premergatoare asc", "complexitate_premergatoare desc")
        tbl.AddCol(1, "Complet &nbsp;&nbsp;<br />&nbsp;&nbsp;în funcţiune&nbsp;&nbsp;", "activ asc", "activ desc")

        'count, aceeasi parte WHERE de query
        Dim wh0
        ' This grid builds its filter in a local variable without a leading space. The query text
        ' before it already ends in a space, so the WHERE still joins correctly.
        If where <> "" Then
            wh0 = "WHERE " & where
        Else
            wh0 = ""
        End If
        QueryCount = "SELECT COUNT(id_departament) FROM v_Complet_Administrare NOLOCK " & wh0
        ' The query returns id_complet for the edit link and id_departament alongside the fields
        ' that are displayed.
        Query = "SELECT id_complet, nume, ora, id_departament, departament, numar_dosare, complexitate_cumulata, complexitate_premergatoare, activ FROM v_Complet_Administrare NOLOCK " & wh0

    End Sub

    Public Sub lst_complete_WriteLine(sql, rec_no)
        Dim imageForActiv
        Response.Write("<td width=""40%"">")
        ' The panel name links to the edit page with the panel id and refresh=true; {0}, {1} and
        ' {2} are filled in that order.
        Response.Write(String.Format("<a href=""javascript:parent.afisare_pagina('complete2.aspx?id_complet={0}&amp;refresh={1}');"">" & _
                                         "{2}" & _
                                         "</a>", _
                                     sql.Da("id_complet"), _
                                     "true", _
                                     Inloc(sql.Da("nume")) _
                                     ))
        Response.Write("</td>")

        Response.Write(String.Format("<td width=""10%"" align=""center"">{0}</td>", Inloc(sql.Da("ora"))))
        Response.Write(String.Format("<td width=""30%"">{0}</td>", sql.Da("departament")))
        Response.Write(String.Format("<td width=""10%"" align=""center"">{0}</td>", Inloc(sql.Da("numar_dosare"))))
        Response.Write(String.Format("<td width=""10%"" align=""center"">{0}</td>", Inloc(sql.Da("complexitate_cumulata"))))
        Response.Write(String.Format("<td width=""10%"" align=""center"">{0}</td>", Inloc(sql.Da("complexitate_premergatoare"))))

        ' Only a value of 1 selects the active image; any other value shows the inactive one.
        If sql.Da("activ") = 1 Then
            imageForActiv = "images/activ.gif"
        Else
            imageForActiv = "images/inactiv.gif"
        End If

        Response.Write(String.Format("<td width=""10%"" align=""center""><img alt="""" src=""{0}"" /></td>", imageForActiv))

    End Sub

#End Region

#Region "DOSARE - mutare intre locatii diferite"

    Public Sub lst_dosar_circuit_intern()
        ' The names must stay in step with the methods of this region.
        lstmain("lst_dosar_circuit_intern_InitList", "lst_dosar_circuit_intern_WriteLine")
    End Sub

    Public Sub lst_dosar_circuit_intern_InitList()
        If DoDefaultSort() Then
            ' The newest operations come first; for the same timestamp, the in_out direction is
            ' sorted descending.
            order_by = "data_operatie desc,in_out desc"
        End If

        tbl.AddCol(1, "Direcţie", "in_out asc", "in_out desc")
        tbl.AddCol(0, "Ruta", "", "")
        tbl.AddCol(1, "Dată operaţie", "data_operatie asc", "data_operatie desc")
        ' Motiv is flagged sortable but has empty sort texts. If the header yields empty text for
        ' it, RenderTable falls back to ordinal sorting, e.g. "4 ASC".
        tbl.AddCol(1, "Motiv", "", "")
        tbl.AddCol(0, "Observaţii", "", "")

        ' A local wh is declared here, so this grid builds its filter without assigning the wh
        ' used by the other InitList methods.
        Dim wh As String
        If where <> "" Then
            ' The queries already contain "WHERE 1=1", so the filter is joined with AND, and an
            ' empty filter leaves the always-true condition on its own.
            wh = " AND " & where
        Else
            wh = ""
        End If

        ' The count is read from v_Dosar_Circuit_Intern and the rows from
        ' v_Dosar_Circuit_Intern_Informatii_Complete, with the same filter applied to both.
        QueryCount = "select count(*) from v_Dosar_Circuit_Intern (nolock) WHERE 1=1 " & wh
        Query = "select id_dosar_circuit_intern,motiv,id_dosar,in_out,data_operatie,locatie_sursa,locatie_destinatie, observatii FROM v_Dosar_Circuit_Intern_Informatii_Complete (nolock) WHERE 1=1 " & wh

    End Sub

#End Region

End Class
