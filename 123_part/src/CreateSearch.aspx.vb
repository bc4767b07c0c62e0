Option Explicit On
Imports System.Data.SqlClient
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.ApplicationBlocks.Data
Imports ECRIS.Court.BusinessLogic

Partial Public Class Executions_CreateSearch
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    ' Common functions and constants for all Executions pages
    Protected utils As ExecutionsUtils

#Region "Page Events Handler"

    ''' <summary>
    ''' Every request runs the base load, which raises Load and so Page_Load and CheckPermission,
    ''' before utils exists. It then rebuilds utils and InitPage. Only the first request sets the
    ''' search criteria, fills the lists, locks the creation section and binds the grid. On
    ''' postbacks the click and change handlers do their own rebinding after this method returns.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        MyBase.OnLoad(e)

        ' utils is not kept between requests, so it is rebuilt here, before InitPage, which reads
        ' its MANDATORY_FIELD_CSSCLASS constant.
        utils = New ExecutionsUtils(Me)

        Me.InitPage()

        ' The period labels are restyled on each request, postbacks included.
        Me.uxSearchPeriodCreatedStartLabel.Style.Add("width", "50px")
        Me.uxSearchPeriodCreatedStartLabel.Style.Add("text-align", "right")

        Me.uxSearchPeriodCreatedEndLabel.Style.Add("width", "50px")
        Me.uxSearchPeriodCreatedEndLabel.Style.Add("text-align", "right")


        If Not Me.IsPostBack Then
            ' The order matters. InitSearchParams puts the department-only criteria in ViewState,
            ' which GridDatabind reads. InitData fills uxStageList before DisableCreationControls
            ' selects the value "0" in it.
            Me.InitSearchParams()
            Me.InitControls()
            Me.InitData()
            Me.DisableCreationControls()

            ' The appeal and recourse checkboxes are hidden for first-instance courts.
            ' GetFilterCriteria tests Visible as well as Checked, so a hidden box adds no
            ' condition even though ClearSearchControls leaves it checked.
            Me.uxSearchRegistryBookApel.Visible = Not utils.IsFirstInstanceCourt
            Me.uxSearchRegistryBookApelLabel.Visible = Not utils.IsFirstInstanceCourt


            Me.uxSearchRegistryBookRecurs.Visible = Not utils.IsFirstInstanceCourt
            Me.uxSearchRegistryBookRecursLabel.Visible = Not utils.IsFirstInstanceCourt

            ' A national dossier number in the request parameters prefilters the grid.
            ' GetFilterCriteria rewrites the criteria in ViewState from the search box before the
            ' grid binds; without it the grid shows the whole department.
            If Not String.IsNullOrEmpty(Me.Request.Params("numar_national")) Then
                Dim Dossier_numar_national As String = Me.Request.Params("numar_national")
                Me.uxSearchDossierNumber.Text = Dossier_numar_national
                Me.GetFilterCriteria()
                Me.GridDatabind()
            Else
                Me.GridDatabind()
            End If
        End If

        ' The grid pager is turned on again on each request.
        Me.CourtsGridView1.PagerSettings.Visible = True

    End Sub

#End Region

    ''' <summary>
    ''' Wires the client-side behaviour once, on the first request. The two radios toggle the manual
    ''' number box, found by its ClientID. The create and search buttons call SetAction with
    ''' 'adauga' or 'cauta', and the server handlers compare Me.actiune with these same strings, so
    ''' they must stay in step.
    ''' </summary>
    Protected Sub InitControls()
        ' ATASARI EVENIMENTE PE CONTROALE
        Me.uxExecutionNumberAutoRadio.Attributes.Add("onClick", "javascript:ExecutionNumberSelectionChanged('1','" + Me.uxExecutionNumberManualValueTextBox.ClientID + "');")
        Me.uxExecutionNumberManualRadio.Attributes.Add("onClick", "javascript:ExecutionNumberSelectionChanged('2','" + Me.uxExecutionNumberManualValueTextBox.ClientID + "');")
        Me.uxCreateButton.Attributes.Add("onClick", "javascript:SetAction(this.form,'adauga');")
        Me.uxSearchButton.Attributes.Add("onClick", "javascript:SetAction(this.form,'cauta');")

        ' The manual box starts hidden because DisableCreationControls makes automatic numbering
        ' the default choice.
        Me.uxExecutionNumberManualValueTextBox.Style.Add("display", "none")

        Me.ClearSearchControls()
    End Sub

    ''' <summary>
    ''' Runs on each request, before any click handler. Reassigning the mandatory CSS classes here
    ''' also clears any error class that a validation failure set on an earlier postback. Each
    ''' expandable section is tied to its container through both the server ID and the client ID.
    ''' </summary>
    Protected Sub InitPage()
        Me.uxExpandableSectionCreate.DataSectionID = Me.shCreateSection.ID
        Me.uxExpandableSectionCreate.DataSectionClientID = Me.shCreateSection.ClientID
        Me.uxExpandableSectionCreate.SectionTitle = Me.GetLocalResourceObject("CreateExecutionSection_Title").ToString()

        Me.uxExpandableSectionSearch.DataSectionID = Me.shSearchSection.ID
        Me.uxExpandableSectionSearch.DataSectionClientID = Me.shSearchSection.ClientID
        Me.uxExpandableSectionSearch.SectionTitle = Me.GetLocalResourceObject("SearchExecutionSection_Title").ToString()

        ' One resource string serves as both the page title and the browser title.
        SetPageTitle(Me.GetLocalResourceObject("PageTitle_Text").ToString())
        SetBrowserTitle(Me.GetLocalResourceObject("PageTitle_Text").ToString())

        Me.uxDossierNumberLabel.CssClass = utils.MANDATORY_FIELD_CSSCLASS
        Me.uxPersonLabel.CssClass = utils.MANDATORY_FIELD_CSSCLASS
        Me.uxStageLabel.CssClass = utils.MANDATORY_FIELD_CSSCLASS
        Me.uxDocumentsLabel.CssClass = utils.MANDATORY_FIELD_CSSCLASS
        Me.uxExecutionNumberLabel.CssClass = utils.MANDATORY_FIELD_CSSCLASS

    End Sub

    ''' <summary>
    ''' Runs only on the first request, so the alert count and both stage lists then persist through
    ''' view state. The creation list and the search list are filled from the same stage list.
    ''' </summary>
    Protected Sub InitData()

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' INITIALIZARE DATE PENTRU CONTROALE 
        ' (NUMAI LA PRIMA INTRARE IN PAGINA)
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        ' Numarul de alerte (solutii fara executim)
        Me.uxAlertsCount.Text = utils.GetCountOfUnreadedAlerts()

        ' lista stadii procesuale
        utils.FillDropDownList(Me.uxStageList, utils.GetListOfStagesStages())

        ' lista stadii procesuale
        utils.FillDropDownList(Me.uxSearchStageList, utils.GetListOfStagesStages())

    End Sub

    ''' <summary>
    ''' The returned Boolean decides whether uxDocumentsList_SelectedIndexChanged enables the
    ''' creation controls. If the utils parameter is ByRef, VB copies the new number back into the
    ''' label's Text property.
    ''' </summary>
    Private Function DisplayNextAvaliableAutoID(ByVal dossier_stage As Integer, ByVal dossier_year As Integer) As Boolean
        Return utils.GetNextAvaliableExecutionNumber(dossier_stage, dossier_year, Me.uxExecutionNumberAutoValueLabel.Text)
    End Function

#Region "Dossier handling"
    ''' <summary>
    ''' Resets the creation section to the state "no dossier loaded": person and document lists
    ''' emptied, stage set to "0", automatic numbering chosen, and every input disabled.
    ''' </summary>
    Private Sub DisableCreationControls()
        Me.uxPersonList.Items.Clear()
        Me.uxPersonList.Enabled = False

        Me.uxDocumentsList.Items.Clear()
        Me.uxDocumentsList.Enabled = False

        Me.uxStageList.SelectedValue = CStr(0)
        Me.uxStageList.Enabled = False

        ' An empty uxDossierid is the marker that no dossier is loaded. ValidateGui and
        ' uxGetDossierData_Click both test it.
        Me.uxDossierid.Value = ""

        Me.uxExecutionNumberAutoRadio.Checked = True
        Me.uxExecutionNumberAutoRadio.Enabled = False
        Me.uxExecutionNumberManualRadio.Enabled = False
        Me.uxExecutionNumberManualValueTextBox.Enabled = False

    End Sub
    ''' <summary>
    ''' Only re-enables the inputs; callers fill the person and document lists before calling this.
    ''' </summary>
    Private Sub EnableCreationControls()
        Me.uxPersonList.Enabled = True
        Me.uxDocumentsList.Enabled = True
        Me.uxStageList.Enabled = True

        Me.uxExecutionNumberAutoRadio.Enabled = True
        Me.uxExecutionNumberManualRadio.Enabled = True
        Me.uxExecutionNumberManualValueTextBox.Enabled = True
    End Sub

    ''' <summary>
    ''' Checks the typed dossier number, trimmed by GetSafeSqlTextTrim, through utils. utils returns
    ''' the dossier id and stage through ByRef arguments. On success it loads that dossier's persons
    ''' and solution documents, selects its stage and stores the id in the hidden field. On failure
    ''' the creation section is always locked. The error message appears only when the box is empty
    ''' or no dossier was loaded before.
    ''' </summary>
    Protected Sub uxGetDossierData_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxGetDossierData.Click

        Dim dosar_id As Long
        Dim dosar_stage As Integer

        If utils.ValidateDossierNumber(Utilities.GetSafeSqlTextTrim(Me.uxDossierNumber.Text), dosar_id, dosar_stage) Then
            utils.FillDropDownList(Me.uxPersonList, utils.GetListOfPersons(dosar_id))
            utils.FillDropDownList(Me.uxDocumentsList, utils.GetListOfSolutionDocuments(dosar_id))

            ' Selects the dossier's own stage; the value must exist among the stages InitData
            ' loaded.
            Me.uxStageList.SelectedValue = CStr(dosar_stage)


            ' From here on the hidden id, not the textbox, identifies the dossier for ValidateGui
            ' and CreateExecution.
            Me.uxDossierid.Value = CStr(dosar_id)
            Me.EnableCreationControls()

        Else
            If String.IsNullOrEmpty(Me.uxDossierNumber.Text) OrElse String.IsNullOrEmpty(Me.uxDossierid.Value) Then

                Me.uxDossierNumberLabel.CssClass = utils.MANDATORY_FIELD_CSSCLASS_ERROR
                eroare_nr = 1
                WriteErrorMessage(Me.GetLocalResourceObject("DossierNumber_validation_error"))
            End If

            Me.DisableCreationControls()
        End If

        Me.GridDatabind()
    End Sub

    ''' <summary>
    ''' Acts only when the base page marks the user as authorised and the client script set the
    ''' action to 'adauga'. AndAlso runs CreateExecution only after ValidateGui passes. Any
    ''' exception, including conversion errors in CreateExecution, is shown appended to the global
    ''' error text. When creation does not redirect, the grid is rebound.
    ''' </summary>
    Protected Sub uxCreateButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxCreateButton.Click

        If Me.security_user_is_authorised AndAlso Me.actiune = "adauga" Then

            Try
                Dim new_execution As Long
                If Me.ValidateGui() AndAlso Me.CreateExecution(new_execution) Then
                    ' Executia a fost adaugata cu succes
                    Me.Response.Redirect("~/Executions_Details_ncpp.aspx?id_execution=" + CStr(new_execution), True)
                    Return
                Else
                    WriteErrorMessage(Me.GetLocalResourceObject("Execution_not_created_message"))
                End If
            Catch ex As Exception
                WriteErrorMessage(Resources.GlobalResources.Error_while_creating_execution_record & ex.Message)
            End Try

            ' afisare lista solutii fara executii

            Me.GridDatabind()
        End If

    End Sub

    ''' <summary>
    ''' Uses the same guard as creation, but with the 'cauta' action. It rebuilds the criteria from
    ''' the filter controls before rebinding.
    ''' </summary>
    Protected Sub uxSearchButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxSearchButton.Click
        If Me.security_user_is_authorised AndAlso Me.actiune = "cauta" Then
            Me.GetFilterCriteria()
            Me.GridDatabind()
        End If
    End Sub
    ''' <summary>
    ''' Resets the filters and the criteria to the department only, then rebinds. Unlike the search
    ''' button, it has no authorisation or action check.
    ''' </summary>
    Protected Sub uxDisplayFullListButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxDisplayFullListButton.Click
        Me.ClearSearchControls()
        Me.InitSearchParams()
        Me.GridDatabind()
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''
    ' VALIDARE GUI - toate informatiile insert-ate
    ''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function ValidateGui() As Boolean

        ' Each check passes valid_gui, the label to mark and a message to a utils helper. No check
        ' returns early, so every rule is evaluated on each submit.
        Dim valid_gui As Boolean = True

        ' Trebuie completat numarul de dosar
        If String.IsNullOrEmpty(Me.uxDossierNumber.Text) OrElse String.IsNullOrEmpty(Me.uxDossierid.Value) Then
            utils.AddGuiValidationError(valid_gui, Me.uxDossierNumberLabel, Me.GetLocalResourceObject("DossierNumber_validation_error"))
        End If

        ' trebuie sa se selecteze o persoana
        utils.ValidateGuiMandatorySelectionList(valid_gui, Me.uxPersonList, Me.uxPersonLabel, Me.GetLocalResourceObject("Person_validation_error"))

        ' Trebuie selectat un stadiu procesual
        utils.ValidateGuiMandatorySelectionList(valid_gui, Me.uxStageList, Me.uxStageLabel, Me.GetLocalResourceObject("Stage_validation_error"))

        ' Trebuie selectat un document
        utils.ValidateGuiMandatorySelectionList(valid_gui, Me.uxDocumentsList, Me.uxDocumentsLabel, Me.GetLocalResourceObject("Document_validation_error"))

        ' Uniqueness of the chosen execution number is checked through utils against the loaded
        ' dossier and the selected document.
        If Not Me.ValidateExecutionNumber() Then
            Me.utils.AddGuiValidationError(valid_gui, Me.uxExecutionNumberLabel, Me.GetLocalResourceObject("Execution_number_validation_error"))
        End If

        'trebuie sa aiba atasat un document scanat daca are data document
        If uxDocumentsList.SelectedIndex > 0 Then
            ' Index 0 is treated as no selection, so the extra check runs only for a real
            ' document. It counts how many of the selected session-document links point to a
            ' Document row whose data is not null. A count of zero adds the error. An empty result
            ' set adds none.
            Me.sql = New CSQL(Me.Page)
            ' CLng turns the selected value into a number before it is concatenated, so a
            ' non-numeric value throws here before any query runs.
            sql.OpenX("select count(*) as nr from Sedinta_Dosar_Document AS SDD INNER JOIN [Document] AS D ON SDD.id_document = D.id_document WHERE D.data is not null and SDD.id_sedinta_dosar_document =" + CLng(uxDocumentsList.SelectedValue).ToString())
            If Not sql.EOF() AndAlso CType(sql.Da("nr"), Integer) = 0 Then
                Me.utils.AddGuiValidationError(valid_gui, Me.uxDocumentsLabel, Me.GetLocalResourceObject("Document_data_validation_error"))
            End If
        End If

        Return valid_gui
    End Function

    ''' <summary>
    ''' Takes the typed number when the manual radio is checked, otherwise the automatic label.
    ''' GetGUIExecutionNumber chooses from the same control, so the number checked here comes from
    ''' the same place as the one saved.
    ''' </summary>
    Private Function ValidateExecutionNumber()
        ' Trebuie validat numarul de executie fara sa fie repetat pentru stagiu/an/departament

        Dim valid_gui As Boolean = True
        Dim new_execution_number As String = String.Empty

        If Me.uxExecutionNumberManualRadio.Checked Then
            new_execution_number = Me.uxExecutionNumberManualValueTextBox.Text
        Else
            new_execution_number = Me.uxExecutionNumberAutoValueLabel.Text
        End If

        If Not utils.ValidateNewExecutionNumber(new_execution_number, Me.uxDossierid.Value, Me.uxDocumentsList.SelectedValue) Then
            valid_gui = False
        End If

        Return valid_gui
    End Function

    ''' <summary>
    ''' Converts the hidden dossier id and the selected stage, document and person with CLng or
    ''' CInt. Any non-numeric value throws, and the Try in uxCreateButton_Click catches it. The new
    ''' execution id comes back through the ByRef parameter.
    ''' </summary>
    Private Function CreateExecution(ByRef New_Execution_ID As Long) As Boolean
        Dim Result As Boolean

        Dim objExecution As New Execution
        Result = objExecution.CreateNewExecution(CLng(Me.uxDossierid.Value), Me.GetGUIExecutionNumber(), CInt(Me.uxStageList.SelectedValue), CLng(Me.uxDocumentsList.SelectedValue), CLng(Me.uxPersonList.SelectedValue), New_Execution_ID)

        Return Result
    End Function

#End Region

#Region "GRID Management"

#Region "    GRIDLIST FILTER CONTROLS"
    ''' <summary>
    ''' After a reset all three registry-book boxes are checked, so the default filter covers every
    ''' visible book.
    ''' </summary>
    Protected Sub ClearSearchControls()
        Me.uxSearchExecutionNumber.Text = ""
        Me.uxSearchDossierNumber.Text = ""
        Me.uxSearchStageList.SelectedIndex = -1
        Me.uxSearchPeriodCreatedEnd.Clear()
        Me.uxSearchPeriodCreatedStart.Clear()
        Me.uxSearchRegistryBookApel.Checked = True
        Me.uxSearchRegistryBookFond.Checked = True
        Me.uxSearchRegistryBookRecurs.Checked = True
        
    End Sub
    ''' <summary>
    ''' The criteria text starts with WHERE so GridDatabind can append it straight after the view
    ''' name. It goes into both the hidden field and ViewState; GridDatabind reads only ViewState.
    ''' </summary>
    Protected Sub InitSearchParams()
        Me.uxSearchCriteria.Value = "WHERE Department_ID=" + CStr(Utilities.Department_id)
        Me.ViewState("SearchCriteria") = Me.uxSearchCriteria.Value
    End Sub
    ''' <summary>
    ''' After InitSearchParams the criteria is never empty, so within GetFilterCriteria each
    ''' condition is joined with " AND ".
    ''' </summary>
    Protected Sub CheckSearchParamsForAND()
        If Not String.IsNullOrEmpty(Me.uxSearchCriteria.Value) Then
            Me.uxSearchCriteria.Value += " AND "
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the criteria from scratch on each call, adding one condition per filled control.
    ''' For example, department 3, execution number "15" and a first-instance court give roughly
    ''' WHERE Department_ID=3 AND ExecutionNumber=15 AND ( RegistryBookName='Fond').
    ''' </summary>
    Protected Sub GetFilterCriteria()

        Me.InitSearchParams()

        If Not String.IsNullOrEmpty(Me.uxSearchDossierNumber.Text.Trim) Then
            Me.CheckSearchParamsForAND()
            Me.uxSearchCriteria.Value += String.Format(" DossierNumarNational='{0}'", Utilities.GetSafeSqlTextTrim(Me.uxSearchDossierNumber.Text))
        End If

        If Not String.IsNullOrEmpty(Me.uxSearchExecutionNumber.Text.Trim) Then
            ' Text containing "/" is compared whole, as a string, with ExecutionNumberYear.
            ' Otherwise it must parse as an integer to match ExecutionNumber. Text such as "abc"
            ' adds no condition at all.
            If Me.uxSearchExecutionNumber.Text.Contains("/") Then
                ' Exista slash pt an
                Me.CheckSearchParamsForAND()
                Me.uxSearchCriteria.Value += String.Format(" ExecutionNumberYear='{0}'", Utilities.GetSafeSqlText(Me.uxSearchExecutionNumber.Text))
            Else
                ' Sunt doar numerale
                Dim New_Execution_Number As Integer = 0
                If Integer.TryParse(Me.uxSearchExecutionNumber.Text, New_Execution_Number) Then
                    Me.CheckSearchParamsForAND()
                    Me.uxSearchCriteria.Value += String.Format(" ExecutionNumber={0}", New_Execution_Number.ToString(System.Globalization.CultureInfo.InvariantCulture))
                End If
            End If
        End If

        ' Index 0 means all stages; a value that does not parse is ignored.
        If Me.uxSearchStageList.SelectedIndex > 0 Then
            Dim Stage_ID As Integer = 0
            If Integer.TryParse(Me.uxSearchStageList.SelectedValue, Stage_ID) Then
                Me.CheckSearchParamsForAND()
                Me.uxSearchCriteria.Value += String.Format(" Stage_ID={0}", Stage_ID.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End If
        End If

        If Me.uxSearchPeriodCreatedStart.HasValue Then
            Me.CheckSearchParamsForAND()
            ' SQL Server style 103 reads the text as day/month/year. Both bounds are inclusive,
            ' and single quotes are doubled before the value is embedded.
            Me.uxSearchCriteria.Value += String.Format(" RegistrationDate >=Convert(datetime,'{0}', 103)", Utilities.GetSafeSqlText(CStr(Me.uxSearchPeriodCreatedStart.ValueStr)).Replace("'", "''"))
        End If

        If Me.uxSearchPeriodCreatedEnd.HasValue Then
            Me.CheckSearchParamsForAND()
            Me.uxSearchCriteria.Value += String.Format(" RegistrationDate<=Convert(datetime,'{0}', 103)", Utilities.GetSafeSqlText(CStr(Me.uxSearchPeriodCreatedEnd.ValueStr)).Replace("'", "''"))
        End If

        ' The registry-book filter is added only when at least one applicable box is checked, and
        ' its conditions are ORed inside parentheses. With Fond unchecked and Apel and Recurs
        ' checked it yields ( RegistryBookName='Apel' OR RegistryBookName='Recurs'). With none
        ' checked, books are not filtered.
        If Me.uxSearchRegistryBookFond.Checked OrElse (Me.uxSearchRegistryBookApel.Checked AndAlso Me.uxSearchRegistryBookApel.Visible) OrElse (Me.uxSearchRegistryBookRecurs.Checked AndAlso Me.uxSearchRegistryBookRecurs.Visible) Then
            Me.CheckSearchParamsForAND()
            Me.uxSearchCriteria.Value += " ("
            If Me.uxSearchRegistryBookFond.Checked Then
                Me.uxSearchCriteria.Value += " RegistryBookName='Fond'"
            End If

            If Me.uxSearchRegistryBookApel.Checked AndAlso Me.uxSearchRegistryBookApel.Visible Then
                If Me.uxSearchRegistryBookFond.Checked Then
                    Me.uxSearchCriteria.Value += " OR "
                End If
                Me.uxSearchCriteria.Value += " RegistryBookName='Apel'"
            End If

            If Me.uxSearchRegistryBookRecurs.Checked AndAlso Me.uxSearchRegistryBookRecurs.Visible Then
                If Me.uxSearchRegistryBookFond.Checked Or Me.uxSearchRegistryBookApel.Checked Then
                    Me.uxSearchCriteria.Value += " OR "
                End If
                Me.uxSearchCriteria.Value += " RegistryBookName='Recurs'"
            End If

            Me.uxSearchCriteria.Value += ")"
        End If

        ' Saving the criteria to ViewState lets paging, sorting and later postbacks reuse the
        ' filter without reading the controls again.
        Me.ViewState("SearchCriteria") = Me.uxSearchCriteria.Value
    End Sub
#End Region


    ''' <summary>
    ''' Reads the same control that ValidateExecutionNumber checked. Text that does not parse gives
    ''' 0.
    ''' </summary>
    Private Function GetGUIExecutionNumber() As Integer
        Dim execution_number As Integer = 0

        If Me.uxExecutionNumberManualRadio.Checked Then
            Integer.TryParse(Me.uxExecutionNumberManualValueTextBox.Text, execution_number)
        Else
            Integer.TryParse(Me.uxExecutionNumberAutoValueLabel.Text, execution_number)
        End If

        GetGUIExecutionNumber = execution_number
    End Function

    ''' <summary>
    ''' Styles data rows by cell position, so the column order in the markup must match indexes 0 to
    ''' 10; cell 4 is left untouched. The dossier number and the document caption become links when
    ''' utils returns a URL. The closed flag shows as green "Da" or red "Nu".
    ''' </summary>
    Protected Sub CourtsGridView1_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles CourtsGridView1.RowDataBound

        If e.Row.RowType = DataControlRowType.DataRow AndAlso Not e.Row.DataItem Is Nothing Then

            Dim link, numar_document As String
            Dim link_control As HtmlControls.HtmlAnchor
            Dim NewCell As TableCell
            Dim label_control As Label
            Dim data_row As DataRow = CType(e.Row.DataItem, DataRowView).Row
            ' Each stage name maps to a colour through utils, and the stage cell's text is drawn
            ' in it.
            Dim stageColor As System.Drawing.Color = utils.GetExecutionStageColorAsCOLOR(CStr(data_row("Stage_Name")))
            Dim isIncoming As Boolean = False
            Dim view As DataRowView = CType(e.Row.DataItem, DataRowView)
            Dim image As Image

            link = ""

            If Not IsNothing(view) Then
                isIncoming = CBool(view.Row("IsIncoming"))
            End If

            '   - Executant
            NewCell = e.Row.Cells(0)
            NewCell.Style.Add("padding", "0px 0px 0px 0px")
            NewCell.Style.Add("text-align", "center")
            NewCell.Width = New Unit(50, UnitType.Pixel)
            NewCell.BackColor = System.Drawing.Color.LightGray
            NewCell.Font.Bold = True
            NewCell.ForeColor = System.Drawing.Color.White

            '   - Stage name
            NewCell = e.Row.Cells(1)
            ' The bound text is saved first because a TableCell that has child controls renders
            ' those controls instead of its Text.
            Dim oldContents As String = e.Row.Cells(1).Text
            NewCell.Style.Add("padding", "0px 0px 0px 10px")
            NewCell.Style.Add("text-align", "center")
            NewCell.Width = New Unit(50, UnitType.Pixel)
            NewCell.ForeColor = stageColor
            NewCell.Font.Bold = True

            ' Incoming rows therefore show the stage text again as a block label, with the
            ' incoming icon beneath it.
            If isIncoming Then
                Dim label As New Label
                label.Text = oldContents
                label.Style.Add("display", "block")
                e.Row.Cells(1).Controls.Add(label)

                image = New Image
                image.ImageUrl = "~/imagesNEW/Incoming_small.gif"
                image.Style.Add("margin-top", "5px")
                image.ToolTip = "Primită"
                e.Row.Cells(1).Controls.Add(image)
            End If

            '   - Numar dosar
            NewCell = e.Row.Cells(2)
            NewCell.Style.Add("text-align", "center")
            NewCell.Width = New Unit(90, UnitType.Pixel)

            link_control = New HtmlControls.HtmlAnchor
            ' With no URL the anchor gets no href and no underline, but still shows the dossier
            ' number.
            link = utils.GetURLLinkOfDossier(CLng(data_row("Dossier_ID")))

            If Not String.IsNullOrEmpty(link) Then
                link_control.HRef = link
            Else
                link_control.Style.Add("text-decoration", "none")
            End If

            link_control.InnerHtml = CStr(data_row("DossierNumarNational"))
            NewCell.Controls.Add(link_control)

            '   - Document
            NewCell = e.Row.Cells(3)
            NewCell.Style.Add("text-align", "center")
            NewCell.Width = New Unit(200, UnitType.Pixel)

            link_control = New HtmlControls.HtmlAnchor
            link = utils.GetURLLinkOfSolutionDocument(data_row("SedintaDosarDocument_ID"))

            If Not String.IsNullOrEmpty(link) Then
                link_control.HRef = link
            Else
                link_control.Style.Add("text-decoration", "none")
            End If


            ' The utils caption is used first; when it is empty the raw DocumentNumber column is
            ' used instead.
            numar_document = utils.GetCaptionForDocumentNumber(data_row("SedintaDosarDocument_ID"))
            If String.IsNullOrEmpty(numar_document) Then
                numar_document = Utilities.GetValueAsString(data_row("DocumentNumber"))
            End If

            link_control.InnerHtml = utils.GetCaptionForDocument( _
                        CStr(data_row("DocumentTypeName")), _
                        numar_document, _
                        data_row("SessionDate"))


            NewCell.Controls.Add(link_control)

            '   - CommunicationDate
            NewCell = e.Row.Cells(5)
            NewCell.Style.Add("padding", "0px 0px 0px 10px")
            NewCell.Style.Add("text-align", "center")
            NewCell.Width = New Unit(120, UnitType.Pixel)
            NewCell.Text = Utilities.FormatDate(data_row("CommunicationDate"), "")

            '   - DURATIE CONDAMNARE
            NewCell = e.Row.Cells(6)
            NewCell.Style.Add("padding", "0px 0px 0px 10px")
            NewCell.Style.Add("text-align", "center")
            NewCell.Width = New Unit(70, UnitType.Pixel)

            ' The punishment caption is built from years, months, days and money amount and
            ' currency, and then written into cell 7. Cells 6 and 8 receive only styling and keep
            ' their bound content.
            Dim durata_pedeapsa As String = utils.GetCaptionForPunishment( _
                                data_row("FinalPunishents_Years"), _
                                data_row("FinalPunishents_Months"), _
                                data_row("FinalPunishents_Days"), _
                                data_row("FinalPunishents_MoneyAmount"), _
                                data_row("FinalPunishents_MoneyCurrency"))

            '   - TIP EXECUTARE
            NewCell = e.Row.Cells(7)
            NewCell.Style.Add("padding", "0px 0px 0px 10px")
            NewCell.Style.Add("text-align", "center")
            NewCell.Width = New Unit(100, UnitType.Pixel)
            NewCell.Text = durata_pedeapsa

            '   - CONDITII EXECUTARE
            NewCell = e.Row.Cells(8)
            NewCell.Style.Add("padding", "0px 0px 0px 10px")
            NewCell.Style.Add("text-align", "center")
            NewCell.Width = New Unit(100, UnitType.Pixel)


            '       - PLASARE SPRE EXECUTARE
            NewCell = e.Row.Cells(9)
            NewCell.Style.Add("padding", "0px 0px 0px 10px")
            NewCell.Style.Add("text-align", "center")
            NewCell.Width = New Unit(120, UnitType.Pixel)
            NewCell.Text = Utilities.FormatDate(data_row("DateOfPlacement"), "")

            '       - EXECUTIE INCHEIATA
            NewCell = e.Row.Cells(10)
            NewCell.Style.Add("padding", "0px 0px 0px 10px")
            NewCell.Style.Add("text-align", "center")
            NewCell.Width = New Unit(50, UnitType.Pixel)
            NewCell.Font.Bold = True

            ' CBool reads the closed flag: true shows "Da" in green, anything else "Nu" in red.
            If CBool(data_row("IsClosed")) Then
                NewCell.ForeColor = System.Drawing.Color.Green
                NewCell.Text = "Da"
            Else
                NewCell.ForeColor = System.Drawing.Color.Red
                NewCell.Text = "Nu"
            End If

        End If
    End Sub

    Private Sub GridDatabind()

        ' The criteria saved in ViewState are appended directly after the view name, so they must
        ' either be empty or start with WHERE. Query is a member of the base page.
        Query = "SELECT   id_execution, Dossier_ID, SedintaDosarDocument_ID,  DocumentTypeName, DocumentNumber, SessionDate, Stage_Name, Stage_ID, RegistryBookName, ExecutionNumber,ExecutionNumberYear, DossierNumarNational, PersonFullName, CommunicationDate, AttackPeriodStartType, FinalPunishents_Years, FinalPunishents_Months, FinalPunishents_Days, FinalPunishents_MoneyAmount, FinalPunishents_MoneyCurrency, WayOfExecution_Name, IsClosed, IsIncoming, DateOfPlacement, AttackStage, RegistrationDate, IsNCPP FROM v_Executions_Penal_GridList NOLOCK " + CStr(Me.ViewState("SearchCriteria"))
        ' Newest registrations come first, and rows with the same date are ordered by id, highest
        ' first.
        Query += " ORDER BY RegistrationDate DESC, id_execution DESC"

        With Me.CourtsGridView1
            ' The whole filtered result is loaded into a DataSet, and the GridView pages through
            ' it in memory.
            .DataSource = SqlHelper.ExecuteDataset(Me.ConnectionString, CommandType.Text, Query)
            .DataBind()
        End With
    End Sub
    ''' <summary>
    ''' Rebinds with the stored criteria; any error is shown as a message instead of reaching the
    ''' page.
    ''' </summary>
    Protected Sub CourtsGridView1_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles CourtsGridView1.PageIndexChanging
        Try
            GridDatabind()
        Catch ex As System.Exception
            WriteErrorMessage(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rebinds the same way, so rows keep the fixed ORDER BY from GridDatabind.
    ''' </summary>
    Protected Sub CourtsGridView1_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles CourtsGridView1.Sorting
        Try
            GridDatabind()
        Catch ex As System.Exception
            WriteErrorMessage(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Formats a number and year pair for display, for example 15 with a Date value gives "15/"
    ''' followed by that date's year. A year that is missing or not a Date adds nothing; a missing
    ''' number with a Date year gives just "/year".
    ''' </summary>
    Protected Function GetExecutionNumber(ByVal executionNumber As Object, ByVal ExecutionYear As Object) As String
        Dim Result As String = String.Empty

        If Utilities.HasValue(executionNumber, True) Then
            Result = executionNumber.ToString
        End If
        If Utilities.HasValue(ExecutionYear) AndAlso (TypeOf (ExecutionYear) Is Date) Then
            Result += "/" + CDate(ExecutionYear).Year.ToString()
        End If

        Return Result

    End Function
#End Region

    ''''''''''''''''''''''''''''''''''''''''''''''''
    ''''''''''''''''''''''''''''''''''''''''''''''''
    ' EVENIMENTE SCHIMBARE CONTROALE

    Protected Sub uxDocumentsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles uxDocumentsList.SelectedIndexChanged

        ' OrElse stops at the first failed step. The year lookup, which fills the stage and year
        ' through ByRef arguments, and the display of the next automatic number therefore run only
        ' when the earlier steps succeed. Only then are the creation controls enabled.
        Dim valid_gui As Boolean = True
        Dim dosar_year, dosar_stage As Integer

        ' Trebuie selectat un document

        utils.ValidateGuiMandatorySelectionList(valid_gui, Me.uxDocumentsList, Me.uxDocumentsLabel, Me.GetLocalResourceObject("Document_validation_error"))

        If Not valid_gui OrElse Not utils.GetDosarDocumentYear(CLng(Me.uxDocumentsList.SelectedValue), dosar_stage, dosar_year) OrElse Not Me.DisplayNextAvaliableAutoID(dosar_stage, dosar_year) Then
            Return
        End If

        Me.EnableCreationControls()

    End Sub
#Region "API view information regarding user permissions over this page"
    ''''''''''''''''''''''''''''''''
    ' afisare informatii default

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Load is raised from inside MyBase.OnLoad, so this runs before OnLoad creates utils.
        CheckPermission()
    End Sub
    ''' <summary>
    ''' Asks PermissionController whether the session user and department may act on this page under
    ''' code "A". The result lives in a local variable that only enables the create button. The
    ''' click handlers read the base page's security_user_is_authorised member instead.
    ''' </summary>
    Private Sub CheckPermission()
        ' verifica daca utilizatorul este autorizat
        Dim htCheckPermission As Hashtable = PermissionController.CheckPermission("Executions_CreateSearch.aspx", "A", Session("id_user"), Convert.ToInt32(Session("id_departament")))
        Dim security_user_is_authorised As Boolean = Convert.ToBoolean(htCheckPermission("UserIsAuthorised"))

        Me.uxCreateButton.Enabled = security_user_is_authorised
    End Sub

#End Region

End Class
