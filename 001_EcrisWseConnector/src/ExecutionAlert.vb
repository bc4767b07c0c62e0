Imports Microsoft.VisualBasic
Imports Resources

''' <summary>
''' Holds one alert row tied to an execution and persists it: Load reads the view
''' v_Executions_Penal_Alerts through a SELECT built from GetColumns, while CreateNew, Modify,
''' Delete and SetReadedState each call their own stored procedure. IsReaded, DateReaded,
''' ReadedByUserID and DateCreated have no setters. All four change only through Load, and all but
''' DateCreated also through SetReadedState.
''' </summary>
Public Class ExecutionAlert
    Inherits ExecutionBaseObject

    Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Only the ID is stored, and nothing is read from the database until Load is called; VB runs
    ''' the base class's parameterless constructor implicitly here.
    ''' </summary>
    Sub New(ByVal id As Long)
        Me._ID = id
    End Sub

#Region "Properties"

    Private _ID As Long
    Public Property ID() As Long
        Get
            Return _ID
        End Get
        Set(ByVal value As Long)
            _ID = value
        End Set
    End Property

    Private _Institution As Nullable(Of Integer)
    Public Property Institution() As Nullable(Of Integer)
        Get
            Return _Institution
        End Get
        Set(ByVal value As Nullable(Of Integer))
            _Institution = value
        End Set
    End Property

    Private _Message As String
    Public Property Message() As String
        Get
            Return _Message
        End Get
        Set(ByVal value As String)
            _Message = value
        End Set
    End Property

    Private _IsInternal As Boolean
    Public Property IsInternal() As Boolean
        Get
            Return _IsInternal
        End Get
        Set(ByVal value As Boolean)
            _IsInternal = value
        End Set
    End Property

    Private _IsReaded As Boolean
    Public ReadOnly Property IsReaded() As Boolean
        Get
            Return _IsReaded
        End Get
    End Property

    Private _DateCreated As DateTime
    Public ReadOnly Property DateCreated() As DateTime
        Get
            Return _DateCreated
        End Get
    End Property

    Private _DateReaded As Nullable(Of DateTime)
    Public ReadOnly Property DateReaded() As Nullable(Of DateTime)
        Get
            Return _DateReaded
        End Get
    End Property

    Private _DateReceived As Nullable(Of DateTime)
    Public Property DateReceived() As Nullable(Of DateTime)
        Get
            Return _DateReceived
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _DateReceived = value
        End Set
    End Property

    Private _DateOfExparation As Nullable(Of DateTime)
    Public Property DateOfExparation() As Nullable(Of DateTime)
        Get
            Return _DateOfExparation
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            _DateOfExparation = value
        End Set
    End Property

    Private _AlertStartDate As DateTime
    Public Property AlertStartDate() As DateTime
        Get
            Return _AlertStartDate
        End Get
        Set(ByVal value As DateTime)
            _AlertStartDate = value
        End Set
    End Property

    Private _AlertType As ExecutionAlertType
    Public Property AlertType() As ExecutionAlertType
        Get
            Return _AlertType
        End Get
        Set(ByVal value As ExecutionAlertType)
            _AlertType = value
        End Set
    End Property

    Private _ReadedByUserID As Nullable(Of Long)
    Public ReadOnly Property ReadedByUserID() As Nullable(Of Long)
        Get
            Return _ReadedByUserID
        End Get
    End Property

    Private _SystemData As String
    Public Property SystemData() As String
        Get
            Return _SystemData
        End Get
        Set(ByVal value As String)
            _SystemData = value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Fills Message only when it is null or empty, so a message already set by CreateNew, Load or
    ''' the setter is kept. Six alert types take their text from GlobalResources and the four
    ''' warrant types use fixed literals; any other AlertType leaves Message unchanged.
    ''' </summary>
    Public Sub SetMessageFromAlertType()
        If String.IsNullOrEmpty(Me._Message) Then
            Select Case Me._AlertType
                Case ExecutionAlertType.AttackPeriod : Me._Message = Resources.GlobalResources.Attack_Period_Elapsed
                Case ExecutionAlertType.ExecutionActionReceived : Me._Message = Resources.GlobalResources.Execution_actio_received
                Case ExecutionAlertType.SupervisionRequestPeriodEnd : Me._Message = Resources.GlobalResources.Supervision_period_has_elapsed
                Case ExecutionAlertType.SupervisionRequestPersonAttended : Me._Message = Resources.GlobalResources.Person_attended_in_the_probation_office
                Case ExecutionAlertType.SupervisionRequestPersonDoesNotObserve : Me._Message = Resources.GlobalResources.Person_does_not_observe_his_obligations
                Case ExecutionAlertType.SupervisionRequestPersonNOTAttended : Me._Message = Resources.GlobalResources.Person_not_attended_in_the_probation_office

                Case ExecutionAlertType.WarrantPersonReleased : Me._Message = "Persoana a fost liberată din penitenciar"
                Case ExecutionAlertType.WarrantRequest : Me._Message = "Cerere mandat"
                Case ExecutionAlertType.WarrantIsEnforced : Me._Message = "Mandatul este pus  în executare"
                Case ExecutionAlertType.WarrantHardCopyConfirmation : Me._Message = "Confirmare de primire a mandatului"
            End Select
        End If
    End Sub

