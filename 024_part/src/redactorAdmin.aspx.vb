' Administers drafters: the page lists them in a grid, fills the form from a chosen row, and adds,
' modifies, deletes or searches them, along with each drafter's links to legal matters, document
' types and procedural stages. Page_Load binds the lookup lists once, and every grid bind goes
' through GridDatabind. GridDatabind also builds an HTML table and a DataSet of the same rows and
' keeps them, with the active filter, in ViewState. On each request Page_PreRender turns that
' saved report into downloadable files. Add and modify first validate the form and reject
' duplicates and bad warrant pairings, then call one stored procedure with an action code, and
' then rewrite the three link sets. Delete removes the links before that same procedure and puts
' them back if it fails.
Imports ECRIS.Court.BusinessLogic
Imports System.IO
Imports System.Web.UI.WebControls
Imports Microsoft.ApplicationBlocks.Data

Public Class AdminRedactor
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Server controls of the page; btnModifica, btnAdauga and CourtsGridView1 are attached to
    ''' handlers by Handles clauses below, which requires the WithEvents declarations.
    ''' </summary>
    Protected WithEvents TopMenu1 As _controls_TopMenu
    Protected WithEvents WcMessagePlaceholder1 As _controls_wcMessagePlaceholder
    Protected WithEvents lblRedactorID As System.Web.UI.WebControls.Label
    Protected WithEvents txtNume As System.Web.UI.WebControls.TextBox
    Protected WithEvents lstTipDocument As System.Web.UI.WebControls.ListBox
    Protected WithEvents lstMatter As System.Web.UI.WebControls.ListBox
    Protected WithEvents lstStadiuProcesual As System.Web.UI.WebControls.ListBox
    Protected WithEvents WcComboDepartment As _controls_wcCombo
    Protected WithEvents txtCounter As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkActiv As System.Web.UI.WebControls.CheckBox
    Protected WithEvents btnAdauga As ECRIS.Court.Controls.CourtButton
    Protected WithEvents btnModifica As ECRIS.Court.Controls.CourtButton
    Protected WithEvents btnSterge As ECRIS.Court.Controls.CourtButton
    Protected WithEvents btnCauta As ECRIS.Court.Controls.CourtButton
    Protected WithEvents btnShowAll As ECRIS.Court.Controls.CourtButton
    Protected WithEvents hypDownloadDocument As System.Web.UI.WebControls.HyperLink
    Protected WithEvents hypDownloadExcel As System.Web.UI.WebControls.HyperLink
    Protected WithEvents hypDownloadXML As System.Web.UI.WebControls.HyperLink
    Protected WithEvents CourtsGridView1 As EcrisControl.CourtsGridView
    Protected WithEvents formRunatServer As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Working copies of the form values. ValidateInput fills them, and btnCauta_Click,
    ''' btnAdauga_Click, btnModifica_Click and RedactorWithSameParametersExists read them
    ''' afterwards. As plain page fields they return to these defaults on every request, so they
    ''' hold data only after ValidateInput has run in the same request.
    ''' </summary>
    Dim _RedactorID As Integer = 0
    Dim _Name As String = String.Empty
    Dim _lstMatterSelected As Boolean = False
    Dim _SelectedMaters As String = String.Empty
    Dim _lstDocumentSelected As Boolean = False
    Dim _SelectedDocuments As String = String.Empty
    Dim _lstStadiuProcSelected As Boolean = False
    Dim _SelectedStadiuProc As String = String.Empty
    Dim _TypeOfSolutionDocumentID As Integer = 0
    Dim _DepartmentID As Integer = 0
    ''' <summary>
    ''' Default counter. ValidateInput also falls back to 1 when the counter box does not parse.
    ''' </summary>
    Dim _TheCounter As Integer = 1
    Dim _activ As Boolean = True

    ''' <summary>
    ''' Report state. Page_Load sets the folder and URL on every request. GridDatabind builds
    ''' HtmlReportPresentation and dsReportPresentation and saves them in ViewState, and
    ''' Page_PreRender reads them back to write the files.
    ''' </summary>
    Dim ReportsFolder As String = String.Empty
    Dim ReportsURL As String = String.Empty
    Dim HtmlReportPresentation As String = String.Empty
    Dim XmlReportPresentation As String = String.Empty
    Dim FilterString As String = ""
    Dim NameFilter As String = String.Empty
    Dim dsReportPresentation As DataSet = Nothing

    ''' <summary>
    ''' Typed shortcuts to the profile and application instance of the current request context.
    ''' </summary>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return Context.Profile
        End Get
    End Property
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return Context.ApplicationInstance
        End Get
    End Property
    ''' <summary>
    ''' Desfasoara pagina initial (nici o inregistrare nu este activa)
    ''' </summary>
    ''' <param name="sender">Sender</param>
    ''' <param name="e">EventArgs</param>
    ''' <remarks>
    ''' Form fields          : unbinded
    ''' Gridview             : unbinded -NOTE: pentru prima afisare GridView-ul se bind-uie
    ''' Buttons              : Modify   - Disabled
    '''                        Add      - Enabled
    '''                        Delete   - Disabled
    '''                        Find     - Enabled
    '''                        Show all - Enabled
    ''' </remarks>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The administration's check and log of the request, as its lost markup made them.
        str_date = GetDataAsStringForLogInfo() : LoadAdminSecurity() : CheckAdminSecurity()

        ' initially disable buttons
        Me.btnModifica.Enabled = False
        ' Buttons are reset on every request, postbacks included. Only CourtsGridView1_RowCommand
        ' turns Modify and Delete back on, so they stay off until a row is picked again.
        Me.btnAdauga.Enabled = True
        Me.btnSterge.Enabled = False
        'add a javascript dialog when user delete a redactor
        btnSterge.Attributes.Add("onclick", _
            "javascript: if (!confirm( '" & Resources.GlobalResources.Are_you_sure_you_want_to_delete_redactor_warrant & "' + document.getElementById('" + txtNume.ClientID + "').value )) return false;")

        ' Set before the postback return below, so Page_PreRender has the report paths on
        ' postbacks as well as on the first load.
        ReportsFolder = Me.ApplicationPhysicalPath & "\Templates\Reports"
        ReportsURL = Me.ApplicationVirtualFolder & "/Templates/Reports"

        ' verificam in ce situatie se afla.
        ' daca este post-back -> post-back (selectarea valorii din GridView)
        ' daca nu e post-back -> prima rulare
        If Me.IsPostBack Then
            ' pageload in urma unui PostBack
            Return
        End If

        ' Set the behavior and load the data for WcComboDepartment
        WcComboDepartment.AddDefaultItem = True
        ' The default item has to be on before binding. ValidateInput treats department value 0 as
        ' "no department chosen".
        WcComboDepartment.BindWithSql("select id_departament, nume from [v_Departament]", Nothing)

        ' stadiu procesual
        Dim ds As New DataSet
        ' Only active stages are loaded, sorted by name. The value and text fields are taken by
        ' column position, so the id column must stay first and nume second.
        SqlHelper.FillDataset(Me.ConnectionString, CommandType.Text, "select id, nume from [v_N_TipStadiuProcesual] where activ = 1 ORDER BY nume ", ds, New String() {"dtStadiuProc"})
        lstStadiuProcesual.DataSource = ds.Tables(0)
        lstStadiuProcesual.DataValueField = ds.Tables(0).Columns(0).ColumnName
        lstStadiuProcesual.DataTextField = ds.Tables(0).Columns(1).ColumnName
        lstStadiuProcesual.DataBind()

        ' materie
        Dim ds2 As New DataSet
        ' Only active matters are loaded, with no ORDER BY. Just columns 0 and 1 are bound, so the
        ' activ column is not shown.
        SqlHelper.FillDataset(Me.ConnectionString, CommandType.Text, "select id, nume, activ from [v_N_TipCategorieCaz] where activ = 1", ds2, New String() {"dtMatter"})
        lstMatter.DataSource = ds2.Tables(0)
        lstMatter.DataValueField = ds2.Tables(0).Columns(0).ColumnName
        lstMatter.DataTextField = ds2.Tables(0).Columns(1).ColumnName
        lstMatter.DataBind()
        Dim liste() As String = Split("a", "|")
        ' To make ListBox show all its items
        ' instead of just one item
        ' pentru a afisa toate elementele din ListBox
        lstMatter.SelectionMode = ListSelectionMode.Multiple

        Dim i As Integer
        If liste.Length > 2 Then
            For i = 1 To liste.Length - 2
                ' Since the ListBox starts with 0
                ' (rather than 1), subtract 1 to
                ' highligh the proper selected
                ' item. For example, if
                ' textListBox = "1|2|3", then the 1st,
                ' 2nd, and 3rd items in the ListBox
                lstMatter.Items(Integer.Parse(liste(i)) - 1).Selected = True
            Next i
        End If

        ' tip document / document de solutionare
        Dim ds3 As New DataSet
        ' The list joins solution and warrant document types. UNION drops identical id/name pairs,
        ' so a type returned by both functions appears only once.
        SqlHelper.FillDataset(Me.ConnectionString, CommandType.Text, "SELECT id, nume FROM dbo.fn_BL_GetSolutionDocumentTypes(null,1) UNION SELECT id, nume FROM dbo.fn_BL_GetWarrantDocumentTypes(null,1) ORDER BY nume ", ds3, New String() {"dtTipDocument"})
        lstTipDocument.DataSource = ds3.Tables(0)
        lstTipDocument.DataValueField = ds3.Tables(0).Columns(0).ColumnName
        lstTipDocument.DataTextField = ds3.Tables(0).Columns(1).ColumnName
        lstTipDocument.DataBind()

        ' New drafters start active. ClearForm restores the same default.
        chkActiv.Checked = True

        ' On first load FilterString is empty, so every drafter is listed.
        GridDatabind()
    End Sub

#Region "GRIDVIEW EVENTS!"

    ''' <summary>
    ''' Populeaza campurile Form cu inregistrarea selectata in GridView
    ''' </summary>
    ''' <param name="sender">Event producer (GridView CourtsGridView1)</param>
    ''' <param name="e">EventArgs</param>
    ''' <remarks>
    ''' 
    ''' Form fields          : filled
    ''' Gridview             : unchanged
    ''' Buttons              : Modify   - Enabled
    '''                        Add      - Enabled
    '''                        Delete   - Enabled
    '''                        Find     - Enabled
    '''                        Show all - Enabled
    ''' </remarks>
    Protected Sub CourtsGridView1_RowCommand(ByVal sender As Object, ByVal e As GridViewCommandEventArgs)

        Dim gvRow As GridViewRow = Nothing

        Try
            ' Pager clicks carry a page number rather than a row index, so they are skipped before
            ' the parse. Other commands carry the row index that CourtsGridView1_RowCreated
            ' stored. An argument that does not parse ends the handler without a message.
            If e.CommandName = "Page" Then Return
            gvRow = CourtsGridView1.Rows(Integer.Parse(e.CommandArgument.ToString()))
        Catch exc As Exception
            Return
        End Try

        Dim txt As TextBox = Nothing

        ' Cell 0 holds the drafter ID. The grid HTML-encodes bound cell text, so it is decoded
        ' before later code parses it as an integer.
        lblRedactorID.Text = Server.HtmlDecode(gvRow.Cells(0).Text)
        txtNume.Text = CType(gvRow.FindControl("NameLink"), LinkButton).Text

        ' The department ID comes from a template TextBox in the row, and the combo is then
        ' matched on that value.
        WcComboDepartment.combo.SelectedValue = CType(gvRow.FindControl("txbDepartmentID"), TextBox).Text
        txtCounter.Text = CType(gvRow.FindControl("lblTheCounter"), Label).Text

        ' Cell 5 shows the text from the CASE in GridDatabind's query: 'activ' for active drafters
        ' and an empty string for the rest.
        If Server.HtmlDecode(gvRow.Cells(5).Text) = "activ" Then
            chkActiv.Checked = True
        Else
            chkActiv.Checked = False
        End If

        ' Each matter item is first deselected, then selected if any link row carries its ID. The
        ' form therefore shows exactly the saved links, not the links added to whatever was
        ' selected before. With 10 items and 3 link rows this makes at most 30 comparisons.
        Dim dsMatters As DataSet = GetRedactorsMatters(Integer.Parse(lblRedactorID.Text))
        Dim ii As Integer
        For ii = 0 To lstMatter.Items.Count - 1
            lstMatter.Items(ii).Selected = False
            For Each dr As DataRow In dsMatters.Tables(0).Rows
                If lstMatter.Items(ii).Value = dr("id_tipcategoriecaz") Then
                    lstMatter.Items(ii).Selected = True
                    Exit For
                End If
            Next
        Next

        ' Same pattern for document types: the saved links replace any earlier selection.
        Dim dsRedactorsDocumentTypes As DataSet = GetRedactorsDocumentTypes(Integer.Parse(lblRedactorID.Text))
        Dim i As Integer
        For i = 0 To lstTipDocument.Items.Count - 1
            lstTipDocument.Items(i).Selected = False
            For Each dr As DataRow In dsRedactorsDocumentTypes.Tables(0).Rows
                If lstTipDocument.Items(i).Value = dr("TipDocumentID") Then
                    lstTipDocument.Items(i).Selected = True
                    Exit For
                End If
            Next
        Next

        ' Same pattern for procedural stages.
        Dim dsRedactorsStadiuProc As DataSet = GetRedactorsStadiuProcesual(Integer.Parse(lblRedactorID.Text))
        Dim j As Integer
        For j = 0 To lstStadiuProcesual.Items.Count - 1
            lstStadiuProcesual.Items(j).Selected = False
            For Each dr As DataRow In dsRedactorsStadiuProc.Tables(0).Rows
                If lstStadiuProcesual.Items(j).Value = dr("TipStadiuProcesualID") Then
                    lstStadiuProcesual.Items(j).Selected = True
                    Exit For
                End If
            Next
        Next

        ' Only a row pick enables Modify and Delete, because both handlers need lblRedactorID to
        ' be set.
        Me.btnModifica.Enabled = True
        Me.btnSterge.Enabled = True

    End Sub

    ''' <summary>
    ''' Activeaza pagina de inregistrari urmatoare cand un user 
    ''' da click pe unul din numerele de pagina
    ''' </summary>
    ''' <param name="sender">Event producer (GridView CourtsGridView1)</param>
    ''' <param name="e">EventArgs</param>
    ''' <remarks>
    ''' Form fields          : unchanged
    ''' Gridview             : page index/grid content updated
    ''' Buttons              : Modify   - Disabled
    '''                        Add      - Enabled
    '''                        Delete   - Disabled
    '''                        Find     - Enabled
    '''                        Show all - Enabled
    ''' </remarks>
    Protected Sub CourtsGridView1_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs)
        ' The filter fields start empty on every request. The values GridDatabind saved in
        ' ViewState are restored here, so paging keeps the last search instead of listing
        ' everyone.
        If ViewState("FilterString") IsNot Nothing Then FilterString = CStr(ViewState("FilterString"))
        If ViewState("NameFilter") IsNot Nothing Then NameFilter = CStr(ViewState("NameFilter"))
        GridDatabind()
    End Sub

    ''' <summary>
    ''' Sorteaza GridView datele in functie de ordinea indicata de user
    ''' i.e. prin click pe numele coloanei
    ''' </summary>
    ''' <param name="sender">Event producer (GridView CourtsGridView1)</param>
    ''' <param name="e">EventArgs</param>
    ''' <remarks>
    ''' Form fields          : unchanged
    ''' Gridview             : sort order/grid content updated
    ''' Buttons              : Modify   - Disabled
    '''                        Add      - Enabled
    '''                        Delete   - Disabled
    '''                        Find     - Enabled
    '''                        Show all - Enabled
    ''' </remarks>
    Protected Sub CourtsGridView1_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs)
        ' Same restore as paging, so a sort applies to the last search results.
        If ViewState("FilterString") IsNot Nothing Then FilterString = CStr(ViewState("FilterString"))
        If ViewState("NameFilter") IsNot Nothing Then NameFilter = CStr(ViewState("NameFilter"))
        GridDatabind()
    End Sub

    ''' <summary>
    ''' Facem Name o coloana de tip link si new page index     se update prin postback
    ''' Tre sa facem asta pentru ca in interiorul GridView-ului nostru Row Name am
    ''' plasat un LinkButton ( cu setarile aferente in GridView property builder). 
    ''' Ca si result, al doilea parametru nu mai trebuie setat aici! 
    ''' </summary>
    ''' <param name="sender">Event producer</param>
    ''' <param name="e">EventArgs</param>
    ''' <remarks>
    ''' </remarks>
    Protected Sub CourtsGridView1_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles CourtsGridView1.RowCreated
        If e.Row.RowType = DataControlRowType.DataRow Then
            ' The LinkButton is the second control of the name cell's template. Storing the row
            ' index here is what lets CourtsGridView1_RowCommand find the clicked row through
            ' e.CommandArgument.
            Dim l As LinkButton = CType(e.Row.Cells(1).Controls(1), LinkButton)
            l.CommandArgument = e.Row.RowIndex.ToString()        ' Keep the index of the Gridview row
        End If
    End Sub

