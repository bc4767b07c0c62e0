' Fills a user control's quick-reference labels and links with one execution record, whose ID is
' kept in ViewState so it survives postbacks. On the first request, OnLoad loads the Execution and
' passes it to SetQuickRefTableData, which copies names, numbers, stage color and URLs into the
' controls. The host must set _ExecutionRecordID before OnLoad runs, or the labels stay empty;
' _ExecutionInfo loads the record on demand for later callers.
Imports System.Data.SqlClient

Partial Class _controls_Executions_ExecutionInfoLabelExt
    Inherits System.Web.UI.UserControl

    Private utils As ExecutionsUtils
    ''' <summary>
    ''' Cached record shared by OnLoad, the ID setter and _ExecutionInfo; it is not kept across
    ''' postbacks.
    ''' </summary>
    Private exec As Execution = Nothing

    Protected Overrides Sub OnLoad(e As System.EventArgs)

        MyBase.OnLoad(e)

        ' The hosting page must derive from PageBase, or this cast throws.
        utils = New ExecutionsUtils(CType(Me.Page, PageBase))

        If Not IsPostBack Then
            If _ExecutionRecordID > 0 Then
                exec = New Execution(_ExecutionRecordID)
                exec.Load()
                SetQuickRefTableData(exec)
            End If
        End If

    End Sub

    Protected Sub SetQuickRefTableData(ByRef exec As Execution)

        ' Computed once so the execution number and the stage text show the same color.
        Dim colorstring As String = utils.GetExecutionStageColor(exec.ExecutionStage_Name)

        uxQuickRefRegistryBookValue.Text = exec.RegistryBook_Name

        uxQuickRefExecutionNumberValue.Text = exec.ExecutionNumberDisplay
        uxQuickRefExecutionNumberValue.Style.Add("color", colorstring)
        uxQuickRefExecutionNumberValue.Style.Add("font-size", "120%")

        uxQuickRefDossierNumberValue.HRef = utils.GetURLLinkOfDossier(exec.Dossier_ID)
        uxQuickRefDossierNumberValue.InnerText = exec.DossierNationalNumber           'Get info of dossier from the SolutionDoc --> dossier

        ' The indicator is only switched on here, so a non-incoming record keeps the markup's
        ' default visibility.
        If exec.IsIncoming Then
            uxQuickRefExecutionIncomingIndicator.Visible = True
        End If
        uxQuickRefPersonValue.HRef = utils.GetURLLinkOfPerson(exec.PersonDetails.Person_ID, exec.Dossier_ID)
        uxQuickRefPersonValue.InnerText = exec.PersonDetails.Person_FullName     'Get Person data from the SolutionDoc --> dossier links of the dossier

        uxQuickRefExecutionStageValue.Text = exec.ExecutionStage_Name
        uxQuickRefExecutionStageValue.Font.Bold = True
        uxQuickRefExecutionStageValue.Style.Add("color", colorstring)

        uxQuickRefDocumentValue.InnerText = exec.CommunicationInfo.SolutionDocumentFullCaption

        uxQuickRefDocumentValue.HRef = utils.GetURLLinkOfSolutionDocument(exec.CommunicationInfo.SedintaDosarDocument_ID) 'Get Solution Document caption and the SolutionDocument details table

        uxQuickRefHigherExecutionNumberValue.Text = exec.DetailsFromHigherCourt.ExecutionNumberAsString("-")
        uxQuickRefHigherExecutionReceivedDateValue.Text = exec.DetailsFromHigherCourt.DateRecievedAsString("-")


    End Sub

    Property _ExecutionRecordID() As Long
        Get
            ' A missing ViewState entry reads as 0, which OnLoad and _ExecutionInfo treat as "no
            ' record".
            If String.IsNullOrEmpty(ViewState("_QuickInfoExecutionRecordID")) Then
                Return 0
            Else
                Return CType(ViewState("_QuickInfoExecutionRecordID"), Long)
            End If
        End Get
        Set(ByVal value As Long)
            ViewState("_QuickInfoExecutionRecordID") = value
            ' Reloads at once so exec matches the new ID.
            If Not (String.IsNullOrEmpty(ViewState("_QuickInfoExecutionRecordID"))) Then
                exec = New Execution(_ExecutionRecordID)
                exec.Load()
            End If
        End Set
    End Property

    ReadOnly Property _ExecutionInfo() As Execution
        Get
            ' Loads lazily, for example on a postback where OnLoad skipped loading; with ID 0 it
            ' returns Nothing.
            If _ExecutionRecordID <> 0 And exec Is Nothing Then
                exec = New Execution(_ExecutionRecordID)
                exec.Load()
            End If
            Return exec
        End Get
    End Property

End Class
