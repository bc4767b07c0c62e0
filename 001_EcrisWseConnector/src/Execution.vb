' Represents one penal execution record. It reads a flat database row into a set of nested detail
' objects, writes those objects back through a stored procedure, and packs or unpacks the record
' as a DataSet for transfer between courts. Load selects the columns listed by GetColumns and
' hands the row to ReadValues, while Update sends the same objects' values to
' Executions_Penal_Modify under a caller's transaction. GetDataToSend adds a higher-court table
' and two object tables to the loaded DataSet. ReadValues(DataSet) and CreateIncomingExecution
' consume that shape to insert the record locally, taking numbering from
' FindLocalForDataIncomingExecution. The alert methods derive an attack-period deadline from the
' communication or session date, and they replace or remove the unread alert of that type when the
' data no longer matches.
Imports ECRIS.Comm.Remoting
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports System.Web
Imports ECRIS.Court.BusinessLogic

Imports System.Text
Imports System.Drawing

''' <summary>
''' Execution_ID, inherited from ExecutionBaseObject, is the key that the load, save, object and
''' alert methods here work on. Load, GetDataToSend and LoadObjectsData return early when it is not
''' positive.
''' </summary>
Public Class Execution
    Inherits ExecutionBaseObject
    ''' <summary>
    ''' Shared helper instance for lookups this class does not do itself: person addresses in
    ''' CreateNewExecution, registry book and next execution number in
    ''' FindLocalForDataIncomingExecution, and the obligations list in
    ''' GetProbationObligationsAndMeasuresData.
    ''' </summary>
    Dim utils As New ExecutionsUtils
    ''' <summary>
    ''' The members carry explicit integer values, so reordering or inserting members does not
    ''' change the numbers the existing ones stand for.
    ''' </summary>
    Public Enum WayOfExecution As Integer

        DelayPunishment = 5

        SuspensionUnderSurveillance = 6

        ExecutePunishmentWithDetentionImprisonment = 7

        ExecuteFine = 8

        ExecuteEducativeNonPrivativeMeasures = 9

        ExecuteEducativePrivativeMeasures = 10

    End Enum
    ''' <summary>
    ''' Column list for the first lookup in FindLocalForDataIncomingExecution. The trailing space is
    ''' required because the caller appends "WHERE ..." with no leading space, so removing it would
    ''' fuse the view name and the keyword into invalid SQL.
    ''' </summary>
    Dim QueryForSearchingExistingExecPerson As String = "SELECT ID, Person_ID, Person_FullName, Dossier_ID, DossierNumarNational, ExecutionNumber, ExecutionNumberYear, RegistryBook_ID, Stage_ID, CreatorUser_ID, Department_ID FROM v_Executions_Penal_Persons "
    ''' <summary>
    ''' Used by the third lookup in FindLocalForDataIncomingExecution. Here the caller supplies the
    ''' leading space of " WHERE", so this string needs none. Only the listed columns are selected,
    ''' so any further field read in that branch must be added here as well.
    ''' </summary>
    Dim QueryToSelectExecByDossierNumber As String = "SELECT DossierNumarNational, Dossier_ID, RegistryBook_ID, Stage_ID, Department_ID FROM v_Executions_Penal_FlatData"
    ''' <summary>
    ''' Objects attached to the execution. Only the parameterless constructor creates this list;
    ''' LoadObjectsData creates it when it is missing. SetObjectsData and SaveObjects iterate it
    ''' directly, so it must exist before they run. CreateIncomingExecution stamps each item with
    ''' the new execution ID before saving.
    ''' </summary>
    Public Objects As List(Of ExecutionObject)
    ''' <summary>
    ''' Nullable so an unset start date stays empty. ReadValues fills it through DaAsDateNullable,
    ''' and Update passes it on as DateOfStartOfExecution.
    ''' </summary>
    Protected _DateOfStartOfExecution As Nullable(Of Date)

    Property DateOfStartOfExecution() As Nullable(Of Date)
        Get
            Return _DateOfStartOfExecution
        End Get
        Set(ByVal value As Nullable(Of Date))
            _DateOfStartOfExecution = value
        End Set
    End Property
    Protected _ConfirmationOfBegining_Date As Nullable(Of Date)

    Property ConfirmationOfBegining_Date() As Nullable(Of Date)
        Get
            Return _ConfirmationOfBegining_Date
        End Get
        Set(ByVal value As Nullable(Of Date))
            _ConfirmationOfBegining_Date = value
        End Set
    End Property
    Protected _ConfirmationOfBegining_Number As String

    Property ConfirmationOfBegining_Number() As String
        Get
            Return _ConfirmationOfBegining_Number
        End Get
        Set(ByVal value As String)
            _ConfirmationOfBegining_Number = value
        End Set
    End Property
    ''' <summary>
    ''' Stays Nothing on a fresh instance unless ReadValues finds a value that converts to a
    ''' non-zero integer, so a stored 0 is not copied in. Update sends whatever it holds.
    ''' </summary>
    Protected _ConfirmationOfBegining_Institution As Nullable(Of Integer)

    Property ConfirmationOfBegining_Institution() As Nullable(Of Integer)
        Get
            Return _ConfirmationOfBegining_Institution
        End Get
        Set(ByVal value As Nullable(Of Integer))
            _ConfirmationOfBegining_Institution = value
        End Set
    End Property

    ''' <summary>
    ''' Builds "number/year" by plain concatenation. For example, ExecutionNumber 15 with
    ''' ExecutionNumberYear 7 gives "15/7". Neither part is padded, and a new instance with both
    ''' values at 0 gives "0/0".
    ''' </summary>
    ReadOnly Property ExecutionNumberDisplay() As String
        Get
            Dim numberString As String = String.Empty

            numberString = ExecutionNumber
            numberString = numberString + "/" + CStr(Me._ExecutionNumberYear)
            Return numberString
        End Get
    End Property


    Protected _ExecutionNumber As Integer

    Public Property ExecutionNumber() As Integer

        Get
            Return _ExecutionNumber
        End Get
        Set(ByVal value As Integer)
            _ExecutionNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Int16 matches the AddSmallInt parameter used for execution_number_year in
    ''' CreateIncomingExecution. FindLocalForDataIncomingExecution assigns the current year to it
    ''' when it numbers a new record.
    ''' </summary>
    Protected _ExecutionNumberYear As Int16

    Public Property ExecutionNumberYear() As Int16
        Get
            Return _ExecutionNumberYear
        End Get
        Set(ByVal value As Int16)
            _ExecutionNumberYear = value
        End Set
    End Property

    Protected _RegistryBook_ID

    ''' <summary>
    ''' Filled by ReadValues or by FindLocalForDataIncomingExecution, and sent as RegistryBook_ID
    ''' when an incoming execution is created.
    ''' </summary>
    Public Property RegistryBook_ID() As Integer
        Get
            Return _RegistryBook_ID
        End Get
        Set(ByVal value As Integer)
            _RegistryBook_ID = value
        End Set
    End Property

    Protected _RegistryBook_Name As String

    Public ReadOnly Property RegistryBook_Name() As String
        Get
            Return _RegistryBook_Name
        End Get
    End Property


    ''' <summary>
    ''' Has no setter. ReadValues is the only place here that fills it, and CreateIncomingExecution
    ''' sends it as stage_id, so an incoming record must be read from data before it is created.
    ''' </summary>
    Protected _ExecutionStage_ID As Integer

    Public ReadOnly Property ExecutionStage_ID() As Integer
        Get
            Return _ExecutionStage_ID
        End Get
    End Property


    Protected _ExecutionStage_Name As String

    Public ReadOnly Property ExecutionStage_Name() As String
        Get
            Return _ExecutionStage_Name
        End Get
    End Property

    Protected _DateOfRegistration As Date

    ''' <summary>
    ''' Written back by Update as RegistrationDate. A fresh instance holds Date's default until
    ''' ReadValues or a caller sets it.
    ''' </summary>
    Public Property DateOfRegistration() As Date
        Get
            Return _DateOfRegistration
        End Get
        Set(ByVal value As Date)
            _DateOfRegistration = value
        End Set
    End Property

    Protected _IsIncoming As Boolean
    ''' <summary>
    ''' Read from the IsIncoming bit column. Update has no parameter for it, so changes to this
    ''' property are not written by this class.
    ''' </summary>
    Public Property IsIncoming() As Boolean
        Get
            Return _IsIncoming
        End Get
        Set(ByVal value As Boolean)
            _IsIncoming = value
        End Set
    End Property

    Private _Dossier_ID As Nullable(Of Long)

    ''' <summary>
    ''' Nullable because the dossier link can be empty. CreateIncomingExecution and GetDataToSend
    ''' fall back to 0 through GetValueOrDefault when it has no value.
    ''' </summary>
    Public Property Dossier_ID() As Nullable(Of Long)
        Get
            Return _Dossier_ID
        End Get
        Set(ByVal value As Nullable(Of Long))
            _Dossier_ID = value
        End Set
    End Property

    Private _DossierNationalNumber As String
    ''' <summary>
    ''' Set only through ReadValues here. It is the dossier key that
    ''' FindLocalForDataIncomingExecution searches on, and GetDataToSend copies it into
    ''' DetailsFromHigherCourt.
    ''' </summary>
    Public ReadOnly Property DossierNationalNumber() As String

        Get
            Return _DossierNationalNumber
        End Get
    End Property

    'System fields
    Protected _s_CreatorUser_ID As Long

    ''' <summary>
    ''' On the incoming path FindLocalForDataIncomingExecution sets this to -1, and
    ''' CreateIncomingExecution sends it as creatorUser_id. CreateNewExecution instead sends
    ''' Utilities.User_ID and ignores this field.
    ''' </summary>
    Property s_CreatorUser_ID() As Long
        Get
            Return _s_CreatorUser_ID
        End Get
        Set(ByVal value As Long)
            _s_CreatorUser_ID = value
        End Set
    End Property

    Protected _s_Department_ID As Integer

    ''' <summary>
    ''' ReadValues fills it with DaAsLong into an Integer field. The incoming path takes it from the
    ''' matched execution or dossier, and CreateIncomingExecution sends it as department_id.
    ''' </summary>
    Public Property s_Department_ID() As Integer
        Get
            Return _s_Department_ID
        End Get
        Set(ByVal value As Integer)
            _s_Department_ID = value
        End Set
    End Property

    Protected _s_SystemRegistrationDate As Date
    Public ReadOnly Property s_SystemRegistrationDate() As Date
        Get
            Return _s_SystemRegistrationDate
        End Get

    End Property

    ''' <summary>
    ''' Loaded only from the IsAttackPeriodElapsed column. Like the merged flag below, it has no
    ''' setter and Update does not send it.
    ''' </summary>
    Protected _s_IsAttackPeriodElapsed As Boolean = False
    Public ReadOnly Property s_IsAttackPeriodElapsed() As Boolean
        Get
            Return _s_IsAttackPeriodElapsed
        End Get
    End Property

    Protected _s_IsJudicialFrameworkMerged As Boolean = False
    Public ReadOnly Property s_IsJudicialFrameworkMerged() As Boolean
        Get
            Return _s_IsJudicialFrameworkMerged
        End Get
    End Property

    ''' <summary>
    ''' Filled by ReadValues from RequestForSupervisionHasBeenSent. It has no property of its own.
    ''' </summary>
    Protected _s_RequestForSupervisionHasBeenSent As Boolean = False