#End Region

#Region "DATA EVENTS!"

    ''' <summary>
    ''' Returns the matter link rows of one drafter together with the matter names.
    ''' CourtsGridView1_RowCommand uses them to preselect items, and btnSterge_Click keeps them as a
    ''' snapshot for RestoreLinks. The drafter column is spelled ReactorID in this view.
    ''' </summary>
    Function GetRedactorsMatters(ByVal redactorID As Integer) As DataSet
        Dim s As String = String.Empty
        s = "SELECT v_RedactorsJuridicalMatters.ID, ReactorID, id_tipcategoriecaz, v_N_TipCategorieCaz.nume as matter "
        s &= "FROM v_RedactorsJuridicalMatters "
        s &= "INNER JOIN v_N_TipCategorieCaz on v_RedactorsJuridicalMatters.id_tipcategoriecaz = v_N_TipCategorieCaz.id "
        s &= "WHERE ReactorID = " & redactorID.ToString()

        Dim ds As New DataSet
        SqlHelper.FillDataset(Me.connectionStr, CommandType.Text, s, ds, New String() {"dsRedactors"})

        Return ds
    End Function

    ''' <summary>
    ''' Returns the document type link rows of one drafter with the type names.
    ''' CourtsGridView1_RowCommand, GetRTipDocuments and btnSterge_Click all use it.
    ''' </summary>
    Function GetRedactorsDocumentTypes(ByVal redactorID As Integer) As DataSet
        Dim s As New System.Text.StringBuilder
        s.Append("SELECT ")
        s.Append(vbTab & "v_RedactorXSolutionDocument.ID, v_RedactorXSolutionDocument.RedactorID, v_RedactorXSolutionDocument.TipDocumentID, ")
        s.Append(vbTab & "v_N_TipDocument.nume as TipDocument ")
        s.Append("FROM v_RedactorXSolutionDocument ")
        s.Append("INNER JOIN v_N_TipDocument on v_N_TipDocument.id = v_RedactorXSolutionDocument.TipDocumentID ")
        s.Append("WHERE RedactorID = " & redactorID.ToString())

        Dim ds As New DataSet
        SqlHelper.FillDataset(Me.connectionStr, CommandType.Text, s.ToString(), ds, New String() {"dtRedactorsDocumentTypes"})

        Return ds
    End Function

    ''' <summary>
    ''' Returns the procedural stage links of one drafter with the stage names.
    ''' CourtsGridView1_RowCommand, GetRTipStadiuProc and btnSterge_Click all use it.
    ''' </summary>
    Function GetRedactorsStadiuProcesual(ByVal redactorID As Integer) As DataSet
        Dim s As New System.Text.StringBuilder
        s.Append("SELECT ")
        s.Append(vbTab & "v_RedactorXStadiuProcesual.ID, v_RedactorXStadiuProcesual.RedactorID, v_RedactorXStadiuProcesual.TipStadiuProcesualID, ")
        s.Append(vbTab & "v_N_TipStadiuProcesual.nume as TipStadiuProcesual ")
        s.Append("FROM v_RedactorXStadiuProcesual ")
        s.Append("INNER JOIN v_N_TipStadiuProcesual on v_N_TipStadiuProcesual.id = v_RedactorXStadiuProcesual.TipStadiuProcesualID ")
        s.Append("WHERE RedactorID = " & redactorID.ToString())

        Dim ds As New DataSet
        SqlHelper.FillDataset(Me.connectionStr, CommandType.Text, s.ToString(), ds, New String() {"dtRedactorsStadiuProc"})

        Return ds
    End Function

#End Region

#Region "BUTTONS EVENTS!"

    ''' <summary>
    ''' Quick way to bind the GridView.
    ''' </summary>
    ''' <remarks>
    ''' Function used, may need elsewhere!
    ''' </remarks>
    Private Sub GridDatabind()
        Dim s As String = String.Empty
        ' Lists drafters with their department name. Because of the inner join, a drafter whose
        ' DepartmentID has no row in v_Departament does not appear. The CASE turns the activ flag
        ' into the text that CourtsGridView1_RowCommand later reads from cell 5.
        s = "select" & vbTab & "v_L_Redactors.ID, Name, v_Departament.nume as Departament, DepartmentID, TheCounter, "
        s &= "case v_L_Redactors.activ when 1 then 'activ' else '' end as activ "
        s &= "from [v_L_Redactors] "
        s &= "inner join v_Departament on v_L_Redactors.DepartmentID = v_Departament.id_departament "

        ' FilterString is a field that starts empty on every request. Only btnCauta_Click fills it
        ' before binding, and paging and sorting restore the filter of the last bind; the other
        ' callers list every drafter.
        If Not FilterString.Equals(String.Empty) Then s &= "WHERE " & FilterString
        Dim ds As New DataSet
        Dim stringSourcesArray As String()

        stringSourcesArray = New String() {"dsRedactors"}
        ' @NameFilter is always sent. The SQL uses it only when btnCauta_Click has added the LIKE
        ' clause to FilterString.
        SqlHelper.FillDataset(Me.connectionStr, CommandType.Text, s, ds, stringSourcesArray, New SqlClient.SqlParameter("@NameFilter", NameFilter))

        'create datatable to save HTML text 
        Dim myDataTable As New DataTable("dtRedactor")
        Dim myDataRow As DataRow
        Dim myDataColumn As DataColumn

        myDataColumn = New DataColumn("ID", System.Type.GetType("System.Int32"))
        myDataTable.Columns.Add(myDataColumn)

        myDataColumn = New DataColumn("Nume", System.Type.GetType("System.String"))
        myDataTable.Columns.Add(myDataColumn)

        myDataColumn = New DataColumn("TipStadiuProcesual", System.Type.GetType("System.String"))
        myDataTable.Columns.Add(myDataColumn)

        myDataColumn = New DataColumn("TipDocument", System.Type.GetType("System.String"))
        myDataTable.Columns.Add(myDataColumn)

        myDataColumn = New DataColumn("Departament", System.Type.GetType("System.String"))
        myDataTable.Columns.Add(myDataColumn)

        myDataColumn = New DataColumn("activ", System.Type.GetType("System.String"))
        myDataTable.Columns.Add(myDataColumn)

        ' The header row comes first, and each drafter then adds one row. Page_PreRender wraps the
        ' rows in the page, header and table tags.
        HtmlReportPresentation = String.Empty
        HtmlReportPresentation &= "<tr>"
        HtmlReportPresentation &= "<td>ID</td>"
        HtmlReportPresentation &= "<td>Nume</td>"
        HtmlReportPresentation &= "<td>Tip stadiu procesual</td>"
        HtmlReportPresentation &= "<td>Tip document</td>"
        HtmlReportPresentation &= "<td>Departament</td>"
        HtmlReportPresentation &= "<td>activ</td>"
        HtmlReportPresentation &= "</tr>"

        Dim dr As DataRow
        ' Each drafter row triggers two more queries, one through GetRTipStadiuProc and one
        ' through GetRTipDocuments. Binding n drafters therefore costs 2n extra round trips.
        For Each dr In ds.Tables(0).Rows
            myDataRow = myDataTable.NewRow()
            myDataRow("ID") = CInt(dr("ID"))
            myDataRow("Nume") = CStr(dr("Name"))

            Dim currentTipStadiuProc As String
            currentTipStadiuProc = GetRTipStadiuProc(CInt(dr("ID")))
            ' The helpers end every name with "<br />". Dropping the last one before the rest are
            ' replaced keeps a trailing separator out: "A<br />B<br />" becomes "A<br />B" and
            ' then "A / B".
            If Strings.Right(currentTipStadiuProc, 6).Equals("<br />") Then
                currentTipStadiuProc = Strings.Left(currentTipStadiuProc, currentTipStadiuProc.Length - 6)
            End If
            myDataRow("TipStadiuProcesual") = currentTipStadiuProc.Replace("<br />", " / ")

            Dim currentTipDocument As String
            currentTipDocument = GetRTipDocuments(CInt(dr("ID")))
            If Strings.Right(currentTipDocument, 6).Equals("<br />") Then
                currentTipDocument = Strings.Left(currentTipDocument, currentTipDocument.Length - 6)
            End If
            myDataRow("TipDocument") = currentTipDocument.Replace("<br />", " / ")

            myDataRow("Departament") = CStr(dr("Departament"))
            myDataRow("activ") = CStr(dr("activ"))

            myDataTable.Rows.Add(myDataRow)

            HtmlReportPresentation &= "<tr>"
            ' The ID is written with a trailing dot, for example "12.".
            HtmlReportPresentation &= "<td>" & CInt(dr("ID")).ToString() & ".</td>"
            ' Only the name is HTML-encoded in the report. The other cells are inserted as read.
            HtmlReportPresentation &= "<td>" & Server.HtmlEncode(CStr(dr("Name"))) & "</td>"
            HtmlReportPresentation &= "<td>" & currentTipStadiuProc.Replace("<br />", " / ") & "</td>"
            HtmlReportPresentation &= "<td>" & currentTipDocument.Replace("<br />", " / ") & "</td>"
            HtmlReportPresentation &= "<td>" & CStr(dr("Departament")) & "</td>"
            HtmlReportPresentation &= "<td>" & CStr(dr("activ")) & "</td>"
            HtmlReportPresentation &= "</tr>"

        Next

        ' A new DataSet is built on every bind, so the export always matches the latest grid
        ' contents.
        dsReportPresentation = New DataSet("dsReportPresentation")
        dsReportPresentation.Tables.Add(myDataTable)
        XmlReportPresentation = dsReportPresentation.GetXml()

        ' These values carry over to the next postback. Page_PreRender reads the first two. The
        ' paging and sorting handlers read the filter pair. Note that the DataSet itself is stored
        ' under the XmlReportPresentation key.
        Me.ViewState("HtmlReportPresentation") = HtmlReportPresentation
        Me.ViewState("XmlReportPresentation") = dsReportPresentation
        Me.ViewState("FilterString") = FilterString
        Me.ViewState("NameFilter") = NameFilter

        ' The grid shows the query result, not the export table, so grid columns bind to the
        ' query's column names such as Name and DepartmentID.
        Me.CourtsGridView1.DataSource = ds
        Me.CourtsGridView1.DataBind()
    End Sub

    ''' <summary>
    ''' Cauta redactorul cu datele introduse in campurile din Form folosind
    ''' un filter sting si un SP: L_Redactors_Selects
    ''' </summary>
    ''' <remarks>
    ''' Form fields          : unchanged
    ''' Gridview             : updated with the sql query result data
    ''' Buttons              : Modify   - Disabled
    '''                        Add      - Enabled
    '''                        Delete   - Disabled
    '''                        Find     - Enabled
    '''                        Show all - Enabled
    ''' </remarks>
    Protected Sub btnCauta_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' verificam validitatea datelor introduse
        ValidateInput()

        ' cleam the hidden field lblWarrantID -> merge si asa cautarea
        ' care e si rostul ei de fapt
        lblRedactorID.Text = ""

        ' filtering data
        FilterString = String.Empty
        ' ValidateInput ran only to copy the form into the fields, and its message is ignored, so
        ' a search works with a partly filled form. The name goes to SQL as the @NameFilter
        ' parameter.
        NameFilter = _Name
        ' Each chosen criterion adds one clause ending in " AND". Criteria left empty add nothing.
        If Not _Name.Trim.Equals(String.Empty) Then FilterString &= " Name LIKE '%' + @NameFilter + '%' AND"
        If _TypeOfSolutionDocumentID > 0 Then FilterString &= " TypeOfSolutionDocumentID = " + _TypeOfSolutionDocumentID.ToString + " AND"
        ' A department value of 0 means none was chosen, so it adds no clause.
        If _DepartmentID > 0 Then FilterString &= " DepartmentID = " + _DepartmentID.ToString + " AND"

        ' Selected values are joined with ", ". If items with values 3 and 7 are selected, the
        ' result is "3, 7" and the clause becomes "id_tipcategoriecaz in (3, 7)".
        _SelectedMaters = String.Empty
        If _lstMatterSelected Then
            Dim liste3 As String = String.Empty
            Dim index As Integer
            For index = 0 To lstMatter.Items.Count - 1
                If lstMatter.Items(index).Selected Then
                    _SelectedMaters += liste3 & lstMatter.Items(index).Value
                    liste3 = ", "
                End If
            Next

            ' A drafter matches if it is linked to any of the selected matters. Separate criteria
            ' are combined with AND.
            FilterString &= " v_L_Redactors.id in (select ReactorID from v_RedactorsJuridicalMatters where id_tipcategoriecaz in (" & _SelectedMaters & ")) AND"
        End If

        _SelectedDocuments = String.Empty
        If _lstDocumentSelected Then
            Dim liste As String = String.Empty
            Dim index2 As Integer
            For index2 = 0 To lstTipDocument.Items.Count - 1
                If lstTipDocument.Items(index2).Selected Then
                    _SelectedDocuments += liste & lstTipDocument.Items(index2).Value
                    liste = ", "
                End If
            Next

            ' Same rule for document types: a link to any selected type is enough.
            FilterString &= " v_L_Redactors.id in (select RedactorID from v_RedactorXSolutionDocument where TipDocumentID in (" & _SelectedDocuments & ")) AND"
        End If

        _SelectedStadiuProc = String.Empty
        If _lstStadiuProcSelected Then
            Dim liste4 As String = String.Empty
            Dim index4 As Integer
            For index4 = 0 To lstStadiuProcesual.Items.Count - 1
                If lstStadiuProcesual.Items(index4).Selected Then
                    _SelectedStadiuProc += liste4 & lstStadiuProcesual.Items(index4).Value
                    liste4 = ", "
                End If
            Next

            ' Same rule for procedural stages.
            FilterString &= " v_L_Redactors.id in (select RedactorID from v_RedactorXStadiuProcesual where TipStadiuProcesualID in (" & _SelectedStadiuProc & ")) AND"
        End If

        ' Removes the last three characters, the final "AND". " DepartmentID = 4 AND" becomes "
        ' DepartmentID = 4 ". An empty filter has length 0 and is left as is, which means no WHERE
        ' clause.
        If FilterString.Length > 3 Then FilterString = Strings.Left(FilterString, FilterString.Length - 3)
        ' Bind the data in GridView
        GridDatabind()
    End Sub

    ''' <summary>
    ''' Descarca toti redactorii in GridView (Stergerea termenilor in TextBox, Unselect
    ''' items in ListBox si DropDownLists, etc). Toate elementele din Form gasesc-o initial stare
    ''' </summary>
    ''' <remarks>
    ''' Form fields          : cleared
    ''' Gridview             : updated with all active warrants
    ''' Buttons              : Modify   - Disabled
    '''                        Add      - Enabled
    '''                        Delete   - Disabled
    '''                        Find     - Enabled
    '''                        Show all - Enabled
    ''' </remarks>
    Protected Sub btnShowAll_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' cleam the hidden field lblRedactorID -> merge si asa cautarea
        '(selectarea tuturor inregistrarilor)
        ' care e si rostul ei de fapt
        lblRedactorID.Text = String.Empty
        ' Resets the form so that no row is selected. Because Page_Load has already disabled
        ' Modify and Delete, they stay off.
        txtNume.Text = String.Empty

        Dim i As Integer
        For i = 0 To lstStadiuProcesual.Items.Count - 1
            lstStadiuProcesual.Items(i).Selected = False
        Next

        ' Department 0 is the "nothing chosen" value that ValidateInput checks. The counter box is
        ' set to 0 here, while ClearForm empties it instead.
        WcComboDepartment.combo.SelectedValue = 0
        txtCounter.Text = 0

        Dim j As Integer
        For j = 0 To lstMatter.Items.Count - 1
            lstMatter.Items(j).Selected = False
        Next

        Dim k As Integer
        For k = 0 To lstTipDocument.Items.Count - 1
            lstTipDocument.Items(k).Selected = False
        Next

        ' Set filter critereia to empty (select everithing)
        FilterString = String.Empty
        ' With FilterString empty, GridDatabind adds no WHERE clause and saves the empty filter
        ' for later paging.
        GridDatabind()
    End Sub

    ''' <summary>
    ''' Modifica datele unui redactor pe baza unei valori selectate in GridView
    ''' folosind SP:L_Redactors_AdaugaModificaSterge
    ''' </summary>
    ''' <remarks>
    ''' Form fields          : unchanged
    '''                        warrant data modified in RedactorID, activ, DepartmentID
    '''                        RedactorID, id_tipcategoriecaz, ConstraintTypeID
    '''                        Data audited AuditTrail
    ''' Gridview             : updated
    ''' Buttons              : Modify   - Disabled
    '''                        Add      - Enabled
    '''                        Delete   - Disabled
    '''                        Find     - Enabled
    '''                        Show all - Enabled
    ''' </remarks>
    Protected Sub btnModifica_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnModifica.Click
        ViewState("actiune") = "modifica"

        Dim RedactorID As Integer = 0
        ' Modify needs a drafter picked in the grid. Without one, or with an ID that does not
        ' parse, the handler exits without a message.
        If Not lblRedactorID.Text.Equals(String.Empty) Then
            Try
                RedactorID = Integer.Parse(lblRedactorID.Text)
            Catch exc As Exception
                Return
            End Try
        Else
            Exit Sub
        End If

        ' ValidateInput returns the label of the first missing field, or an empty string, and it
        ' fills the fields sent to the procedure below.
        Dim Message As String = ValidateInput()
        If Not Message.Equals(String.Empty) Then
            Me.WcMessagePlaceholder1.ErrorMessage = Message + Resources.GlobalResources.Field_is_mandatory
            Exit Sub
        End If

        ' The drafter's own ID is excluded, so keeping its current combinations is not reported as
        ' a duplicate.
        If RedactorWithSameParametersExists(Message, RedactorID) Then
            Me.WcMessagePlaceholder1.ErrorMessage = "Un redactor cu aceiaşi parametri există deja!<br />" & Message
            Exit Sub
        End If

        Dim docTypeController As DocumentTypeController
        docTypeController = New DocumentTypeController()
        Dim i As Integer
        ' Every selected warrant document type requires that checkMatterForWarrant succeeds,
        ' meaning exactly one matter is selected and it is the penal one. The first failing type
        ' stops the save.
        For i = 0 To lstTipDocument.Items.Count - 1
            If lstTipDocument.Items(i).Selected _
                AndAlso _
            docTypeController.IsWarrantDocumentType(Integer.Parse(lstTipDocument.Items(i).Value)) _
            AndAlso Not checkMatterForWarrant() Then
                Me.WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Please_select_Penal_category_for_warrant_document_type & _
                "<br />" & Message
                Exit Sub
            End If
        Next

        _activ = chkActiv.Checked
        ' The procedure takes activ as a TinyInt, so the flag is sent as 1 or 0.
        Dim iActiv As Integer = CInt(IIf(_activ = True, 1, 0))

        Dim iErrorCode As Integer
        ' Eight parameters in the procedure's order. The last two are outputs: a new ID, which
        ' only add reads, and the error code.
        Dim param() As SqlClient.SqlParameter = New SqlClient.SqlParameter(7) { _
            New SqlClient.SqlParameter("@ID", SqlDbType.Int), _
            New SqlClient.SqlParameter("@Name", SqlDbType.VarChar, 50), _
            New SqlClient.SqlParameter("@DepartmentID", SqlDbType.Int), _
            New SqlClient.SqlParameter("@TheCounter", SqlDbType.Int), _
            New SqlClient.SqlParameter("@activ", SqlDbType.TinyInt), _
            New SqlClient.SqlParameter("@actiune", SqlDbType.Char), _
            New SqlClient.SqlParameter("@iNewRedactorID", SqlDbType.Int, 4, ParameterDirection.Output, False, 0, 0, String.Empty, DataRowVersion.Default, 0), _
            New SqlClient.SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, False, 0, 0, String.Empty, DataRowVersion.Default, 0)}
        ''upate item

        param(0).Value = RedactorID
        ' Action "M" modifies. The same procedure adds with "A" and deletes with "S".
        param(1).Value = Strings.Trim(_Name)
        param(2).Value = _DepartmentID
        param(3).Value = _TheCounter
        param(4).Value = iActiv
        param(5).Value = "M"
        SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "L_Redactors_AdaugaModificaSterge", param)
        ' Error code -1 means bad input, any positive value is a procedure failure, and 0 means
        ' success. Each case is handled below.
        iErrorCode = Convert.ToInt32(param(7).Value)

        If iErrorCode = -1 Then
            ' Input parameters are not correct
            Me.WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Input_parameters_are_not_correct
            Exit Sub
        End If

        If iErrorCode > 0 Then
            ' Data modify error
            Me.WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Data_modify_error_SP_L_Redactors_AdaugaModificaSterge & iErrorCode.ToString()
            Exit Sub
        End If

        ' Links are rewritten only after the drafter row was saved. Each Save step deletes the
        ' drafter's old links and inserts the current selection.
        If iErrorCode = 0 And RedactorID > 0 Then
            SaveMatters(RedactorID)
            SaveDocumentTypes(RedactorID)
            SaveStadiuProcesual(RedactorID)
        End If

        GridDatabind()
        ' The success message appears only if no step set an error, for example a link insert that
        ' returned a positive error code.
        If Me.WcMessagePlaceholder1.MessageText.Length = 0 Then
            Me.WcMessagePlaceholder1.SuccesfulMessage = "Modificare efectuată."
        End If
    End Sub

    ''' <summary>
    ''' Adauga un redactor nou in baza de date folosind SP:L_Redactors_AdaugaModificaSterge
    ''' </summary>
    ''' <remarks>
    ''' Form fields          : unchanged
    '''                        New record is inserted in L_Redactors RedactorID, activ, DepartmentID
    '''                        L_RedactorsJuridicalMatters RedactorID, id_tipcategoriecaz
    '''                        Data audited AuditTrail
    ''' Gridview             : updated
    ''' Buttons              : Modify   - Enabled
    '''                        Add      - Disabled
    '''                        Delete   - Enabled
    '''                        Find     - Enabled
    '''                        Show all - Enabled
    ''' </remarks>
    Protected Sub btnAdauga_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdauga.Click
        ViewState("actiune") = "adauga"

        ' The same validation as modify. The message is the label of the first missing field.
        Dim Message As String = ValidateInput()
        If Not Message.Equals(String.Empty) Then
            Me.WcMessagePlaceholder1.ErrorMessage = Message + Resources.GlobalResources.Field_is_mandatory
            Exit Sub
        End If

        ' verificin daca exista un redactor cu aceleasi caracteristici
        Dim newRedactorID As Integer
        ' When adding, 0 is excluded, and since real IDs are positive any existing drafter with a
        ' matching combination blocks the add.
        If RedactorWithSameParametersExists(Message, 0) Then
            Me.WcMessagePlaceholder1.ErrorMessage = "Un redactor cu aceiaşi parametri există deja!<br />" & Message
            Exit Sub
        End If

        Dim docTypeController As DocumentTypeController
        docTypeController = New DocumentTypeController()
        Dim i As Integer
        For i = 0 To lstTipDocument.Items.Count - 1
            If lstTipDocument.Items(i).Selected _
                AndAlso _
            docTypeController.IsWarrantDocumentType(Integer.Parse(lstTipDocument.Items(i).Value)) _
            AndAlso Not checkMatterForWarrant() Then
                Me.WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Please_select_Penal_category_for_warrant_document_type & _
                "<br />" & Message
                Exit Sub
            End If
        Next

        _activ = chkActiv.Checked
        Dim iActiv As Integer = CInt(IIf(_activ = True, 1, 0))

        Dim iErrorCode As Integer
        Dim param() As SqlClient.SqlParameter = New SqlClient.SqlParameter(7) { _
        New SqlClient.SqlParameter("@ID", SqlDbType.Int), _
        New SqlClient.SqlParameter("@Name", SqlDbType.VarChar, 50), _
        New SqlClient.SqlParameter("@DepartmentID", SqlDbType.Int), _
        New SqlClient.SqlParameter("@TheCounter", SqlDbType.Int), _
        New SqlClient.SqlParameter("@activ", SqlDbType.TinyInt), _
        New SqlClient.SqlParameter("@actiune", SqlDbType.Char), _
        New SqlClient.SqlParameter("@iNewRedactorID", SqlDbType.Int, 4, ParameterDirection.Output, False, 0, 0, String.Empty, DataRowVersion.Default, 0), _
        New SqlClient.SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, False, 0, 0, String.Empty, DataRowVersion.Default, 0)}
        ' Insert a new item to the database
        param(0).Value = DBNull.Value
        param(1).Value = Strings.Trim(_Name)
        param(2).Value = _DepartmentID
        param(3).Value = _TheCounter
        param(4).Value = iActiv
        ' Action "A" inserts. @ID is sent as DBNull because the procedure returns the new ID in
        ' @iNewRedactorID.
        param(5).Value = "A"
        SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "L_Redactors_AdaugaModificaSterge", param)
        ' param(6) holds the new drafter's ID, which is needed to attach the links.
        newRedactorID = Convert.ToInt32(param(6).Value)
        iErrorCode = Convert.ToInt32(param(7).Value)

        If iErrorCode = -1 Then
            ' Input parameters are not correct
            Me.WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Input_parameters_are_not_correct
            Exit Sub
        End If

        If iErrorCode > 0 Then
            ' Data modify error
            Me.WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Data_modify_error_SP_L_Redactors_AdaugaModificaSterge & iErrorCode.ToString()
            Exit Sub
        End If

        ' Links are saved under the new ID only when the insert succeeded and returned a positive
        ' ID.
        If iErrorCode = 0 And newRedactorID > 0 Then
            SaveMatters(newRedactorID)
            SaveDocumentTypes(newRedactorID)
            SaveStadiuProcesual(newRedactorID)
        End If

        GridDatabind()
        If Me.WcMessagePlaceholder1.MessageText.Length = 0 Then
            Me.WcMessagePlaceholder1.SuccesfulMessage = "Adăugare efectuată."
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when exactly one matter is selected and its value equals
    ''' Utilities.GetPenalID(). With only the penal matter selected: True. With the penal matter
    ''' plus another: the second selection raises the count to 2 and returns False. With no
    ''' selection: the loop ends with count 0 and returns False.
    ''' </summary>
    Private Function checkMatterForWarrant() As Boolean
        Dim nbOfSelectedMatter As Integer = 0
        Dim selectedMatterId As Integer = -1
        Dim i As Integer
        For i = 0 To lstMatter.Items.Count - 1
            If lstMatter.Items(i).Selected Then
                nbOfSelectedMatter = nbOfSelectedMatter + 1
                If nbOfSelectedMatter > 1 Then
                    Return False
                End If
                selectedMatterId = Convert.ToInt32(lstMatter.Items(i).Value)
                If selectedMatterId <> Utilities.GetPenalID() Then
                    Return False
                End If
            End If
        Next
        ' Reached with a count of 0 or 1, because a second selection returns earlier.
        Return nbOfSelectedMatter = 1
    End Function

