Imports ECRIS.Court.BusinessLogic
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class sedinta_lista_print2
    Inherits CommonPage

#Region "  Constants  "
    '========================================================================================
    'Constants, if any.
    '****************************************************************************************
    Private Const Rap_STORED_PROCEDURE As String = "Rap_ListaSedintaPerPageCYLALIA"
    Protected Const sNULLs As String = "<NULL>"
#End Region

#Region "  Private Members  "
    '========================================================================================
    'Private members
    '****************************************************************************************
    Private LIST_COUNTER As Integer = 0
    ''' <summary>
    ''' Page_Load sets this physical folder, and Page_PreRenderComplete both clears old temp files
    ''' from it and writes the generated .doc into it, so Page_Load must run first.
    ''' </summary>
    Private ReportsFolder As String = String.Empty
    ''' <summary>
    ''' The virtual counterpart of ReportsFolder, joined with forward slashes, from which
    ''' hypDownloadDocument builds its download link.
    ''' </summary>
    Private ReportsURL As String = String.Empty
    Private total_count As Integer = 0
    Private current_page As Integer = 0

    ''' <summary>
    ''' Declared without a type, so it holds a boxed Integer. Since the page always asks for page 1,
    ''' this large size makes one call return every row; for example 250 rows give (250 - 1) \
    ''' 100000 + 1 = 1 page.
    ''' </summary>
    Private PAGE_SIZE = 100000

    ''' <summary>
    ''' Expected as a dd/mm/yyyy text, because every query that uses it parses it with CONVERT style
    ''' 103; it is carried across postbacks in ViewState("date").
    ''' </summary>
    Private sedintaDate As String

#End Region

#Region "  Page Events  "
    '========================================================================================
    'Begin Page Events
    '****************************************************************************************
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' On the first request all three keys are empty, so the query string values are copied
        ' into ViewState; on postbacks ViewState wins, so the ids survive even when the posted URL
        ' lacks them. If any single key is already set, all three are read back from ViewState.
        If ViewState("id_sedinta") Is Nothing And ViewState("id_complet") Is Nothing And ViewState("date") Is Nothing Then
            id_sedinta = GetParamValue("id_sedinta")
            ViewState("id_sedinta") = id_sedinta

            id_complet = GetParamValue("id_complet")
            ViewState("id_complet") = id_complet

            sedintaDate = GetParamValue("date")
            ViewState("date") = sedintaDate
        Else
            id_sedinta = ViewState("id_sedinta")
            id_complet = ViewState("id_complet")
            sedintaDate = ViewState("date")
        End If

        Dim sTitle As String = String.Empty
        sTitle &= "ROMÂNIA<br />"
        sTitle &= "INSTANŢA MODEL<br />"
        Try
            ' The department name comes from the session's id_departament; any failure here is
            ' swallowed, so the title is still built without that line.
            sTitle += Utilities.GetSomethingFromSomething("nume", "v_departament", "id_departament = " & Page.Session("id_departament")) & " " & "<br />"
        Catch ex As Exception
            'Nu face nimic...
        End Try

        ' The date is HTML-encoded because the whole title is assigned as InnerHtml below and
        ' reused verbatim in the exported document.
        sTitle &= "LISTA CAUZELOR AFLATE PE ROL LA DATA DE " & Server.HtmlEncode(sedintaDate) & "<br />"

        ' GetCompletInfo returns an empty string on any error, and Nothing when no row matches;
        ' both leave this title line blank.
        sTitle &= " " & GetCompletInfo(id_complet)

        ' Page_PreRenderComplete later copies this same InnerHtml into the exported document above
        ' the report table.
        divTitle2.InnerHtml = sTitle

        ' Cleared first, so any message found in the check below was set during this request.
        WcMessagePlaceholder1.ClearMessage()

        ReportsFolder = ApplicationPhysicalPath & "\Templates\Reports"
        ReportsURL = ApplicationVirtualFolder & "/Templates/Reports"

        btnInapoi.PostBackUrl = "sedinta_lista.aspx?date=" & sedintaDate

        ' Both strings are built before the message check; if the placeholder holds text, the
        ' method exits before the query runs and the repeater stays unbound.
        Dim sFilter As String = GetFilterString()
        Dim sOrder As String = GetOrderString()
        If Not WcMessagePlaceholder1.MessageText.Equals(String.Empty) Then
            Exit Sub
        End If


        current_page = 1
        Dim recordsRead As Integer = 0

        ' The array has seven slots (indexes 0 to 6); the last three are output parameters, read
        ' only after the fill completes.
        Dim sqlParameters(6) As SqlClient.SqlParameter
        sqlParameters(0) = New SqlClient.SqlParameter("@page_number", SqlDbType.Int, 4)
        sqlParameters(1) = New SqlClient.SqlParameter("@page_size", SqlDbType.Int, 4)
        sqlParameters(2) = New SqlClient.SqlParameter("@filter", SqlDbType.VarChar, 4000)
        sqlParameters(3) = New SqlClient.SqlParameter("@order", SqlDbType.VarChar, 4000)
        sqlParameters(4) = New SqlClient.SqlParameter("@total_count", SqlDbType.Int, 4, ParameterDirection.Output, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Default, 0)
        sqlParameters(5) = New SqlClient.SqlParameter("@read_count", SqlDbType.Int, 4, ParameterDirection.Output, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Default, 0)
        sqlParameters(6) = New SqlClient.SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, False, CType(0, Byte), CType(0, Byte), String.Empty, DataRowVersion.Default, 0)

        ' Always page 1 with PAGE_SIZE rows, so the whole list arrives in one call and
        ' current_page stays 1.
        sqlParameters(0).Value = 1 'current_page
        sqlParameters(1).Value = PAGE_SIZE
        sqlParameters(2).Value = sFilter
        sqlParameters(3).Value = sOrder

        Dim ds As DataSet = New DataSet("RegistryDataSet")
        Dim error_code As Integer

        ' The result rows land in a table named "ds" inside the dataset; the output parameter
        ' values are available only after this call returns.
        SqlHelper.FillDataset(ConnectionString, CommandType.StoredProcedure, Rap_STORED_PROCEDURE, ds, New String() {"ds"}, sqlParameters)
        total_count = Convert.ToInt32(sqlParameters(4).Value)
        recordsRead = Convert.ToInt32(sqlParameters(5).Value)
        error_code = Convert.ToInt32(sqlParameters(6).Value)

        ds.EnforceConstraints = True
        ds.Namespace = "EcrisRegistry"

        ' Ceiling division written with integer division: 0 rows gives (-1) \ 100000 + 1 = 1, and
        ' 100001 rows give 2.
        lblNumberOfPages.Text = CStr((total_count - 1) \ PAGE_SIZE + 1)
        ' Zero for page 1; Repeater1_ItemDataBound increments it once per data row, producing the
        ' numbers 1., 2., and so on.
        LIST_COUNTER = (current_page - 1) * PAGE_SIZE

        ' The default party ordering is set before DataBind because GetNestedParte reads
        ' RadioButton1 while each row is bound.
        If Not IsPostBack Then
            RadioButton1.Checked = True
            RadioButton2.Checked = False
        End If

        Repeater1.DataSource = ds
        Repeater1.DataBind()

        ' A fresh stamp on every load; Page_PreRenderComplete uses it to name the exported file.
        hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()

    End Sub

    Private Function GetFilterString() As String
        Dim dosare As String = String.Empty
        ' The dossier list is cached in ViewState like the page ids, so postbacks keep the
        ' selection made on the first request.
        If ViewState("dosare") Is Nothing Then
            dosare = GetParamValue("dosare")
            ViewState("dosare") = dosare
        Else
            dosare = ViewState("dosare")
        End If

        Dim sReturnVal As String = "id_sedinta = " & Regex.Replace(CStr(id_sedinta), "[^0-9]", "") & " "
        ' An empty dosare leaves only the sitting condition, so every dossier of the sitting is
        ' listed.
        If Not dosare.Equals(String.Empty) Then
            sReturnVal &= " AND id_dosar IN (" & Regex.Replace(dosare, "[^0-9,]", "") & ") "
        End If
        Return sReturnVal
    End Function

    ''' <summary>
    ''' The local Response is an Object holding the ORDER BY text; it hides the page's Response
    ''' inside this function, and += concatenates because both sides are strings.
    ''' </summary>
    Private Function GetOrderString() As String
        Dim Response As Object = ""

        ' When std_procesual is on, it overrides every other sort checkbox.
        If Me.GetParamValue("std_procesual") = "on" Then
            Response = " id_tipstadiuprocesual,ordine "
        Else
            ' Each optional key ends with ", " so the mandatory " ordine " always closes the list;
            ' arrested plus object gives "arested desc, obiect_dosar ASC,  ordine ".
            If Me.GetParamValue("chk_Arestati") = "on" Then Response += "arested desc, " 'Forteaza dosarele arestate sa fie mai sus in lista.
            If Me.GetParamValue("chk_sortByDossCreation") = "on" Then Response += "data_dosar ASC, "
            If Me.GetParamValue("chk_sortByObject") = "on" Then Response += "obiect_dosar ASC, "
            If Me.GetParamValue("chk_sortByDossierMatter") = "on" Then Response += "nume, "
            Response &= " ordine "
        End If

        Return Response
    End Function

    ''' <summary>
    ''' Runs once per repeater item, header and footer included, so the preserveList map below is
    ''' rebuilt from the request on every call.
    ''' </summary>
    Protected Sub Repeater1_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles Repeater1.ItemDataBound
        Dim preservePosition As String = ""
        Dim arPreservePosition As New Hashtable
        Dim arPreservePositionLoop As String()
        Dim arPreservePositionItemLoop As String()


        If Me.GetParamValue("chk_PreservePosition") = "on" Then
            arPreservePosition.Clear()

            preservePosition = Me.GetParamValue("preserveList")
            ' preserveList is expected as "id|index" pairs separated by commas; empty segments are
            ' skipped. A repeated id makes Hashtable.Add throw, and a segment without "|" fails on
            ' index 1.
            arPreservePositionLoop = (preservePosition.Split(","))
            For j = 0 To arPreservePositionLoop.Length - 1
                If arPreservePositionLoop(j).Length > 0 Then
                    arPreservePositionItemLoop = arPreservePositionLoop(j).Split("|")
                    arPreservePosition.Add(arPreservePositionItemLoop(0), arPreservePositionItemLoop(1))
                End If
            Next
        End If

        ' Only data rows are numbered and filled; header and footer items skip the counter.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            ' The dossier id is read back from the bound lblID label text and converted implicitly
            ' to Long when passed to the nested query methods.
            Dim id_dosar As String = CType(e.Item.FindControl("lblID"), Label).Text.ToString
            LIST_COUNTER += 1
            If Me.GetParamValue("chk_PreservePosition") = "on" Then
                ' When preserve-position is on, numbering comes from the request's id-to-index map
                ' rather than the running LIST_COUNTER.
                CType(e.Item.FindControl("lblNrCrt"), Label).Text = GetIndexFromDossieID(arPreservePosition, id_dosar) & "."
            Else
                CType(e.Item.FindControl("lblNrCrt"), Label).Text = LIST_COUNTER & "."
            End If

            Dim rptSecObject As Repeater = CType(e.Item.FindControl("rptSecObject"), Repeater)
            rptSecObject.DataSource = GetSecondaryObjects(id_dosar)
            rptSecObject.DataBind()

            ' Parties are bound only when lblVisible reads "True" or lblCreator matches the
            ' session's id_user; otherwise the nestedParte repeater is left unbound.
            Dim visible As String = CType(e.Item.FindControl("lblVisible"), Label).Text.ToString
            Dim creator As String = CType(e.Item.FindControl("lblCreator"), Label).Text.ToString

            Dim nestedTableParti As Repeater = CType(e.Item.FindControl("nestedParte"), Repeater)
            If visible = "True" Or creator = Page.Session("id_user") Then
                nestedTableParti.DataSource = GetNestedParte(id_dosar)
                nestedTableParti.DataBind()
            End If

            Dim nestedTableTermeneDeJudecata As Repeater = CType(e.Item.FindControl("nestedTermeneDeJudecata"), Repeater)
            nestedTableTermeneDeJudecata.DataSource = GetNestedTermeneDeJudecata(id_dosar)
            nestedTableTermeneDeJudecata.DataBind()

            Dim nestedDocument As Repeater = CType(e.Item.FindControl("nestedDocument"), Repeater)
            nestedDocument.DataSource = GetNestedDocument(id_dosar)
            nestedDocument.DataBind()
        End If
    End Sub


    ''' <summary>
    ''' Returns the denumire of the dossier's objects that have principal = 0, through a
    ''' parameterised query; only slot 0 of the two-slot parameter array is filled.
    ''' </summary>
    Private Function GetSecondaryObjects(dossierId As Long) As DataSet
        Dim sqlDataAdapterCommand2Parameters(1) As SqlClient.SqlParameter
        Dim sSqlDataAdapterCommand2 As New Text.StringBuilder

        sSqlDataAdapterCommand2.Append("SELECT denumire ")
        sSqlDataAdapterCommand2.Append("FROM v_Dosar_obiect ")
        sSqlDataAdapterCommand2.Append("INNER JOIN v_N_TipObiectDosar ON v_N_TipObiectDosar.id_tipobiectdosar = v_Dosar_Obiect.id_tipobiectdosar ")
        sSqlDataAdapterCommand2.Append("WHERE principal = 0 AND id_dosar = @id_dosar ")

        sqlDataAdapterCommand2Parameters(0) = New SqlClient.SqlParameter
        With sqlDataAdapterCommand2Parameters(0)
            .ParameterName = "@id_dosar"
            .SqlDbType = SqlDbType.BigInt
            .Direction = ParameterDirection.Input
            .Size = 8
            .SourceColumn = "id_dosar"
            .Value = dossierId
        End With

        Return SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sSqlDataAdapterCommand2.ToString, sqlDataAdapterCommand2Parameters)
    End Function

    ''' <summary>
    ''' Builds the panel text "complet ORA ora", with " [p]" added after complet when private = 1;
    ''' for example C1, private, 09:00 gives "C1 [p] ORA 09:00". ExecuteScalar takes the first
    ''' column of the first matching row by department, date and sitting.
    ''' </summary>
    Protected Function GetCompletInfo(_id_complet As Object) As String
        Try
            Dim sSqlSelectCommand As New Text.StringBuilder

            sSqlSelectCommand.Append("SELECT ")
            sSqlSelectCommand.Append("CASE WHEN private = 1 THEN complet + ' [p]' ELSE complet END + ' ORA ' + ora AS ccomplet ")
            sSqlSelectCommand.Append("FROM v_Sedinta_Informatii_Complete NOLOCK ")

            ' The department is read from the session at query time, the same value used for the
            ' title's department name.
            sSqlSelectCommand.Append("WHERE id_departament = " & Session("id_departament") & " ")

            sSqlSelectCommand.Append("AND data = CONVERT(DATETIME, @data, 103) ")

            sSqlSelectCommand.Append("AND id_sedinta = @id_sedinta ")

            Dim sqlParameters(1) As SqlClient.SqlParameter
            sqlParameters(0) = New SqlClient.SqlParameter("@data", SqlDbType.VarChar)
            ' A Nothing date becomes an empty string, so the parameter always has a value.
            sqlParameters(0).Value = If(sedintaDate, String.Empty)
            sqlParameters(1) = New SqlClient.SqlParameter("@id_sedinta", SqlDbType.VarChar)
            sqlParameters(1).Value = id_sedinta.ToString

            Return CType(SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text, sSqlSelectCommand.ToString, sqlParameters), String)
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' The left outer joins keep the document row even without an external flow or institution, so
    ''' a missing name comes back as a null value, mapped to "" below; any exception also yields "".
    ''' </summary>
    Protected Function GetInstitutieSursa(_id_document As Object) As String
        Try
            Dim sSqlSelectCommand As New Text.StringBuilder

            sSqlSelectCommand.Append("select C.nume ")
            sSqlSelectCommand.Append("from v_Document_Informatii_Complete A ")
            sSqlSelectCommand.Append("left outer join v_Document_Flux_Extern B on B.id_document = A.id_document ")
            sSqlSelectCommand.Append("left outer join v_Institutie C on C.id = B.id_institutie ")
            sSqlSelectCommand.Append("where A.id_document = @id_document")

            Dim sqlParameter As New SqlClient.SqlParameter("@id_document", SqlDbType.VarChar)
            sqlParameter.Value = CStr(_id_document)

            Dim RowValue As Object = SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text, sSqlSelectCommand.ToString, sqlParameter)

            Return CType(IIf(Utilities.IsNullValue(RowValue), "", RowValue.ToString), String)

        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    '' ReSharper disable once InconsistentNaming
    Private Function GetNestedDocument(_id_dosar As Long) As DataSet
        ' Delegates entirely to DocumentController; the shape of the dataset bound to
        ' nestedDocument is decided there.
        Dim dc As New DocumentController
        Return dc.GetDataSetByDossierId(_id_dosar)
    End Function

    '' ReSharper disable once InconsistentNaming
    Private Function GetNestedTermeneDeJudecata(_id_dosar As Long) As DataSet
        ' Lists the dossier's hearing dates in the session's department that fall strictly before
        ' the sitting date, newest first. Because the comparison is strict, the current sitting is
        ' excluded.
        Dim sSqlSelectCommand As New Text.StringBuilder

        sSqlSelectCommand.Append("SELECT data ")
        sSqlSelectCommand.Append("FROM v_Sedinta_Dosar_Simplu ")
        sSqlSelectCommand.Append("where id_dosar = " & _id_dosar & " and id_departament = " & Page.Session("id_departament") & " ")
        sSqlSelectCommand.Append("and data < convert(datetime, @data, 103) ")
        sSqlSelectCommand.Append("order by data desc ")

        Dim sqlParameter As New SqlClient.SqlParameter("@data", SqlDbType.VarChar)
        sqlParameter.Value = If(sedintaDate, String.Empty)

        Dim dsReturnValue As DataSet = New DataSet("TermeneDeJudecata")
        ' The table is named dtTermeneDeJudecata inside a dataset named TermeneDeJudecata.
        SqlHelper.FillDataset(ConnectionString, CommandType.Text, sSqlSelectCommand.ToString, dsReturnValue, New String() {"dtTermeneDeJudecata"}, sqlParameter)

        Return dsReturnValue

    End Function

    '' ReSharper disable once InconsistentNaming
    Private Function GetNestedParte(_id_dosar As Long) As DataSet

        ' Collapses party rows into one row per run of equal tipcalitateparte, with the names
        ' joined by "|".
        Dim sSqlSelectCommand As New Text.StringBuilder

        ' tipcalitateparte is extended in SQL with " - " and the lowercased completion when one
        ' exists, so role variants group separately.
        sSqlSelectCommand.Append("SELECT id_parte,nume, tipcalitateparte + isnull(' - ' + lower(completare_tipcalitateparte),'') as tipcalitateparte, completare_tipcalitateparte, minor, ISNULL(judecat_in_arest,0) as judecat_in_arest, id_tiporganizatieparte, ISNULL(JudecatInStareDeArestInAceastaCauza,0) as JudecatInStareDeArestInAceastaCauza ")
        sSqlSelectCommand.Append("FROM v_Parte_Parte_Detalii NOLOCK ")
        sSqlSelectCommand.Append("WHERE id_dosar = " & _id_dosar & " ")
        ' RadioButton1 is set in Page_Load before DataBind, so it decides the ordering; only
        ' adjacent equal roles merge, so the ORDER BY determines the grouping.
        If RadioButton1.Checked Then
            sSqlSelectCommand.Append("ORDER by ordine,ordine_in_dosar,tipcalitateparte,completare_tipcalitateparte ")
        Else
            sSqlSelectCommand.Append("ORDER BY ordine, id_parte")
        End If

        Dim dsParte As DataSet = New DataSet("Parte")
        SqlHelper.FillDataset(ConnectionString, CommandType.Text, sSqlSelectCommand.ToString, dsParte, New String() {"dtParte"})
        Dim ds As New DataSet("dsParte")

        Dim dt As New DataTable("dtParte")
        ds.Tables.Add(dt)
        Dim dc As DataColumn
        dc = New DataColumn("tipcalitateparte", Type.GetType("System.String"))
        ds.Tables(0).Columns.Add(dc)
        dc = New DataColumn("nume", Type.GetType("System.String"))
        ds.Tables(0).Columns.Add(dc)

        Dim rw As DataRow
        Dim tipcp_cheie As String = ""
        Dim tipcp_curent As String = ""
        Dim nume As String = ""

        ' With no parties the result is the two-column table with no rows.
        If dsParte.Tables(0).Rows.Count > 0 Then
            For Each row As DataRow In dsParte.Tables(0).Rows
                tipcp_curent = row("tipcalitateparte")

                ' When the role changes, the previous group is written out unless nothing has been
                ' collected yet; then a new group starts with the current name.
                If Not tipcp_cheie.Equals(tipcp_curent) Then
                    If Not tipcp_cheie.Equals(String.Empty) Then
                        rw = dt.NewRow
                        rw("tipcalitateparte") = tipcp_cheie
                        rw("nume") = nume
                        ds.Tables(0).Rows.Add(rw)
                    End If

                    tipcp_cheie = tipcp_curent
                    nume = row("nume")
                Else
                    ' Same role as the previous row: rows A, B (Reclamant) then C (Parat) give
                    ' "A|B" and "C".
                    nume += "|" & row("nume")
                End If
            Next
            ' The loop writes a group only when the next role differs, so the last group is
            ' flushed here.
            rw = dt.NewRow
            rw("tipcalitateparte") = tipcp_cheie
            rw("nume") = nume
            ds.Tables(0).Rows.Add(rw)
        End If

        Return ds
    End Function

    ''' <summary>
    ''' Runs after all binding, so Repeater1 renders with its nested repeaters filled; the rendered
    ''' HTML becomes the downloadable .doc file.
    ''' </summary>
    Protected Sub Page_PreRenderComplete(sender As Object, e As EventArgs) Handles Me.PreRenderComplete
        ' Old temp files are cleared from ReportsFolder before the new one is written.
        ReportsUtilities.ClearOldTempFiles(ReportsFolder)

        Dim fileName As String
        Dim documentAsHtml As StringBuilder = New StringBuilder
        Dim htmlTextWriter As HtmlTextWriter = New HtmlTextWriter(New StringWriter(documentAsHtml))

        Me.Repeater1.RenderControl(htmlTextWriter)
        Dim contents As String = htmlTextWriter.InnerWriter.ToString

        ' Hides the nested documents table in the export; the replace matches only this exact
        ' attribute text, so markup written differently is left as is.
        contents = contents.Replace("id=""table4NestedDocuments"" style=""WIDTH:100%;""", "id=""table4NestedDocuments"" style=""WIDTH:100%; DISPLAY:none;""")

        contents = ReportsUtilities.CompressHtmlText(contents)
        ' Puts the page title above the report table by replacing the table's opening tag text;
        ' the insertion happens only if the rendered HTML contains that exact text.
        contents = contents.Replace("<table id=""Tablea_Cu_Raportul""", "<div id=""divTitle2"" style=""text-align:center; font-size:larger;"" >" & divTitle2.InnerHtml & "</div><br />" & vbCrLf & "<br />" & vbCrLf & "<table id=""Tablea_Cu_Raportul""")
        ' The session user's name is passed to the document formatter along with the HTML.
        contents = ReportsUtilities.FormatHtmlDocument(contents, Page.Session("nume_user"))

        fileName = String.Empty
        ' If the hidden field does not hold a valid stamp, a new one is made so the file name
        ' still gets a stamp.
        If Not ReportsUtilities.IsReportStamp(hiddenReportStamp.Value) Then
            hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()
        End If
        ' The name is "r", then the stamp, then a fixed suffix, so each request writes its own
        ' file.
        fileName = "r" & hiddenReportStamp.Value & "Rap_ListaSedintaPerPageCYLALIA.doc"
        ReportsUtilities.PutStringToFile(contents, ReportsFolder & "\" & fileName)
        ReportsUtilities.FormatWordDocument(ReportsFolder & "\" & fileName, False, False, 8, 0.7)
        ' The link and its text point to the file just written under ReportsURL.
        hypDownloadDocument.NavigateUrl = ReportsURL & "\" & fileName
        hypDownloadDocument.Text = fileName
    End Sub
#End Region
End Class