#Region "Final punishment"
    ''' <summary>
    ''' Each of the seven ExecutionPunishment values maps to one group of FinalPunishents_ columns:
    ''' no infix for PunishmentFinal, then Deduction, Spor, MergeResult, ThisStage, Output and
    ''' ToExecute. Each group holds years, months, days, an amount and a currency. Only the
    ''' Deduction group also carries a start date, an end date and an info text.
    ''' </summary>
    Private _PunishmentFinal As ExecutionPunishment

    Public Property PunishmentFinal() As ExecutionPunishment
        Get
            Return _PunishmentFinal
        End Get
        Set(ByVal value As ExecutionPunishment)
            _PunishmentFinal = value
        End Set
    End Property

    ''' <summary>
    ''' Read from the MergeResult columns by ReadValues. Update has no MergeResult parameters, so
    ''' changes made to this object are not saved by this class.
    ''' </summary>
    Private _PunishmentFinal_Merged As ExecutionPunishment
    Public Property PunishmentFinal_Merged() As ExecutionPunishment
        Get
            Return _PunishmentFinal_Merged
        End Get
        Set(ByVal value As ExecutionPunishment)
            _PunishmentFinal_Merged = value
        End Set
    End Property

    Private _PunishmentFinal_Spor As ExecutionPunishment
    Public Property PunishmentFinal_Spor() As ExecutionPunishment
        Get
            Return _PunishmentFinal_Spor
        End Get
        Set(ByVal value As ExecutionPunishment)
            _PunishmentFinal_Spor = value
        End Set
    End Property
    Private _PunishmentFinal_Deduction As ExecutionPunishment
    Public Property PunishmentFinal_Deduction() As ExecutionPunishment
        Get
            Return _PunishmentFinal_Deduction
        End Get
        Set(ByVal value As ExecutionPunishment)
            _PunishmentFinal_Deduction = value
        End Set
    End Property
    Private _PunishmentFinal_ThisStage As ExecutionPunishment
    Public Property PunishmentFinal_ThisStage() As ExecutionPunishment
        Get
            Return _PunishmentFinal_ThisStage
        End Get
        Set(ByVal value As ExecutionPunishment)
            _PunishmentFinal_ThisStage = value
        End Set
    End Property
    Private _PunishmentFinal_Output As ExecutionPunishment
    Public Property PunishmentFinal_Output() As ExecutionPunishment
        Get
            Return _PunishmentFinal_Output
        End Get
        Set(ByVal value As ExecutionPunishment)
            _PunishmentFinal_Output = value
        End Set
    End Property
    Private _PunishmentFinal_ToExecute As ExecutionPunishment
    Public Property PunishmentFinal_ToExecute() As ExecutionPunishment
        Get
            Return _PunishmentFinal_ToExecute
        End Get
        Set(ByVal value As ExecutionPunishment)
            _PunishmentFinal_ToExecute = value
        End Set
    End Property
