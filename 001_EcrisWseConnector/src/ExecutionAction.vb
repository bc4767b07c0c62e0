' Keeps one action on a penal execution. It reads the action from a database view, writes it
' through stored procedures, and moves it between institutions as a one-table DataSet. To send,
' SendActionToAnotherCourt calls GetDataToSend, which stamps the Source_* fields from this record
' and serializes them through GetDataSet into the columns defined by GetDataSetSchema, then adds a
' second row that holds this id and this institution. To receive, AcceptIncomingAction calls
' ReceiveAction, which reads row 0 with SetDataSet, stores a local copy through
' CreateNewReceivedAction, and answers with SendActionConfirmation using row 1. The sender then
' applies the answer through ReceiveActionConfirmation or UpdateActionOutgoingTransferStatus.
' Create and Modify build their parameters through the shared GetCommonSqlParams, so both stored
' procedures receive the same data section.
Imports System.Text
Imports System.Data.SqlClient
Imports DataTransferUtilities
Imports ECRIS.Court.Entities
Imports ECRIS.Court.BusinessLogic

Public Class ExecutionAction
    Inherits ExecutionBaseObject

#Region "Members"

    ''' <summary>
    ''' Both constructors create this helper. CreateNewReceivedAction uses it to find the local
    ''' execution, and CreateAlertForReceivedAction uses it for the execution number shown in the
    ''' alert message.
    ''' </summary>
    Dim utils As ExecutionsUtils

    ''' <summary>
    ''' Database key of the action. Load and Modify() treat any value below 1 as "no record" and
    ''' return without touching the database.
    ''' </summary>
    Protected _id As Long
    Protected _N_ActionTypeID As Integer
    Protected _ActionDate As Nullable(Of Date)
    Protected _ActionEndDate As Nullable(Of Date)
    Protected _WarrantNumber As String
    Protected _PreviousSolution As String
    Protected _DeductionPeriod As String
    Protected _Observations As String

    ''' <summary>
    ''' Identifies the execution and solution on the receiving side. CreateNewReceivedAction passes
    ''' the dossier number, execution number, solution date and solution number to
    ''' utils.GetExecutionID. SendActionToAnotherCourt uses Dest_Institution_ID as the notification
    ''' target.
    ''' </summary>
    Protected _Dest_Institution_ID As Nullable(Of Integer)
    Protected _Dest_SolutionsNumber As String
    Protected _Dest_SolutionsDate As Nullable(Of Date)
    Protected _Dest_ExecutionNumber As Long
    Protected _Dest_DossierNumber As String

    ''' <summary>
    ''' Points back to the action on the sending side. GetDataToSend fills these from this record
    ''' before serializing, and SetDataSet reads them on the receiving end so that the stored copy
    ''' keeps the link.
    ''' </summary>
    Protected _Source_Action_ID As Nullable(Of Long)
    Protected _Source_ExecutionID As Nullable(Of Long)
    Protected _Source_Institution_ID As Nullable(Of Integer)
    Protected _SolutionInstitution_ID As Integer
    Protected _Source_SolutionsNumber As String
    Protected _Source_SolutionsDate As Nullable(Of Date)
    Protected _Source_DossierNumber As String

    ''' <summary>
    ''' These values come from the view in Load. s_IsIncoming decides whether Modify() also sends
    ''' the source parameters, and UpdateSendState writes s_DateSent and s_HasBeenSent.
    ''' </summary>
    Protected _s_DateReceived As Nullable(Of Date)
    Protected _s_DateSent As Nullable(Of Date)
    Protected _s_IsIncoming As Boolean
    Protected _Source_ExecutionNumber As Long
    Protected _s_HasBeenSent As Boolean
    Protected _s_PendingAccept As Boolean
    Protected _s_NotificationStatus As Nullable(Of Integer)

    ''' <summary>
    ''' Load fills these from the view, and GetDataToSend copies them into the Source_* fields
    ''' before an action is sent.
    ''' </summary>
    Protected _x_ExecutionNumber As Integer
    Protected _x_DossierNumber As String
    Protected _x_SolutionNumber As String
    Protected _x_SolutionDate As Nullable(Of Date)

    ''' <summary>
    ''' The period and fine objects are created here so that Create, Modify, Load and SetDataSet can
    ''' assign Years, Months, Days, Ammount and Currency_ID directly. If a caller sets one of these
    ''' properties to Nothing, those assignments fail with a null reference.
    ''' </summary>
    Protected _Imprisonment_period As New ExecutionPeriod
    Protected _PenalFine As New ExecutionMoneyAmount
    Protected _SuspensionPeriod As New ExecutionPeriod
    ''' <summary>
    ''' Only AcceptIncoming sets this, from GetNewAmanareNumber. SaveAmanareIndex stores it only
    ''' when it is above zero.
    ''' </summary>
    Protected _AmanareyRegistryNumber As Nullable(Of Integer)

#End Region

    ''' <summary>
    ''' The shared handlers below use this one logger to record exceptions that they catch and do
    ''' not rethrow.
    ''' </summary>
    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
#Region "properties"
    Public Property id() As Long
        Get
            Return _id
        End Get
        Set(ByVal value As Long)
            _id = value
        End Set
    End Property

    Public Property N_ActionTypeID() As Integer
        Get
            Return _N_ActionTypeID
        End Get
        Set(ByVal value As Integer)
            _N_ActionTypeID = value
        End Set
    End Property
    ''' <summary>
    ''' The setter replaces the whole period object. The methods in this class change only its
    ''' parts, so a replacement object is what later reads and writes will see.
    ''' </summary>
    Public Property SuspensionPeriod() As ExecutionPeriod
        Get
            Return _SuspensionPeriod
        End Get
        Set(ByVal value As ExecutionPeriod)
            _SuspensionPeriod = value
        End Set
    End Property

    Public Property ActionDate() As Nullable(Of Date)
        Get
            Return _ActionDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            _ActionDate = value
        End Set
    End Property
    Public Property Imprisonment_Period() As ExecutionPeriod
        Get
            Return _Imprisonment_period
        End Get
        Set(ByVal value As ExecutionPeriod)
            _Imprisonment_period = value
        End Set
    End Property


    Public Property ActionEndDate() As Nullable(Of Date)
        Get
            Return _ActionEndDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            _ActionEndDate = value
        End Set
    End Property


    Public Property PenalFine() As ExecutionMoneyAmount
        Get
            Return _PenalFine
        End Get
        Set(ByVal value As ExecutionMoneyAmount)
            _PenalFine = value
        End Set
    End Property

    Public Property WarrantNumber() As String
        Get
            Return _WarrantNumber
        End Get
        Set(ByVal value As String)
            _WarrantNumber = value
        End Set
    End Property

    Public Property PreviousSolution() As String
        Get
            Return _PreviousSolution
        End Get
        Set(ByVal value As String)
            _PreviousSolution = value
        End Set
    End Property


    Public Property DeductionPeriod() As String
        Get
            Return _DeductionPeriod
        End Get
        Set(ByVal value As String)
            _DeductionPeriod = value
        End Set
    End Property

    Public Property Observations() As String
        Get
            Return _Observations
        End Get
        Set(ByVal value As String)
            _Observations = value
        End Set
    End Property

    Public Property Dest_Institution_ID() As Nullable(Of Integer)
        Get
            Return _Dest_Institution_ID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            _Dest_Institution_ID = value
        End Set
    End Property

    Public Property Dest_SolutionsNumber() As String
        Get
            Return _Dest_SolutionsNumber
        End Get
        Set(ByVal value As String)
            _Dest_SolutionsNumber = value
        End Set
    End Property

    Public Property Dest_SolutionsDate() As Nullable(Of Date)
        Get
            Return _Dest_SolutionsDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            _Dest_SolutionsDate = value
        End Set
    End Property

    Public Property Dest_ExecutionNumber() As Long
        Get
            Return _Dest_ExecutionNumber
        End Get
        Set(ByVal value As Long)
            _Dest_ExecutionNumber = value
        End Set
    End Property

    Public Property Dest_DossierNumber() As String
        Get
            Return _Dest_DossierNumber
        End Get
        Set(ByVal value As String)
            _Dest_DossierNumber = value
        End Set
    End Property

    Public Property Source_Action_ID() As Nullable(Of Long)
        Get
            Return _Source_Action_ID
        End Get
        Set(ByVal value As Nullable(Of Long))
            _Source_Action_ID = value
        End Set
    End Property

    Public Property Source_ExecutionID() As Nullable(Of Long)
        Get
            Return _Source_ExecutionID
        End Get
        Set(ByVal value As Nullable(Of Long))
            _Source_ExecutionID = value
        End Set
    End Property

    Public Property Source_Institution_ID() As Nullable(Of Integer)
        Get
            Return _Source_Institution_ID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            _Source_Institution_ID = value
        End Set
    End Property

    Public Property Source_SolutionsNumber() As String
        Get
            Return _Source_SolutionsNumber
        End Get
        Set(ByVal value As String)
            _Source_SolutionsNumber = value
        End Set
    End Property
    Public Property Source_SolutionsDate() As Nullable(Of Date)
        Get
            Return _Source_SolutionsDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            _Source_SolutionsDate = value
        End Set
    End Property

    Public Property Source_DossierNumber() As String
        Get
            Return _Source_DossierNumber
        End Get
        Set(ByVal value As String)
            _Source_DossierNumber = value
        End Set
    End Property

    Public Property SolutionInstitution_ID() As Integer
        Get
            Return _SolutionInstitution_ID
        End Get
        Set(ByVal value As Integer)
            _SolutionInstitution_ID = value
        End Set
    End Property


    Public Property s_DateReceived() As Nullable(Of Date)
        Get
            Return _s_DateReceived
        End Get
        Set(ByVal value As Nullable(Of Date))
            _s_DateReceived = value
        End Set
    End Property

    Public Property s_DateSent() As Nullable(Of Date)
        Get
            Return _s_DateSent
        End Get
        Set(ByVal value As Nullable(Of Date))
            _s_DateSent = value
        End Set
    End Property

    Public Property s_IsIncoming() As Boolean
        Get
            Return _s_IsIncoming
        End Get
        Set(ByVal value As Boolean)
            _s_IsIncoming = value
        End Set
    End Property

    Public Property Source_ExecutionNumber() As Long
        Get
            Return _Source_ExecutionNumber
        End Get
        Set(ByVal value As Long)
            _Source_ExecutionNumber = value
        End Set
    End Property

    Public Property s_HasBeenSent() As Boolean
        Get
            Return _s_HasBeenSent
        End Get
        Set(ByVal value As Boolean)
            _s_HasBeenSent = value
        End Set
    End Property

    Public Property s_PendingAccept() As Boolean
        Get
            Return _s_PendingAccept
        End Get
        Set(ByVal value As Boolean)
            _s_PendingAccept = value
        End Set
    End Property

    Public Property s_NotificationStatus() As Nullable(Of Integer)
        Get
            Return _s_NotificationStatus
        End Get
        Set(ByVal value As Nullable(Of Integer))
            _s_NotificationStatus = value
        End Set
    End Property

    Public Property x_ExecutionNumber() As Integer
        Get
            Return _x_ExecutionNumber
        End Get
        Set(ByVal value As Integer)
            _x_ExecutionNumber = value
        End Set
    End Property

    Public Property x_DossierNumber() As String
        Get
            Return _x_DossierNumber
        End Get
        Set(ByVal value As String)
            _x_DossierNumber = value
        End Set
    End Property

    Public Property x_SolutionNumber() As String
        Get
            Return _x_SolutionNumber
        End Get
        Set(ByVal value As String)
            _x_SolutionNumber = value
        End Set
    End Property

    Public Property x_SolutionDate() As Nullable(Of Date)
        Get
            Return _x_SolutionDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            _x_SolutionDate = value
        End Set
    End Property
    Public Property AmanareyRegistryNumber() As Nullable(Of Integer)
        Get
            Return _AmanareyRegistryNumber
        End Get
        Set(ByVal value As Nullable(Of Integer))
            _AmanareyRegistryNumber = value
        End Set
    End Property

#End Region
#Region " Constructors"
    ''' <summary>
    ''' The base class receives the execution id; every constructor must also create utils before
    ''' the incoming-action methods run.
    ''' </summary>
    Public Sub New(ByVal executionID As Long)
        MyBase.New(executionID)
        utils = New ExecutionsUtils
    End Sub
    ''' <summary>
    ''' The shared notification handlers use this constructor and then call Load or ReceiveAction to
    ''' fill the instance.
    ''' </summary>
    Public Sub New()
        utils = New ExecutionsUtils
    End Sub
#End Region

    ''' <summary>
    ''' Copies every argument into the fields and then delegates to Create(), so the parameters sent
    ''' come only from the fields. Mind the positional order: actionEndDate sits between
    ''' imprisonment_Years and imprisonment_Months.
    ''' </summary>
    Public Function Create(ByVal executionID As Long, _
                   ByVal n_ActionTypeID As Integer, _
                   ByVal suspensionPeriod_Years As Nullable(Of Short), ByVal suspensionPeriod_Months As Nullable(Of Short), ByVal suspensionPeriod_Days As Nullable(Of Short), _
                   ByVal actionDate As Nullable(Of Date), _
                   ByVal imprisonment_Years As Nullable(Of Short), ByVal actionEndDate As Nullable(Of Date), ByVal imprisonment_Months As Nullable(Of Short), ByVal imprisonment_Days As Nullable(Of Short), _
                   ByVal penalFine_Currency As Nullable(Of Integer), ByVal penalFine_Value As Nullable(Of Decimal), _
                   ByVal warrantNumber As String, ByVal previousSolution As String, ByVal deductionPeriod As String, ByVal observations As String, _
                   ByVal dest_Institution_ID As Nullable(Of Integer), ByVal dest_SolutionsNumber As String, ByVal dest_SolutionsDate As Nullable(Of Date), ByVal dest_ExecutionNumber As Long, ByVal dest_DossierNumber As String, _
                   ByVal SolutionInstitution_ID As Integer) As Object
        _Execution_ID = executionID

        _N_ActionTypeID = n_ActionTypeID

        ' Sets the parts of the existing period object rather than replacing it, which keeps the
        ' object that SuspensionPeriod returns valid.
        _SuspensionPeriod.Years = suspensionPeriod_Years
        _SuspensionPeriod.Months = suspensionPeriod_Months
        _SuspensionPeriod.Days = suspensionPeriod_Days

        _ActionDate = actionDate


        _Imprisonment_period.Years = imprisonment_Years
        _Imprisonment_period.Months = imprisonment_Months
        _Imprisonment_period.Days = imprisonment_Days

        _ActionEndDate = actionEndDate

        ' Currency and amount are stored separately; GetCommonSqlParamsDataSection decides from
        ' PenalFine.HasValue whether the currency is sent.
        _PenalFine.Currency_ID = penalFine_Currency
        _PenalFine.Ammount = penalFine_Value

        _WarrantNumber = warrantNumber
        _PreviousSolution = previousSolution
        _DeductionPeriod = deductionPeriod
        _Observations = observations

        _Dest_Institution_ID = dest_Institution_ID
        _Dest_SolutionsNumber = dest_SolutionsNumber
        _Dest_SolutionsDate = dest_SolutionsDate
        _Dest_ExecutionNumber = dest_ExecutionNumber
        _Dest_DossierNumber = dest_DossierNumber

        _SolutionInstitution_ID = SolutionInstitution_ID

        ' The stored procedure's return value is passed back to the caller as an Object.
        Return Create()

    End Function
    ''' <summary>
    ''' Runs the create procedure with a return-value parameter and the common parameters. No id is
    ''' read back here, so _id keeps whatever value it had before the call.
    ''' </summary>
    Public Function Create() As Integer
        Dim sp As New CStoredProcSQL("Executions_Penal_Actions_Create")
        sp.AddRetVal()
        GetCommonSqlParams(sp)
        Return sp.Run()

    End Function
    ''' <summary>
    ''' Adds the destination-institution block first and then the data section. Create, Modify() and
    ''' CreateNewReceivedAction all build their parameter lists through this method.
    ''' </summary>
    Protected Sub GetCommonSqlParams(ByRef sp As CStoredProcSQL)
        GetCommonSqlParamsInstitutionInfo(sp)
        GetCommonSqlParamsDataSection(sp)
    End Sub
    ''' <summary>
    ''' Sends the destination side of the action, with declared sizes of 20 for the solution number
    ''' and 25 for the dossier number.
    ''' </summary>
    Protected Sub GetCommonSqlParamsInstitutionInfo(ByRef sp As CStoredProcSQL)
        sp.AddIntAsID("dest_Institution_ID", _Dest_Institution_ID)
        sp.AddVarChar("dest_SolutionsNumber", _Dest_SolutionsNumber, 20)
        sp.AddSmallDateTime("dest_SolutionsDate", _Dest_SolutionsDate)
        sp.AddVarChar("dest_DossierNumber", _Dest_DossierNumber, 25)
        sp.AddBigIntAsID("dest_ExecutionNumber", _Dest_ExecutionNumber)

    End Sub
    ''' <summary>
    ''' Reads through the properties, so it sends whatever SetDataSet or Load last placed in the
    ''' Source_* fields. CreateNewReceivedAction always calls it; Modify() calls it only for
    ''' incoming actions.
    ''' </summary>
    Protected Sub GetCommonSqlParamsSourceInfo(ByRef sp As CStoredProcSQL)
        sp.AddVarCharNotEmpty("Source_DossierNumber", Source_DossierNumber, 25)
        sp.AddIntAsID("Source_Institution_ID", Source_Institution_ID)
        sp.AddSmallDateTime("Source_SolutionsDate", Source_SolutionsDate)
        sp.AddVarCharNotEmpty("Source_SolutionsNumber", Source_SolutionsNumber, 20)
        sp.AddBigIntAsID("Source_ExecutionNumber", Source_ExecutionNumber)
    End Sub
    ''' <summary>
    ''' The execution id goes first through GetExecIDsParam. The action type, the suspension and
    ''' imprisonment periods, the dates, the fine and the text fields follow, each under the
    ''' parameter name that the procedures expect.
    ''' </summary>
    Protected Sub GetCommonSqlParamsDataSection(ByRef sp As CStoredProcSQL)
        GetExecIDsParam(sp)
        sp.AddIntAsID("n_actiontype_id", _N_ActionTypeID)

        sp.AddSmallInt("suspension_period_years", _SuspensionPeriod.Years)
        sp.AddSmallInt("suspension_period_months", _SuspensionPeriod.Months)
        sp.AddSmallInt("suspension_period_days", _SuspensionPeriod.Days)

        sp.AddSmallDateTime("action_date", _ActionDate)
        sp.AddSmallDateTime("action_enddate", _ActionEndDate)


        sp.AddSmallInt("imprisonment_years", _Imprisonment_period.Years)
        sp.AddSmallInt("imprisonment_months", _Imprisonment_period.Months)
        sp.AddSmallInt("imprisonment_days", _Imprisonment_period.Days)

        ' The amount is always added, even when it is empty.
        sp.AddMoney("penalfine_value", _PenalFine.Ammount)
        ' When PenalFine.HasValue is False, Nothing is passed in place of the currency id.
        If _PenalFine.HasValue Then
            sp.AddBigInt("penalfine_currency", _PenalFine.Currency_ID)
        Else
            sp.AddBigInt("penalfine_currency", Nothing)
        End If

        ' The declared sizes are 50 for the warrant number and 255 for the other texts. Deduction
        ' period and observations go through the NotEmpty variant of the call.
        sp.AddVarChar("warrant_number", _WarrantNumber, 50)
        sp.AddVarChar("previous_solution", _PreviousSolution, 255)
        sp.AddVarCharNotEmpty("deduction_period", _DeductionPeriod, 255)
        sp.AddVarCharNotEmpty("observations", _Observations, 255)
        sp.AddIntAsID("SolutionInstitution_ID", _SolutionInstitution_ID)
    End Sub
    ''' <summary>
    ''' Kept separate because AcceptIncoming needs the execution id without the rest of the data
    ''' section.
    ''' </summary>
    Protected Sub GetExecIDsParam(ByRef sp As CStoredProcSQL)
        sp.AddBigIntAsID("execution_id", _Execution_ID)
    End Sub
    ''' <summary>
    ''' Returns False without querying when id is below 1; for example, Load(0) never reaches the
    ''' database. Otherwise it selects at most one row from the view. If there is no row it returns
    ''' False and leaves the fields unchanged; if there is, it fills every field and returns True.
    ''' </summary>
    Public Function Load(ByVal id As Long) As Boolean
        If id < 1 Then
            Return False
        Else
            Dim sql As New CSQL_sql
            sql.AddBigIntAsID("@action_id", id)
            ' The id travels as the parameter @action_id, and the column list is a fixed string
            ' built by GetColumns, so no caller data enters the SQL text.
            sql.Open("SELECT Top 1 " + GetColumns() + " FROM dbo.v_Executions_Penal_Actions " + "WHERE id=@action_id")

            If sql.EOF Then
                Return False
            Else
                _id = id
                ActionDate = sql.Da("ActionDate")
                ActionEndDate = sql.Da("ActionEndDate")
                DeductionPeriod = sql.Da("DeductionPeriod")
                Execution_ID = sql.Da("ExecutionID")
                ' This overwrites _id with the row's own id, which equals the requested id because
                ' of the WHERE filter.
                _id = sql.Da("id")
                ' The period and fine parts are written into the existing objects, the same way
                ' Create and SetDataSet fill them.
                Imprisonment_Period.Days = sql.Da("Imprisonment_Days")
                Imprisonment_Period.Months = sql.Da("Imprisonment_Months")
                Imprisonment_Period.Years = sql.Da("Imprisonment_Years")
                _N_ActionTypeID = sql.Da("N_ActionTypeID")
                Observations = sql.Da("Observations")
                PenalFine.Ammount = sql.Da("PenalFine_Value")
                PenalFine.Currency_ID = sql.Da("PenalFine_Currency")
                PreviousSolution = sql.Da("PreviousSolution")
                SuspensionPeriod.Years = sql.Da("SuspensionPeriod_Years")
                SuspensionPeriod.Months = sql.Da("SuspensionPeriod_Months")
                SuspensionPeriod.Days = sql.Da("SuspensionPeriod_Days")
                WarrantNumber = sql.Da("WarrantNumber")
                SolutionInstitution_ID = sql.Da("SolutionInstitution_ID")
                Source_Action_ID = sql.Da("Source_Action_ID")
                Source_DossierNumber = sql.Da("Source_DossierNumber")
                Source_ExecutionID = sql.Da("Source_ExecutionID")
                Source_ExecutionNumber = sql.Da("Source_ExecutionNumber")
                Source_Institution_ID = sql.Da("Source_Institution_ID")
                Source_SolutionsDate = sql.Da("Source_SolutionsDate")
                Source_SolutionsNumber = sql.Da("Source_SolutionsNumber")

                ' The destination and source blocks are loaded so that Modify() and GetDataToSend
                ' can use them later without another query.
                Dest_DossierNumber = sql.Da("Dest_DossierNumber")
                Dest_ExecutionNumber = sql.Da("Dest_ExecutionNumber")
                Dest_Institution_ID = sql.Da("Dest_Institution_ID")
                Dest_SolutionsDate = sql.Da("Dest_SolutionsDate")
                Dest_SolutionsNumber = sql.Da("Dest_SolutionsNumber")

                s_DateReceived = sql.Da("s_DateReceived")
                s_DateSent = sql.Da("s_DateSent")
                s_HasBeenSent = sql.Da("s_HasBeenSent")
                s_IsIncoming = sql.Da("s_IsIncoming")
                s_NotificationStatus = sql.Da("s_NotificationStatus")
                s_PendingAccept = sql.DaBitAsBoolean("s_PendingAccept")

                x_DossierNumber = sql.Da("x_DossierNumber")
                x_ExecutionNumber = sql.Da("x_ExecutionNumber")
                x_SolutionDate = sql.Da("x_SolutionDate")
                x_SolutionNumber = sql.Da("x_SolutionNumber")
                Return True
            End If
        End If
    End Function
    ''' <summary>
    ''' Builds the select list for Load. Every name that Load reads must appear here, or the read of
    ''' that column fails.
    ''' </summary>
    Protected Function GetColumns() As String
        Dim sb As New StringBuilder
        sb.Append("id, ")
        sb.Append("ExecutionID, ")
        sb.Append("N_ActionTypeID, ")

        sb.Append("SuspensionPeriod_Years, ")
        sb.Append("SuspensionPeriod_Months, ")
        sb.Append("SuspensionPeriod_Days, ")

        sb.Append("ActionDate, ")
        sb.Append("ActionEndDate, ")

        sb.Append("Imprisonment_Years, ")
        sb.Append("Imprisonment_Days, ")
        sb.Append("Imprisonment_Months, ")

        sb.Append("PenalFine_Currency, ")
        sb.Append("PenalFine_Value, ")

        sb.Append("WarrantNumber, ")
        sb.Append("PreviousSolution, ")
        sb.Append("DeductionPeriod, ")
        sb.Append("Observations, ")
        sb.Append("SolutionInstitution_ID, ")

        sb.Append("Dest_Institution_ID, ")
        sb.Append("Dest_SolutionsDate, ")
        sb.Append("Dest_SolutionsNumber, ")
        sb.Append("Dest_ExecutionNumber, ")
        sb.Append("Dest_DossierNumber, ")

        sb.Append("Source_Action_ID, ")
        sb.Append("Source_ExecutionID, ")
        sb.Append("Source_Institution_ID, ")
        sb.Append("Source_SolutionsNumber, ")
        sb.Append("Source_SolutionsDate, ")
        sb.Append("Source_DossierNumber, ")
        sb.Append("Source_ExecutionNumber, ")

        sb.Append("s_DateReceived, ")
        sb.Append("s_DateSent, ")
        sb.Append("s_IsIncoming, ")
        sb.Append("s_NotificationStatus, ")
        sb.Append("s_HasBeenSent, ")
        sb.Append("s_PendingAccept, ")

        sb.Append("x_ExecutionNumber, ")
        sb.Append("x_DossierNumber, ")
        sb.Append("x_SolutionNumber, ")
        ' The last column has no trailing comma because " FROM" is appended right after it. A new
        ' column added at the end needs a comma moved onto this one.
        sb.Append("x_SolutionDate ")
        Return sb.ToString
    End Function
    ''' <summary>
    ''' Takes the same arguments as Create with the id in front, in the same order, including
    ''' actionEndDate between the imprisonment years and months. It does not set the Source_* fields
    ''' or s_IsIncoming, so Modify() uses whatever a previous Load left in them.
    ''' </summary>
    Public Function Modify(ByVal id As Long, _
                     ByVal executionID As Long, _
                   ByVal n_ActionTypeID As Integer, _
                   ByVal suspensionPeriod_Years As Nullable(Of Short), ByVal suspensionPeriod_Months As Nullable(Of Short), ByVal suspensionPeriod_Days As Nullable(Of Short), _
                   ByVal actionDate As Nullable(Of Date), _
                   ByVal imprisonment_Years As Nullable(Of Short), ByVal actionEndDate As Nullable(Of Date), ByVal imprisonment_Months As Nullable(Of Short), ByVal imprisonment_Days As Nullable(Of Short), _
                   ByVal penalFine_Currency As Nullable(Of Integer), ByVal penalFine_Value As Nullable(Of Decimal), _
                   ByVal warrantNumber As String, ByVal previousSolution As String, ByVal deductionPeriod As String, ByVal observations As String, _
                   ByVal dest_Institution_ID As Nullable(Of Integer), ByVal dest_SolutionsNumber As String, ByVal dest_SolutionsDate As Nullable(Of Date), ByVal dest_ExecutionNumber As Long, ByVal dest_DossierNumber As String, _
                   ByVal SolutionInstitution_ID As Integer) As Object
        _id = id
        _Execution_ID = executionID

        _N_ActionTypeID = n_ActionTypeID

        _SuspensionPeriod.Years = suspensionPeriod_Years
        _SuspensionPeriod.Months = suspensionPeriod_Months
        _SuspensionPeriod.Days = suspensionPeriod_Days

        _ActionDate = actionDate


        _Imprisonment_period.Years = imprisonment_Years
        _Imprisonment_period.Months = imprisonment_Months
        _Imprisonment_period.Days = imprisonment_Days

        _ActionEndDate = actionEndDate

        _PenalFine.Currency_ID = penalFine_Currency
        _PenalFine.Ammount = penalFine_Value

        _WarrantNumber = warrantNumber
        _PreviousSolution = previousSolution
        _DeductionPeriod = deductionPeriod
        _Observations = observations
        _SolutionInstitution_ID = SolutionInstitution_ID

        _Dest_Institution_ID = dest_Institution_ID
        _Dest_SolutionsNumber = dest_SolutionsNumber
        _Dest_SolutionsDate = dest_SolutionsDate
        _Dest_ExecutionNumber = dest_ExecutionNumber
        _Dest_DossierNumber = dest_DossierNumber

        Return Modify()

    End Function
    ''' <summary>
    ''' Returns 3 without touching the database when id is below 1; for example, a new instance that
    ''' was never loaded gets 3. Otherwise it runs the modify procedure with action_id, the common
    ''' parameters and, for incoming actions, the source block, and returns the procedure's result.
    ''' </summary>
    Public Function Modify() As Integer

        If id < 1 Then
            Return 3
        Else
            Dim sp As New CStoredProcSQL("Executions_Penal_Actions_Modify")
            sp.AddRetVal()
            sp.AddBigIntAsID("action_id", id)
            GetCommonSqlParams(sp)
            ' An incoming action's source side is the one its page edits.
            If s_IsIncoming Then GetCommonSqlParamsSourceInfo(sp)
            Return sp.Run()
        End If

    End Function
    ''' <summary>
    ''' used in controller
    ''' </summary>
    ''' <param name="action_id"></param>
    ''' <param name="execution_id"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Delete(ByVal action_id As Long, ByVal execution_id As Long) As Integer
        Dim blnRet As Boolean = True
        ' Uses only its two arguments and none of the instance fields, so it can run on an
        ' unloaded instance. The procedure's return value is passed back to the caller.
        Dim sp As New CStoredProcSQL("Executions_Penal_Actions_Delete")
        sp.AddRetVal()
        sp.AddBigIntAsID("action_id", action_id)
        sp.AddBigIntAsID("execution_id", execution_id)
        Return sp.Run()
    End Function
    ''' <summary>
    ''' used in controller
    ''' </summary>
    ''' <param name="BodyData"></param>
    ''' <param name="MetaData"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ReceiveActionConfirmation(ByVal BodyData As DataTransferUtilities.clBodyData, ByVal MetaData As DataTransferUtilities.clMetaData) As Integer
        ' Handles the answer that ReceiveAction sends through SendActionConfirmation. Row 0 holds
        ' the SourceID and Status columns. Any exception is written to both error logs and is not
        ' rethrown.
        Try
            ' This first cell is the id echoed back from the second row that GetDataToSend wrote,
            ' and it is passed to Load as an action id.
            Dim intExecutionID As Long = CType(BodyData.UnpackedDataSet.Tables(0).Rows(0)(0), Long)
            Dim newAction As New ExecutionAction
            newAction.Load(intExecutionID)
            ' SendActionConfirmation stored the status as CInt(answer), so this cast maps it back
            ' to NotificationStatus.
            newAction.UpdateOutgoingTransferStatus(CType(BodyData.UnpackedDataSet.Tables(0).Rows(0)(1), NotificationStatus))
        Catch ex As Exception
            log.Error("Error while receiving Execution Action confirmation", ex)
            PageBase.Log_Generic_Error("Incoming Action Confirmation Notification", ex.ToString, -1)
        End Try
    End Function
    ''' <summary>
    ''' Entry point for an incoming action notification. All the work happens in ReceiveAction, and
    ''' any exception it throws is logged here and not rethrown.
    ''' </summary>
    Public Shared Function AcceptIncomingAction(ByVal BodyData As DataTransferUtilities.clBodyData, ByVal MetaData As DataTransferUtilities.clMetaData) As Integer
        Try
            Dim newAction As New ExecutionAction
            newAction.ReceiveAction(BodyData.UnpackedDataSet)
        Catch ex As Exception
            log.Error("Error while accepting incoming Execution Action", ex)
            PageBase.Log_Generic_Error("Incoming Action Notification", ex.ToString, -1)
        End Try
    End Function
    ''' <summary>
    ''' Reads the sending action's id from row 1, which GetDataToSend appended, loads that action,
    ''' and maps the transfer-mechanism status to a NotificationStatus.
    ''' </summary>
    Public Shared Function UpdateActionOutgoingTransferStatus(ByVal BodyData As DataTransferUtilities.clBodyData, ByVal MetaData As DataTransferUtilities.clMetaData, ByVal status As Integer) As Integer
        Dim intActionID As Long = CType(BodyData.UnpackedDataSet.Tables(0).Rows(1)(0), Long)
        Dim action As New ExecutionAction
        action.Load(intActionID)
        Dim newStatus As NotificationStatus = GetNotificationStatusFromTransferMechanism(status)
        Dim updated As Boolean = action.UpdateOutgoingTransferStatus(newStatus)
        ' The send flag becomes True only for NotificationStatus.Transfered; every other status
        ' records it as False.
        Dim hasBeenSent As Boolean = IIf(newStatus = NotificationStatus.Transfered, True, False)
        ' UpdateSendState runs first in the AndAlso, so the send state is written even when the
        ' status update returned False. The method returns 0 only when both calls returned True
        ' and 1 otherwise; for example, True from the send state and False from the status gives
        ' 1.
        Return If(action.UpdateSendState(hasBeenSent, Date.Now) AndAlso updated, 0, 1)
    End Function
    ''' <summary>
    ''' Stores a received action under the local execution that matches the Dest_* fields, reads
    ''' back the new id, and raises an alert. It returns True only when the create procedure returns
    ''' 0. Any exception is logged and turned into False.
    ''' </summary>
    Protected Function CreateNewReceivedAction() As Boolean
        '  Daca da eroare notificarea nu trebuie sa treaca
        Dim toReturn As Boolean
        Try
            Dim executionID As Long = utils.GetExecutionID(Dest_DossierNumber, Dest_ExecutionNumber, Dest_SolutionsDate, Dest_SolutionsNumber)
            ' The -1 start value makes the final check return False when no local execution was
            ' found and nothing was inserted.
            Dim result As Object = -1
            ' A lookup result of 0 or less means no local execution matches, so no insert is
            ' attempted.
            If executionID > 0 Then
                Execution_ID = executionID
                Dim sp As New CStoredProcSQL("Executions_Penal_Actions_Create_Incoming")
                sp.AddRetVal()
                GetCommonSqlParams(sp)
                ' The sender's action id and execution id are added explicitly because
                ' GetCommonSqlParamsSourceInfo does not include them.
                sp.AddBigIntAsID("Source_Action_ID", Source_Action_ID)
                sp.AddBigIntAsID("Source_ExecutionID", Source_ExecutionID)
                GetCommonSqlParamsSourceInfo(sp)
                ' This output parameter carries the id that the database assigns to the new
                ' record.
                sp.AddBigIntOut("action_id")
                result = sp.Run

                ' The id is read before the alert is created because CreateAlertForReceivedAction
                ' stores Me.id as the alert's SystemData.
                If result = 0 Then
                    id = sp.ParamAsID("action_id")
                    CreateAlertForReceivedAction()
                End If
            End If
            toReturn = IIf(result = 0, True, False)
            Return toReturn
        Catch ex As Exception
            log.Error("Error while creating a new incoming Execution Action", ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' used in AcceptIncoming
    ''' </summary>
    ''' <param name="transaction"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function SaveAmanareIndex(ByRef transaction As SqlTransaction) As Boolean
        ' Writes AmanareyRegistryNumber for this action inside the caller's transaction. When the
        ' number is Nothing, the comparison with 0 yields Nothing, which If treats as False, so
        ' nothing is written and False is returned.
        Dim result As Object
        Dim blnReturn As Boolean
        If AmanareyRegistryNumber > 0 Then
            Dim sp As New CStoredProcSQL("Executions_Penal_Actions_SaveAmanarePosition")
            sp.AddRetVal()
            sp.AddBigIntAsID("ActionID", Me.id)
            sp.AddIntAsID("@AmanarePosition", CInt(AmanareyRegistryNumber))
            ' RunNoCheck runs the procedure on the caller's transaction, and success means a
            ' return value of 0.
            result = sp.RunNoCheck(transaction)

            blnReturn = IIf(result = 0, True, False)
        Else
            blnReturn = False
        End If

        Return blnReturn
    End Function

    ''' <summary>
    ''' Fills this instance from row 0 of the received DataSet and tries to store it. The reply
    ''' status is ErrorOnAccept when storing fails and AcceptedSuccesful otherwise, and the status
    ''' is also returned to the caller.
    ''' </summary>
    Public Function ReceiveAction(ByVal Ds As System.Data.DataSet) As Object
        SetDataSet(Ds)
        Dim status As Integer = NotificationStatus.AcceptedSuccesful
        Dim result = -1

        If Not CreateNewReceivedAction() Then
            status = NotificationStatus.ErrorOnAccept
        End If

        ' Row 1 is the extra row from the sender's GetDataToSend: column 0 holds the sender's
        ' action id and column 1 its institution id. For example, a row of (57, 12) sends the
        ' confirmation for action 57 to institution 12. If row 1 is missing, the exception reaches
        ' AcceptIncomingAction and no confirmation is sent.
        Dim actionID As Long = Ds.Tables(0).Rows(1)(0)
        Dim destinationID As Integer = Ds.Tables(0).Rows(1)(1)
        ' A confirmation is sent for both outcomes, so the sender always learns whether the copy
        ' was stored once this line is reached.
        SendActionConfirmation(actionID, status, destinationID)
        result = status
        Return result
    End Function
    ''' <summary>
    ''' Opens its own connection and transaction, optionally assigns a registry number, and then
    ''' marks the incoming action as accepted. It returns True only if the commit succeeds. Any
    ''' other exception triggers a rollback attempt and leaves the result False.
    ''' </summary>
    Public Function AcceptIncoming() As Boolean
        Dim objDB As New SqlConnection(ConnectionString)
        Dim transaction As SqlTransaction = Nothing
        Dim result As Boolean = False
        Try
            objDB.Open()
            transaction = objDB.BeginTransaction("MyTrans")
            ' Only action type 1 gets a registry number; every other type goes straight to the
            ' accept procedure.
            If N_ActionTypeID = 1 Then
                'generate amanare number
                AmanareyRegistryNumber = GetNewAmanareNumber()

                ' GetNewAmanareNumber returns 0 only when the execution has no department. In that
                ' case nothing is saved and the accept step still runs.
                If AmanareyRegistryNumber > 0 Then
                    ' If the number cannot be saved, the transaction is rolled back and the method
                    ' returns False before the accept procedure runs.
                    If Not SaveAmanareIndex(transaction) Then
                        Try
                            If Not IsNothing(transaction) Then
                                result = False
                                transaction.Rollback()
                            End If
                        Catch ex As Exception
                            Return result
                        End Try
                        Return result
                    End If
                End If
            End If

            ' The accept procedure runs in the same transaction as the registry save, so a later
            ' rollback discards both.
            Dim sp As New CStoredProcSQL("Executions_Penal_Actions_AcceptIncoming")
            sp.AddRetVal()
            sp.AddBigIntAsID("action_id", id)
            GetExecIDsParam(sp)
            ' Its return value is not checked here, so the result depends only on whether the
            ' commit succeeds.
            sp.RunNoCheck(transaction)
            Try
                transaction.Commit()
                result = True
            Catch ex As Exception

            End Try
        Catch ex As Exception
            Try
                If Not IsNothing(transaction) Then
                    transaction.Rollback()
                End If
            Catch ex2 As Exception
            End Try
        Finally
            ' Finally also runs on the early returns above, so the connection is closed on every
            ' path.
            If Not IsNothing(objDB) Then
                objDB.Close()
            End If
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Looks up the department of this execution and returns 0 if there is none. Otherwise it scans
    ''' the current year's registry numbers for that department in ascending order, counting up from
    ''' 1. The count moves up only while each value equals the count, so it lands on the first gap:
    ''' 1,2,3 gives 4, 1,2,4 gives 3, and an empty list gives 1.
    ''' </summary>
    Protected Function GetNewAmanareNumber() As Integer
        Dim departmentID As Integer = Utilities.GetScalarValueAsInt("SELECT Department_ID FROM v_Executions_Penal_FlatData WHERE id_execution=@actionID", New SqlParameter() {New SqlParameter("actionID", Me.Execution_ID)})
        If departmentID = 0 Then Return 0

        Dim SQL As New CSQL_sql

        SQL.AddIntAsID("departmentID", departmentID)
        SQL.AddIntAsID("AmanareYear", Date.Now.Year)
        Dim result As SqlClient.SqlDataReader = SQL.OpenAndGetReader("SELECT Amanare_registry_number FROM v_Amanare_Registry WHERE Department_ID=@departmentID AND Amanare_Year=@AmanareYear ORDER BY Amanare_registry_number ASC")
        Dim i As Integer = 1
        While result.Read
            ' A null or non-matching value leaves i where it is. This line moves past only the
            ' value that equals i.
            If HasValue(result.GetValue(0)) AndAlso result.GetInt32(0) = i Then
                i += 1
            Else
                ' The else branch runs the same query again and stops the scan only when that
                ' query's first value is null. Otherwise the reader keeps going, and i stays at
                ' the gap it found.
                If IsNullValue(GetScalarValue("SELECT Amanare_registry_number FROM v_Amanare_Registry WHERE Department_ID=@departmentID AND Amanare_Year=@AmanareYear ORDER BY Amanare_registry_number ASC", New SqlParameter() {New SqlParameter("departmentID", departmentID), New SqlParameter("AmanareYear", Date.Now.Year)})) = True Then
                    Exit While
                End If
            End If
        End While
        ' The reader is closed here, before returning, whether the scan stopped early or read to
        ' the end.
        If result.IsClosed = False Then result.Close()
        Return i
    End Function
    ''' <summary>
    ''' Sends the warrant data for this action to the penitentiary where the person is held. The
    ''' person comes from the loaded Execution, and the penitentiary from the first address of
    ''' penitentiary type. With no such address it returns False and sends nothing; otherwise it
    ''' returns SendNotification's result converted to Boolean.
    ''' </summary>
    Public Function SendWarrantActionToPenitenciary() As Boolean
        Dim ds As New DataSet
        'Set table for document identificator
        Dim routedData As DataSet
        Dim executionDocumentsForPenitentiaryTransfer As New DataTable
        ' These column names and types are what the penitentiary side receives, so changing any of
        ' them changes the message format.
        executionDocumentsForPenitentiaryTransfer.Columns.Add(New DataColumn("N_InstitutieId", GetType(Integer)))
        executionDocumentsForPenitentiaryTransfer.Columns.Add(New DataColumn("PenitentiaryId", GetType(Integer)))
        executionDocumentsForPenitentiaryTransfer.Columns.Add(New DataColumn("ExecutionID", GetType(Long)))
        executionDocumentsForPenitentiaryTransfer.Columns.Add(New DataColumn("ActionTypeId", GetType(Integer)))
        executionDocumentsForPenitentiaryTransfer.Columns.Add(New DataColumn("SolutionIssuerId", GetType(Integer)))
        executionDocumentsForPenitentiaryTransfer.Columns.Add(New DataColumn("SolutionNo", GetType(String)))
        executionDocumentsForPenitentiaryTransfer.Columns.Add(New DataColumn("SolutionDate", GetType(Date)))
        executionDocumentsForPenitentiaryTransfer.Columns.Add(New DataColumn("DossierNo", GetType(String)))
        executionDocumentsForPenitentiaryTransfer.Columns.Add(New DataColumn("SuspensionPeriodYears", GetType(Integer)))
        executionDocumentsForPenitentiaryTransfer.Columns.Add(New DataColumn("SuspensionPeriodMonths", GetType(Integer)))
        executionDocumentsForPenitentiaryTransfer.Columns.Add(New DataColumn("SuspensionPeriodDays", GetType(Integer)))
        executionDocumentsForPenitentiaryTransfer.Columns.Add(New DataColumn("ActionDate", GetType(Date)))
        executionDocumentsForPenitentiaryTransfer.Columns.Add(New DataColumn("ActionEndDate", GetType(Date)))
        executionDocumentsForPenitentiaryTransfer.Columns.Add(New DataColumn("ImprisonmentYears", GetType(Integer)))
        executionDocumentsForPenitentiaryTransfer.Columns.Add(New DataColumn("ImprisonmentMonths", GetType(Integer)))
        executionDocumentsForPenitentiaryTransfer.Columns.Add(New DataColumn("ImprisonmentDays", GetType(Integer)))
        executionDocumentsForPenitentiaryTransfer.Columns.Add(New DataColumn("WarrantNumber", GetType(String)))
        executionDocumentsForPenitentiaryTransfer.Columns.Add(New DataColumn("WarrantDate", GetType(Date)))

        'Create row for penitentiary
        Dim executionDocumentForPenitentiaryTransfer As DataRow

        executionDocumentForPenitentiaryTransfer = executionDocumentsForPenitentiaryTransfer.NewRow
        Dim pex As New Execution(Me.Execution_ID)
        pex.Load()
        Dim personId As Long

        Dim currentPenitentiaryAddress As Address = Nothing
        personId = pex.PersonDetails.Person_ID

        Dim addrController As AddressController
        addrController = New AddressController
        Dim allAddressList As Generic.List(Of Address) = addrController.GetAddressObjectsWithDetails(personId)
        ' A nonzero Count converts to True, so an empty list skips the loop.
        If allAddressList.Count Then
            For Each addressItem As Address In allAddressList
                ' The first penitentiary-type address wins, and any later ones are ignored.
                If CInt(addressItem.AdresaDetalii.Tip_adresa) = ECRISUtils.ExecutionsObjects.PersonAddressType.Penitenciar Then
                    currentPenitentiaryAddress = addressItem
                    Exit For
                End If
            Next
        End If

        If currentPenitentiaryAddress Is Nothing Then
            Return False
        Else
            ' The routed transfer data is fetched only once a penitentiary is known, and it is
            ' used only to find a better warrant date.
            routedData = EvdetTransferController.GetExecutionPenalEvdetTransferById(Me.Execution_ID)

            executionDocumentForPenitentiaryTransfer("N_InstitutieId") = GetCurrentInstitutionID()
            Dim penitentiaryId As Integer = CType(currentPenitentiaryAddress.AdresaDetalii.Id_institutie_penitenciar, Integer)
            executionDocumentForPenitentiaryTransfer("PenitentiaryId") = penitentiaryId
            executionDocumentForPenitentiaryTransfer("ExecutionID") = Me.Execution_ID
            executionDocumentForPenitentiaryTransfer("ActionTypeId") = Me.N_ActionTypeID
            executionDocumentForPenitentiaryTransfer("SolutionIssuerId") = Me.Dest_Institution_ID
            executionDocumentForPenitentiaryTransfer("SolutionNo") = Me.Dest_SolutionsNumber
            executionDocumentForPenitentiaryTransfer("SolutionDate") = Me.Dest_SolutionsDate
            executionDocumentForPenitentiaryTransfer("DossierNo") = Me.Dest_DossierNumber

            ' Columns of a new DataRow start as DBNull, so a period part or date with no value is
            ' simply left unset instead of being written as 0.
            If Me.SuspensionPeriod.Years.HasValue Then
                executionDocumentForPenitentiaryTransfer("SuspensionPeriodYears") = SuspensionPeriod.Years
            End If
            If Me.SuspensionPeriod.Months.HasValue Then
                executionDocumentForPenitentiaryTransfer("SuspensionPeriodMonths") = SuspensionPeriod.Months
            End If
            If Me.SuspensionPeriod.Days.HasValue Then
                executionDocumentForPenitentiaryTransfer("SuspensionPeriodDays") = SuspensionPeriod.Days
            End If
            If Me.ActionDate.HasValue Then
                executionDocumentForPenitentiaryTransfer("ActionDate") = ActionDate
            End If
            If Me.ActionEndDate.HasValue Then
                executionDocumentForPenitentiaryTransfer("ActionEndDate") = ActionEndDate
            End If
            If Me.Imprisonment_Period.Years.HasValue Then
                executionDocumentForPenitentiaryTransfer("ImprisonmentYears") = Imprisonment_Period.Years
            End If
            If Me.Imprisonment_Period.Months.HasValue Then
                executionDocumentForPenitentiaryTransfer("ImprisonmentMonths") = Imprisonment_Period.Months
            End If
            If Me.Imprisonment_Period.Days.HasValue Then
                executionDocumentForPenitentiaryTransfer("ImprisonmentDays") = Imprisonment_Period.Days
            End If

            executionDocumentForPenitentiaryTransfer("WarrantNumber") = WarrantNumber
            ' -1 means no routed document, so the registration date below stays as the warrant
            ' date.
            Dim penitentaryWarrantDocumentID As Long = -1

            ' The execution's registration date is the fallback warrant date when no routed
            ' document supplies one.
            Dim penitentaryWarrantDate As Date = pex.DateOfRegistration

            ' Each count converts to True only when it is nonzero, and AndAlso stops at the first
            ' empty part, so an empty DataSet or table never reaches Rows(0).
            If routedData IsNot Nothing AndAlso routedData.Tables.Count AndAlso routedData.Tables(0).Rows.Count AndAlso Not routedData.Tables(0).Rows(0).IsNull("v_document_id") Then
                penitentaryWarrantDocumentID = Convert.ToInt64(routedData.Tables(0).Rows(0)("v_document_id"))
                If penitentaryWarrantDocumentID > 0 Then
                    Dim documentControler As New DocumentController()
                    Dim penitentaryPopulliPermisDoc As Document = documentControler.GetById(penitentaryWarrantDocumentID)
                    ' This reads as "document id greater than 0", meaning the document was found.
                    If False = penitentaryPopulliPermisDoc.Id_document <= 0 Then
                        ' The date is replaced only when the document's Data is set and is not the
                        ' default Date value that Nothing stands for.
                        If False = IsNothing(penitentaryPopulliPermisDoc.Data) AndAlso CDate(penitentaryPopulliPermisDoc.Data) <> Nothing Then
                            penitentaryWarrantDate = CDate(penitentaryPopulliPermisDoc.Data)
                        End If
                    End If
                End If
            End If

            executionDocumentForPenitentiaryTransfer("WarrantDate") = penitentaryWarrantDate

            'add document persoana to table
            executionDocumentsForPenitentiaryTransfer.Rows.Add(executionDocumentForPenitentiaryTransfer)
            ' The table is attached to the DataSet only after its single row has been filled and
            ' added.
            ds.Tables.Add(executionDocumentsForPenitentiaryTransfer)
            ' The penitentiary id from the address is both a column in the row and the
            ' notification's destination.
            Return CBool(Utilities.SendNotification(NotificationTypeLiterals.ExecutionWarrantAction, ds, penitentiaryId))
        End If
    End Function
    ''' <summary>
    ''' Builds the payload first, which also stamps the Source_* fields in memory, and then marks
    ''' the action as Transfering and notifies Dest_Institution_ID. Only an exception counts as
    ''' failure: it sets FailedToTransfer and returns False. On success the send date is recorded
    ''' with the flag False; the flag becomes True later, when UpdateActionOutgoingTransferStatus
    ''' receives Transfered.
    ''' </summary>
    Public Function SendActionToAnotherCourt() As Boolean
        Dim ds As DataSet = GetDataToSend()
        UpdateOutgoingTransferStatus(NotificationStatus.Transfering)
        Try
            Utilities.SendNotification(NotificationTypeLiterals.ActionNotification, ds, Dest_Institution_ID)
        Catch ex As Exception
            UpdateOutgoingTransferStatus(NotificationStatus.FailedToTransfer)
            Return False
        End Try

        UpdateSendState(False, Date.Now)
        Return True
    End Function
    ''' <summary>
    ''' Builds the one-row answer that ReceiveActionConfirmation reads. The columns are added
    ''' without a type, so the values travel as strings and the receiver converts them back with
    ''' CType.
    ''' </summary>
    Public Function SendActionConfirmation(ByVal SourceObjectID As Long, ByVal answer As NotificationStatus, ByVal destinationID As Integer) As Integer
        Dim ds As New DataSet
        ds.Tables.Add()
        ds.Tables(0).Columns.Add("SourceID")
        ds.Tables(0).Columns.Add("Status")
        ds.Tables(0).Rows.Add(SourceObjectID, CInt(answer))
        Dim result As Integer = Utilities.SendNotification(NotificationTypeLiterals.ActionNotificationConfirmation, ds, destinationID)
        Return result
    End Function

    ''' <summary>
    ''' Update transfer status as result of transfer success or error
    ''' </summary>
    ''' <param name="NewStatus"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function UpdateOutgoingTransferStatus(ByVal NewStatus As NotificationStatus) As Boolean
        ' Stores the new status for this action's id, so the instance must be loaded or have its
        ' id set first. It returns True only when the procedure returns 0.
        Dim sp As New CStoredProcSQL("Executions_Penal_Actions_UpdateNotificationStatus")
        sp.AddRetVal()
        sp.AddBigIntAsID("ActionID", Me.id)
        sp.AddIntAsID("@NewStatus", NewStatus)
        Dim result As Object = sp.Run()
        Return IIf(result = 0, True, False)
    End Function
    Public Function UpdateSendState(ByVal HasBeenSent As Boolean, ByVal datetriger As Date) As Boolean
        Me.s_DateSent = Date.Now
        Me.s_HasBeenSent = True
        ' The database receives the datetriger and HasBeenSent arguments for this id. It returns
        ' True only when the procedure returns 0.
        Dim sp As New CStoredProcSQL("Executions_Penal_Actions_UpdateSendState")
        sp.AddRetVal()
        sp.AddBigIntAsID("id", Me.id)
        sp.AddSmallDateTime("s_DateSent", datetriger)
        sp.AddBoolean("s_HasBeenSent", HasBeenSent)
        Dim result As Object = sp.Run()
        Return IIf(result = 0, True, False)
    End Function
    'create new alert when mirroring action
    Public Function CreateAlertForReceivedAction() As Boolean
        ' The alert is attached to the local execution and to the sending institution. Its
        ' SystemData holds the new action's id, which CreateNewReceivedAction sets before calling
        ' this method.
        Dim newAlert As New ExecutionAlert
        newAlert.AlertStartDate = DateTime.Now
        newAlert.AlertType = ExecutionAlertType.ExecutionActionReceived
        newAlert.DateReceived = Date.Now
        newAlert.Execution_ID = Execution_ID
        newAlert.Institution = Source_Institution_ID
        newAlert.IsInternal = False
        ' The message is the resource text followed by the execution number that utils looks up
        ' from Execution_ID.
        newAlert.Message = Resources.GlobalResources.Action_Received_for_Execution_number & " " & utils.GetExecutionNumber(Me.Execution_ID)
        newAlert.SystemData = Me.id
        newAlert.CreateNew()

    End Function
    ''' <summary>
    ''' Stamps the Source_* fields from this record before serializing, because GetDataSet reads
    ''' those fields into row 0. After that, the receiver's copy points back to this action and
    ''' institution.
    ''' </summary>
    Private Function GetDataToSend() As DataSet
        Source_Action_ID = Me.id
        Source_DossierNumber = x_DossierNumber
        Source_ExecutionID = Execution_ID
        Source_ExecutionNumber = x_ExecutionNumber
        Source_Institution_ID = GetCurrentInstitutionID()
        Source_SolutionsDate = x_SolutionDate
        Source_SolutionsNumber = x_SolutionNumber

        '------------------------------------------------------
        Dim ds As DataSet = GetDataSet()
        ' The values fill the first two columns in order, _id and _N_ActionTypeID. For example, id
        ' 57 and institution 12 put 57 under _id and 12 under _N_ActionTypeID, and the receiving
        ' side reads them by position as column 0 and column 1 of row 1.
        ds.Tables(0).Rows.Add(Me.id, GetCurrentInstitutionID)
        Return ds
    End Function
    ''' <summary>
    ''' Defines the transfer columns that both GetDataSet and SetDataSet address by name, on the
    ''' sending and receiving sides alike, so a rename must be made in all three places.
    ''' penalfine_currency is a String column although Currency_ID is assigned from it.
    ''' </summary>
    Public Function GetDataSetSchema() As DataSet
        Dim dsTransfer As New DataSet
        dsTransfer.Tables.Add()
        dsTransfer.Tables(0).Columns.Add("_id", GetType(Long))
        dsTransfer.Tables(0).Columns.Add("_N_ActionTypeID", GetType(Integer))
        dsTransfer.Tables(0).Columns.Add("_ActionDate", GetType(Date))
        dsTransfer.Tables(0).Columns.Add("_ActionEndDate", GetType(Date))
        dsTransfer.Tables(0).Columns.Add("_WarrantNumber", GetType(String))
        dsTransfer.Tables(0).Columns.Add("_PreviousSolution", GetType(String))
        dsTransfer.Tables(0).Columns.Add("_DeductionPeriod", GetType(String))
        dsTransfer.Tables(0).Columns.Add("_Observations", GetType(String))
        dsTransfer.Tables(0).Columns.Add("_SolutionInstitution_ID", GetType(Integer))
        dsTransfer.Tables(0).Columns.Add("imprisonment_years", GetType(Short))
        dsTransfer.Tables(0).Columns.Add("imprisonment_months", GetType(Short))
        dsTransfer.Tables(0).Columns.Add("imprisonment_days", GetType(Short))

        dsTransfer.Tables(0).Columns.Add("suspension_period_years", GetType(Short))
        dsTransfer.Tables(0).Columns.Add("suspension_period_months", GetType(Short))
        dsTransfer.Tables(0).Columns.Add("suspension_period_days", GetType(Short))


        dsTransfer.Tables(0).Columns.Add("penalfine_value", GetType(Decimal))
        dsTransfer.Tables(0).Columns.Add("penalfine_currency", GetType(String))

        '--------------------------------------
        'partea de mirror
        dsTransfer.Tables(0).Columns.Add("_Source_ExecutionNumber", GetType(Long))
        dsTransfer.Tables(0).Columns.Add("_Dest_Institution_ID", GetType(Integer))
        dsTransfer.Tables(0).Columns.Add("_Dest_SolutionsNumber", GetType(String))
        dsTransfer.Tables(0).Columns.Add("_Dest_SolutionsDate", GetType(Date))
        dsTransfer.Tables(0).Columns.Add("_Dest_ExecutionNumber", GetType(Long))
        dsTransfer.Tables(0).Columns.Add("_Dest_DossierNumber", GetType(String))
        'admin stuff
        dsTransfer.Tables(0).Columns.Add("_Source_Action_ID", GetType(Long))
        dsTransfer.Tables(0).Columns.Add("_Source_ExecutionID", GetType(Long))
        dsTransfer.Tables(0).Columns.Add("_Source_Institution_ID", GetType(Integer))
        dsTransfer.Tables(0).Columns.Add("_Source_SolutionsNumber", GetType(String))
        dsTransfer.Tables(0).Columns.Add("_Source_SolutionsDate", GetType(Date))
        dsTransfer.Tables(0).Columns.Add("_Source_DossierNumber", GetType(String))
        Return dsTransfer
    End Function
    ''' <summary>
    ''' Turns DBNull into Nothing before assignment. Nullable properties then become empty, while
    ''' Integer and Long properties such as N_ActionTypeID or Dest_ExecutionNumber become 0.
    ''' </summary>
    Protected Function GetSafeValue(ByVal value As Object) As Object
        If value Is DBNull.Value Then Return Nothing
        Return value
    End Function
    ''' <summary>
    ''' Reads only row 0 and never _id, so a received action gets its own id from the create
    ''' procedure's output rather than the sender's id. Row 1, the routing row, is left for
    ''' ReceiveAction to read.
    ''' </summary>
    Public Sub SetDataSet(ByRef ds As DataSet)
        N_ActionTypeID = GetSafeValue(ds.Tables(0).Rows(0)("_N_ActionTypeID"))
        ActionDate = GetSafeValue(ds.Tables(0).Rows(0)("_ActionDate"))
        ActionEndDate = GetSafeValue(ds.Tables(0).Rows(0)("_ActionEndDate"))
        WarrantNumber = GetSafeValue(ds.Tables(0).Rows(0)("_WarrantNumber"))
        PreviousSolution = GetSafeValue(ds.Tables(0).Rows(0)("_PreviousSolution"))
        DeductionPeriod = GetSafeValue(ds.Tables(0).Rows(0)("_DeductionPeriod"))
        Observations = GetSafeValue(ds.Tables(0).Rows(0)("_Observations"))
        SolutionInstitution_ID = GetSafeValue(ds.Tables(0).Rows(0)("_SolutionInstitution_ID"))
        Imprisonment_Period.Years = GetSafeValue(ds.Tables(0).Rows(0)("imprisonment_years"))
        Imprisonment_Period.Months = GetSafeValue(ds.Tables(0).Rows(0)("imprisonment_months"))
        Imprisonment_Period.Days = GetSafeValue(ds.Tables(0).Rows(0)("imprisonment_days"))

        SuspensionPeriod.Years = GetSafeValue(ds.Tables(0).Rows(0)("suspension_period_years"))
        SuspensionPeriod.Months = GetSafeValue(ds.Tables(0).Rows(0)("suspension_period_months"))
        SuspensionPeriod.Days = GetSafeValue(ds.Tables(0).Rows(0)("suspension_period_days"))

        PenalFine.Ammount = GetSafeValue(ds.Tables(0).Rows(0)("penalfine_value"))
        PenalFine.Currency_ID = GetSafeValue(ds.Tables(0).Rows(0)("penalfine_currency"))

        '------------------------------------------------------
        'mirror
        Source_ExecutionNumber = GetSafeValue(ds.Tables(0).Rows(0)("_Source_ExecutionNumber"))
        Dest_Institution_ID = GetSafeValue(ds.Tables(0).Rows(0)("_Dest_Institution_ID"))
        Dest_SolutionsNumber = GetSafeValue(ds.Tables(0).Rows(0)("_Dest_SolutionsNumber"))
        Dest_SolutionsDate = GetSafeValue(ds.Tables(0).Rows(0)("_Dest_SolutionsDate"))
        Dest_ExecutionNumber = GetSafeValue(ds.Tables(0).Rows(0)("_Dest_ExecutionNumber"))
        Dest_DossierNumber = GetSafeValue(ds.Tables(0).Rows(0)("_Dest_DossierNumber"))

        Source_Action_ID = GetSafeValue(ds.Tables(0).Rows(0)("_Source_Action_ID"))
        Source_ExecutionID = GetSafeValue(ds.Tables(0).Rows(0)("_Source_ExecutionID"))
        Source_Institution_ID = GetSafeValue(ds.Tables(0).Rows(0)("_Source_Institution_ID"))
        Source_SolutionsNumber = GetSafeValue(ds.Tables(0).Rows(0)("_Source_SolutionsNumber"))
        Source_SolutionsDate = GetSafeValue(ds.Tables(0).Rows(0)("_Source_SolutionsDate"))
        Source_DossierNumber = GetSafeValue(ds.Tables(0).Rows(0)("_Source_DossierNumber"))

    End Sub
    ''' <summary>
    ''' Creates the schema and a single row, then copies each field into its column. Empty Nullable
    ''' values become DBNull, which SetDataSet on the other end turns back into Nothing; for
    ''' example, an unset ActionDate leaves as DBNull and arrives as Nothing.
    ''' </summary>
    Public Function GetDataSet() As DataSet
        Dim dsProc As DataSet = GetDataSetSchema()
        ' The row must be added before the Rows(0) assignments below, which would otherwise fail
        ' on an empty table.
        dsProc.Tables(0).Rows.Add(dsProc.Tables(0).NewRow()) ' add the first row of data
        ' main entity
        ' mirror structures
        dsProc.Tables(0).Rows(0)("_id") = Me._id
        dsProc.Tables(0).Rows(0)("_N_ActionTypeID") = Me._N_ActionTypeID
        dsProc.Tables(0).Rows(0)("_ActionDate") = IIf(_ActionDate.HasValue, _ActionDate, DBNull.Value)
        dsProc.Tables(0).Rows(0)("_ActionEndDate") = IIf(_ActionEndDate.HasValue, _ActionEndDate, DBNull.Value)
        dsProc.Tables(0).Rows(0)("_WarrantNumber") = Me._WarrantNumber
        dsProc.Tables(0).Rows(0)("_PreviousSolution") = Me._PreviousSolution
        dsProc.Tables(0).Rows(0)("_DeductionPeriod") = Me._DeductionPeriod
        dsProc.Tables(0).Rows(0)("_Observations") = Me._Observations
        dsProc.Tables(0).Rows(0)("_SolutionInstitution_ID") = SolutionInstitution_ID

        dsProc.Tables(0).Rows(0)("imprisonment_years") = IIf(Imprisonment_Period.Years.HasValue, Imprisonment_Period.Years, DBNull.Value)
        dsProc.Tables(0).Rows(0)("imprisonment_months") = IIf(Imprisonment_Period.Months.HasValue, Imprisonment_Period.Months, DBNull.Value)
        dsProc.Tables(0).Rows(0)("imprisonment_days") = IIf(Imprisonment_Period.Days.HasValue, Imprisonment_Period.Days, DBNull.Value)
        dsProc.Tables(0).Rows(0)("suspension_period_years") = IIf(SuspensionPeriod.Years.HasValue, SuspensionPeriod.Years, DBNull.Value)
        dsProc.Tables(0).Rows(0)("suspension_period_months") = IIf(SuspensionPeriod.Months.HasValue, SuspensionPeriod.Months, DBNull.Value)
        dsProc.Tables(0).Rows(0)("suspension_period_days") = IIf(SuspensionPeriod.Days.HasValue, SuspensionPeriod.Days, DBNull.Value)
        dsProc.Tables(0).Rows(0)("penalfine_value") = IIf(PenalFine.Ammount.HasValue, PenalFine.Ammount, DBNull.Value)
        ' The currency is assigned as it is, without the HasValue check that the nullable columns
        ' around it use.
        dsProc.Tables(0).Rows(0)("penalfine_currency") = PenalFine.Currency_ID

        ' Execution numbers are non-nullable Long values, so they are copied directly and an unset
        ' one travels as 0.
        dsProc.Tables(0).Rows(0)("_Source_ExecutionNumber") = _Source_ExecutionNumber
        dsProc.Tables(0).Rows(0)("_Dest_Institution_ID") = IIf(_Dest_Institution_ID.HasValue, _Dest_Institution_ID, DBNull.Value)
        dsProc.Tables(0).Rows(0)("_Dest_SolutionsNumber") = _Dest_SolutionsNumber
        dsProc.Tables(0).Rows(0)("_Dest_SolutionsDate") = IIf(_Dest_SolutionsDate.HasValue, _Dest_SolutionsDate, DBNull.Value)
        dsProc.Tables(0).Rows(0)("_Dest_ExecutionNumber") = _Dest_ExecutionNumber
        dsProc.Tables(0).Rows(0)("_Dest_DossierNumber") = _Dest_DossierNumber

        dsProc.Tables(0).Rows(0)("_Source_Action_ID") = IIf(_Source_Action_ID.HasValue, _Source_Action_ID, DBNull.Value)
        dsProc.Tables(0).Rows(0)("_Source_ExecutionID") = IIf(_Source_ExecutionID.HasValue, _Source_ExecutionID, DBNull.Value)
        dsProc.Tables(0).Rows(0)("_Source_Institution_ID") = IIf(_Source_Institution_ID.HasValue, _Source_Institution_ID, DBNull.Value)
        dsProc.Tables(0).Rows(0)("_Source_SolutionsNumber") = _Source_SolutionsNumber
        dsProc.Tables(0).Rows(0)("_Source_SolutionsDate") = IIf(_Source_SolutionsDate.HasValue, _Source_SolutionsDate, DBNull.Value)
        dsProc.Tables(0).Rows(0)("_Source_DossierNumber") = _Source_DossierNumber
        Return dsProc
    End Function
End Class