#End Region

#Region "DB OPERATIONS!"

    ''' <summary>
    ''' Sterge tipuri doc pentru redactor cu RedactorID din [v_L_RedactorXSolutionDocuments]
    ''' cu ajutorul SP [RemoveRedactorXSolutionDocuments]
    ''' </summary>
    ''' <param name="newRedactorID">int - ID redactor</param>
    ''' <remarks></remarks>
    Private Sub DeleteDocumentTypes(ByVal newRedactorID As Integer)
        ' Non-positive IDs are ignored, so a failed insert that leaves the ID at 0 never touches
        ' link rows.
        If newRedactorID <= 0 Then Exit Sub

        Dim iErrorCode As Integer
        Dim param() As SqlClient.SqlParameter = New SqlClient.SqlParameter(1) { _
            New SqlClient.SqlParameter("@RedactorID", SqlDbType.Int), _
            New SqlClient.SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, False, 0, 0, String.Empty, DataRowVersion.Default, 0)}

        param(0).Value = newRedactorID
        ' The procedure reports through @iErrorCode, and only a positive value counts as an error.
        SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "RemoveRedactorXSolutionDocument", param)
        iErrorCode = Convert.ToInt32(param(1).Value())

        If iErrorCode > 0 Then
            ' Data modify error
            Me.WcMessagePlaceholder1.ErrorMessage = "Eroare la modificarea datelor:SP:RemoveRedactorXSolutionDocument:" & iErrorCode.ToString()
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Sterge tipurile stadiu procesual pentru redactor cu RedactorID din [v_RedactorXStadiuProcesual]
    ''' cu ajutorul SP [RemoveRedactorXStadiuProcesual]
    ''' </summary>
    ''' <param name="newRedactorID">int - ID redactor</param>
    ''' <remarks></remarks>
    Private Sub DeleteStadiuProcesual(ByVal newRedactorID As Integer)
        ' Same guard and error handling as DeleteDocumentTypes, for procedural stage links.
        If newRedactorID <= 0 Then Exit Sub

        Dim iErrorCode As Integer
        Dim param() As SqlClient.SqlParameter = New SqlClient.SqlParameter(1) { _
            New SqlClient.SqlParameter("@RedactorID", SqlDbType.Int), _
            New SqlClient.SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, False, 0, 0, String.Empty, DataRowVersion.Default, 0)}

        param(0).Value = newRedactorID
        SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "RemoveRedactorXStadiuProcesual", param)
        iErrorCode = Convert.ToInt32(param(1).Value())

        If iErrorCode > 0 Then
            ' Data modify error
            Me.WcMessagePlaceholder1.ErrorMessage = "Eroare la modificarea datelor:SP:RemoveRedactorXStadiuProcesual:" & iErrorCode.ToString()
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Sterge materile associate unui redactor cu RedactorID din [L_RedactorsJuridicalMatters]
    ''' cu ajutorul SP [RemoveRedactorsJuridicalMatters]
    ''' </summary>
    ''' <param name="newRedactorID">int - ID redactor</param>
    ''' <remarks></remarks>
    Private Sub DeleteMatters(ByVal newRedactorID As Integer)
        ' Same guard and error handling, for matter links.
        If newRedactorID <= 0 Then Exit Sub

        Dim iErrorCode As Integer
        Dim param() As SqlClient.SqlParameter = New SqlClient.SqlParameter(1) { _
            New SqlClient.SqlParameter("@RedactorID", SqlDbType.Int), _
            New SqlClient.SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, False, 0, 0, String.Empty, DataRowVersion.Default, 0)}

        param(0).Value = newRedactorID
        SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "RemoveRedactorsJuridicalMatter", param)
        iErrorCode = Convert.ToInt32(param(1).Value())

        If iErrorCode > 0 Then
            ' Data modify error
            Me.WcMessagePlaceholder1.ErrorMessage = "Data modify error:SP:RemoveRedactorsJuridicalMatter:" & iErrorCode.ToString()
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Adaugam doc pentru redactor cu RedactorID in [v_L_RedactorXSolutionDocuments]
    ''' cu ajutorul SP [SaveRedactorXSolutionDocuments]
    ''' </summary>
    ''' <param name="newRedactorID">int - ID redactor</param>
    ''' <remarks></remarks>
    Private Sub SaveDocumentTypes(ByVal newRedactorID As Integer)
        ' Replaces the link set rather than adding to it. All of the drafter's document type links
        ' are removed, then one is inserted per selected item. Three selected types mean one
        ' delete call followed by three inserts.
        If newRedactorID <= 0 Then Exit Sub

        DeleteDocumentTypes(newRedactorID)

        Dim i As Integer
        For i = 0 To lstTipDocument.Items.Count - 1
            If lstTipDocument.Items(i).Selected = True Then
                ' Insert a new association to the database
                Dim iErrorCode1 As Integer
                Dim param2() As SqlClient.SqlParameter = New SqlClient.SqlParameter(2) { _
                New SqlClient.SqlParameter("@RedactorID", SqlDbType.Int), _
                New SqlClient.SqlParameter("@TipDocumentID", SqlDbType.Int), _
                New SqlClient.SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, False, 0, 0, String.Empty, DataRowVersion.Default, 0)}
                param2(0).Value = newRedactorID
                param2(1).Value = Integer.Parse(lstTipDocument.Items(i).Value)
                SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "SaveRedactorXSolutionDocument", param2)
                iErrorCode1 = Convert.ToInt32(param2(2).Value)

                ' An error only sets the message, and the loop goes on with the next item. A later
                ' error overwrites an earlier one, so only the last is shown.
                If iErrorCode1 > 0 Then
                    ' Data modify error
                    Me.WcMessagePlaceholder1.ErrorMessage = "Data modify error:SP:SaveRedactorXSolutionDocument:" & iErrorCode1.ToString()
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adaugam doc pentru redactor cu RedactorID in [v_L_RedactorXStadiuProcesual]
    ''' cu ajutorul SP [SaveRedactorXStadiuProcesual]
    ''' </summary>
    ''' <param name="newRedactorID">int - ID redactor</param>
    ''' <remarks></remarks>
    Private Sub SaveStadiuProcesual(ByVal newRedactorID As Integer)
        ' The same delete-then-insert replacement, for procedural stages.
        If newRedactorID <= 0 Then Exit Sub

        DeleteStadiuProcesual(newRedactorID)

        Dim i As Integer
        For i = 0 To lstStadiuProcesual.Items.Count - 1
            If lstStadiuProcesual.Items(i).Selected = True Then
                ' Insert a new association to the database
                Dim iErrorCode1 As Integer
                Dim param2() As SqlClient.SqlParameter = New SqlClient.SqlParameter(2) { _
                New SqlClient.SqlParameter("@RedactorID", SqlDbType.Int), _
                New SqlClient.SqlParameter("@TipStadiuProcesualID", SqlDbType.Int), _
                New SqlClient.SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, False, 0, 0, String.Empty, DataRowVersion.Default, 0)}
                param2(0).Value = newRedactorID
                param2(1).Value = Integer.Parse(lstStadiuProcesual.Items(i).Value)
                SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "SaveRedactorXStadiuProcesual", param2)
                iErrorCode1 = Convert.ToInt32(param2(2).Value)

                If iErrorCode1 > 0 Then
                    ' Data modify error
                    Me.WcMessagePlaceholder1.ErrorMessage = "Data modify error:SP:SaveRedactorXStadiuProcesual:" & iErrorCode1.ToString()
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adaugam materile pentru redactor cu RedactorID in [v_L_RedactorsJuridicalMatters]
    ''' cu ajutorul SP [SaveRedactorsJuridicalMatter]
    ''' </summary>
    ''' <param name="newRedactorID">int - ID redactor</param>
    ''' <remarks></remarks>
    Private Sub SaveMatters(ByVal newRedactorID As Integer)
        ' The same delete-then-insert replacement, for legal matters.
        If newRedactorID <= 0 Then Exit Sub

        DeleteMatters(newRedactorID)

        Dim i As Integer
        For i = 0 To lstMatter.Items.Count - 1
            If lstMatter.Items(i).Selected = True Then
                ' Insert a new association to the database
                Dim iErrorCode1 As Integer
                Dim param2() As SqlClient.SqlParameter = New SqlClient.SqlParameter(2) { _
                New SqlClient.SqlParameter("@RedactorID", SqlDbType.Int), _
                New SqlClient.SqlParameter("@id_tipcategoriecaz", SqlDbType.Int), _
                New SqlClient.SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, False, 0, 0, String.Empty, DataRowVersion.Default, 0)}
                param2(0).Value = newRedactorID
                param2(1).Value = Integer.Parse(lstMatter.Items(i).Value)
                SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "SaveRedactorsJuridicalMatter", param2)
                iErrorCode1 = Convert.ToInt32(param2(2).Value)

                If iErrorCode1 > 0 Then
                    ' Data modify error
                    Me.WcMessagePlaceholder1.ErrorMessage = "Data modify error:SP:SaveRedactorsJuridicalMatter:" & iErrorCode1.ToString()
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Sterge un redactor din baza de date, pe baza unei valori selctae din GridView
    ''' folosind sp: L_Redactors_AdaugaModificaSterge
    ''' </summary>
    ''' <remarks>
    ''' Form fields          : unchanged
    '''                        warrant data deleted from RedactorID, activ, DepartmentID
    '''                        RedactorID, id_tipcategoriecaz, ConstraintTypeID
    '''                        Data audited AuditTrail
    ''' Gridview             : updated
    ''' Buttons              : Modify   - Disabled
    '''                        Add      - Enabled
    '''                        Delete   - Disabled
    '''                        Find     - Enabled
    '''                        Show all - Enabled
    ''' </remarks>
    Protected Sub btnSterge_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ViewState("actiune") = "sterge"

        Dim RedactorID As Integer = 0

        ' Delete needs a drafter picked in the grid. Without one, or with an unparsable ID, the
        ' handler exits without a message.
        If Not lblRedactorID.Text.Equals(String.Empty) Then
            Try
                RedactorID = Integer.Parse(lblRedactorID.Text)
            Catch exc As Exception
                Return
            End Try
        Else
            Exit Sub
        End If

        ' Delete is refused while any row in v_document refers to this drafter. No link row is
        ' touched in that case.
        Dim iCount As Integer = CInt(SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text, "SELECT count(*) FROM v_document WHERE RedactorID = " & RedactorID.ToString() & " "))
        If iCount > 0 Then
            Me.WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Cannot_delete_redactor_because_it_has_active_documents
            Exit Sub
        End If

        ' The link rows are removed first, so no rows in these three link views point to the
        ' drafter when the stored procedure deletes it. If that call then fails, the links read
        ' here are inserted again.
        Dim dsMatters As DataSet = GetRedactorsMatters(RedactorID)
        Dim dsDocumentTypes As DataSet = GetRedactorsDocumentTypes(RedactorID)
        Dim dsStadiuProc As DataSet = GetRedactorsStadiuProcesual(RedactorID)
        DeleteDocumentTypes(RedactorID)
        DeleteMatters(RedactorID)
        DeleteStadiuProcesual(RedactorID)

        Dim existsErrors As Integer
        ' Five parameters. The first receives the procedure's return value, and that value, not
        ' @iErrorCode, decides the outcome below.
        Dim param() As SqlClient.SqlParameter = New SqlClient.SqlParameter(4) { _
            New SqlClient.SqlParameter("@return_value", SqlDbType.Int, 4, ParameterDirection.ReturnValue, False, 0, 0, String.Empty, DataRowVersion.Default, 0), _
            New SqlClient.SqlParameter("@ID", SqlDbType.Int), _
            New SqlClient.SqlParameter("@actiune", SqlDbType.Char), _
            New SqlClient.SqlParameter("@iNewRedactorID", SqlDbType.Int, 4, ParameterDirection.Output, False, 0, 0, String.Empty, DataRowVersion.Default, 0), _
            New SqlClient.SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, False, 0, 0, String.Empty, DataRowVersion.Default, 0)}
        param(1).Value = RedactorID
        ' Only @ID and action "S" are set for a delete. The other inputs are not sent.
        param(2).Value = "S"
        existsErrors = 0
        Try
            SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "L_Redactors_AdaugaModificaSterge", param)
            ' A normal return gives 0 for success, -1 for bad input or a positive error number.
            existsErrors = Convert.ToInt32(param(0).Value())
        Catch ex As Exception
            ' When the call throws, a SqlException's error number is used. For other exceptions
            ' the return value parameter is read instead.
            If TypeOf ex Is SqlClient.SqlException Then
                existsErrors = CType(ex, SqlClient.SqlException).Number
            Else
                existsErrors = Convert.ToInt32(param(0).Value)
            End If
            RestoreLinks(RedactorID, dsMatters, dsDocumentTypes, dsStadiuProc)
            ' The code maps error number 547 to the same "has active documents" message as the
            ' count check above.
            If existsErrors = 547 Then
                Me.WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Cannot_delete_redactor_because_it_has_active_documents
            Else
                Me.WcMessagePlaceholder1.ErrorMessage = "Data modify error:SP:L_Redactors_AdaugaModificaSterge:" & existsErrors.ToString()
            End If
            Exit Sub
        End Try
        ' The links are restored before the messages are chosen, so both failure branches below
        ' leave the drafter with its original links.
        If existsErrors = -1 OrElse existsErrors > 0 Then RestoreLinks(RedactorID, dsMatters, dsDocumentTypes, dsStadiuProc)
        If existsErrors = -1 Then
            ' Input parameters are not correct
            Me.WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Input_parameters_are_not_correct
            Exit Sub
        End If
        If existsErrors > 0 Then
            ' Data modify error
            Me.WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Data_modify_error_SP_L_Redactors_AdaugaModificaSterge & existsErrors.ToString()
            Exit Sub
        End If
        ' Only after a successful delete are the form and hidden ID cleared and the grid rebound
        ' without the drafter.
        ClearForm()
        GridDatabind()
    End Sub

    ''' <summary>
    ''' Inserts again the link rows read before a delete that did not complete.
    ''' </summary>
    Private Sub RestoreLinks(ByVal redactorID As Integer, ByVal dsMatters As DataSet, ByVal dsDocumentTypes As DataSet, ByVal dsStadiuProc As DataSet)
        ' Reinserts matter, document type and stage links from the snapshot through the same
        ' procedures the Save steps use. An empty snapshot table inserts nothing.
        For Each dr As DataRow In dsMatters.Tables(0).Rows
            InsertLink("SaveRedactorsJuridicalMatter", "@id_tipcategoriecaz", redactorID, CInt(dr("id_tipcategoriecaz")))
        Next
        For Each dr As DataRow In dsDocumentTypes.Tables(0).Rows
            InsertLink("SaveRedactorXSolutionDocument", "@TipDocumentID", redactorID, CInt(dr("TipDocumentID")))
        Next
        For Each dr As DataRow In dsStadiuProc.Tables(0).Rows
            InsertLink("SaveRedactorXStadiuProcesual", "@TipStadiuProcesualID", redactorID, CInt(dr("TipStadiuProcesualID")))
        Next
    End Sub

    Private Sub InsertLink(ByVal procName As String, ByVal linkParam As String, ByVal redactorID As Integer, ByVal linkID As Integer)
        Dim param2() As SqlClient.SqlParameter = New SqlClient.SqlParameter(2) { _
            New SqlClient.SqlParameter("@RedactorID", SqlDbType.Int), _
            New SqlClient.SqlParameter(linkParam, SqlDbType.Int), _
            New SqlClient.SqlParameter("@iErrorCode", SqlDbType.Int, 4, ParameterDirection.Output, False, 0, 0, String.Empty, DataRowVersion.Default, 0)}
        param2(0).Value = redactorID
        param2(1).Value = linkID
        SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, procName, param2)
    End Sub

    ''' <summary>
    ''' Verifica in functie de campurile completate din Form, cu ajutorul SP[FindRedactors2]
    ''' daca un redactor cu aceleasi proprietati exsita deja in DB[L_Redactors]
    ''' </summary>
    ''' <param name="Message">String by ref - mesajul afisat in clip de eroare</param>
    ''' <param name="excludeRedactorID">int - redactor ID</param>
    ''' <returns>True - redactorul exsta in DB
    '''          False - redactorul nu exista in DB</returns>
    ''' <remarks></remarks>
    Private Function RedactorWithSameParametersExists(ByRef Message As String, ByVal excludeRedactorID As Integer) As Boolean
        ' Returns True and fills Message with a description of the clash when another drafter
        ' already covers one of the selected combinations in the chosen department. Otherwise it
        ' returns False.
        Dim newRedactorID As Integer
        Message = String.Empty

        Dim dsRedactors As DataSet

        Dim i As Integer
        ' Every combination of a selected matter, document type and stage is checked. With 2
        ' matters, 3 types and 1 stage selected, that means 6 lookups. The first clash found ends
        ' the search.
        For i = 0 To lstMatter.Items.Count - 1
            Dim j As Integer
            For j = 0 To lstTipDocument.Items.Count - 1
                Dim k As Integer
                For k = 0 To lstStadiuProcesual.Items.Count - 1
                    If lstMatter.Items(i).Selected And _
                        lstTipDocument.Items(j).Selected And _
                        lstStadiuProcesual.Items(k).Selected Then

                        ' Message is passed ByRef, so the lookup may write to it. It is rebuilt
                        ' before being returned when a clash is found.
                        dsRedactors = Utilities.FindProperRedactorID( _
                            Integer.Parse(lstTipDocument.Items(j).Value), _
                            Integer.Parse(lstMatter.Items(i).Value), _
                            _DepartmentID, _
                            Integer.Parse(lstStadiuProcesual.Items(k).Value), _
                            Message)

                        Dim Name As String = String.Empty
                        ' The found ID and name are read only when the lookup returns a table.
                        ' Otherwise newRedactorID keeps its value from the previous combination.
                        If dsRedactors.Tables.Count > 0 Then
                            newRedactorID = CInt(dsRedactors.Tables(0).Rows(0)("ID"))
                            Name = CStr(dsRedactors.Tables(0).Rows(0)("Name"))
                        End If

                        ' A clash is either a positive ID that differs from the excluded one or a
                        ' match of the drafter being modified. The message lists the drafter and
                        ' the exact clashing combination, taking the department text from the
                        ' combo.
                        If Not newRedactorID = excludeRedactorID And newRedactorID > 0 Then
                            Message = "Redactor nume: " & Name & "<br />"
                            Message = Message & "TipStadiuProcesual: " & lstStadiuProcesual.Items(k).Text & "<br />"
                            Message = Message & "TipDocument: " & lstTipDocument.Items(j).Text & "<br />"
                            Message = Message & "Departament: " & WcComboDepartment.combo.SelectedItem.Text & "<br />"
                            Message = Message & "MaterieJuridica: " & lstMatter.Items(i).Text

                            Return True
                        End If
                    End If
                Next k
            Next j
        Next i

        Return False
    End Function