#End Region

    Protected _PunishmentMainDetails As ExecutionPunishmentMainDetails
    Public Property PunishmentMainDetails() As ExecutionPunishmentMainDetails
        Get
            Return _PunishmentMainDetails
        End Get
        Set(ByVal value As ExecutionPunishmentMainDetails)
            _PunishmentMainDetails = value
        End Set
    End Property


    Protected _PunishmentSecondaryDetails As ExecutionPunishmentSecondaryDetails
    Public Property PunishmentSecondaryDetails() As ExecutionPunishmentSecondaryDetails
        Get
            Return _PunishmentSecondaryDetails
        End Get
        Set(ByVal value As ExecutionPunishmentSecondaryDetails)
            _PunishmentSecondaryDetails = value
        End Set
    End Property


    Protected _ExecutionPunishmentFines As ExecutionPunishmentFines
    Public Property PunishmentFines() As ExecutionPunishmentFines
        Get
            Return _ExecutionPunishmentFines
        End Get
        Set(ByVal value As ExecutionPunishmentFines)
            _ExecutionPunishmentFines = value
        End Set
    End Property

    Protected _ClosingInfo As ExecutionClosingInfo
    Public Property ClosingInfo() As ExecutionClosingInfo
        Get
            Return _ClosingInfo
        End Get
        Set(ByVal value As ExecutionClosingInfo)
            _ClosingInfo = value
        End Set
    End Property

    Protected _CommunicationInfo As ExecutionCommunicationInfo
    Public Property CommunicationInfo() As ExecutionCommunicationInfo
        Get
            Return _CommunicationInfo
        End Get
        Set(ByVal value As ExecutionCommunicationInfo)
            _CommunicationInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Serves two roles. When reading, it receives the HigherCourt columns and then its own table
    ''' in ReadValues(DataSet). When sending, GetDataToSend overwrites it with this execution's own
    ''' identity, so the receiver records the sender as the higher court.
    ''' </summary>
    Protected _DetailsFromHigherCourt As ExecutionDetailsFromHigherCourt
    Public Property DetailsFromHigherCourt() As ExecutionDetailsFromHigherCourt
        Get
            Return _DetailsFromHigherCourt
        End Get
        Set(ByVal value As ExecutionDetailsFromHigherCourt)
            _DetailsFromHigherCourt = value
        End Set
    End Property

    Protected _PersonDetails As ExecutionPerson
    Public Property PersonDetails() As ExecutionPerson
        Get
            Return _PersonDetails
        End Get
        Set(ByVal value As ExecutionPerson)
            _PersonDetails = value
        End Set
    End Property

    ''' <summary>
    ''' Creates empty detail objects so that ReadValues and Update can reach every nested member
    ''' without null checks. It also creates the Objects list, which the ID constructor does not.
    ''' </summary>
    Sub New()
        MyBase.New()
        PersonDetails = New ExecutionPerson()
        CommunicationInfo = New ExecutionCommunicationInfo()
        DetailsFromHigherCourt = New ExecutionDetailsFromHigherCourt()
        ClosingInfo = New ExecutionClosingInfo()
        PunishmentMainDetails = New ExecutionPunishmentMainDetails()
        PunishmentSecondaryDetails = New ExecutionPunishmentSecondaryDetails()
        PunishmentFines = New ExecutionPunishmentFines()
        PunishmentFinal = New ExecutionPunishment()
        PunishmentFinal_Deduction = New ExecutionPunishment()
        PunishmentFinal_Spor = New ExecutionPunishment()
        PunishmentFinal_Merged = New ExecutionPunishment()
        PunishmentFinal_ThisStage = New ExecutionPunishment()
        PunishmentFinal_Output = New ExecutionPunishment()
        PunishmentFinal_ToExecute = New ExecutionPunishment

        Objects = New List(Of ExecutionObject)
    End Sub

    ''' <summary>
    ''' Passes executionID to the base class and to each detail object's constructor, but leaves
    ''' Objects as Nothing. Call LoadObjectsData before SetObjectsData, SaveObjects or
    ''' ReadValues(DataSet) on an instance built this way.
    ''' </summary>
    Sub New(ByVal executionID As Long)
        MyBase.New(executionID)
        PersonDetails = New ExecutionPerson(executionID)
        CommunicationInfo = New ExecutionCommunicationInfo(executionID)
        DetailsFromHigherCourt = New ExecutionDetailsFromHigherCourt(executionID)
        ClosingInfo = New ExecutionClosingInfo(executionID)
        PunishmentMainDetails = New ExecutionPunishmentMainDetails(executionID)
        PunishmentSecondaryDetails = New ExecutionPunishmentSecondaryDetails(executionID)
        PunishmentFines = New ExecutionPunishmentFines(executionID)
        PunishmentFinal = New ExecutionPunishment(executionID)
        PunishmentFinal_Deduction = New ExecutionPunishment(executionID)
        PunishmentFinal_Spor = New ExecutionPunishment(executionID)
        PunishmentFinal_Merged = New ExecutionPunishment(executionID)
        PunishmentFinal_ThisStage = New ExecutionPunishment(executionID)
        PunishmentFinal_Output = New ExecutionPunishment(executionID)
        PunishmentFinal_ToExecute = New ExecutionPunishment(executionID)

    End Sub

    ''' <summary>
    ''' Reloads using the inherited Execution_ID. When that ID is 0 or negative no Return runs and
    ''' the caller receives Nothing; GetDataToSend checks the ID first to avoid this.
    ''' </summary>
    Public Function Load() As DataSet
        If Execution_ID > 0 Then
            Return Load(Execution_ID)
        End If
    End Function

    ''' <summary>
    ''' Queries the extended flat view with the column list from GetColumns, so the row carries the
    ''' names ReadValues expects. An unknown ID throws ApplicationException rather than returning an
    ''' empty set. The returned DataSet is the query result that GetDataToSend extends with further
    ''' tables.
    ''' </summary>
    Public Function Load(ByVal execution_id As Long) As DataSet
        Dim sql As New CSQL_sql

        sql.AddBigIntAsID("execution_id", execution_id)
        sql.Open("SELECT " & Me.GetColumns & " FROM v_Executions_Penal_FlatData_Ext WHERE id_execution=@execution_id")

        If sql.EOF Then
            Throw New ApplicationException("INVALID EXECUTION ID PROVIDED!")
        End If

        ReadValues(sql)
        Return sql.GetDataSet()
    End Function

    ''' <summary>
    ''' Reads an execution packed by GetDataToSend, in three steps. The main row is mapped first,
    ''' DetailsFromHigherCourt then reads its own table, and SetObjectsData rebuilds Objects from
    ''' the ExecutionObjectsData and ExecutionObjectsDetailsData tables, which must be present. The
    ''' order matters: the higher-court reader runs after the main row, so its table can replace the
    ''' HigherCourt columns just copied.
    ''' </summary>
    Public Function ReadValues(ByVal ds As DataSet) As Boolean
        Dim sql As New CSQL_sql

        sql.SetDataSet(ds)
        ReadValues(sql)
        Me.DetailsFromHigherCourt.ReadValues(ds)
        SetObjectsData(ds)

        Return True
    End Function

    ''' <summary>
    ''' Copies the current row into this object and its nested detail objects, column by column.
    ''' Every name read here must be selected by GetColumns or be present in a transferred DataSet.
    ''' Fields without setters (ID, stage, registry book name, dossier number, system flags) are
    ''' written through their backing fields, and this is the only place in the class that fills
    ''' them.
    ''' </summary>
    Public Function ReadValues(ByVal sql As CSQL_sql) As Boolean

        _Execution_ID = sql.Da("id_execution")
        _ExecutionNumber = sql.Da("ExecutionNumber")
        _ExecutionNumberYear = sql.Da("ExecutionNumberYear")
        _ExecutionStage_ID = sql.Da("Stage_ID")
        _ExecutionStage_Name = sql.Da("Stage_Name")
        _DateOfRegistration = sql.Da("RegistrationDate")
        _RegistryBook_ID = sql.Da("RegistryBook_ID")
        _RegistryBook_Name = sql.DaAsString("RegistryBookName")

        Me._Dossier_ID = sql.Da("Dossier_ID")
        _DossierNationalNumber = sql.Da("DossierNumarNational")
        Me._IsIncoming = sql.DaBitAsBoolean("IsIncoming")

        Me._s_Department_ID = sql.DaAsLong("Department_ID")
        _s_IsAttackPeriodElapsed = sql.DaBitAsBoolean("IsAttackPeriodElapsed")
        _s_IsJudicialFrameworkMerged = sql.DaBitAsBoolean("IsMerged")
        Me._s_CreatorUser_ID = sql.DaAsLong("CreatorUser_ID")
        Me._s_SystemRegistrationDate = sql.Da("SystemRegistrationDate")
        _s_RequestForSupervisionHasBeenSent = sql.Da("RequestForSupervisionHasBeenSent")

        'criminal record
        '*************************************************
        Me.PersonDetails.Addresses = sql.DaAsString("Person_Addresses")

        Me.PersonDetails.AgeCommittedTheOffence = sql.Da("Person_AgeCommittedTheOffence")
        Me.PersonDetails.IsArested = sql.DaBitAsBoolean("Person_IsArested")
        Me.PersonDetails.IsInMilitaryService = sql.DaBitAsBoolean("Person_IsInMilitaryService")
        Me.PersonDetails.ModeOfParticipation_ID = sql.Da("Person_ModeOfParticipation_ID")
        Me.PersonDetails.ModeOfInfractions_IDs = sql.Da("Person_ModeOfInfraction_IDs")
        Me.PersonDetails.Person_FullName = sql.DaAsString("Person_FullName")
        Me.PersonDetails.Person_ID = sql.Da("Person_ID")
        Me.PersonDetails.Proffesion_ID = sql.Da("Person_Proffesion_ID")
        Me.PersonDetails.Proffesion_STRINGVALUE = sql.DaAsString("Person_Proffesion_string")
        ' Runs only after every person field above is assigned, so whatever it derives sees this
        ' row's values rather than earlier ones.
        Me.PersonDetails.GetNomeclatoreTextRepresentations()

        Me.CommunicationInfo.AttackPeriod_ID = sql.DaAsInt("N_AttackPeriod_ID")
        Me.CommunicationInfo.AttackPeriodStartType = sql.Da("AttackPeriodStartType")
        Me.CommunicationInfo.DateCommunication = sql.Da("CommunicationDate")
        Me.CommunicationInfo.DateOfConfirmationOfDesicionCommunication = _
            sql.Da("DateOfConfirmationOfDesicionCommunication")
        Me.CommunicationInfo.DateOfResendingTheDecision = sql.Da("DateOfResendingTheDecision")
        Me.CommunicationInfo.DateWhenTheDecisionBecameFinal = sql.Da("DateWhenDecisionBecameFinal")
        Me.CommunicationInfo.DateWhenTheDecisionBecameFinalOther = sql.Da("DateWhenDecisionBecameFinalOther")
        Me.CommunicationInfo.JudgmentBecameFinalType_ID = sql.Da("N_JudgmentBecameFinalType_ID")
        Me.CommunicationInfo.Minutes = sql.Da("Minutes")
        Me.CommunicationInfo.SessionsDate = sql.Da("SessionDate")
        Me.CommunicationInfo.SolutionDocument_ID = sql.DaAsLong("DocumentType_ID")
        Me.CommunicationInfo.SolutionDocumentNumber = sql.DaAsString("DocumentNumber")
        Me.CommunicationInfo.SedintaDosarDocument_ID = sql.DaAsLong("SedintaDosarDocument_ID")
        ' Called after all communication fields are set, for the same reason as the person call
        ' above.
        Me.CommunicationInfo.CreateDocumentCaption()

        ClosingInfo.Mention = sql.Da("Mention")
        ClosingInfo.ClosingComments = sql.Da("ClosingComments")

        ClosingInfo.HasAmnesty = sql.DaBitAsBoolean("HasAmnesty")
        ClosingInfo.HasPardon = sql.DaBitAsBoolean("HasPardon")
        ClosingInfo.IsClosed = sql.DaBitAsBoolean("IsClosed")
        ClosingInfo.ResponsiblyJudicator_ID = sql.DaAsInt("N_ResponsiblyJudicator_ID")

        ' Higher court details
        '*************************************************
        Me.DetailsFromHigherCourt.DateRecieved = sql.Da("HigherCourtDateReceived")
        Me.DetailsFromHigherCourt.DossierNumarNational = sql.Da("HigherCourtDossierNumarNational")

        Me.DetailsFromHigherCourt.ExecutionNumber = sql.Da("HigherCourtExecutionNumber")
        Me.DetailsFromHigherCourt.ExecutionNumberYear = sql.Da("HigherCourtExecutionNumberYear")

        Me.DetailsFromHigherCourt.Institution_ID = sql.Da("HigherCourtInstitution_ID")
        Me.DetailsFromHigherCourt.DossierStageID = sql.Da("HigherCourtDossierStageID")
        Me.DetailsFromHigherCourt.IsSecondNotification = sql.Da("HigherCourtIsSecondNotification")

        ' Final punishment
        '*************************************************
        'final punishment
        PunishmentFinal.Imprisonment.Days = sql.Da("FinalPunishents_Days")
        PunishmentFinal.Imprisonment.Months = sql.Da("FinalPunishents_Months")
        PunishmentFinal.Imprisonment.Years = sql.Da("FinalPunishents_Years")
        PunishmentFinal.MoneyFine.Ammount = sql.Da("FinalPunishents_MoneyAmount")
        PunishmentFinal.MoneyFine.Currency_ID = sql.DaAsInt("FinalPunishents_MoneyCurrency")

        'punishent from deduction
        PunishmentFinal_Deduction.Imprisonment.Days = sql.Da("FinalPunishents_DeductionDays")
        PunishmentFinal_Deduction.Imprisonment.Months = sql.Da("FinalPunishents_DeductionMonths")
        PunishmentFinal_Deduction.Imprisonment.Years = sql.Da("FinalPunishents_DeductionYears")
        PunishmentFinal_Deduction.MoneyFine.Ammount = sql.Da("FinalPunishents_DeductionMoneyAmount")
        PunishmentFinal_Deduction.MoneyFine.Currency_ID = sql.DaAsInt("FinalPunishents_DeductionMoneyCurrency")

        PunishmentFinal_Deduction.StartDate = sql.DaAsDate("FinalPunishents_DeductionStartDate")
        PunishmentFinal_Deduction.EndDate = sql.DaAsDate("FinalPunishents_DeductionEndDate")
        PunishmentFinal_Deduction.PunishmentInfo = sql.Da("FinalPunishents_DeductionInfo")

        'punishment from merged dosare
        PunishmentFinal_Spor.Imprisonment.Days = sql.Da("FinalPunishents_SporDays")
        PunishmentFinal_Spor.Imprisonment.Months = sql.Da("FinalPunishents_SporMonths")
        PunishmentFinal_Spor.Imprisonment.Years = sql.Da("FinalPunishents_SporYears")
        PunishmentFinal_Spor.MoneyFine.Ammount = sql.Da("FinalPunishents_SporMoneyAmount")
        PunishmentFinal_Spor.MoneyFine.Currency_ID = sql.DaAsInt("FinalPunishents_SporMoneyCurrency")

        'punishment from merge result
        PunishmentFinal_Merged.Imprisonment.Days = sql.Da("FinalPunishents_MergeResultDays")
        PunishmentFinal_Merged.Imprisonment.Months = sql.Da("FinalPunishents_MergeResultMonths")
        PunishmentFinal_Merged.Imprisonment.Years = sql.Da("FinalPunishents_MergeResultYears")
        PunishmentFinal_Merged.MoneyFine.Ammount = sql.Da("FinalPunishents_MergeResultMoneyAmount")
        PunishmentFinal_Merged.MoneyFine.Currency_ID = sql.DaAsInt("FinalPunishents_MergeResultMoneyCurrency")
        'punishment for this stage
        PunishmentFinal_ThisStage.Imprisonment.Days = sql.Da("FinalPunishents_ThisStageDays")
        PunishmentFinal_ThisStage.Imprisonment.Months = sql.Da("FinalPunishents_ThisStageMonths")
        PunishmentFinal_ThisStage.Imprisonment.Years = sql.Da("FinalPunishents_ThisStageYears")
        PunishmentFinal_ThisStage.MoneyFine.Ammount = sql.Da("FinalPunishents_ThisStageMoneyAmount")
        PunishmentFinal_ThisStage.MoneyFine.Currency_ID = sql.DaAsInt("FinalPunishents_ThisStageMoneyCurrency")
        'punishment for output
        PunishmentFinal_Output.Imprisonment.Days = sql.Da("FinalPunishents_OutputDays")
        PunishmentFinal_Output.Imprisonment.Months = sql.Da("FinalPunishents_OutputMonths")
        PunishmentFinal_Output.Imprisonment.Years = sql.Da("FinalPunishents_OutputYears")
        PunishmentFinal_Output.MoneyFine.Ammount = sql.Da("FinalPunishents_OutputMoneyAmount")
        PunishmentFinal_Output.MoneyFine.Currency_ID = sql.DaAsInt("FinalPunishents_OutputMoneyCurrency")
        'punishment to be executed
        PunishmentFinal_ToExecute.Imprisonment.Days = sql.Da("FinalPunishents_ToExecuteDays")
        PunishmentFinal_ToExecute.Imprisonment.Months = sql.Da("FinalPunishents_ToExecuteMonths")
        PunishmentFinal_ToExecute.Imprisonment.Years = sql.Da("FinalPunishents_ToExecuteYears")
        PunishmentFinal_ToExecute.MoneyFine.Ammount = sql.Da("FinalPunishents_ToExecuteMoneyAmount")
        PunishmentFinal_ToExecute.MoneyFine.Currency_ID = sql.DaAsInt("FinalPunishents_ToExecuteMoneyCurrency")

        ' Fines object
        '*************************************************
        PunishmentFines.AmendsForTheState.Ammount = sql.Da("AmendsForTheState_Value")
        ' Each fine amount has its own currency column. Update writes that currency only when the
        ' matching amount is present.
        PunishmentFines.AmendsForTheState.Currency_ID = sql.DaAsInt("AmendsForTheState_Currency_ID")

        PunishmentFines.AmendsToPay.Ammount = sql.Da("AmendsToPay_Value")
        PunishmentFines.AmendsToPay.Currency_ID = sql.DaAsInt("AmendsToPay_Currency_ID")

        PunishmentFines.AmendsToReceive.Ammount = sql.Da("AmendsToReceive_Value")
        PunishmentFines.AmendsToReceive.Currency_ID = sql.DaAsInt("AmendsToReceive_Currency_ID")


        PunishmentFines.CancelationAct = sql.Da("CancelationAct")

        PunishmentFines.JudicialExpensies.Ammount = sql.Da("JudicialExpensies_Value")
        PunishmentFines.JudicialExpensies.Currency_ID = sql.DaAsInt("JudicialExpensies_Currency_ID")

        PunishmentFines.LowerFees.Ammount = sql.Da("LowerFees_Value")
        PunishmentFines.LowerFees.Currency_ID = sql.DaAsInt("LowerFees_Currency_ID")
        PunishmentFines.LowerFees_PayableBy = sql.Da("LowerFees_PayableBy")

        PunishmentFines.AmendsToPayDetails = sql.Da("AmendsToPayDetails")
        PunishmentFines.AmendsToRecieveDetails = sql.Da("AmendsToRecieveDetails")
        PunishmentFines.AmendsForTheStateDetails = sql.Da("AmendsForTheStateDetails")
        PunishmentFines.LawyerFeesDetails = sql.Da("LawyerFeesDetails")
        PunishmentFines.ReturningPossessions = sql.Da("ReturningPossessions")
        PunishmentFines.PassPossessionToStatePropertyID = sql.DaAsInt("PassPossessionToStatePropertyID")
        PunishmentFines.JudicialExpenciesDetails = sql.Da("JudicialExpenciesDetails")
        PunishmentFines.JudicialExpenciesSituationID = sql.DaAsInt("JudicialExpenciesSituationID")

        ' Main punishement object
        '*************************************************
        PunishmentMainDetails.AttempPeriod.Days = sql.Da("AttempPeriod_Days")
        PunishmentMainDetails.AttempPeriod.Months = sql.Da("AttempPeriod_Months")
        PunishmentMainDetails.AttempPeriod.Years = sql.Da("AttempPeriod_Years")
        PunishmentMainDetails.DateWhenTheSupervisionBegins = sql.Da("DateWhenTheSupervisionBegins")
        PunishmentMainDetails.DateWhenTheSupervisionEnds = sql.Da("DateWhenTheSupervisionEnds")
        PunishmentMainDetails.MeasuresAboutTheStateOfTheArest_ID = sql.Da("N_MeasuresAboutTheStateOfTheArest_ID")
        PunishmentMainDetails.Obligations_IDs = sql.Da("ObligationsIDs")
        PunishmentMainDetails.ProbationService_ID = sql.Da("N_ProbationService_ID")
        PunishmentMainDetails.ReeducationCenter_ID = sql.Da("N_ReeducationCenter_ID")
        PunishmentMainDetails.RelatedMeasuresAndObligations_IDs = sql.Da("N_RelatedMeasuresAndObligations_IDs")

        PunishmentMainDetails.SupervisionAuthority_ID = sql.Da("N_supervisionAuthority_ID")
        PunishmentMainDetails.WayOfExecution_ID = sql.Da("N_WayOfExecution_ID")
        PunishmentMainDetails.WorkPlace = sql.Da("WorkPlace")
        PunishmentMainDetails.SupervisionMeasureID = sql.Da("SupervisionMeasureID")
        PunishmentMainDetails.ObligationDetails = sql.Da("ObligationDetails")
        PunishmentMainDetails.ObligationModifications = sql.Da("ObligationModifications")

        PunishmentMainDetails.ProbationCounsellorID = sql.Da("ProbationCounsellorID")
        PunishmentMainDetails.StartDate = sql.Da("StartDate")
        PunishmentMainDetails.EndDate = sql.Da("EndDate")
        PunishmentMainDetails.CommunityServiceDays = sql.Da("CommunityServiceDays")
        PunishmentMainDetails.PenitentiaryID = sql.Da("PenitentiaryID")
        PunishmentMainDetails.AddressNoConfirmation = sql.Da("AddressNoConfirmation")
        PunishmentMainDetails.LeftToExecute.Years = sql.Da("LeftToExecute_Years")
        PunishmentMainDetails.LeftToExecute.Months = sql.Da("LeftToExecute_Months")
        PunishmentMainDetails.LeftToExecute.Days = sql.Da("LeftToExecute_Days")
        PunishmentMainDetails.ExecutionModeID = sql.Da("ExecutionModeID")
        PunishmentMainDetails.ExecutionModeDetails = sql.Da("ExecutionModeDetails")
        PunishmentMainDetails.PunishmentMeasureTypeID = sql.Da("PunishmentMeasureTypeID")
        PunishmentMainDetails.PersonResponsable = sql.Da("PersonResponsable")
        PunishmentMainDetails.MeasureDetails = sql.Da("MeasureDetails")
        PunishmentMainDetails.EducationalCenterID = sql.Da("EducationalCenterID")

        ' Secondary punishment object
        '***************************************************************************
        PunishmentSecondaryDetails.ComplimentaryPunishments_IDs = sql.Da("ComplimentaryPunishmentsIDs")
        PunishmentSecondaryDetails.ComplimentaryPunishmentsDetails = sql.Da("ComplimentaryPunishmentsDetails")
        PunishmentSecondaryDetails.ComplimentaryPunishmentsPeriod.Years = sql.Da("ComplimentaryPunishments_Years")
        PunishmentSecondaryDetails.ComplimentaryPunishmentsPeriod.Months = sql.Da("ComplimentaryPunishments_Months")
        PunishmentSecondaryDetails.ComplimentaryPunishmentsPeriod.Days = sql.Da("ComplimentaryPunishments_Days")

        PunishmentSecondaryDetails.EducativeMeasures_ID = sql.Da("N_EducativeMeasures_ID")
        PunishmentSecondaryDetails.ParallerPunishments_IDs = sql.Da("ParallerPunishmentsIDs")
        PunishmentSecondaryDetails.ParallerPunishmentsDetails = sql.Da("ParallerPunishmentsDetails")
        PunishmentSecondaryDetails.SafetyMeasures_IDs = sql.Da("SafetyMeasuresIDs")
        PunishmentSecondaryDetails.SafetyMeasuresDetails = sql.Da("SafetyMeasuresDetails")
        PunishmentSecondaryDetails.SafetyMeasuresModifications = sql.Da("SafetyMeasuresModifications")
        PunishmentSecondaryDetails.SuppressedSafetyMeasuresAmount = sql.Da("SuppressedSafetyMeasuresAmount")
        PunishmentSecondaryDetails.SuppressedSafetyMeasuresPossessions = sql.Da("SuppressedSafetyMeasuresPossessions")
        PunishmentSecondaryDetails.SafetyMeasuresAction_ID = sql.Da("N_ActionForSafetyMeasures_ID")


        ''New confirmation of begining of execution
        Me.ConfirmationOfBegining_Date = sql.DaAsDateNullable("ConfirmationOfBegining_Date")
        ' The institution is copied only when the column's value converts to a non-zero integer. A
        ' 0 therefore leaves ConfirmationOfBegining_Institution as it was, which is Nothing on a
        ' fresh instance.
        If Not Utilities.GetValueAsInt(sql.Da("ConfirmationOfBegining_Institution")) = 0 Then
            Me.ConfirmationOfBegining_Institution = Utilities.GetValueAsInt(sql.Da("ConfirmationOfBegining_Institution"))
        End If
        Me.ConfirmationOfBegining_Number = sql.Da("ConfirmationOfBegining_Number")
        Me.DateOfStartOfExecution = sql.DaAsDateNullable("DateOfStartOfExecution")

        ' Always returns True; no path in this method returns False.
        Return True
    End Function


    ''' <summary>
    ''' Creates an execution for a local dossier through Executions_Penal_Create, then copies
    ''' legal-reference attributes for each object the new execution has. The procedure's return
    ''' value must be 0; otherwise New_Execution_ID is set to 0 and the method returns False without
    ''' touching objects. Department and creator come from Utilities, not from this instance, and
    ''' this instance's Execution_ID is not updated with the new ID.
    ''' </summary>
    Public Function CreateNewExecution(ByVal dossier_id As Long, _
                                       ByVal execution_number As Integer, _
                                       ByVal stage_id As Integer, _
                                       ByVal dossier_session_document_id As Long, _
                                       ByVal person_id As Long, _
                                       ByRef New_Execution_ID As Long) As Boolean
        Dim sp As CStoredProcSQL
        Dim addresses As String
        Dim sqlObject As CSQL_sql

        Dim sqlObjectAttrib As CSQL_sql
        Dim rez As Boolean = True
        ' Addresses are fetched before the procedure call and sent as one value in a parameter
        ' declared with size 400.
        addresses = utils.GetPersonAddresses(person_id)
        sp = New CStoredProcSQL("Executions_Penal_Create")

        sp.AddRetVal()
        sp.AddBigIntAsID("dossier_id", dossier_id)
        sp.AddIntAsID("execution_number", execution_number)
        sp.AddIntAsID("stage_id", stage_id)
        sp.AddBigIntAsID("dossier_session_document_id", dossier_session_document_id)
        sp.AddBigIntAsID("person_id", person_id)
        sp.AddVarChar("person_addresses", addresses, 400)
        sp.AddBigIntAsID("department_id", Utilities.Department_id)

        sp.AddBigIntAsID("creatorUser_id", Utilities.User_ID)
        sp.AddBigIntOut("newID")

        ' A non-zero procedure result counts as failure. The output parameter newID is read only
        ' on success.
        If sp.Run <> 0 Then
            rez = False
            New_Execution_ID = 0
        Else
            New_Execution_ID = sp.ParamAsID("newID")
        End If

        If rez AndAlso New_Execution_ID > 0 Then
            '' Save objects
            sqlObject = New CSQL_sql
            sqlObject.AddBigIntAsID("executionID", New_Execution_ID)
            ' Lists the object rows now linked to the new execution; the loop handles them one at
            ' a time.
            sqlObject.Open("SELECT id, TipObject_ID FROM v_Executions_Penal_Objects_FlatData WHERE Execution_ID=@executionID")
            Do While Not sqlObject.EOF
                sqlObjectAttrib = New CSQL_sql()
                sqlObjectAttrib.AddBigInt("tipObjectID", sqlObject.Da("TipObject_ID"))
                ' Looks up the attribute template for the object's type. Only the first matching
                ' row is used, because this reader is never advanced.
                sqlObjectAttrib.Open("SELECT Article, Article_Index, Alineat, Alineat_Index, Punct, Punct_Index, " & _
                     "Teza, Teza_Index, Litera, Litera_Index, ActNormativ_ID, id FROM v_N_ObjectAttributes WHERE N_TipObiectDosar_ID = @tipObjectID")
                ' An object whose type has no attribute row is skipped and does not affect the
                ' result.
                If Not sqlObjectAttrib.EOF Then
                    sp = New CStoredProcSQL("Executions_Penal_ObjectAttribute_Create")
                    sp.AddRetVal()
                    sp.AddVarChar("Articol", sqlObjectAttrib.Da("Article"), 20)
                    sp.AddVarChar("ArticolIndex", sqlObjectAttrib.Da("Article_Index"), 20)
                    sp.AddVarChar("Alineat", sqlObjectAttrib.Da("Alineat"), 20)
                    sp.AddVarChar("AlineatIndex", sqlObjectAttrib.Da("Alineat_Index"), 20)
                    sp.AddVarChar("Punct", sqlObjectAttrib.Da("Punct"), 20)
                    sp.AddVarChar("PunctIndex", sqlObjectAttrib.Da("Punct_Index"), 20)
                    sp.AddVarChar("Teza", sqlObjectAttrib.Da("Teza"), 20)
                    sp.AddVarChar("TezaIndex", sqlObjectAttrib.Da("Teza_Index"), 20)
                    sp.AddVarChar("Litera", sqlObjectAttrib.Da("Litera"), 20)
                    sp.AddVarChar("LiteraIndex", sqlObjectAttrib.Da("Litera_Index"), 20)
                    sp.AddBigIntAsID("ExecutionObjectID", sqlObject.Da("id"))
                    sp.AddInt("N_ActNormativID", sqlObjectAttrib.Da("ActNormativ_ID"))
                    ' RecordIndex is fixed at 1, matching the single attribute row created for
                    ' each object here.
                    sp.AddSmallInt("RecordIndex", 1)
                    sp.AddInt("N_ObjectAttribute_ID", sqlObjectAttrib.Da("id"))
                    ' The first failing insert sets the result to False and stops the loop, so
                    ' later objects get no attributes. Inserts already made are not undone by this
                    ' method.
                    If sp.Run() <> 0 Then
                        rez = False
                        Exit Do
                    End If
                End If
                sqlObject.MoveNext()
            Loop
        End If

        Return rez

    End Function

    ''' <summary>
    ''' Fills the numbering and ownership fields an incoming execution needs. It tries three sources
    ''' in order and stops at the first hit: an existing execution for the same person name and
    ''' dossier number, then the dossier itself through Utilities.GetDossierInfo, then any execution
    ''' already recorded under that dossier number. It returns False when none applies, and
    ''' CreateIncomingExecution then does nothing. It reads Person_FullName and
    ''' DossierNationalNumber, so ReadValues must run first.
    ''' </summary>
    Protected Function FindLocalForDataIncomingExecution()
        Dim rez As Boolean = False
        Dim sqlExist As CSQL_sql
        Dim r_dossier_info As DossierInfo
        Dim sqlDossierNr As CSQL_sql

        sqlExist = New CSQL_sql

        sqlExist.AddVarChar("PersonName", PersonDetails.Person_FullName, 300)
        sqlExist.AddVarChar("DossierNumber", Me.DossierNationalNumber, 25)

        ' A match needs both the exact full name and the dossier number. A name spelled
        ' differently falls through to the dossier-based branches.
        sqlExist.Open(Me.QueryForSearchingExistingExecPerson & "WHERE Person_FullName=@PersonName AND DossierNumarNational=@DossierNumber")
        If Not sqlExist.EOF Then
            'populate existing Execution data
            Me.ExecutionNumber = sqlExist.DaAsInt("ExecutionNumber")
            Me.ExecutionNumberYear = sqlExist.DaAsShort("ExecutionNumberYear")

            Me.RegistryBook_ID = sqlExist.DaAsInt("RegistryBook_ID")
            ' Every successful branch marks the creator as -1; no user ID from Utilities is used
            ' on this path.
            Me.s_CreatorUser_ID = -1
            Me.s_Department_ID = sqlExist.DaAsInt("Department_ID")
            Me.Dossier_ID = sqlExist.Da("Dossier_ID")
            rez = True
        Else
            'create new Execution
            r_dossier_info = Utilities.GetDossierInfo(Me.DossierNationalNumber)
            ' The stage ID is used in a Boolean test, so a dossier whose stage is 0 is treated
            ' like a missing dossier and falls to the third branch.
            If Not IsNothing(r_dossier_info) AndAlso r_dossier_info.id_tipstadiuprocesual Then
                Me.RegistryBook_ID = utils.GetRegistryBookID(r_dossier_info.id_tipstadiuprocesual)
                ' Numbering in this branch depends on the dossier's stage and department. The year
                ' is the current calendar year, not the dossier's.
                utils.GetNextAvaliableExecutionNumber(r_dossier_info.id_tipstadiuprocesual, r_dossier_info.id_departament, Me.ExecutionNumber)
                Me.ExecutionNumberYear = DateTime.Now.Year
                Me.Dossier_ID = r_dossier_info.id_dosar
                Me.s_CreatorUser_ID = -1
                Me.s_Department_ID = r_dossier_info.id_departament
                rez = True
            Else
                ''search if exist other execution for this dossier
                sqlDossierNr = New CSQL_sql
                sqlDossierNr.AddVarChar("number", Me.DossierNationalNumber, 25)
                sqlDossierNr.Open(Me.QueryToSelectExecByDossierNumber & " WHERE DossierNumarNational=@number")
                If Not sqlDossierNr.EOF Then
                    Me.RegistryBook_ID = sqlDossierNr.DaAsInt("RegistryBook_ID")
                    ' Unlike the second branch, the department argument here is 0, while the
                    ' department stored on this object still comes from the found row.
                    utils.GetNextAvaliableExecutionNumber(sqlDossierNr.Da("Stage_ID"), 0, Me.ExecutionNumber)
                    Me.ExecutionNumberYear = DateTime.Now.Year
                    Me.Dossier_ID = sqlDossierNr.Da("Dossier_ID")

                    Me.s_CreatorUser_ID = -1
                    Me.s_Department_ID = sqlDossierNr.DaAsInt("Department_ID")
                    rez = True
                End If
            End If
        End If
        Return rez
    End Function


    ''' <summary>
    ''' Stores a received execution. After FindLocalForDataIncomingExecution supplies local
    ''' numbering, it runs Executions_Penal_Create_Incoming, Update and SaveObjects on one
    ''' connection and one transaction. It commits only if all three report 0, and it hands the new
    ''' ID back through newgeneratedExecutionID and sets it on this instance.
    ''' </summary>
    Public Function CreateIncomingExecution(ByRef newgeneratedExecutionID As Long) As Boolean
        Dim rez As Boolean = False
        If FindLocalForDataIncomingExecution() Then

            Dim sp As CStoredProcSQL
            Dim oConnection As SqlConnection
            Dim oTransaction As SqlTransaction

            sp = New CStoredProcSQL()

            sp.ProcedureName = "Executions_Penal_Create_Incoming"
            sp.AddBigIntOut("execution_id")

            ' A missing dossier is sent as 0.
            sp.AddBigIntAsID("dossier_id", Me.Dossier_ID.GetValueOrDefault(0))

            sp.AddVarChar("dossier_national_number", Me.DossierNationalNumber, 25)
            sp.AddIntAsID("execution_number", Me.ExecutionNumber)
            sp.AddSmallInt("execution_number_year", Me.ExecutionNumberYear)
            sp.AddIntAsID("stage_id", Me.ExecutionStage_ID)
            sp.AddBigIntAsID("dossier_session_document_id", Me.CommunicationInfo.SedintaDosarDocument_ID)

            sp.AddIntAsID("RegistryBook_ID", Me.RegistryBook_ID)
            sp.AddIntAsID("department_id", Me.s_Department_ID)

            sp.AddBigInt("creatorUser_id", Me.s_CreatorUser_ID)

            sp.AddSmallDateTime("Document_Session_Date", Me.CommunicationInfo.SessionsDate)
            sp.AddVarChar("Document_number", Me.CommunicationInfo.SolutionDocumentNumber, 50)
            sp.AddIntAsID("Document_type_id", Me.CommunicationInfo.SolutionDocument_ID)
            sp.AddText("minutes", Me.CommunicationInfo.Minutes)

            sp.AddVarChar("HigherCourt_DossierNumarNational", Me.DetailsFromHigherCourt.DossierNumarNational, 25)
            sp.AddBigIntAsID("HigherCourt_Execution_ID", Me.DetailsFromHigherCourt.Execution_ID)
            sp.AddInt("HigherCourt_ExecutionNumber", Me.DetailsFromHigherCourt.ExecutionNumber)
            sp.AddSmallInt("HigherCourt_ExecutionNumberYear", Me.DetailsFromHigherCourt.ExecutionNumberYear)
            sp.AddIntAsID("HigherCourt_Institution_ID", Me.DetailsFromHigherCourt.Institution_ID)
            sp.AddIntAsID("HigherCourt_DossierStageID", Me.DetailsFromHigherCourt.DossierStageID)
            sp.AddBoolean("HigherCourt_IsSecondNotification", Me.DetailsFromHigherCourt.IsSecondNotification)

            sp.AddBigIntAsID("person_id", Me.PersonDetails.Person_ID)
            sp.AddVarChar("person_addresses", Me.PersonDetails.Addresses, 400)
            sp.AddVarChar("Person_Name", Me.PersonDetails.Person_FullName, 300)

            sp.AddIntAsID("Person_ModeOfParticipationID", Me.PersonDetails.ModeOfParticipation_ID)
            sp.AddVarChar("Person_ModeOfInfractionsIDs", Me.PersonDetails.ModeOfInfractions_IDs, 50)
            sp.AddVarChar("Person_Profession_TXT", Me.PersonDetails.Proffesion_STRINGVALUE, 50)

            sp.AddIntAsID("Person_Profession_id", Me.PersonDetails.Proffesion_ID)
            sp.AddBoolean("Person_Is_Arested", Me.PersonDetails.IsArested)
            sp.AddBoolean("Person_Is_In_Army", Me.PersonDetails.IsInMilitaryService)

            ' A dedicated connection is opened here so the create, the update and the object
            ' inserts all run under the same transaction object.
            oConnection = New SqlConnection(Utilities.ConnectionString)

            With sp

                Try
                    oConnection.Open()
                    oTransaction = oConnection.BeginTransaction("MyTrans")

                    ' RunNoCheck with the transaction runs the procedure inside it. A result of 0
                    ' is the success signal that lets the later steps run.
                    If .RunNoCheck(oTransaction) = 0 Then
                        ''get the ID for the created execution
                        Dim celID As Long
                        celID = .Param("execution_id")
                        newgeneratedExecutionID = celID
                        ' Execution_ID must be set before Update, because Update sends
                        ' Me.Execution_ID as id_execution; otherwise the modify call would not
                        ' address the new row.
                        Me.Execution_ID = celID
                        ' Update writes every detail field read from the received data onto the
                        ' new row inside the same transaction.
                        If Update(oTransaction) = 0 Then
                            Dim objexec As ExecutionObject
                            ' Each object is stamped with the new ID before SaveObjects creates
                            ' it.
                            For Each objexec In Me.Objects
                                objexec.Execution_ID = celID
                            Next

                            ' Commit happens only after all three steps returned 0. If Commit
                            ' itself throws, the exception is caught and rez stays False.
                            If SaveObjects(oTransaction) = 0 Then
                                Try
                                    oTransaction.Commit()
                                    rez = True

                                Catch exTransaction As Exception

                                End Try
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' An exception in any step leads to a rollback attempt. A failing rollback is
                    ' swallowed, and the method returns False.
                    Try
                        If Not IsNothing(oTransaction) Then
                            oTransaction.Rollback()
                        End If
                    Catch txEX As Exception
                    End Try
                Finally
                    ' The connection is closed on every path. When a step returned non-zero, no
                    ' Commit or Rollback is called before this close.
                    oConnection.Close()
                End Try
            End With
        End If
        Return rez
    End Function

    ''' <summary>
    ''' Creates every object in Me.Objects inside the caller's transaction and returns the first
    ''' non-zero result of an object's CreateNew, or 0. Me.Objects must not be Nothing.
    ''' </summary>
    Protected Function SaveObjects(ByRef transaction As SqlClient.SqlTransaction) As Integer
        Dim spObject As CStoredProcSQL

        spObject = New CStoredProcSQL("Executions_Penal_Modify")
        Dim execObject As ExecutionObject
        For Each execObject In Me.Objects
            ' The function's own name serves as the result variable, and each CreateNew result is
            ' stored in it. With an empty list it keeps Integer's default 0, which callers read as
            ' success.
            SaveObjects = execObject.CreateNew(transaction, True)
            If SaveObjects <> 0 Then Exit For
        Next
    End Function

    ''' <summary>
    ''' Records an external alert (IsInternal False) of type ExecutionReceivedFromHigherCourt for
    ''' this execution and names the sending institution from DetailsFromHigherCourt. Execution_ID
    ''' must already hold the created row's ID, as CreateIncomingExecution leaves it, because both
    ''' Execution_ID and SystemData are set from it.
    ''' </summary>
    Public Function CreateAlertForIncomingExecution() As Boolean

        Dim executionAlert As New ExecutionAlert
        executionAlert.AlertStartDate = Date.Now
        executionAlert.AlertType = ExecutionAlertType.ExecutionReceivedFromHigherCourt
        executionAlert.DateReceived = Date.Now
        executionAlert.Execution_ID = Me.Execution_ID
        executionAlert.Institution = Me.DetailsFromHigherCourt.Institution_ID
        executionAlert.IsInternal = False

        ' The message is the resource text, then the execution number, then " for " and the
        ' person's full name. For example, number 15 gives the resource text followed by "15 for "
        ' and the name.
        executionAlert.Message = Resources.GlobalResources.Execution_Received_with_number & Me.ExecutionNumber & " for " & Me.PersonDetails.Person_FullName

        executionAlert.SystemData = Me.Execution_ID

        executionAlert.CreateNew()
    End Function

    ''' <summary>
    ''' Sends every editable field of this object and its detail objects to Executions_Penal_Modify
    ''' within the caller's transaction, and returns the procedure's return value.
    ''' CreateIncomingExecution treats 0 as success. Fields with no parameter here, such as
    ''' IsIncoming, the system flags or the MergeResult group, are not written by this method.
    ''' </summary>
    Public Function Update(ByRef transaction As SqlTransaction) As Integer
        Dim sp As CStoredProcSQL

        sp = New CStoredProcSQL("Executions_Penal_Modify")
        sp.AddRetVal()
        sp.AddBigIntAsID("id_execution", Me.Execution_ID)
        sp.AddSmallDateTime("RegistrationDate", Me.DateOfRegistration)
        sp.AddSmallInt("Person_AgeCommittedTheOffence", Me.PersonDetails.AgeCommittedTheOffence)

        sp.AddIntAsID("N_AttackPeriod_ID", Me.CommunicationInfo.AttackPeriod_ID)
        sp.AddBoolean("AttackPeriodStartType", Me.CommunicationInfo.AttackPeriodStartType)
        sp.AddSmallDateTime("CommunicationDate", Me.CommunicationInfo.DateCommunication)
        sp.AddSmallDateTime("DateOfConfirmationOfDesicionCommunication", Me.CommunicationInfo.DateOfConfirmationOfDesicionCommunication)
        sp.AddSmallDateTime("DateOfResendingTheDecision", Me.CommunicationInfo.DateOfResendingTheDecision)
        sp.AddSmallDateTime("DateWhenDecisionBecameFinal", Me.CommunicationInfo.DateWhenTheDecisionBecameFinal)
        sp.AddSmallDateTime("DateWhenDecisionBecameFinalOther", Me.CommunicationInfo.DateWhenTheDecisionBecameFinalOther)
        sp.AddIntAsID("N_JudgmentBecameFinalType_ID", Me.CommunicationInfo.JudgmentBecameFinalType_ID)
        sp.AddText("Minutes", Me.CommunicationInfo.Minutes)

        sp.AddVarCharNotEmpty("Mention", Me.ClosingInfo.Mention, 255)
        sp.AddVarChar("ClosingComments", Me.ClosingInfo.ClosingComments, 255)

        sp.AddBoolean("HasAmnesty", Me.ClosingInfo.HasAmnesty)
        sp.AddBoolean("HasPardon", Me.ClosingInfo.HasPardon)
        sp.AddBoolean("IsClosed", Me.ClosingInfo.IsClosed)
        sp.AddIntAsID("N_ResponsiblyJudicator_ID", Me.ClosingInfo.ResponsiblyJudicator_ID)

        ' Punishement object
        sp.AddSmallInt("FinalPunishents_Days", Me.PunishmentFinal.Imprisonment.Days)
        sp.AddSmallInt("FinalPunishents_Months", Me.PunishmentFinal.Imprisonment.Months)
        sp.AddSmallInt("FinalPunishents_Years", Me.PunishmentFinal.Imprisonment.Years)
        sp.AddMoney("FinalPunishents_MoneyAmount", Me.PunishmentFinal.MoneyFine.Ammount)
        ' The currency is written only when an amount is present; with no amount it goes as
        ' DBNull, so a currency chosen without an amount is not kept. Every amount below follows
        ' the same pattern.
        sp.AddInt("FinalPunishents_MoneyCurrency", IIf(Me.PunishmentFinal.MoneyFine.Ammount IsNot Nothing, Me.PunishmentFinal.MoneyFine.Currency_ID, DBNull.Value))
        'punishment from deduct info
        sp.AddSmallInt("FinalPunishents_DeductionDays", Me.PunishmentFinal_Deduction.Imprisonment.Days)
        sp.AddSmallInt("FinalPunishents_DeductionMonths", Me.PunishmentFinal_Deduction.Imprisonment.Months)
        sp.AddSmallInt("FinalPunishents_DeductionYears", Me.PunishmentFinal_Deduction.Imprisonment.Years)
        sp.AddMoney("FinalPunishents_DeductionMoneyAmount", Me.PunishmentFinal_Deduction.MoneyFine.Ammount)
        sp.AddInt("FinalPunishents_DeductionMoneyCurrency", IIf(Me.PunishmentFinal_Deduction.MoneyFine.Ammount IsNot Nothing, Me.PunishmentFinal_Deduction.MoneyFine.Currency_ID, DBNull.Value))
        sp.AddDate("FinalPunishents_DeductionStartDate", Me.PunishmentFinal_Deduction.StartDate)
        sp.AddDate("FinalPunishents_DeductionEndDate", Me.PunishmentFinal_Deduction.EndDate)
        sp.AddVarChar("FinalPunishents_DeductionInfo", Me.PunishmentFinal_Deduction.PunishmentInfo, 200)

        'punishment from merged dosare
        sp.AddSmallInt("FinalPunishents_SporDays", Me.PunishmentFinal_Spor.Imprisonment.Days)
        sp.AddSmallInt("FinalPunishents_SporMonths", Me.PunishmentFinal_Spor.Imprisonment.Months)
        sp.AddSmallInt("FinalPunishents_SporYears", Me.PunishmentFinal_Spor.Imprisonment.Years)
        sp.AddMoney("FinalPunishents_SporMoneyAmount", Me.PunishmentFinal_Spor.MoneyFine.Ammount)
        sp.AddInt("FinalPunishents_SporMoneyCurrency", IIf(Me.PunishmentFinal_Spor.MoneyFine.Ammount IsNot Nothing, Me.PunishmentFinal_Spor.MoneyFine.Currency_ID, DBNull.Value))

        'punishment for this stage
        sp.AddSmallInt("FinalPunishents_ThisStageDays", Me.PunishmentFinal_ThisStage.Imprisonment.Days)
        sp.AddSmallInt("FinalPunishents_ThisStageMonths", Me.PunishmentFinal_ThisStage.Imprisonment.Months)
        sp.AddSmallInt("FinalPunishents_ThisStageYears", Me.PunishmentFinal_ThisStage.Imprisonment.Years)
        sp.AddMoney("FinalPunishents_ThisStageMoneyAmount", Me.PunishmentFinal_ThisStage.MoneyFine.Ammount)
        sp.AddInt("FinalPunishents_ThisStageMoneyCurrency", IIf(Me.PunishmentFinal_ThisStage.MoneyFine.Ammount IsNot Nothing, Me.PunishmentFinal_ThisStage.MoneyFine.Currency_ID, DBNull.Value))

        'punishment for output
        sp.AddSmallInt("FinalPunishents_OutputDays", Me.PunishmentFinal_Output.Imprisonment.Days)
        sp.AddSmallInt("FinalPunishents_OutputMonths", Me.PunishmentFinal_Output.Imprisonment.Months)
        sp.AddSmallInt("FinalPunishents_OutputYears", Me.PunishmentFinal_Output.Imprisonment.Years)
        sp.AddMoney("FinalPunishents_OutputMoneyAmount", Me.PunishmentFinal_Output.MoneyFine.Ammount)
        sp.AddInt("FinalPunishents_OutputMoneyCurrency", IIf(Me.PunishmentFinal_Output.MoneyFine.Ammount IsNot Nothing, Me.PunishmentFinal_Output.MoneyFine.Currency_ID, DBNull.Value))

        'punishment to be executed
        sp.AddSmallInt("FinalPunishents_ToExecuteDays", Me.PunishmentFinal_ToExecute.Imprisonment.Days)
        sp.AddSmallInt("FinalPunishents_ToExecuteMonths", Me.PunishmentFinal_ToExecute.Imprisonment.Months)
        sp.AddSmallInt("FinalPunishents_ToExecuteYears", Me.PunishmentFinal_ToExecute.Imprisonment.Years)
        sp.AddMoney("FinalPunishents_ToExecuteMoneyAmount", Me.PunishmentFinal_ToExecute.MoneyFine.Ammount)
        sp.AddInt("FinalPunishents_ToExecuteMoneyCurrency", IIf(Me.PunishmentFinal_ToExecute.MoneyFine.Ammount IsNot Nothing, Me.PunishmentFinal_ToExecute.MoneyFine.Currency_ID, DBNull.Value))

        ' Fines object
        sp.AddMoney("AmendsForTheState_Value", Me.PunishmentFines.AmendsForTheState.Ammount)
        sp.AddInt("AmendsForTheState_Currency_ID", IIf(Me.PunishmentFines.AmendsForTheState.Ammount IsNot Nothing, Me.PunishmentFines.AmendsForTheState.Currency_ID, DBNull.Value))

        sp.AddMoney("AmendsToPay_Value", Me.PunishmentFines.AmendsToPay.Ammount)
        sp.AddInt("AmendsToPay_Currency_ID", IIf(Me.PunishmentFines.AmendsToPay.Ammount IsNot Nothing, Me.PunishmentFines.AmendsToPay.Currency_ID, DBNull.Value))

        sp.AddMoney("AmendsToReceive_Value", Me.PunishmentFines.AmendsToReceive.Ammount)
        sp.AddInt("AmendsToReceive_Currency_ID", IIf(Me.PunishmentFines.AmendsToReceive.Ammount IsNot Nothing, Me.PunishmentFines.AmendsToReceive.Currency_ID, DBNull.Value))

        sp.AddMoney("JudicialExpensies_Value", Me.PunishmentFines.JudicialExpensies.Ammount)
        sp.AddInt("JudicialExpensies_Currency_ID", IIf(Me.PunishmentFines.JudicialExpensies.Ammount IsNot Nothing, Me.PunishmentFines.JudicialExpensies.Currency_ID, DBNull.Value))

        sp.AddMoney("LowerFees_Value", Me.PunishmentFines.LowerFees.Ammount)
        sp.AddInt("LowerFees_Currency_ID", IIf(Me.PunishmentFines.LowerFees.Ammount IsNot Nothing, Me.PunishmentFines.LowerFees.Currency_ID, DBNull.Value))
        sp.AddBoolean("LowerFees_PayableBy", Me.PunishmentFines.LowerFees_PayableBy)

        sp.AddVarCharNotEmpty("CancelationAct", Me.PunishmentFines.CancelationAct, 1000)

        ' Main punishement object
        sp.AddSmallInt("AttempPeriod_Days", Me.PunishmentMainDetails.AttempPeriod.Days)
        sp.AddSmallInt("AttempPeriod_Months", Me.PunishmentMainDetails.AttempPeriod.Months)
        sp.AddSmallInt("AttempPeriod_Years", Me.PunishmentMainDetails.AttempPeriod.Years)
        sp.AddSmallDateTime("DateWhenTheSupervisionBegins", Me.PunishmentMainDetails.DateWhenTheSupervisionBegins)
        sp.AddSmallDateTime("DateWhenTheSupervisionEnds", Me.PunishmentMainDetails.DateWhenTheSupervisionEnds)
        sp.AddIntAsID("N_MeasuresAboutTheStateOfTheArest_ID", Me.PunishmentMainDetails.MeasuresAboutTheStateOfTheArest_ID)

        sp.AddVarCharNotEmpty("ObligationsIDs", Me.PunishmentMainDetails.Obligations_IDs, 50)
        sp.AddIntAsID("N_ProbationService_ID", Me.PunishmentMainDetails.ProbationService_ID)
        sp.AddIntAsID("N_ReeducationCenter_ID", Me.PunishmentMainDetails.ReeducationCenter_ID)
        sp.AddVarCharNotEmpty("N_RelatedMeasuresAndObligations_IDs", Me.PunishmentMainDetails.RelatedMeasuresAndObligations_IDs, 50)

        sp.AddIntAsID("N_supervisionAuthority_ID", Me.PunishmentMainDetails.SupervisionAuthority_ID)
        sp.AddIntAsID("N_WayOfExecution_ID", Me.PunishmentMainDetails.WayOfExecution_ID)
        sp.AddVarCharNotEmpty("WorkPlace", Me.PunishmentMainDetails.WorkPlace, 50)

        ' Second punishment object
        sp.AddVarCharNotEmpty("ComplimentaryPunishmentsIDs", Me.PunishmentSecondaryDetails.ComplimentaryPunishments_IDs, 50)

        sp.AddIntAsID("N_EducativeMeasures_ID", Me.PunishmentSecondaryDetails.EducativeMeasures_ID)
        sp.AddVarCharNotEmpty("ParallerPunishmentsIDs", Me.PunishmentSecondaryDetails.ParallerPunishments_IDs, 50)
        sp.AddVarCharNotEmpty("SafetyMeasuresIDs", Me.PunishmentSecondaryDetails.SafetyMeasures_IDs, 50)
        sp.AddIntAsID("N_ActionForSafetyMeasures_ID", Me.PunishmentSecondaryDetails.SafetyMeasuresAction_ID)
        ' DateOfStartOfExecution and ConfirmationOfBegining_Date are nullable and may be sent
        ' empty. ConfirmationOfBegining_Institution carries whatever the non-zero guard in
        ' ReadValues left.
        sp.AddSmallDateTime("DateOfStartOfExecution", DateOfStartOfExecution)
        sp.AddVarCharNotEmpty("ConfirmationOfBegining_Number", Me.ConfirmationOfBegining_Number, 50)
        sp.AddIntAsID("ConfirmationOfBegining_Institution", Me.ConfirmationOfBegining_Institution)
        sp.AddSmallDateTime("ConfirmationOfBegining_Date", Me.ConfirmationOfBegining_Date)

        sp.AddIntAsID("SupervisionMeasureID", Me.PunishmentMainDetails.SupervisionMeasureID)
        sp.AddVarCharNotEmpty("ObligationDetails", Me.PunishmentMainDetails.ObligationDetails, 400)
        sp.AddVarCharNotEmpty("ObligationModifications", Me.PunishmentMainDetails.ObligationModifications, 200)
        sp.AddIntAsID("ProbationCounsellorID", Me.PunishmentMainDetails.ProbationCounsellorID)

        sp.AddSmallDateTime("StartDate", Me.PunishmentMainDetails.StartDate)
        sp.AddSmallDateTime("EndDate", Me.PunishmentMainDetails.EndDate)
        sp.AddIntAsID("CommunityServiceDays", Me.PunishmentMainDetails.CommunityServiceDays)
        sp.AddIntAsID("PenitentiaryID", Me.PunishmentMainDetails.PenitentiaryID)
        sp.AddVarCharNotEmpty("AddressNoConfirmation", Me.PunishmentMainDetails.AddressNoConfirmation, 50)

        sp.AddSmallInt("LeftToExecute_Days", Me.PunishmentMainDetails.LeftToExecute.Days)
        sp.AddSmallInt("LeftToExecute_Months", Me.PunishmentMainDetails.LeftToExecute.Months)
        sp.AddSmallInt("LeftToExecute_Years", Me.PunishmentMainDetails.LeftToExecute.Years)
        sp.AddIntAsID("ExecutionModeID", Me.PunishmentMainDetails.ExecutionModeID)
        sp.AddVarCharNotEmpty("ExecutionModeDetails", Me.PunishmentMainDetails.ExecutionModeDetails, 300)
        sp.AddIntAsID("PunishmentMeasureTypeID", Me.PunishmentMainDetails.PunishmentMeasureTypeID)
        sp.AddVarCharNotEmpty("PersonResponsable", Me.PunishmentMainDetails.PersonResponsable, 100)
        sp.AddVarCharNotEmpty("MeasureDetails", Me.PunishmentMainDetails.MeasureDetails, 500)
        sp.AddIntAsID("EducationalCenterID", Me.PunishmentMainDetails.EducationalCenterID)

        sp.AddVarCharNotEmpty("ComplimentaryPunishmentsDetails", Me.PunishmentSecondaryDetails.ComplimentaryPunishmentsDetails, 400)
        sp.AddSmallInt("ComplimentaryPunishments_Days", Me.PunishmentSecondaryDetails.ComplimentaryPunishmentsPeriod.Days)
        sp.AddSmallInt("ComplimentaryPunishments_Months", Me.PunishmentSecondaryDetails.ComplimentaryPunishmentsPeriod.Months)
        sp.AddSmallInt("ComplimentaryPunishments_Years", Me.PunishmentSecondaryDetails.ComplimentaryPunishmentsPeriod.Years)
        sp.AddVarCharNotEmpty("ParallerPunishmentsDetails", Me.PunishmentSecondaryDetails.ParallerPunishmentsDetails, 200)
        sp.AddVarCharNotEmpty("SafetyMeasuresDetails", Me.PunishmentSecondaryDetails.SafetyMeasuresDetails, 1000)
        sp.AddVarCharNotEmpty("SafetyMeasuresModifications", Me.PunishmentSecondaryDetails.SafetyMeasuresModifications, 800)
        sp.AddVarCharNotEmpty("SuppressedSafetyMeasuresAmount", Me.PunishmentSecondaryDetails.SuppressedSafetyMeasuresAmount, 200)
        sp.AddVarCharNotEmpty("SuppressedSafetyMeasuresPossessions", Me.PunishmentSecondaryDetails.SuppressedSafetyMeasuresPossessions, 800)

        sp.AddVarCharNotEmpty("AmendsToPayDetails", Me.PunishmentFines.AmendsToPayDetails, 400)
        sp.AddVarCharNotEmpty("AmendsToRecieveDetails", Me.PunishmentFines.AmendsToRecieveDetails, 400)
        sp.AddVarCharNotEmpty("AmendsForTheStateDetails", Me.PunishmentFines.AmendsForTheStateDetails, 400)
        sp.AddVarCharNotEmpty("LawyerFeesDetails", Me.PunishmentFines.LawyerFeesDetails, 400)
        sp.AddVarCharNotEmpty("ReturningPossessions", Me.PunishmentFines.ReturningPossessions, 400)
        sp.AddIntAsID("PassPossessionToStatePropertyID", Me.PunishmentFines.PassPossessionToStatePropertyID)
        sp.AddVarCharNotEmpty("JudicialExpenciesDetails", Me.PunishmentFines.JudicialExpenciesDetails, 300)
        sp.AddIntAsID("JudicialExpenciesSituationID", Me.PunishmentFines.JudicialExpenciesSituationID)


        ' The outcome reaches the caller through the procedure's return value, read next. That
        ' value is what CreateIncomingExecution compares with 0.
        sp.RunNoCheck(transaction)

        Return sp.GetRetVal()
    End Function

    ''' <summary>
    ''' Builds the select list for Load. Every column that ReadValues reads by name must appear
    ''' here, since Load selects nothing else. The text is followed directly by " FROM", so the last
    ''' entry carries no trailing comma.
    ''' </summary>
    Protected Function GetColumns() As String
        Dim cel As StringBuilder

        cel = New StringBuilder
        cel.Append("ExecutionNumber, ")
        cel.Append("ExecutionNumberYear, ")
        cel.Append("Stage_ID, ")
        cel.Append("Stage_Name, ")
        cel.Append("Dossier_ID, ")
        cel.Append("DossierNumarNational, ")
        cel.Append("RegistryBook_ID, ")
        cel.Append("RegistryBookName, ")
        cel.Append("RegistrationDate, ")
        cel.Append("IsIncoming, ")

        cel.Append("CommunicationDate, ")
        cel.Append("AttackPeriodStartType, ")
        cel.Append("N_AttackPeriod_ID, ")
        cel.Append("DateWhenDecisionBecameFinal, ")
        cel.Append("DateWhenDecisionBecameFinalOther, ")
        cel.Append("DateOfResendingTheDecision, ")
        cel.Append("N_JudgmentBecameFinalType_ID, ")
        cel.Append("DateOfConfirmationOfDesicionCommunication, ")
        cel.Append("Minutes, ")
        cel.Append("SedintaDosarDocument_ID, ")
        cel.Append("DocumentType_ID, ")
        cel.Append("DocumentNumber, ")
        cel.Append("SessionDate, ")
        cel.Append("N_WayOfExecution_ID, ")
        cel.Append("N_supervisionAuthority_ID, ")
        cel.Append("ObligationsIDs, ")
        cel.Append("N_ReeducationCenter_ID, ")
        cel.Append("WorkPlace, ")
        cel.Append("N_MeasuresAboutTheStateOfTheArest_ID, ")

        cel.Append("N_RelatedMeasuresAndObligations_IDs, ")
        cel.Append("AttempPeriod_Years, ")
        cel.Append("AttempPeriod_Months, ")
        cel.Append("AttempPeriod_Days, ")
        cel.Append("DateWhenTheSupervisionBegins, ")
        cel.Append("N_ProbationService_ID, ")
        cel.Append("DateWhenTheSupervisionEnds, ")
        cel.Append("ComplimentaryPunishmentsIDs, ")
        cel.Append("ParallerPunishmentsIDs, ")
        cel.Append("N_EducativeMeasures_ID, ")
        cel.Append("SafetyMeasuresIDs, ")
        cel.Append("N_ActionForSafetyMeasures_ID, ")

        cel.Append("AmendsToPay_Value, ")
        cel.Append("AmendsToPay_Currency_ID, ")
        cel.Append("AmendsToReceive_Value, ")
        cel.Append("AmendsToReceive_Currency_ID, ")
        cel.Append("AmendsForTheState_Value, ")
        cel.Append("AmendsForTheState_Currency_ID, ")
        cel.Append("LowerFees_Value, ")
        cel.Append("LowerFees_Currency_ID, ")
        cel.Append("LowerFees_PayableBy, ")
        cel.Append("JudicialExpensies_Value, ")
        cel.Append("JudicialExpensies_Currency_ID, ")
        cel.Append("CancelationAct, ")
        cel.Append("Mention, ")
        cel.Append("HasPardon, ")
        cel.Append("HasAmnesty, ")
        cel.Append("N_ResponsiblyJudicator_ID, ")
        cel.Append("ClosingComments, ")
        cel.Append("IsClosed, ")

        cel.Append("id_execution, ")
        cel.Append("CreatorUser_ID, ")
        cel.Append("SystemRegistrationDate, ")
        cel.Append("IsMerged, ")
        cel.Append("IsAttackPeriodElapsed, ")
        cel.Append("Department_ID, ")
        cel.Append("RequestForSupervisionHasBeenSent, ")

        cel.Append("HigherCourtInstitution_ID, ")
        cel.Append("HigherCourtDateReceived, ")
        cel.Append("HigherCourtExecutionNumber, ")
        cel.Append("HigherCourtExecutionNumberYear, ")
        cel.Append("HigherCourtDossierNumarNational, ")
        cel.Append("HigherCourtIsSecondNotification, ")
        cel.Append("HigherCourtDossierStageID, ")

        cel.Append("Person_ID, ")
        cel.Append("Person_FullName, ")
        cel.Append("Person_ModeOfParticipation_ID, ")
        cel.Append("Person_ModeOfInfraction_IDs, ")
        cel.Append("Person_Proffesion_ID, ")
        cel.Append("Person_Proffesion_string, ")
        cel.Append("Person_Addresses, ")
        cel.Append("Person_IsArested, ")
        cel.Append("Person_IsInMilitaryService, ")
        cel.Append("Person_AgeCommittedTheOffence, ")

        'last fields added
        cel.Append("FinalPunishents_Years, ")
        cel.Append("FinalPunishents_Months, ")
        cel.Append("FinalPunishents_Days, ")
        cel.Append("FinalPunishents_MoneyAmount, ")
        cel.Append("FinalPunishents_MoneyCurrency, ")

        cel.Append("FinalPunishents_DeductionDays, ")
        cel.Append("FinalPunishents_DeductionMonths, ")
        cel.Append("FinalPunishents_DeductionYears, ")
        cel.Append("FinalPunishents_DeductionMoneyAmount, ")
        cel.Append("FinalPunishents_DeductionMoneyCurrency, ")
        cel.Append("FinalPunishents_DeductionStartDate, ")
        cel.Append("FinalPunishents_DeductionEndDate, ")
        cel.Append("FinalPunishents_DeductionInfo, ")

        cel.Append("FinalPunishents_SporDays, ")
        cel.Append("FinalPunishents_SporMonths, ")
        cel.Append("FinalPunishents_SporYears, ")
        cel.Append("FinalPunishents_SporMoneyAmount, ")
        cel.Append("FinalPunishents_SporMoneyCurrency, ")

        cel.Append("FinalPunishents_MergeResultDays, ")
        cel.Append("FinalPunishents_MergeResultMonths, ")
        cel.Append("FinalPunishents_MergeResultYears, ")
        cel.Append("FinalPunishents_MergeResultMoneyAmount, ")
        cel.Append("FinalPunishents_MergeResultMoneyCurrency, ")

        cel.Append("FinalPunishents_ThisStageDays, ")
        cel.Append("FinalPunishents_ThisStageMonths, ")
        cel.Append("FinalPunishents_ThisStageYears, ")
        cel.Append("FinalPunishents_ThisStageMoneyAmount, ")
        cel.Append("FinalPunishents_ThisStageMoneyCurrency, ")

        cel.Append("ConfirmationOfBegining_Date, ")
        cel.Append("ConfirmationOfBegining_Institution, ")
        cel.Append("ConfirmationOfBegining_Number, ")
        cel.Append("DateOfStartOfExecution,")

        cel.Append("FinalPunishents_OutputDays, ")
        cel.Append("FinalPunishents_OutputMonths, ")
        cel.Append("FinalPunishents_OutputYears, ")
        cel.Append("FinalPunishents_OutputMoneyAmount, ")
        cel.Append("FinalPunishents_OutputMoneyCurrency, ")

        cel.Append("FinalPunishents_ToExecuteDays, ")
        cel.Append("FinalPunishents_ToExecuteMonths, ")
        cel.Append("FinalPunishents_ToExecuteYears, ")
        cel.Append("FinalPunishents_ToExecuteMoneyAmount, ")
        cel.Append("FinalPunishents_ToExecuteMoneyCurrency, ")

        cel.Append("SupervisionMeasureID, ")
        cel.Append("ObligationDetails, ")
        cel.Append("ObligationModifications, ")
        cel.Append("ProbationCounsellorID, ")

        cel.Append("StartDate, ")
        cel.Append("EndDate, ")
        cel.Append("CommunityServiceDays, ")
        cel.Append("PenitentiaryID, ")
        cel.Append("AddressNoConfirmation, ")
        cel.Append("LeftToExecute_Years, ")
        cel.Append("LeftToExecute_Months, ")
        cel.Append("LeftToExecute_Days, ")
        cel.Append("ExecutionModeID, ")
        cel.Append("ExecutionModeDetails, ")
        cel.Append("PunishmentMeasureTypeID, ")
        cel.Append("PersonResponsable, ")
        cel.Append("MeasureDetails, ")
        cel.Append("EducationalCenterID, ")

        cel.Append("ComplimentaryPunishmentsDetails, ")
        cel.Append("ComplimentaryPunishments_Years, ")
        cel.Append("ComplimentaryPunishments_Months, ")
        cel.Append("ComplimentaryPunishments_Days, ")
        cel.Append("ParallerPunishmentsDetails, ")
        cel.Append("SafetyMeasuresDetails, ")
        cel.Append("SafetyMeasuresModifications, ")
        cel.Append("SuppressedSafetyMeasuresAmount, ")
        cel.Append("SuppressedSafetyMeasuresPossessions, ")
        cel.Append("AmendsToPayDetails, ")
        cel.Append("AmendsToRecieveDetails, ")
        cel.Append("AmendsForTheStateDetails, ")
        cel.Append("LawyerFeesDetails, ")
        cel.Append("ReturningPossessions, ")
        cel.Append("PassPossessionToStatePropertyID, ")
        cel.Append("JudicialExpenciesDetails, ")
        ' This is the last column. To add a column after it, give this entry a trailing comma and
        ' leave the new last entry without one.
        cel.Append("JudicialExpenciesSituationID ")

        Return cel.ToString
    End Function

    ''' <summary>
    ''' Prefers the session date already held in CommunicationInfo. Otherwise it finds the hearing
    ''' that owns the session document by trying the current, version and archive views in turn,
    ''' then reads that hearing's date from the three matching views. It moves on whenever a lookup
    ''' returns 0 or a null, and returns the current date and time when nothing is found.
    ''' </summary>
    Public Function GetHearingDate() As Date
        Dim hearingDate As Date = Date.Now
        Dim hearing_id As Long
        Dim result As Object
        Dim sql As CSQL_sql
        Dim pSession_date As SqlParameter
        Dim pDate As SqlParameter

        ' A session date already present wins, and no database query is made.
        If Me.CommunicationInfo.SessionsDate IsNot Nothing Then
            Return CType(Me.CommunicationInfo.SessionsDate, Date)
        End If

        hearing_id = Utilities.GetScalarValueAsLong("SELECT id_sedinta FROM v_Sedinta_Dosar_Document WHERE id_sedinta_dosar_document=@docID", New SqlParameter("docID", Me.CommunicationInfo.SedintaDosarDocument_ID))
        ' For example, a document found only in the archive yields 0 from the first two views and
        ' its hearing ID from the third.
        If hearing_id = 0 Then
            hearing_id = Utilities.GetScalarValueAsLong("SELECT id_sedinta FROM v_Version_Sedinta_Dosar_Document WHERE id_sedinta_dosar_document=@docID", New SqlParameter("docID", Me.CommunicationInfo.SedintaDosarDocument_ID))
            If hearing_id = 0 Then
                hearing_id = Utilities.GetScalarValueAsLong("SELECT id_sedinta FROM v_Arhiva_Sedinta_Dosar_Document WHERE id_sedinta_dosar_document=@docID", New SqlParameter("docID", Me.CommunicationInfo.SedintaDosarDocument_ID))
            End If
        End If

        result = Nothing
        ' The date lookups run only when some view produced a hearing ID; otherwise result stays
        ' Nothing.
        If hearing_id <> 0 Then
            result = Utilities.GetScalarValue("SELECT data FROM v_Sedinta_Dosar WHERE id_sedinta=@hearingID", New SqlParameter("hearingID", hearing_id))
            If Utilities.IsNullValue(result) Then
                result = Utilities.GetScalarValue("SELECT data FROM v_Version_Sedinta_Dosar WHERE id_sedinta=@hearingID", New SqlParameter("hearingID", hearing_id))
                If Utilities.IsNullValue(result) Then
                    ' The last fallback reads through GetScalarValueFromArchive instead of
                    ' GetScalarValue.
                    result = Utilities.GetScalarValueFromArchive("SELECT data FROM v_Archiva_Sedinta_Dosar WHERE id_sedinta=@hearingID", New SqlParameter("hearingID", hearing_id))
                End If
            End If
        End If

        ' The value is cast to Date only when HasValue reports one; otherwise the Date.Now default
        ' set at the top remains.
        If Utilities.HasValue(result) Then
            hearingDate = CType(result, Date)
        End If

        Return hearingDate
    End Function

    ''' <summary>
    ''' Creates an internal attack-period alert whose start date comes from
    ''' GetAttackPeriodAlertStartDate and whose message comes from the alert type. Exceptions from
    ''' the start-date calculation propagate, so no alert is created when the dates or the period
    ''' configuration are missing.
    ''' </summary>
    Protected Function CreateAttackPeriodAlert() As Boolean
        Dim alertStartDate As Date
        Dim execAlert As ExecutionAlert

        alertStartDate = GetAttackPeriodAlertStartDate()

        execAlert = New ExecutionAlert
        execAlert.AlertStartDate = GetAttackPeriodAlertStartDate()
        execAlert.Execution_ID = Me.Execution_ID
        execAlert.IsInternal = True

        execAlert.AlertType = ExecutionAlertType.AttackPeriod
        execAlert.SetMessageFromAlertType()
        execAlert.CreateNew()

        Return True
    End Function

    ''' <summary>
    ''' The start date is the base date plus the ValueInDays of the configured attack period. The
    ''' base is DateCommunication when AttackPeriodStartType is True and SessionsDate when it is
    ''' False; for example, a communication on day D with a 10-day period gives D plus 10.
    ''' AttackPeriodStartType must have a value because .Value is read directly; within this class,
    ''' IsAttackAlertNeeded checks this before the call.
    ''' </summary>
    Public Function GetAttackPeriodAlertStartDate() As Date
        Dim sql As CSQL_sql
        Dim alertStartDate As Date = Date.MinValue

        If CommunicationInfo.AttackPeriodStartType.Value Then
            alertStartDate = CommunicationInfo.DateCommunication
            'set to the hearing date
        Else
            alertStartDate = CommunicationInfo.SessionsDate
        End If

        ' A base still equal to Date.MinValue means neither date was usable. The method then
        ' throws instead of producing a deadline near the minimum date.
        If alertStartDate = Date.MinValue Then
            Throw New ApplicationException("DATA ERROR! CANNOT DETERMINE ATTACK PERIOD START DATE")
        End If

        sql = New CSQL_sql
        sql.AddIntAsID("id", CommunicationInfo.AttackPeriod_ID)
        sql.Open("SELECT ValueInDays, ValueInHours FROM v_N_Executions_AttackPeriods WHERE id=@id")
        ' A period ID with no configuration row throws. Only the day count is added to the base
        ' date.
        If sql.EOF Then
            Throw New ApplicationException("N_Executions_AttackPeriods TABLE is not configured!")
        End If
        alertStartDate = alertStartDate.AddDays(sql.DaAsShort("ValueInDays"))

        Return alertStartDate

    End Function

    ''' <summary>
    ''' Reconciles the stored attack-period alert with the current data. With no alert, one is
    ''' created if needed. An alert already read is left untouched, even if the data changed or it
    ''' is no longer needed. An unread alert is deleted and then recreated when still needed, so its
    ''' start date is recomputed from the present dates and period. Always returns True; failures
    ''' surface as exceptions.
    ''' </summary>
    Public Function CalculateAlerts() As Boolean

        Dim attackAlert As ExecutionAlert

        attackAlert = GetAttackPeriodAlert()
        If attackAlert Is Nothing Then
            If IsAttackAlertNeeded() Then
                CreateAttackPeriodAlert()
            End If
        ElseIf attackAlert.IsReaded Then
            ' alert is readed. do nothing
        Else
            If IsAttackAlertNeeded() Then
                attackAlert.Delete()
                CreateAttackPeriodAlert()
            Else
                attackAlert.Delete()
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' An alert is needed only when a start type is chosen and a positive period ID is set. For
    ''' example, AttackPeriod_ID 0 means no alert, and CalculateAlerts deletes any unread one.
    ''' </summary>
    Public Function IsAttackAlertNeeded() As Boolean
        If CommunicationInfo.AttackPeriodStartType Is Nothing OrElse CommunicationInfo.AttackPeriod_ID <= 0 Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Looks up the attack-period alert row for this execution and returns it as a loaded
    ''' ExecutionAlert, or Nothing when no row exists. On the found path, the assignment to the
    ''' function name is the return value.
    ''' </summary>
    Public Function GetAttackPeriodAlert() As ExecutionAlert
        Dim id As Nullable(Of Long)
        Dim alert As ExecutionAlert

        id = Utilities.GetScalarValue("SELECT id FROM v_Executions_Penal_Alerts " & _
                                      "WHERE ExecutionID=@execID AND AlertType=@type", _
                                      New SqlParameter("execID", Me.Execution_ID), _
                                      New SqlParameter("type", ExecutionAlertType.AttackPeriod))
        If id.HasValue Then
            alert = New ExecutionAlert
            alert.Load(id.Value)

            GetAttackPeriodAlert = alert
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Builds the package for another court. It holds the loaded execution row,
    ''' DetailsFromHigherCourt's table, and the object and object-detail rows under the names
    ''' ExecutionObjectsData and ExecutionObjectsDetailsData, which SetObjectsData looks up when
    ''' reading. The parameter is passed through as IsSecondNotification.
    ''' </summary>
    Public Function GetDataToSend(ByVal IsSeccondNotification As Boolean) As DataSet
        Dim oldDataSet As DataSet
        Dim execObjectData As DataSet
        Dim execObjectDetailData As DataSet
        Dim sql As CSQL_sql

        If Me.Execution_ID < 1 Then Return Nothing

        ''load all the data form execution table
        oldDataSet = Me.Load()

        ''buid the data table that describe the case from higher court
        Me.DetailsFromHigherCourt.DossierNumarNational = Me.DossierNationalNumber
        ' Overwrites the in-memory higher-court details with this execution's own identity and the
        ' current institution, so the receiver sees this court as the higher court. The instance
        ' keeps these values after the call.
        Me.DetailsFromHigherCourt.Execution_ID = Me.Execution_ID
        Me.DetailsFromHigherCourt.ExecutionNumber = Me.ExecutionNumber
        Me.DetailsFromHigherCourt.ExecutionNumberYear = Me.ExecutionNumberYear
        Me.DetailsFromHigherCourt.Institution_ID = Utilities.GetCurrentInstitutionID
        Me.DetailsFromHigherCourt.DossierStageID = Utilities.GetDossierStage(Me.Dossier_ID.GetValueOrDefault())
        Me.DetailsFromHigherCourt.IsSecondNotification = IsSeccondNotification

        ' The higher-court table is built after those values are set, so it carries them.
        oldDataSet.Tables.Add(Me.DetailsFromHigherCourt.GetDataTable())

        ''take the data about the object
        sql = New CSQL_sql
        sql.AddBigInt("exec_id", Me.Execution_ID)
        ' ExecutionObject.GetSELECT supplies the column list, which LoadObjectsData also uses, so
        ' both read the same shape.
        sql.Open(ExecutionObject.GetSELECT & " WHERE Execution_ID=@exec_id")
        execObjectData = sql.GetDataSet()
        execObjectData.Tables(0).TableName = "ExecutionObjectsData"
        ' Copy is needed because a DataTable can belong to only one DataSet; adding the original
        ' table would throw.
        oldDataSet.Tables.Add(execObjectData.Tables(0).Copy)


        sql = New CSQL_sql
        sql.AddBigInt("exec_id", Me.Execution_ID)
        sql.Open(ExecutionObjectDetails.GetSELECT & " WHERE Execution_ID=@exec_id")
        execObjectDetailData = sql.GetDataSet()
        execObjectDetailData.Tables(0).TableName = "ExecutionObjectsDetailsData"
        oldDataSet.Tables.Add(execObjectDetailData.Tables(0).Copy)

        Return oldDataSet
    End Function
    ''' <summary>
    ''' Rebuilds Objects from the database for the current ID and clears any previous contents. It
    ''' returns False without touching the list when the ID is below 1. With LoadObjectDetails True,
    ''' each object also loads its attributes through one call per object.
    ''' </summary>
    Public Function LoadObjectsData(ByVal LoadObjectDetails As Boolean)
        Dim execObject As ExecutionObject
        Dim sql As CSQL_sql

        If Me.Execution_ID < 1 Then Return False
        If Me.Objects Is Nothing Then
            Me.Objects = New List(Of ExecutionObject)
        Else
            Me.Objects.Clear()
        End If
        execObject = New ExecutionObject()

        sql = New CSQL_sql
        sql.AddBigInt("exec_id", Me.Execution_ID)
        sql.Open(ExecutionObject.GetSELECT & " WHERE Execution_ID=@exec_id")
        Do While Not sql.EOF
            execObject = New ExecutionObject
            execObject.SetValues(sql)

            If LoadObjectDetails Then execObject.LoadAttributes()
            Me.Objects.Add(execObject)
            sql.MoveNext()
        Loop
        Return True
    End Function

    Public Function SetObjectsData(ByVal ds As DataSet) As Boolean

        ' Replaces Objects with rows from a transferred DataSet. Objects must already exist, and
        ' both named tables must be present; a missing table name yields Nothing and the loop
        ' fails with an exception.
        Me.Objects.Clear()
        Dim execObject As ExecutionObject
        For Each row As DataRow In ds.Tables("ExecutionObjectsData").Rows
            execObject = New ExecutionObject()
            execObject.SetValues(row)
            ' The whole details table is passed to every object, not a subset filtered here.
            execObject.SetAttributes(ds.Tables("ExecutionObjectsDetailsData"))
            Me.Objects.Add(execObject)
        Next
        Return True
    End Function
    ''' <summary>
    ''' Returns the name of the way of execution looked up by WayOfExecution_ID, or an empty string
    ''' when none is set. The delimiter call at the start sees an empty string and changes nothing.
    ''' </summary>
    Public Function GetProbationPunishmentData() As String
        Dim rez As String = ""

        CheckOutputDelimiter(rez)

        If Me.PunishmentMainDetails.WayOfExecution_ID.HasValue Then
            rez += Utilities.GetScalarValue("SELECT nume FROM v_N_TipExecutarePedeapsa WHERE id=@id", _
                                            New SqlParameter("id", Me.PunishmentMainDetails.WayOfExecution_ID))
        End If

        Return rez
    End Function

    ''' <summary>
    ''' Builds a "|"-separated text: the names of the obligations whose IDs appear in
    ''' Obligations_IDs, in that list's order, followed by PunishmentSecondaryDetails.ToString. For
    ''' example, IDs "3|x|5" with names A for 3 and B for 5 give "A|B|" plus the secondary text. "x"
    ''' is skipped because IsInteger rejects it, and IDs missing from the list are skipped too.
    ''' </summary>
    Public Function GetProbationObligationsAndMeasuresData() As String
        Dim rez As String = ""
        CheckOutputDelimiter(rez)

        If Not String.IsNullOrEmpty(Me.PunishmentMainDetails.Obligations_IDs) Then
            Dim ds As DataSet
            Dim dict As Dictionary(Of Integer, String)
            Dim ar As String()

            ds = utils.GetListOfObligations()
            dict = New Dictionary(Of Integer, String)

            For Each row As DataRow In ds.Tables(0).Rows
                ' Dictionary.Add throws on a repeated key, so the obligations list must not return
                ' the same ID twice.
                dict.Add(row(0), row(1))
            Next

            ar = Me.PunishmentMainDetails.Obligations_IDs.Split("|")
            For Each element As String In ar
                ' Only pieces that pass IsInteger and exist in the dictionary are appended. The
                ' delimiter is added before each name, so no separator is added ahead of the first
                ' one.
                If Utilities.IsInteger(element) AndAlso dict.ContainsKey(element) Then
                    CheckOutputDelimiter(rez)
                    rez = rez & dict(element)
                End If
            Next
        End If

        ' Puts a separator between the obligations and the secondary text. When no obligation was
        ' added, rez is still empty and no separator is added.
        CheckOutputDelimiter(rez)
        rez = rez & Me.PunishmentSecondaryDetails.ToString

        Return rez
    End Function

    ''' <summary>
    ''' Appends "|" unless the text is empty or already ends with one. "A" becomes "A|", while "A|"
    ''' and "" stay as they are.
    ''' </summary>
    Private Sub CheckOutputDelimiter(ByRef value As String)
        If Not String.IsNullOrEmpty(value) AndAlso value.Substring(value.Length - 1) <> "|" Then
            value = value & "|"
        End If
    End Sub
End Class