#Region "Alert Management Methods"

    Public Sub Load()
        Me.Load(Me.ID)
    End Sub

    ''' <summary>
    ''' Reads the row whose id equals alertID and overwrites every field named in GetColumns, so the
    ''' column names read below must stay in step with that list. When no row matches, an
    ''' ApplicationException is thrown before any field is touched, so the object keeps its earlier
    ''' values.
    ''' </summary>
    Public Sub Load(ByVal alertID As Long)
        Dim sql As New CSQL_sql
        sql.Open("SELECT " & Me.GetColumns() & " FROM v_Executions_Penal_Alerts WHERE id=" & alertID)

        If sql.EOF() Then
            Throw New ApplicationException("INVALID ALERT ID PROVIDED!")
        Else
            Me._AlertStartDate = sql.Da("AlertStartDate")
            Me._Message = sql.Da("Message")
            ' AlertType goes through its property setter, while the other values are written
            ' straight into the backing fields.
            Me.AlertType = sql.Da("AlertType")
            Me._DateCreated = sql.Da("DateCreated")

            Me._DateOfExparation = CType(sql.Da("DateOfExparation"), Nullable(Of DateTime))
            Me._DateReaded = CType(sql.Da("DateReaded"), Nullable(Of DateTime))
            Me._DateReceived = CType(sql.Da("DateReceived"), Nullable(Of DateTime))
            Me._ReadedByUserID = CType(sql.Da("ReadedByUserID"), Nullable(Of Long))

            ' _Execution_ID comes from ExecutionBaseObject; Load and CreateNew are the places in
            ' this class that fill it.
            Me._Execution_ID = sql.Da("ExecutionID")
            Me._ID = sql.Da("id")
            Me._Institution = CType(sql.Da("Institution"), Nullable(Of Integer))
            Me._IsInternal = sql.Da("IsInternal")
            Me._IsReaded = sql.Da("IsReaded")
            Me._SystemData = sql.Da("SystemData")
        End If
    End Sub

    ''' <summary>
    ''' Sends only id, Message, the three read-state values, DateOfExparation and AlertStartDate to
    ''' Executions_Penal_Alerts_Modify; Institution, IsInternal, DateReceived, AlertType and
    ''' SystemData are not passed. Message is declared with length 255, and the method returns
    ''' whatever stp.Run yields.
    ''' </summary>
    Public Function Modify() As Integer
        Dim stp As New CStoredProcSQL("Executions_Penal_Alerts_Modify")
        stp.AddRetVal()

        stp.AddBigIntAsID("id", Me.ID)
        stp.AddVarChar("Message", Me.Message, 255)
        stp.AddBoolean("IsReaded", Me.IsReaded)
        stp.AddSmallDateTime("DateReaded", Me.DateReaded)
        stp.AddSmallDateTime("DateOfExparation", Me.DateOfExparation)
        stp.AddSmallDateTime("AlertStartDate", Me.AlertStartDate)
        stp.AddBigIntAsID("ReadedByUserID", Me.ReadedByUserID)

        Return stp.Run()
    End Function

    ''' <summary>
    ''' Copies the arguments onto the object through its properties, then calls the parameterless
    ''' CreateNew and drops its integer result. Because the arguments are plain Integer and
    ''' DateTime, Institution, DateReceived and DateOfExparation always carry a value on this path.
    ''' </summary>
    Public Sub CreateNew(ByVal InstitutionID As Integer, ByVal ExecutionID As Long, ByVal Message As String, ByVal IsInternal As Boolean, ByVal DateReceived As DateTime, ByVal DateOfExparation As DateTime, ByVal AlertStartDate As DateTime, ByVal AlertType As ExecutionAlertType, ByVal SystemData As String)
        Me._Execution_ID = ExecutionID
        Me.Institution = InstitutionID
        Me.Message = Message
        Me.IsInternal = IsInternal
        Me.DateReceived = DateReceived
        Me.DateOfExparation = DateOfExparation
        Me.AlertStartDate = AlertStartDate
        Me.AlertType = AlertType
        Me.SystemData = SystemData
        Me.CreateNew()
    End Sub

    ''' <summary>
    ''' Inserts from the current property values, so they must be set first, either directly or
    ''' through the overload above. Message and SystemData are both declared as 255-character
    ''' VarChar parameters, AlertType is passed as its integer value, and the result of Run is
    ''' converted with CInt.
    ''' </summary>
    Public Function CreateNew() As Integer
        Dim stp As New CStoredProcSQL("Executions_Penal_Alerts_Create")
        stp.AddRetVal()

        stp.AddBigIntAsID("ExecutionID", Me.Execution_ID)
        stp.AddIntAsID("InstitutionID", Me.Institution)
        stp.AddVarChar("Message", Me.Message, 255)
        stp.AddBoolean("IsInternal", Me.IsInternal)
        stp.AddSmallDateTime("DateReceived", Me.DateReceived)
        stp.AddSmallDateTime("DateOfExparation", Me.DateOfExparation)
        stp.AddSmallDateTime("AlertStartDate", Me.AlertStartDate)
        stp.AddInt("AlertType", Me.AlertType)
        stp.AddVarChar("SystemData", Me.SystemData, 255)

        Dim objResult As Object = stp.Run()
        Return CInt(objResult)
    End Function

    ''' <summary>
    ''' Deletes the row for the ID this object currently holds; the integer returned by the overload
    ''' is discarded.
    ''' </summary>
    Public Sub Delete()
        Me.Delete(Me.ID)
    End Sub

    Public Function Delete(ByVal alertID As Long) As Integer
        Dim stp As New CStoredProcSQL("Executions_Penal_Alerts_Delete")
        stp.AddRetVal()

        stp.AddBigIntAsID("id", alertID)

        Return stp.Run()
    End Function

    ''' <summary>
    ''' Column list for Load's SELECT; each name here is read back by name in Load. The last entry
    ''' has no trailing comma, so the list closes the column list right before Load's FROM.
    ''' </summary>
    Protected Function GetColumns() As String
        Dim cols As New Text.StringBuilder
        cols.Append("id, ")
        cols.Append("Institution, ")
        cols.Append("Message, ")
        cols.Append("ExecutionID, ")
        cols.Append("IsInternal, ")
        cols.Append("IsReaded, ")
        cols.Append("DateCreated, ")
        cols.Append("DateReaded, ")
        cols.Append("DateReceived, ")
        cols.Append("AlertStartDate, ")
        cols.Append("DateOfExparation, ")
        cols.Append("ReadedByUserID, ")
        cols.Append("AlertType, ")
        cols.Append("SystemData ")

        Return cols.ToString()
    End Function

    ''' <summary>
    ''' If the alert is already read, this returns 0 without calling the stored procedure, so a call
    ''' has an effect only while IsReaded is False. The parameter shadows the property, which is why
    ''' the property is reached through Me. Example: SetReadedState(True) sends IsReaded=True,
    ''' DateReaded=DateTime.Now and ReadedByUserID=Utilities.User_ID, while SetReadedState(False)
    ''' sends False with both values empty.
    ''' </summary>
    Public Function SetReadedState(ByVal IsReaded As Boolean) As Integer
        If Me.IsReaded Then Return 0

        Dim dReaded As Nullable(Of DateTime)
        Dim uid As Nullable(Of Long)

        If IsReaded Then
            dReaded = DateTime.Now
            uid = Utilities.User_ID
        Else
            dReaded = Nothing
            uid = Nothing
        End If

        Dim stp As New CStoredProcSQL("Executions_Penal_Alerts_ReadedState")
        stp.AddRetVal()

        stp.AddBigIntAsID("id", Me.ID)
        stp.AddBoolean("IsReaded", IsReaded)
        stp.AddSmallDateTime("DateReaded", dReaded)
        stp.AddBigIntAsID("ReadedByUserID", uid)

        ' The fields are updated only after Run returns, so if Run throws, the object keeps its
        ' previous read state.
        Dim result As Integer = stp.Run()
        Me._IsReaded = IsReaded
        Me._DateReaded = dReaded
        Me._ReadedByUserID = uid
        Return result

    End Function

#End Region

End Class
