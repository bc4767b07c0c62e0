Imports System.IO
Imports System.Text

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Data
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports EcrisWseConnector.ReportsUtilities

Partial Class RapPar05_CondicaSedintelor
    Inherits CommonPage

    Private Const RapPar_STORED_PROCEDURE As String = "RapPar05_CondicaSedintelor"
    Protected Const sNULLs As String = "<NULL>"

    Private LIST_COUNTER As Integer = 0
    Private ReportsFolder As String = String.Empty
    Private ReportsURL As String = String.Empty

    Private total_count As Integer = 0
    Private current_page As Integer = 0
    Private PAGE_SIZE = 1000

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        divTitle.InnerText = "Condica şedinţelor de judecată"
        ' Resetting the inner text on every request matters because GetFilterString appends filter
        ' text to divTitle2, so without this reset repeated postbacks would keep adding to the
        ' title.
        divTitle2.InnerText = divTitle.InnerText
        WcMessagePlaceholder1.ClearMessage()

        ' Both paths are set on every request, postbacks included, because the click handlers and
        ' Page_PreRenderComplete read them after the early return below.
        ReportsFolder = ApplicationPhysicalPath & "\Templates\Reports"
        ReportsURL = ApplicationVirtualFolder & "/Templates/Reports"

        ' The client script disables the button, clears the message area and then calls the
        ' postback reference itself, because a disabled button does not post back on its own.
        btnFiltreaza.Attributes.Add("OnClick", "javascript:" & btnFiltreaza.ClientID & ".disabled=true; " & WcMessagePlaceholder1.ClientID & "_divSystemMessages.innerText = ''; " & Page.ClientScript.GetPostBackEventReference(btnFiltreaza, "") & ";")

        ResetLabels(Me)

        ' daca reintra pe pagina
        If IsPostBack Then
            Return
        End If

        Dim dsData As DataSet

        ' se aleg materiile
        dsData = New DataSet()

        ' Active materials come first, then all of them by name; the rows go into a table named
        ' "dt" that chkMatter binds to.
        SqlHelper.FillDataset(ConnectionString, CommandType.Text, "SELECT id, nume, activ FROM v_N_TipCategorieCaz ORDER BY activ DESC, nume ASC", dsData, New String() {"dt"})

        chkMatter.DataSource = dsData
        chkMatter.DataTextField = "nume"
        chkMatter.DataValueField = "id"
        chkMatter.DataBind()

        ' se aleg stadiile procesuale
        Dim dsData2 As DataSet = New DataSet()

        ' Unlike the materials, only active procedural stages are offered.
        SqlHelper.FillDataset(ConnectionString, CommandType.Text, "SELECT id, nume FROM n_tipstadiuprocesual WHERE activ=1 ORDER BY nume ASC", dsData2, New String() {"dt"})

        chkStage.DataSource = dsData2
        chkStage.DataTextField = "nume"
        chkStage.DataValueField = "id"
        chkStage.DataBind()

        ' data curenta
        WcDateFrom.dDate = DateTime.Now()

        ' This has to run after the date is set, because the complet query filters on
        ' WcDateFrom.sDate.
        FillComplet()

    End Sub

    ''' <summary>
    ''' Fills the complet combo with the panels that have a sitting on the selected date in the
    ''' session's department. Each item value packs id_complet and id_sedinta joined by "|", which
    ''' GetFilterString splits again. Private sittings get a " [p]" suffix in the text.
    ''' </summary>
    Protected Sub FillComplet()
        ' se completeaza combo-ul Complet Nume
        WcComboIdComplet.combo.Items.Clear()
        WcComboIdComplet.AddDefaultItem = True
        ' Style 103 makes SQL Server read the date string as day/month/year.
        WcComboIdComplet.BindWithSql("SELECT cast(id_complet as varchar)+'|'+cast(id_sedinta as varchar) as id_complet, CASE WHEN private = 1 THEN complet + ' [p]' ELSE complet END FROM v_Sedinta_Informatii_Complete WHERE id_departament = " & Session("id_departament") & " AND data = CONVERT(DATETIME, '" & WcDateFrom.sDate & "', 103) ORDER BY complet", Nothing)

    End Sub

    ' buton FILTREAZA pentru afisare PREVIEW
    Protected Sub btnFiltreaza_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFiltreaza.Click

        Dim sFilterString As String
        ' GetFilterString reports problems only through WcMessagePlaceholder1. It may still return
        ' a filter with an error set, as when no complet is chosen, so the message check below
        ' decides whether to go on.
        sFilterString = GetFilterString()

        ' daca exista mesaj de eroare iese
        If Not WcMessagePlaceholder1.MessageText.Equals(String.Empty) Then
            Exit Sub
        End If

        ' se aduc datele in dataset
        Dim ds As DataSet

        ' A new preview always starts at the first page.
        current_page = 1
        Dim tmpPagesNumber As Integer = 0

        ds = GetRegistryDataSet(Me.ConnectionString, RapPar_STORED_PROCEDURE, sFilterString, current_page, PAGE_SIZE, total_count, tmpPagesNumber)
        ds.EnforceConstraints = True
        ds.Namespace = "EcrisRegistry"

        ' se face un numar de pagini
        lblNumberOfPages.Text = (total_count - 1) \ PAGE_SIZE + 1
        ' The row counter starts at zero for page 1; Repeater1_ItemDataBound adds one for each
        ' row.
        LIST_COUNTER = (current_page - 1) * PAGE_SIZE

        Repeater1.DataSource = ds
        Repeater1.DataBind()

        divBasic.Visible = False
        divPreview.Visible = True

        ' Example: total_count 2500 gives PageCount 3 and 500 rows on the last page, so the ranges
        ' are 1-1000, 1001-2000 and 2001-2500. With 2000 rows the remainder is 0, so only the two
        ' full ranges are listed.
        FillComboboxWithPages(total_count \ PAGE_SIZE + 1, total_count Mod PAGE_SIZE)

        ' identificator unic document nou
        hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()

    End Sub

    ' buton INAPOI pentru afisare informatii principale
    Protected Sub btnInapoi_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnInapoi.Click

        ' Showing the filter panel and binding an empty table clears the rows. With divPreview
        ' hidden, Page_PreRenderComplete also writes no file.
        divBasic.Visible = True
        divPreview.Visible = False

        Dim ds As New System.Data.DataSet
        ds.Tables.Add(New System.Data.DataTable)

        Repeater1.DataSource = ds
        LIST_COUNTER = 0

        Repeater1.DataBind()

    End Sub

    Protected Overloads Function FormatHelper(ByVal mydata As Object, ByVal sNullValue As String) As String
        ' Forwards to ReportsUtilities.FormatHelper, passing the text to show in place of a null
        ' value.
        Return ReportsUtilities.FormatHelper(mydata, sNullValue)
    End Function

    ' completeaza combo-ul PAGES
    Private Sub FillComboboxWithPages(ByVal PageCount As Integer, ByVal LastPageItemsCount As Integer)

        ' Each item's text is a 1-based row range and its value is the page number that
        ' comboPages_SelectedIndexChanged passes to the stored procedure.
        comboPages.Items.Clear()

        ' se atribuie numerele de pagini comboului

        For i As Integer = 1 To PageCount - 1
            ' For i = 2 this gives the text "1001-2000" and the value "2".
            Dim li As New ListItem((((i - 1) * PAGE_SIZE) + 1).ToString & "-" & (i * PAGE_SIZE).ToString, i.ToString)
            comboPages.Items.Add(li)
        Next

        ' ultimul item

        If LastPageItemsCount > 0 Then
            ' The last range ends at the row count. Example: PageCount 3 and 500 rows give
            ' "2001-2500".
            Dim li2 As New ListItem(((((PageCount - 1) * PAGE_SIZE) + 1).ToString & "-" & (((PageCount - 1) * PAGE_SIZE + 1 + LastPageItemsCount) - 1).ToString), PageCount.ToString)
            comboPages.Items.Add(li2)
        End If

        ' With no rows, both branches above add nothing, so a single "0-0" item keeps the combo
        ' and SelectedItem from being empty.
        If total_count = 0 Then
            Dim li3 As New ListItem("0-0", "0")
            comboPages.Items.Add(li3)
        End If

        ' se pozitioneaza comboul la inceputul listei
        lblCurrentPage.Text = (comboPages.SelectedIndex + 1) & " [" & comboPages.SelectedItem.Text & "]"

    End Sub

    ''' <summary>
    ''' Reloads the rows of the chosen page. The filter is rebuilt from the controls, which keep
    ''' their values in view state while divBasic is hidden.
    ''' </summary>
    Protected Sub comboPages_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboPages.SelectedIndexChanged

        Dim sFilterString As String
        sFilterString = GetFilterString()

        ' daca exista mesaj de eroare iese
        If Not WcMessagePlaceholder1.MessageText.Equals(String.Empty) Then Exit Sub

        ' se aduc datele in dataset
        Dim ds As DataSet

        ' The page number comes from the item value. LIST_COUNTER is then seeded so that, for
        ' example, page 3 starts numbering at 2001.
        current_page = Integer.Parse(comboPages.SelectedValue)

        Dim tmpPagesNumber As Integer = 0

        ds = GetRegistryDataSet(Me.ConnectionString, RapPar_STORED_PROCEDURE, sFilterString, current_page, PAGE_SIZE, total_count, tmpPagesNumber)
        ds.EnforceConstraints = True
        ds.Namespace = "EcrisRegistry"

        ' se face un numar de pagini
        LIST_COUNTER = (current_page - 1) * PAGE_SIZE

        Repeater1.DataSource = ds
        Repeater1.DataBind()

        ' Shows the 1-based position of the item and its row range, for example "2 [1001-2000]".
        lblCurrentPage.Text = (comboPages.SelectedIndex + 1) & " [" & comboPages.SelectedItem.Text & "]"

    End Sub

    ' afisarea HTML pentru Preview
    Protected Sub Page_PreRenderComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRenderComplete

        ' PreRenderComplete runs after all event handlers, so the repeater already holds the rows
        ' bound during this request.
        If divPreview.Visible Then

            ClearOldTempFiles(ReportsFolder)

            Dim sb As New StringBuilder
            Dim hrw As New HtmlTextWriter(New System.IO.StringWriter(sb))
            ' The repeater is rendered into a string so the same HTML the user sees can be saved
            ' as the preview document.
            Repeater1.RenderControl(hrw)

            Dim txt As String = hrw.InnerWriter.ToString
            txt = ReportsUtilities.CompressHtmlText(txt)
            ' The institution name is upper-cased and put into the header together with the
            ' department and the title, which already carries the filter description.
            txt = GetHeader(UCase(Session("nume_institutie")), Session("nume_dep"), divTitle2.InnerText) & "<br />" & vbCrLf & txt

            ' A new stamp is made when the hidden field does not hold a valid one, so the file
            ' name below always has a usable stamp.
            If Not ReportsUtilities.IsReportStamp(hiddenReportStamp.Value) Then
                hiddenReportStamp.Value = ReportsUtilities.NewReportStamp()
            End If
            ' Example: the range "1-1000" gives "r", then the stamp, then
            ' "RapPar05_CondicaSedintelor_(1-1000)_html.doc".
            Dim preview As String = "r" & hiddenReportStamp.Value & "" & RapPar_STORED_PROCEDURE & "_" & "(" & comboPages.SelectedItem.Text.Trim & ")_html" & ".doc"
            Dim FileNameAbsolutePath As String = Path.Combine(ReportsFolder, preview)

            PutStringToFile(txt, FileNameAbsolutePath)
            ' The link text drops "_html". hypDownloadDocument_Click uses this text as the name of
            ' the final file and adds "_html" back to find this preview.
            hypDownloadDocument.Text = preview.Replace("_html", "")

        End If
    End Sub

    ' daca e repeater atunci ajusteaza numerotarea paginilor
    Protected Sub Repeater1_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles Repeater1.ItemDataBound

        ' Header, footer and separator items are skipped, so only data rows are numbered.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            LIST_COUNTER = LIST_COUNTER + 1

            Dim nestedLabel As Label = DirectCast(e.Item.FindControl("lblNrCrt"), Label)
            nestedLabel.Text = LIST_COUNTER & "."

            ' The dossier id comes from the row's lblID label; it picks the parties loaded by
            ' GetParti.
            Dim id As String = CType(e.Item.FindControl("lblID"), Label).Text.ToString
            Dim dr As DataRow = CType(e.Item.DataItem, DataRowView).Row

            ' Parties are loaded only when the dossier is visible or was created by the current
            ' user. Otherwise the nested repeater stays unbound and shows nothing.
            If dr("DossierIsVisible") Or dr("creator") = Session("id_user") Then

                Dim dsParti As DataSet = GetParti(CLng(id))

                ' se face afisarea nivelului 6
                If dsParti.Tables.Count > 0 Then
                    ' GetParti returns at most six rows for each party order, sorted with all
                    ' order-1 rows first.
                    Dim NrPartiTip1 As Integer = 0
                    Dim NrPartiTip2 As Integer = 0

                    For i As Int16 = 0 To dsParti.Tables(0).Rows.Count - 1
                        If dsParti.Tables(0).Rows(i)("ordine_parte").ToString = "1" Then NrPartiTip1 += 1
                        If dsParti.Tables(0).Rows(i)("ordine_parte").ToString = "2" Then NrPartiTip2 += 1
                    Next

                    ' Six order-1 rows mean more may exist. The sixth row, at index 5, is replaced
                    ' by a "şi alte părţi" marker with an empty type, so five names are shown.
                    If NrPartiTip1 = 6 Then
                        dsParti.Tables(0).Rows(NrPartiTip1 - 1).Item("nume") = "şi alte părţi"
                        dsParti.Tables(0).Rows(NrPartiTip1 - 1).Item("tipparteindosar") = ""
                    End If

                    If NrPartiTip2 = 6 Then
                        ' The order-2 rows follow the order-1 rows, so their sixth row sits at
                        ' index NrPartiTip1 + 5. For example, with 3 order-1 rows it is at index
                        ' 8.
                        dsParti.Tables(0).Rows(NrPartiTip1 + NrPartiTip2 - 1).Item("nume") = "şi alte părţi"
                        dsParti.Tables(0).Rows(NrPartiTip1 + NrPartiTip2 - 1).Item("tipparteindosar") = ""
                    End If
                End If

                Dim nestedRepeaterParti As Repeater = DirectCast(e.Item.FindControl("nestedParti"), Repeater)
                nestedRepeaterParti.DataSource = dsParti
                nestedRepeaterParti.DataBind()

                ' se ajusteaza numerotarea
                Dim itemCounter As Integer = 0

                ' Numbering skips rows with an empty type, which includes the marker rows, and it
                ' runs on across both orders. For example, five numbered order-1 parties plus a
                ' marker make the first order-2 party "6.".
                For i As Integer = 0 To nestedRepeaterParti.Items.Count - 1
                    If dsParti.Tables(0).Rows(i)("tipparteindosar").ToString.Length > 0 Then
                        CType(nestedRepeaterParti.Items(i).FindControl("lblRepPartiCounter"), Label).Text = (itemCounter + 1).ToString & "."
                        itemCounter += 1
                    End If
                Next

            End If ' daca dosarul este vizibil

        End If 'daca e item

    End Sub ' repeater bind

    ' returneaza stringul de filtrare
    Private Function GetFilterString() As String

        ' Builds two outputs together: the SQL condition passed to the stored procedure and a
        ' readable description of it shown under the title.
        Dim FilterList As New clFilterList

        FilterList.resetList()

        ' The department condition is always added, so results never go beyond the session's
        ' department.
        FilterList.add(" id_departament = " & Session("id_departament") & " ", "Departament: " & Session("nume_dep") & " ")

        ' fizaa de la data
        If WcDateFrom.isValid() Then
            If Not WcDateFrom.isEmpty() Then
                ' An empty but valid date adds no date condition.
                FilterList.add(" data = convert(datetime,'" & WcDateFrom.sDate & "',103) ", "la data: " & WcDateFrom.sDate & " ")
            End If
        Else
            ' An invalid date ends the filtering early with an empty string; callers stop because
            ' the error message is set.
            WcMessagePlaceholder1.ErrorMessage = Resources.GlobalResources.Filter_dates_are_not_specified_correctly
            Return String.Empty
        End If

        ' filtrare dupa materie juridica
        If GetSelectedMattersValue.Length > 0 Then
            ' The selected ids become an IN list, for example "id_tipcategoriecaz in (3, 7)".
            FilterList.add(" id_tipcategoriecaz in (" & GetSelectedMattersValue() & ") ", "Materia juridică: " & GetSelectedMattersText() & " ")
        End If

        ' filtrare dupa stadiu procesual
        If GetSelectedStagesValue.Length > 0 Then
            FilterList.add(" id_tipstadiuprocesual in (" & GetSelectedStagesValue() & ") ", "Stadiu procesual: " & GetSelectedStagesText() & " ")
        End If

        ' filtrare dupa complet
        Dim arrIDs() As String = WcComboIdComplet.combo.SelectedValue.Split("|")
        ' A first part of "0" is taken as no complet selected. Otherwise the second part is the
        ' sitting id.
        If Not arrIDs(0).Equals("0") Then
            Dim idSedinta As Long = Long.Parse(arrIDs(1))
            Dim s As CSQL
            s = New CSQL(Page)
            Dim ComponentaSedintei As String = ""
            With s
                ' The sitting's members are read with the president first, then in their set
                ' order.
                .OpenX("select (nume+' '+prenume) AS numeX, functie from v_Sedinta_Componenta_Informatii_Complete with(nolock) WHERE data = CONVERT(DATETIME, '" & WcDateFrom.sDate & "', 103) AND id_sedinta = " & idSedinta.ToString() & " AND id_departament=" & Session("id_departament") & " ORDER BY presedinte desc,ordine")
                Dim i As Int16 = 1
                While Not .EOF
                    ' The first member is labelled as president; the others are labelled by their
                    ' function.
                    ComponentaSedintei = ComponentaSedintei & (IIf(i = 1, "Presedinte: ", .Da("functie") & ": ")) & .Da("numeX") & "<br/>"
                    i += 1  ' contor linie
                    .MoveNext()
                End While
            End With
            s = Nothing
            FilterList.add(" id_sedinta = " & idSedinta.ToString() & " ", "Complet: " & WcComboIdComplet.combo.SelectedItem.Text & "<br/>" & ComponentaSedintei)
        Else
            ' Without a complet, the error is set and tied to lblIdComplet, but the filter is
            ' still built and returned.
            WcMessagePlaceholder1.ErrorMessage = "Vă rugăm selectaţi un complet."
            WcMessagePlaceholder1.ErrorLabel = lblIdComplet
        End If

        ' The bold title is followed by the filter description, which then ends up in the saved
        ' report header.
        divTitle2.InnerHtml = "<b>" & divTitle2.InnerHtml & "</b>" & FilterList.ResultText

        ' pt meta data figureaza rezultatul FilterList-ului
        CType(Session("SessionParameters"), clPageSessionParameters).PRINT = True

        Return FilterList.ResultFilter

    End Function ' filterstring

    ' intoarce materiile selectate (valori din SQL)
    Private Function GetSelectedMattersValue() As String

        ' Joins the values of the ticked materials with ", " and cuts the last separator. For
        ' example, ids 3 and 7 give "3, 7"; nothing ticked gives an empty string.
        Dim str As String = ""
        Dim i As Integer = 0

        For i = 0 To chkMatter.Items.Count - 1
            If chkMatter.Items(i).Selected Then
                str = str & chkMatter.Items(i).Value & ", "
            End If
        Next

        If str.Length > 0 Then str = str.Substring(0, str.Length - 2)

        Return str

    End Function

    ' intoarce materiile selectate (valori din interfata)
    Private Function GetSelectedMattersText() As String

        ' Same joining as GetSelectedMattersValue, but with the displayed names, for the readable
        ' filter text.
        Dim str As String = ""
        Dim i As Integer = 0

        For i = 0 To chkMatter.Items.Count - 1
            If chkMatter.Items(i).Selected Then
                str = str & chkMatter.Items(i).Text & ", "
            End If
        Next

        If str.Length > 0 Then str = str.Substring(0, str.Length - 2)

        Return str

    End Function

    ' intoarce stadiul procesual selectate (valori din SQL)
    Private Function GetSelectedStagesValue() As String

        ' Joins the ids of the ticked stages for the IN condition; nothing ticked gives an empty
        ' string.
        Dim str As String = ""
        Dim i As Integer = 0

        For i = 0 To chkStage.Items.Count - 1
            If chkStage.Items(i).Selected Then
                str = str & chkStage.Items(i).Value & ", "
            End If
        Next

        If str.Length > 0 Then str = str.Substring(0, str.Length - 2)

        Return str

    End Function

    ' intoarce stadiul procesual selectate (valori din interfata)
    Private Function GetSelectedStagesText() As String

        ' Joins the names of the ticked stages for the readable filter text.
        Dim str As String = ""
        Dim i As Integer = 0

        For i = 0 To chkStage.Items.Count - 1
            If chkStage.Items(i).Selected Then
                str = str & chkStage.Items(i).Text & ", "
            End If
        Next

        If str.Length > 0 Then str = str.Substring(0, str.Length - 2)

        Return str

    End Function

    Private Function GetParti(ByVal id_dosar As Long) As DataSet

        Dim query As String = String.Empty
        ' Two TOP 6 selects, one for each party order, are combined with UNION ALL, so at most
        ' twelve rows come back, sorted by order, then ordine, then id_parte.
        ' Repeater1_ItemDataBound relies on this order.
        query = "select * from " & _
                    "(SELECT top 6 id_parte, nume, tipparteindosar, ordine, ordine_parte FROM v_Parte_Adresa_Informatii_Complete with(NOLOCK) WHERE id_dosar = " & id_dosar.ToString & " and ordine_parte = 1 " & _
                    " UNION ALL " & _
                    "SELECT top 6 id_parte, nume, tipparteindosar, ordine, ordine_parte FROM v_Parte_Adresa_Informatii_Complete with(NOLOCK) WHERE id_dosar = " & id_dosar.ToString & " and ordine_parte = 2) x" & _
                    " ORDER BY ordine_parte, ordine, id_parte "

        Dim ds As DataSet = New DataSet("Parti")
        SqlHelper.FillDataset(ConnectionString, CommandType.Text, query, ds, New String() {"dtParti"})

        Return ds

    End Function

    Protected Sub btnAlege_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAlege.Click
        ' Reloads the complet combo for a newly picked date, since the list depends on that date.
        FillComplet()
    End Sub

    ''' <summary>
    ''' The Word file is built only on the first download; later clicks find it and just redirect.
    ''' </summary>
    Protected Sub hypDownloadDocument_Click(ByVal sender As Object, ByVal e As EventArgs) Handles hypDownloadDocument.Click

        Dim FileName As String = hypDownloadDocument.Text
        Dim toClientText As String = ""

        ' daca nu exista fisierul HTML
        If Not File.Exists(Path.Combine(ReportsFolder, FileName)) Then
            Try
                ' The source is the "_html" preview that Page_PreRenderComplete wrote. If it
                ' cannot be read, the user is asked to regenerate the report.
                toClientText = GetFileToString(Path.Combine(ReportsFolder, FileName.Replace(".doc", "_html.doc")))
            Catch
                WcMessagePlaceholder1.ErrorMessage = "Regeneraţi raportul."
                Exit Sub
            End Try

            toClientText = FormatHtmlDocument(toClientText, Session("nume_user"))

            Dim FilePath As String = Path.Combine(ReportsFolder, FileName)
            PutStringToFile(toClientText, FilePath)
            ' Page format and orientation come from the A3 and landscape radio buttons.
            FormatWordDocument(FilePath, rbA3.Checked, rbLandscape.Checked, 8, 0.7)

        End If

        ' The browser is sent to the generated file under the reports URL.
        Response.Redirect(ReportsURL & "\" & FileName)

    End Sub

End Class