#End Region

#Region "GRIDVIEW MULTIPLE VALUES HELP FX!!"

    ''' <summary>
    ''' Joins the drafter's document type names with "&lt;br /&gt;" after each one, for example
    ''' "X&lt;br /&gt;Y&lt;br /&gt;". GridDatabind removes the last separator and turns the rest
    ''' into " / ".
    ''' </summary>
    Protected Function GetRTipDocuments(ByVal id As Integer) As String
        Dim ds As DataSet
        Dim result As String = String.Empty

        ds = GetRedactorsDocumentTypes(id)
        For Each dr As DataRow In ds.Tables(0).Rows
            result += dr.Item("TipDocument") + "<br />"
        Next dr

        GetRTipDocuments = result
    End Function

    ''' <summary>
    ''' The same joining for procedural stage names, used in the same way by GridDatabind.
    ''' </summary>
    Protected Function GetRTipStadiuProc(ByVal id As Integer) As String
        Dim ds As DataSet
        Dim result As String = String.Empty

        ds = GetRedactorsStadiuProcesual(id)
        For Each dr As DataRow In ds.Tables(0).Rows
            result += dr.Item("TipStadiuProcesual") + "<br />"
        Next dr

        GetRTipStadiuProc = result
    End Function

#End Region

#Region "VALIDATION OF INPUT DATA"

    ''' <summary>
    ''' Valideaza datele introduse in Form
    ''' </summary>
    ''' <returns>String care contine mesajul de eroare si directia de selectie in care
    ''' atentioneaza user-ul ce date nu au fost selectate</returns>
    ''' <remarks></remarks>
    Private Function ValidateInput() As String
        ' Copies every form value into the page fields before any check runs, so callers that
        ' ignore the message, like btnCauta_Click, still get the values.
        Try
            _Name = txtNume.Text

            _lstMatterSelected = False
            Dim i As Integer
            For i = 0 To lstMatter.Items.Count - 1
                If lstMatter.Items(i).Selected Then
                    _lstMatterSelected = True
                End If
            Next

            _lstDocumentSelected = False
            Dim j As Integer
            For j = 0 To lstTipDocument.Items.Count - 1
                If lstTipDocument.Items(j).Selected Then
                    _lstDocumentSelected = True
                End If
            Next

            _lstStadiuProcSelected = False
            Dim k As Integer
            For k = 0 To lstStadiuProcesual.Items.Count - 1
                If lstStadiuProcesual.Items(k).Selected Then
                    _lstStadiuProcSelected = True
                End If
            Next

            _TypeOfSolutionDocumentID = 0
            ' Integer.Parse throws when the combo value is not numeric. The Catch then returns
            ' ":parse error:" in place of a field label.
            _DepartmentID = Integer.Parse(WcComboDepartment.combo.SelectedValue)
            _activ = chkActiv.Checked
            ' Blank or non-numeric counters become 1: "" gives 1, "abc" gives 1, and " 5 " gives 5
            ' after the trim.
            If Not Integer.TryParse(Strings.Trim(txtCounter.Text), _TheCounter) Then _TheCounter = 1

        Catch exc As Exception
            Return ":parse error:"
        End Try

        ' Fields are checked in this order: name, matter, stage, document type, department. Only
        ' the first missing one is returned, and the callers add the "mandatory" text after it.
        If Strings.Trim(_Name).Equals(String.Empty) Then
            Return "Numele redactorului"
        End If

        If Not _lstMatterSelected Then Return "Materie juridică"

        If Not _lstStadiuProcSelected Then Return "Stadiu procesual"
        If Not _lstDocumentSelected Then Return "Tipul documentului de soluţionare"
        If _DepartmentID = 0 Then Return "Departament"

        Return String.Empty
    End Function

#End Region

#Region "OTHER FUNCTIONS!"

    ''' <summary>
    ''' Resets the form after a delete. Unlike btnShowAll_Click, it empties the counter instead of
    ''' setting 0 and sets the active box back to checked.
    ''' </summary>
    Private Sub ClearForm()
        txtNume.Text = String.Empty

        _lstMatterSelected = False
        Dim i As Integer
        For i = 0 To lstMatter.Items.Count - 1
            lstMatter.Items(i).Selected = False
        Next

        lblRedactorID.Text = String.Empty
        Dim j As Integer
        For j = 0 To lstStadiuProcesual.Items.Count - 1
            lstStadiuProcesual.Items(j).Selected = False
        Next

        WcComboDepartment.combo.SelectedValue = 0
        txtCounter.Text = String.Empty

        Dim k As Integer
        For k = 0 To lstTipDocument.Items.Count - 1
            lstTipDocument.Items(k).Selected = False
        Next

        chkActiv.Checked = True
    End Sub

#End Region

    ''' <summary>
    ''' Runs on every request once a bind has saved a report in ViewState. It writes a fresh set of
    ''' report files and points the download links at them.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs)
        If ViewState("HtmlReportPresentation") Is Nothing Or ViewState("XmlReportPresentation") Is Nothing Then Exit Sub

        HtmlReportPresentation = ViewState("HtmlReportPresentation")
        dsReportPresentation = ViewState("XmlReportPresentation")

        ' Old temporary report files are cleared before new ones are written, so the folder does
        ' not grow with each request.
        ReportsUtilities.ClearOldTempFiles(ReportsFolder)

        Dim FileName As String
        Dim filegenerator As String

        Dim text As String = "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"" > "
        text &= "<html xmlns=""http://www.w3.org/1999/xhtml"" >"
        text &= "<head>"
        text &= "    <title>Redactor</title>"
        text &= "    <META HTTP-EQUIV=""Content-Type"" CONTENT=""text/html; charset=windows-1250"">"
        text &= "</head>"
        text &= "<body>"

        ' The header uses the institution and department names from the session. The institution
        ' name is upper-cased.
        text &= ReportsUtilities.GetHeader(UCase(Session("nume_institutie")), Session("nume_dep"), "Redactor") & "<br />" & vbCrLf

        text &= "<table>"

        ' The saved rows are wrapped here, so the ViewState copy holds only the table rows.
        HtmlReportPresentation = text & HtmlReportPresentation & "</table></body></html>"

        ' The file stem is "r" plus a random number, e.g. files named r12345_Redactor.doc, .xls,
        ' .xml and .htm.
        filegenerator = ReportsUtilities.NewReportStamp()
        FileName = String.Empty


        FileName = "r" & filegenerator & "_Redactor"

        ' The .doc, .xls and .htm files all hold the same HTML text, written in the system's
        ' default ANSI encoding. Word and Excel open the HTML by extension.
        File.WriteAllText(ReportsFolder + "\" + FileName + ".doc", HtmlReportPresentation, System.Text.Encoding.Default)
        File.WriteAllText(ReportsFolder + "\" + FileName + ".xls", HtmlReportPresentation, System.Text.Encoding.Default)
        hypDownloadDocument.NavigateUrl = ReportsURL & "\" + FileName + ".doc"
        hypDownloadExcel.NavigateUrl = ReportsURL & "\" + FileName + ".xls"

        hypDownloadXML.NavigateUrl = ReportsURL & "\" + FileName + ".xml"
        ' The XML file is the export DataSet written directly, while its link was set just above.
        dsReportPresentation.WriteXml(ReportsFolder + "\" + FileName + ".xml")

        File.WriteAllText(ReportsFolder + "\" + FileName + ".htm", HtmlReportPresentation, System.Text.Encoding.Default)

    End Sub

End Class
