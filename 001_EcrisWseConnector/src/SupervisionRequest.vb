' Builds, sends and tracks a court's supervision request to a probation office for one penal
' execution, and records the probation office's replies to it. A request is keyed by the execution
' ID: Load reads the stored row or, when none exists, takes the probation office from the
' execution's own data. SendSupervisionRequest then assembles a DataSet of person, court,
' probation, offence and sentence tables, creates or resets the request row and hands the data to
' the notification transport. Shared Receive methods are entry points for incoming probation
' messages: each rebuilds the object with Load, changes one flag and its date, writes the row back
' and, for outcome messages, raises an execution alert. Load also composes the HTML-like status
' text shown to court staff.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.SqlClient
Imports DataTransferUtilities
Imports ECRIS.Court.Entities
Imports ECRIS.Court.BusinessLogic
Imports System.Collections.Generic
Imports Resources

Public Class SupervisionRequest
    ''' <summary>
    ''' Set only by Load: True when a row with this execution ID was found, False otherwise.
    ''' </summary>
    Private _RequestExists As Boolean
    ''' <summary>
    ''' Built by Load from the outcome flags, with "&lt;br /&gt;" between entries; it stays Nothing
    ''' until Load finds a row.
    ''' </summary>
    Public Message As String
    ''' <summary>
    ''' Text for s_NotificationStatus, filled by Load through NotificationStatusUtils.GetMessage
    ''' when the row exists.
    ''' </summary>
    Public StatusMessage As String

    ''' <summary>
    ''' Holds the execution ID. The request row uses the same value as its key, so there is at most
    ''' one request per execution.
    ''' </summary>
    Public ID As Long
    Private _ProbationOfficeName As String
    Public ProbationOfficeID As Integer
    ''' <summary>
    ''' The v_ fields mirror what the probation office reports back. Nullable ones stay empty until
    ''' the matching notification arrives, and each date goes with the flag above it.
    ''' </summary>
    Public v_PersonAttended? As Boolean
    Public v_DatePersonAttended? As DateTime
    Public v_PersonDoesNotObserveObligations As Boolean = False
    Public v_DatePersonDoesNotObserveObligations? As DateTime
    Public v_SupervisionPeriodHasEnded As Boolean = False
    Public v_DateSupervisionPeriodHasEnded? As DateTime
    Public s_CourtsUserID As Long
    ''' <summary>
    ''' Stays Date.MinValue until Load reads a stored row; SystemInfoMessage uses that value to mean
    ''' the request was never sent.
    ''' </summary>
    Public s_DateSended As DateTime
    Public s_NotificationStatus As NotificationStatus
    Public v_ProbationRecordID? As Integer

    ''' <summary>
    ''' The constructor
    ''' </summary>
    ''' <param name="execution_id">The ExecutionID</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal execution_id As Long)
        ' Only stores the key. No data is read until Load is called, which every shared Receive
        ' method and UpdateSupervisionOutgoingTransferStatus do straight after construction.
        MyBase.New()

        Me.ID = execution_id
    End Sub
    ''' <summary>
    ''' System info - probation office, when the request was sended and can be visible by accused person
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SystemInfoMessage() As String
        Get
            ' Joins the office line and the request-date line with "<br />" only when both are
            ' present. Example: office name set and s_DateSended set gives "<office
            ' prefix><name><br /><date prefix><short date>"; with only the date it gives just the
            ' date line.
            Dim str As String = String.Empty

            If Not String.IsNullOrEmpty(Me.ProbationOfficeName) Then
                str += GlobalResources.Probation_Office & Me.ProbationOfficeName
            End If

            ' Date.MinValue is the default of an unloaded or never-sent request, so the date line
            ' is left out in that case.
            If Me.s_DateSended <> Date.MinValue Then
                If Not String.IsNullOrEmpty(str) Then str += "<br />"
                str += GlobalResources.Date_of_request + Me.s_DateSended.ToShortDateString()
            End If

            Return str
        End Get
    End Property

    ''' <summary>
    ''' Name of the probation office - available after loading
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ProbationOfficeName() As Object
        Get
            ' Filled only by Load when the request row exists. It is Nothing otherwise, which
            ' makes SystemInfoMessage skip the office line.
            Return Me._ProbationOfficeName
        End Get
    End Property

#Region "Incoming Consequences Actions"
#Region "Receive"
    ''' <summary>
    ''' Called by Web Service. Received Probation confirmation notification
    ''' </summary>
    ''' <param name="ds">The transfered data</param>
    ''' <remarks></remarks>
    Public Shared Function ReceiveConfirmation(ByVal ds As DataSet) As Integer
        ' Any failure, such as a missing table or column or a value that cannot be converted, is
        ' caught and logged rather than passed back to the web service caller.
        Try
            Dim execution_id As Long
            Dim confirmationMess As String = String.Empty
            Dim NotificationResultDate As DateTime
            Dim input_id As Long
            Dim probation_office_id As Integer
            Dim status As Boolean

            ' Get info from the received data
            GetResponceData(execution_id, status, probation_office_id, input_id, NotificationResultDate, confirmationMess, ds)

            ' Load runs first so the object carries the stored office, status and record data.
            ' Only the fields set below change before the confirmation update.
            Dim newRequest As New SupervisionRequest(execution_id)
            newRequest.Load()

            ' A True status from the probation side marks the request as processed there; False
            ' still counts as a received confirmation, but not processed.
            If status = True Then
                newRequest.s_NotificationStatus = NotificationStatus.ConfirmedAndProcessed ' Received confirmation
            Else
                newRequest.s_NotificationStatus = NotificationStatus.ConfirmedButNOTProcessed ' Received confirmation
            End If

            newRequest.ProbationOfficeID = probation_office_id
            ' The probation-side record ID comes from the message's pobation_record_id column. It
            ' lets later messages be tied to the record held by the probation office.
            newRequest.v_ProbationRecordID = input_id

            ' Update DB
            newRequest.UpdateConfirmedDBData()

        Catch ex As System.Exception
            PageBase.Log_Generic_Error("Incoming Supervision Request Confirmation Notification", ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Gets the info from the received data
    ''' </summary>
    ''' <param name="id">Execution_ID</param>
    ''' <param name="status">True or False</param>
    ''' <param name="message">Message from Probation</param>
    ''' <param name="probationID">Id probation</param>
    ''' <param name="pobation_record_id">ID of the object record in Probation</param>
    ''' <param name="notif_date">Date of notification. Date of execution in probation</param>
    ''' <param name="ds"></param>
    ''' <remarks></remarks>
    Protected Shared Sub GetResponceData(ByRef id As Long, ByRef status As Boolean, ByRef probationID As Integer, ByRef pobation_record_id As Long, ByRef notif_date As DateTime, ByRef message As String, ByVal ds As DataSet)
        ' Every value is read from the first row of the first table, so the incoming DataSet must
        ' have at least one table with one row. The values are converted implicitly into the ByRef
        ' targets, and a DBNull in a numeric, boolean or date column makes the conversion throw;
        ' the calling Receive methods catch and log that.
        id = ds.Tables(0).Rows(0).Item("execution_id")
        status = ds.Tables(0).Rows(0).Item("status")
        probationID = ds.Tables(0).Rows(0).Item("probation_office_id")
        pobation_record_id = ds.Tables(0).Rows(0).Item("pobation_record_id")
        notif_date = ds.Tables(0).Rows(0).Item("notif_date")
        message = ds.Tables(0).Rows(0).Item("message")
    End Sub

    ''' <summary>
    ''' Called by Web Service. Received Probation notification - IsPersonAttended
    ''' </summary>
    ''' <param name="ds">The transfered data</param>
    ''' <remarks></remarks>
    Public Shared Function ReceivePersonAttended(ByVal ds As DataSet) As Integer
        ' Same pattern as the other Receive methods: unpack, Load, set one outcome field with the
        ' probation-side date, write the full row, then raise an alert.
        Try
            Dim execution_id As Long
            Dim confirmationMess As String = String.Empty
            Dim NotificationResultDate As DateTime
            Dim input_id As Long
            Dim probation_office_id As Integer
            Dim status As Boolean

            ' Get info from the received data
            GetResponceData(execution_id, status, probation_office_id, input_id, NotificationResultDate, confirmationMess, ds)

            Dim newRequest As New SupervisionRequest(execution_id)
            ' Load is needed before UpdateRequest because UpdateRequest writes every v_ and s_
            ' column. Without it, flags set by earlier notifications would be overwritten with
            ' defaults.
            newRequest.Load()
            newRequest.v_PersonAttended = True
            newRequest.v_DatePersonAttended = NotificationResultDate

            ' The alert is created only when the stored procedure returns 0, so a failed update
            ' raises no alert.
            If newRequest.UpdateRequest() Then
                Dim _Alert As New ExecutionAlert
                _Alert.Execution_ID = execution_id
                ' The alert's institution is the probation office named in the incoming message,
                ' not the one stored on the request.
                _Alert.Institution = probation_office_id
                _Alert.IsInternal = False
                ' The alert starts at receipt time on the court side, while the probation date
                ' goes into v_DatePersonAttended.
                _Alert.DateReceived = DateTime.Now
                _Alert.AlertStartDate = _Alert.DateReceived
                _Alert.AlertType = ExecutionAlertType.SupervisionRequestPersonAttended
                _Alert.SetMessageFromAlertType()

                _Alert.CreateNew()
            End If
        Catch ex As System.Exception
            PageBase.Log_Generic_Error("Supervision Request - PersonAttended Notification", ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Called by Web Service. Received Probation notification - IsPersonNOTAttended
    ''' </summary>
    ''' <param name="ds">The transfered data</param>
    ''' <remarks></remarks>
    Public Shared Function ReceivePersonNotAttended(ByVal ds As DataSet) As Integer
        Try
            Dim execution_id As Long
            Dim confirmationMess As String = String.Empty
            Dim NotificationResultDate As DateTime
            Dim input_id As Long
            Dim probation_office_id As Integer
            Dim status As Boolean

            ' Get info from the received data
            GetResponceData(execution_id, status, probation_office_id, input_id, NotificationResultDate, confirmationMess, ds)

            Dim newRequest As New SupervisionRequest(execution_id)
            newRequest.Load()
            ' Unlike ReceivePersonAttended, this sets the nullable flag to False rather than
            ' leaving it empty. Load later turns that into the "did not attend" line of Message.
            newRequest.v_PersonAttended = False
            newRequest.v_DatePersonAttended = NotificationResultDate

            If newRequest.UpdateRequest() Then
                Dim _Alert As New ExecutionAlert
                _Alert.Execution_ID = execution_id
                _Alert.Institution = probation_office_id
                _Alert.IsInternal = False
                _Alert.DateReceived = DateTime.Now
                _Alert.AlertStartDate = _Alert.DateReceived
                _Alert.AlertType = ExecutionAlertType.SupervisionRequestPersonNOTAttended
                _Alert.SetMessageFromAlertType()

                _Alert.CreateNew()
            End If
        Catch ex As System.Exception
            PageBase.Log_Generic_Error("Supervision Request - Person NOT Attended Notification", ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Called by Web Service. Received Probation notification - PersonDoesNotObserve
    ''' </summary>
    ''' <param name="ds">The transfered data</param>
    ''' <remarks></remarks>
    Public Shared Function ReceivePersonDoesNotObserve(ByVal ds As DataSet) As Integer
        Try
            Dim execution_id As Long
            Dim confirmationMess As String = String.Empty
            Dim NotificationResultDate As DateTime
            Dim input_id As Long
            Dim probation_office_id As Integer
            Dim status As Boolean

            ' Get info from the received data
            GetResponceData(execution_id, status, probation_office_id, input_id, NotificationResultDate, confirmationMess, ds)

            Dim newRequest As New SupervisionRequest(execution_id)
            newRequest.Load()
            ' Only this flag and its date change. Attendance and period-end values keep what Load
            ' read and are written back unchanged by UpdateRequest.
            newRequest.v_PersonDoesNotObserveObligations = True
            newRequest.v_DatePersonDoesNotObserveObligations = NotificationResultDate

            If newRequest.UpdateRequest() Then
                Dim _Alert As New ExecutionAlert
                _Alert.Execution_ID = execution_id
                _Alert.Institution = probation_office_id
                _Alert.IsInternal = False
                _Alert.DateReceived = DateTime.Now
                _Alert.AlertStartDate = _Alert.DateReceived
                _Alert.AlertType = ExecutionAlertType.SupervisionRequestPersonDoesNotObserve
                _Alert.SetMessageFromAlertType()

                _Alert.CreateNew()
            End If
        Catch ex As System.Exception
            PageBase.Log_Generic_Error("Supervision Request - Person Not Observe Notification", ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Called by Web Service. Received Probation notification - SupervisionPeriodHasEnded
    ''' </summary>
    ''' <param name="ds">The transfered data</param>
    ''' <remarks></remarks>
    Public Shared Function ReceivePeriodEnd(ByVal ds As DataSet) As Integer
        Try
            Dim execution_id As Long
            Dim confirmationMess As String = String.Empty
            Dim NotificationResultDate As DateTime
            Dim input_id As Long
            Dim probation_office_id As Integer
            Dim status As Boolean

            ' Get info from the received data
            GetResponceData(execution_id, status, probation_office_id, input_id, NotificationResultDate, confirmationMess, ds)

            Dim newRequest As New SupervisionRequest(execution_id)
            newRequest.Load()
            ' Marks the end of supervision. Load later adds the period-ended line as the last
            ' entry of Message.
            newRequest.v_SupervisionPeriodHasEnded = True
            newRequest.v_DateSupervisionPeriodHasEnded = NotificationResultDate

            If newRequest.UpdateRequest() = True Then
                Dim _Alert As New ExecutionAlert
                _Alert.Execution_ID = execution_id
                _Alert.Institution = probation_office_id
                _Alert.IsInternal = False
                _Alert.DateReceived = DateTime.Now
                _Alert.AlertStartDate = _Alert.DateReceived
                _Alert.AlertType = ExecutionAlertType.SupervisionRequestPeriodEnd
                _Alert.SetMessageFromAlertType()

                _Alert.CreateNew()
            End If
        Catch ex As System.Exception
            PageBase.Log_Generic_Error("Supervision Request - Period End Notification", ex.ToString)
        End Try
    End Function
#End Region
#End Region

#Region "Outgoing Consequences Actions"
    ''' <summary>
    ''' Update notification status for outgoing notification from DTS
    ''' </summary>
    ''' <param name="BodyData">Transfered data</param>
    ''' <param name="MetaData"></param>
    ''' <param name="status">New notification status</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UpdateSupervisionOutgoingTransferStatus(ByVal BodyData As clBodyData, ByVal MetaData As clMetaData, ByVal status As Integer) As Integer
        ' The execution ID is taken back from the dtInfoAboutAccused table that GetPersonData
        ' built for the outgoing request, so the body must still hold that table and at least one
        ' row.
        Dim id_execution As Long = BodyData.UnpackedDataSet.Tables("dtInfoAboutAccused").Rows(0).Item("id_execution")
        Dim Request As New SupervisionRequest(id_execution)
        Call Request.Load()

        'changing the status according to the feedback
        Call Request.UpdateOutgoingTransferStatus(Utilities.GetNotificationStatusFromTransferMechanism(status))
    End Function

    ''' <summary>
    ''' Sending Supervision Request
    ''' </summary>
    ''' <returns>True if the request studds was succesfully created</returns>
    ''' <remarks></remarks>
    Public Function SendSupervisionRequest() As Boolean
        ' 1. Create/Check the notification record
        If Me.ProbationOfficeID < 1 Then Return False
        ' The data is assembled before the request row is touched, so an exception while building
        ' it leaves the stored row as it was.
        Dim data As DataSet = Me.GetDataToSend() ' Get the notification data

        ' The status is set before CreateRequestRecord because the create branch stores
        ' Me.s_NotificationStatus in the new row.
        Me.s_NotificationStatus = NotificationStatus.Transfering
        ' Check and update when needed s_Request record for current supervision request
        If Me.CreateRequestRecord = True Then

            ' 2. Send notification
            Utilities.SendNotification(NotificationTypeLiterals.ExecutionSupervisionRequest, data, Me.ProbationOfficeID)
            ' True reflects only that the request row was created or reset. The result of
            ' SendNotification is not examined here.
            Return True
        Else
            Return False
        End If
    End Function

#Region "Update Records"
    ''' <summary>
    ''' Updates s_Request record for current supervision request
    ''' </summary>
    ''' <returns>True if succeed</returns>
    ''' <remarks></remarks>
    Protected Function UpdateRequest() As Boolean
        ' Writes the complete request row. Nullable fields that are empty are passed as they are
        ' to the parameter helpers, and a Run result of 0 is taken as success.
        Dim sql As New CStoredProcSQL("Executions_Penal_SupervisionRequest_Modify")

        sql.AddBigIntAsID("ID", Me.ID)
        sql.AddIntAsID("ProbationOfficeID", Me.ProbationOfficeID)

        sql.AddInt("v_ProbationRecordID", Me.v_ProbationRecordID)
        sql.AddBoolean("v_PersonAttended", Me.v_PersonAttended)
        sql.AddSmallDateTime("v_DatePersonAttended", Me.v_DatePersonAttended)
        sql.AddBoolean("v_PersonDoesNotObserveObligations", Me.v_PersonDoesNotObserveObligations)
        sql.AddSmallDateTime("v_DatePersonDoesNotObserveObligations", Me.v_DatePersonDoesNotObserveObligations)
        sql.AddBoolean("v_SupervisionPeriodHasEnded", Me.v_SupervisionPeriodHasEnded)
        sql.AddSmallDateTime("v_DateSupervisionPeriodHasEnded", Me.v_DateSupervisionPeriodHasEnded)

        ' The same s_CourtsUserID, s_DateSended and status read by Load are written back, so a
        ' Receive call leaves the sender data as stored.
        sql.AddIntAsID("s_CourtsUserID", Me.s_CourtsUserID)
        sql.AddSmallDateTime("s_DateSended", Me.s_DateSended)
        sql.AddSmallInt("s_NotificationStatus", Me.s_NotificationStatus)

        Return sql.Run() = 0
    End Function

    ''' <summary>
    ''' Receive Outgoing Transfer Status
    ''' </summary>
    ''' <param name="NewStatus"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function UpdateOutgoingTransferStatus(ByVal NewStatus As NotificationStatus) As Boolean
        ' Changes only the notification status of the request with this ID and leaves the v_
        ' outcome fields alone.
        Dim sql As New CStoredProcSQL("Executions_Penal_SupervisionRequest_UpdateNotificationStatus")

        sql.AddRetVal()
        sql.AddBigIntAsID("ID", Me.ID)
        sql.AddIntAsID("@NewStatus", NewStatus)

        Dim res As Object = sql.Run()

        ' The return value added by AddRetVal is compared with 0 to report success.
        Return IIf(res = 0, True, False)
    End Function

    ''' <summary>
    ''' Updates s_Request record for current supervision request. Received confirmation
    ''' </summary>
    ''' <returns>True if succeed</returns>
    ''' <remarks></remarks>
    Protected Function UpdateConfirmedDBData() As Boolean
        ' Unlike UpdateRequest, only the office, the probation record ID and the status are sent,
        ' so a confirmation never touches the outcome flags.
        Dim sql As New CStoredProcSQL("Executions_Penal_SupervisionRequest_ReceiveConfirmation")

        sql.AddBigIntAsID("ID", Me.ID)
        sql.AddIntAsID("ProbationOfficeID", Me.ProbationOfficeID)

        sql.AddIntAsID("v_ProbationRecordID", Me.v_ProbationRecordID)
        sql.AddSmallInt("s_NotificationStatus ", Me.s_NotificationStatus)

        Return sql.Run() = 0
    End Function
#End Region

#Region "Get / Set Data For Sending"
    ''' <summary>
    ''' Fill DataSet for sending Supervision Request
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function GetDataToSend() As DataSet
        ' The order matters: GetPersonData must run first on the empty DataSet because it adds its
        ' columns through ds.Tables(0), which is its own table only when it is the first one
        ' added.
        Dim data As DataSet = New DataSet("dsCourtSuperivisionRequest")

        Dim _Execution As New Execution(Me.ID)
        Call _Execution.Load()
        ' The chosen probation office is set on the in-memory Execution only. The office ID
        ' written to dtExecData comes from Me.ProbationOfficeID.
        _Execution.PunishmentMainDetails.ProbationService_ID = Me.ProbationOfficeID

        Call Me.GetPersonData(data, _Execution)
        Call Me.GetCourtsData(data)
        Call Me.GetProbationData(data)
        Call Me.GetObjectsData(data, _Execution)
        Call Me.GetExecutionData(data, _Execution)

        Return data
    End Function

    ''' <summary>
    ''' Fills dtInfoAboutAccused table
    ''' </summary>
    ''' <param name="ds">DataSet to return the info about the accused person</param>
    ''' <remarks></remarks>
    Protected Sub GetPersonData(ByRef ds As DataSet, ByRef exec As Execution)
        Dim dt As DataTable = ds.Tables.Add("dtInfoAboutAccused")

        ' Tables(0) is the table just added above only because GetDataToSend passes an empty
        ' DataSet.
        ds.Tables(0).Columns.Add("id_dosar", GetType(Long))
        ds.Tables(0).Columns.Add("id_execution", GetType(Long))
        ds.Tables(0).Columns.Add("numar_national", GetType(String))
        ds.Tables(0).Columns.Add("detention_place", GetType(String))
        ds.Tables(0).Columns.Add("next_hearing_date", GetType(DateTime))
        ds.Tables(0).Columns.Add("person_name", GetType(String))
        ds.Tables(0).Columns.Add("person_surname", GetType(String))
        ds.Tables(0).Columns.Add("person_initials", GetType(String))
        ds.Tables(0).Columns.Add("date_of_birth", GetType(DateTime))
        ds.Tables(0).Columns.Add("place_of_birth", GetType(String))
        ds.Tables(0).Columns.Add("CNP", GetType(String))
        ds.Tables(0).Columns.Add("last_known_address", GetType(String))
        ds.Tables(0).Columns.Add("tip_adresa", GetType(Integer))
        ds.Tables(0).Columns.Add("underaged", GetType(Integer))
        ds.Tables(0).Columns.Add("AgeWhenCommittingTheOffence", GetType(Integer))
        ds.Tables(0).Columns.Add("DosarFisa", GetType(String))

        Dim dr As DataRow = dt.NewRow
        dr("id_dosar") = exec.Dossier_ID
        dr("id_execution") = exec.Execution_ID
        dr("numar_national") = exec.DossierNationalNumber

        ' tip_adresa is 1 when the person is recorded as arrested and 0 otherwise.
        If exec.PersonDetails.IsArested Then
            dr("tip_adresa") = 1
        Else
            dr("tip_adresa") = 0
        End If

        ' The dossier sheet page is rendered server-side and stripped to its body, so the receiver
        ' gets the sheet as HTML text in one column.
        dr("DosarFisa") = GetBodyStart(GetFisaContent("dosar_fisa", exec.Dossier_ID))

        Dim dbWorkedWithSucces As Boolean = False

        ' The detailed person data comes from the address view when a person ID is known;
        ' otherwise, or when the query finds no row, the fallback below uses the execution's own
        ' person details.
        If exec.PersonDetails.Person_ID IsNot Nothing Then
            Dim SQL As New CSQL_sql

            SQL.AddBigIntAsID("id", exec.PersonDetails.Person_ID)

            SQL.Open("SELECT  AD.id_parte, AD.pf_nume, AD.pf_initiala, AD.pf_prenume, AD.data_nastere, " &
                    "AD.loc_nastere, AD.minor, AD.id_tipnumaridentificare, AD.numar_identificare,   " &
                    "AD.id_institutie_penitenciar, AD.adresa, dbo.v_N_Judet.nume as nume_judet " &
                    "FROM dbo.v_Parte_Adresa_Informatii_Complete AS AD " &
                    "LEFT OUTER JOIN  dbo.v_N_Judet ON AD.id_judet = dbo.v_N_Judet.id " &
                    "WHERE id_parte=@id")

            If SQL.EOF = False Then
                ' When the view returns several address rows for the person, only the last one is
                ' used.
                SQL.MoveLast()

                ' A prison institution ID on the row means the address is a prison address, so it
                ' goes to detention_place and last_known_address stays empty.
                If Utilities.HasValue(SQL.Da("id_institutie_penitenciar")) Then
                    ' Prison address
                    dr("detention_place") = SQL.Da("adresa")
                End If

                dr("next_hearing_date") = DBNull.Value
                dr("person_name") = SQL.DaNoCheck("pf_nume")
                dr("person_surname") = SQL.DaNoCheck("pf_prenume")
                dr("person_initials") = SQL.DaNoCheck("pf_initiala")
                dr("date_of_birth") = SQL.DaNoCheck("data_nastere")
                dr("place_of_birth") = SQL.DaNoCheck("loc_nastere")

                ' The identification number is copied to CNP only when id_tipnumaridentificare is
                ' 1; other identification types are not sent.
                If SQL.DaAsInt("id_tipnumaridentificare") = 1 Then
                    dr("CNP") = SQL.DaNoCheck("numar_identificare")
                End If

                ' Last known address, when the person is not in prison
                If Utilities.IsNullValue(SQL.Da("id_institutie_penitenciar"), True) Then
                    If Utilities.HasValue(SQL.Da("nume_judet")) Then
                        dr("last_known_address") = SQL.Da("nume_judet") & ", " & SQL.DaNoCheck("adresa")
                    Else
                        dr("last_known_address") = SQL.DaNoCheck("adresa")
                    End If
                End If

                dr("underaged") = SQL.DaNoCheck("minor")
                dbWorkedWithSucces = True
            End If
        End If

        If Not dbWorkedWithSucces Then

            ' Fallback when no person row was read. Splitting the full name on single spaces, "A B
            ' C" gives person_name "A" and person_surname "C", and the middle part is not sent. A
            ' one-word name goes whole into person_name and leaves the surname empty.
            dr("next_hearing_date") = DBNull.Value
            Dim bl As New ExecutionsUtils

            Dim fullName As String = exec.PersonDetails.Person_FullName
            Dim nameArray() As String = fullName.Trim().Split(" "c)

            If nameArray.Length > 1 Then
                dr("person_name") = nameArray(0).Trim()
                dr("person_surname") = nameArray(nameArray.Length - 1).Trim()
            Else
                dr("person_name") = exec.PersonDetails.Person_FullName
            End If
            dr("last_known_address") = exec.PersonDetails.Addresses
        End If

        ' Filled from the execution in both paths, so the age is sent even when the database
        ' lookup failed.
        If exec.PersonDetails.AgeCommittedTheOffence IsNot Nothing Then
            dr("AgeWhenCommittingTheOffence") = Utilities.GetValueAsInt(exec.PersonDetails.AgeCommittedTheOffence.Value)
        End If

        ' The table always gets exactly one row; columns that were never set stay DBNull.
        dt.Rows.Add(dr)
    End Sub

    ''' <summary>
    ''' send the file as a string to the remote site
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFisaContent(ByVal pageName As String, ByVal id_dosar As String) As String
        Try
            Dim sw As New System.IO.StringWriter
            ' The page name and dossier ID form a relative URL that runs inside the current
            ' request, so HttpContext.Current must exist. A call outside a web request or a
            ' failing page gives an empty string.
            Dim PageUrl As String = String.Format("{0}.aspx?id_dosar={1}", pageName, id_dosar)

            HttpContext.Current.Server.Execute(PageUrl, sw)

            Return sw.ToString
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' gets only the body part of a html text
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetBodyStart(ByVal text As String) As String
        Dim res As String = String.Empty
        Dim p1 As Integer
        Dim p2 As Integer

        ' InStr is 1-based and returns 0 when nothing is found. Example: for "<html><body
        ' x>AB</body>", p1 finds "<body" at 7, the next ">" at 14, and 15 becomes the start;
        ' "</body" is found at 17, so Mid returns the 2 characters "AB".
        p1 = InStr(text, "<body")

        If p1 > 0 Then p1 = InStr(p1 + 1, text, ">")
        If p1 > 0 Then p1 = p1 + 1

        If p1 > 0 Then p2 = InStr(p1, text, "</body")

        ' When there is no body tag, or the end is not found after the start, the whole text is
        ' kept.
        If p2 > p1 Then
            res = Mid(text, p1, p2 - p1)
        Else
            res = text
        End If

        ' Input and image tags are renamed so the receiver does not treat them as real form fields
        ' or images. This is done on either branch above.
        res = Replace(res, "<input", "<not_input")
        res = Replace(res, "<img", "<not_img")

        GetBodyStart = res
    End Function

    ''' <summary>
    ''' Gets data for the courts office that send the request
    ''' </summary>
    ''' <param name="ds">DataSet to be fielded by data</param>
    ''' <remarks></remarks>
    Public Sub GetCourtsData(ByRef ds As DataSet)
        Dim dt As DataTable = ds.Tables.Add("dtInfoAboutInitiator")

        dt.Columns.Add("court_office_id", GetType(Integer))
        dt.Columns.Add("court_office_nume", GetType(String))
        dt.Columns.Add("date_of_request", GetType(DateTime))

        Dim SQL As New CSQL_sql
        ' The initiating court is read from the current-institution view. When the view returns no
        ' row, the table has columns but no rows, and date_of_request is the time the data was
        ' built.
        SQL.Open("SELECT id, nume FROM v_Institutie_Curenta")

        If SQL.EOF = False Then
            dt.Rows.Add(Utilities.GetValueAsInt(SQL.Da("id")), SQL.Da("nume"), DateTime.Now)
        End If
    End Sub

    ''' <summary>
    ''' Fills dtInfoAboutProbation table
    ''' </summary>
    ''' <param name="ds">DataSet to return the info about the probation office</param>
    ''' <remarks></remarks>
    Protected Sub GetProbationData(ByRef ds As DataSet)
        Dim dt As DataTable = ds.Tables.Add("dtInfoAboutProbation")

        dt.Columns.Add("probation_office_id", GetType(Integer))
        dt.Columns.Add("probation_office_nume", GetType(String))
        dt.Columns.Add("probation_office_IP", GetType(String))

        ' Writes a single row: the office ID, its name looked up by ID and its IP address from
        ' Utilities.GetInstitutionIP.
        dt.Rows.Add(Me.ProbationOfficeID, Utilities.GetScalarValue("SELECT nume FROM v_Institutie WHERE id=@id", New SqlClient.SqlParameter("id", Me.ProbationOfficeID)), Utilities.GetInstitutionIP(Me.ProbationOfficeID))
    End Sub

    ''' <summary>
    ''' Fill set of the objects commiting from the accused for the data
    ''' </summary>
    ''' <param name="ds">DataSet to return result</param>
    ''' <param name="exec">Current execution (The last loaded execution)</param>
    ''' <remarks></remarks>
    Protected Sub GetObjectsData(ByRef ds As DataSet, ByRef exec As Execution)
        Dim dt As DataTable = ds.Tables.Add("dtObjects")

        dt.Columns.Add("matter", GetType(String))
        dt.Columns.Add("object", GetType(String))
        dt.Columns.Add("id_tipobiectdosar", GetType(Integer))
        dt.Columns.Add("principal", GetType(Boolean))

        Dim SQL As New CSQL_sql

        SQL.AddBigIntAsID("execID", exec.Execution_ID)
        SQL.Open("SELECT id, ObjectTypeName, TipObject_ID, IsMainDossierObject FROM v_Executions_Penal_Objects_FlatData WHERE Execution_ID=@execID")

        ' For each execution object, a row for the object itself is added first, followed by one
        ' row per legal attribute with principal set to False. All rows have the matter "Penal".
        While SQL.EOF = False
            dt.Rows.Add("Penal", SQL.Da("ObjectTypeName"), SQL.Da("TipObject_ID"), SQL.Da("IsMainDossierObject"))
            Dim SQL2 As New CSQL_sql

            ' A second query runs for each object row, filtered by that object's ID, so the number
            ' of queries grows with the number of objects.
            SQL2.AddBigIntAsID("id", SQL.Da("id"))
            SQL2.Open(Me.GetAttributesSELECT)

            While SQL2.EOF = False
                dt.Rows.Add("Penal", SQL2.Da("FullName"), SQL2.Da("N_TipObiectDosar_ID"), False)
                SQL2.MoveNext()
            End While

            SQL.MoveNext()
        End While
    End Sub

    ''' <summary>
    ''' Return SELECT SQL for the current objects attributes
    ''' </summary>
    ''' <returns>string - SQL command</returns>
    ''' <remarks></remarks>
    Protected Function GetAttributesSELECT() As String
        ' Selects the full attribute record for one object, filtered by @id. GetObjectsData reads
        ' only FullName and N_TipObiectDosar_ID from it.
        Dim sql As New Text.StringBuilder
        sql.Append("SELECT ")
        sql.Append("ID, ")
        sql.Append("ExecutionObjectID, ")
        sql.Append("Articol, ")
        sql.Append("ArticolIndex, ")
        sql.Append("Alineat, ")
        sql.Append("AlineatIndex, ")
        sql.Append("Punct, ")
        sql.Append("PunctIndex, ")
        sql.Append("Teza, ")
        sql.Append("TezaIndex, ")
        sql.Append("Litera, ")
        sql.Append("LiteraIndex, ")
        sql.Append("N_ActNormativID, ")
        sql.Append("N_ActNormativName, ")
        sql.Append("N_TypeOfObjectAssociation_ID, ")
        sql.Append("RecordIndex, ")
        sql.Append("N_ObjectAttribute_ID, ")
        sql.Append("FullName, ")
        sql.Append("N_TipObiectDosar_ID ")
        sql.Append("FROM v_Executions_Penal_ObjectDetails WHERE ExecutionObjectID=@id")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Fill set of executions data
    ''' </summary>
    ''' <param name="ds">DataSet to return result</param>
    ''' <param name="exec">Current execution (The last loaded execution)</param>
    ''' <remarks></remarks>
    Protected Sub GetExecutionData(ByRef ds As DataSet, ByRef exec As Execution)
        Dim dt As DataTable = ds.Tables.Add("dtExecData")

        dt.Columns.Add("NumberOfSentence", GetType(String))
        dt.Columns.Add("related_measures_and_obligations", GetType(String))
        dt.Columns.Add("DateJudgementRemainsFinal", GetType(DateTime))
        dt.Columns.Add("DateSupervisionEnds", GetType(DateTime))
        dt.Columns.Add("TermOfTest", GetType(String))
        dt.Columns.Add("InvolvedProbationService", GetType(Integer))
        dt.Columns.Add("DateExectionBegins", GetType(DateTime))
        dt.Columns.Add("DateOfIntimation", GetType(DateTime))
        dt.Columns.Add("ReasonOfIntimation", GetType(String))
        dt.Columns.Add("SolutionFromCourt", GetType(String))
        dt.Columns.Add("TypeOfSanction", GetType(String))
        dt.Columns.Add("TypeOfObligationsAndMeasures", GetType(String))
        dt.Columns.Add("IDCourtThatIssuedTheSanction", GetType(Integer))
        dt.Columns.Add("document_image", GetType(Byte()))
        dt.Columns.Add("document_name", GetType(String))

        Dim reInforDes As String = Nothing

        Dim typeOfSanction As String = exec.GetProbationPunishmentData()
        Dim typeOfObligationsAndMeasures As String = exec.GetProbationObligationsAndMeasuresData()
        Dim courtHigherIDFromWhereComingAppeals As Integer = 0

        ' A higher-court institution ID, when present, becomes IDCourtThatIssuedTheSanction; 0
        ' means none, and the column is then left DBNull.
        If exec.DetailsFromHigherCourt.Institution_ID IsNot Nothing Then
            courtHigherIDFromWhereComingAppeals = exec.DetailsFromHigherCourt.Institution_ID
        End If

        Dim dr As DataRow = dt.NewRow()
        dr("NumberOfSentence") = exec.CommunicationInfo.SolutionDocumentNumber
        ' Optional sentence data is copied only when present, so missing dates and obligation IDs
        ' are sent as DBNull rather than as defaults.
        If Not String.IsNullOrEmpty(exec.PunishmentMainDetails.RelatedMeasuresAndObligations_IDs) Then
            dr("related_measures_and_obligations") = exec.PunishmentMainDetails.RelatedMeasuresAndObligations_IDs
        End If
        If exec.CommunicationInfo.DateWhenTheDecisionBecameFinal.HasValue Then dr("DateJudgementRemainsFinal") = exec.CommunicationInfo.DateWhenTheDecisionBecameFinal
        If exec.PunishmentMainDetails.DateWhenTheSupervisionEnds.HasValue Then dr("DateSupervisionEnds") = exec.PunishmentMainDetails.DateWhenTheSupervisionEnds
        dr("TermOfTest") = exec.PunishmentMainDetails.AttempPeriod.ToStringForProb
        dr("InvolvedProbationService") = Me.ProbationOfficeID
        If exec.PunishmentMainDetails.DateWhenTheSupervisionBegins.HasValue Then dr("DateExectionBegins") = exec.PunishmentMainDetails.DateWhenTheSupervisionBegins
        dr("SolutionFromCourt") = exec.CommunicationInfo.SolutionDocumentTypeName
        dr("TypeOfSanction") = typeOfSanction
        dr("TypeOfObligationsAndMeasures") = typeOfObligationsAndMeasures
        If courtHigherIDFromWhereComingAppeals <> 0 Then dr("IDCourtThatIssuedTheSanction") = courtHigherIDFromWhereComingAppeals
        dr("document_image") = Nothing
        ' document_name defaults to "0" and is replaced by the document ID when a matching
        ' document is found below.
        dr("document_name") = "0"

        Dim SQL As New CSQL_sql
        SQL.AddBigIntAsID("ExecID", exec.Execution_ID)
        ' id_parte is matched as a pipe-delimited list. Example: person 42 matches a stored
        ' "|17|42|". When the person ID is empty, GetValueOrDefault yields 0, giving the pattern
        ' "%|0|%". TOP 1 keeps a single document.
        SQL.Open("SELECT TOP 1 id_document, DocumentContent FROM v_Executions_Penal_SupervisionRequest_Documents WHERE id_execution=@ExecID AND id_parte LIKE '%|" & exec.PersonDetails.Person_ID.GetValueOrDefault & "|%'")

        If SQL.EOF = False Then
            dr("document_image") = SQL.Da("DocumentContent")
            dr("document_name") = SQL.DaAsString("id_document")
        End If

        dt.Rows.Add(dr)
    End Sub
#End Region
#End Region

    ''' <summary>
    ''' If the current request exists
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property RequestExists() As Boolean
        Get
            Return Me._RequestExists
        End Get
    End Property

    ''' <summary>
    ''' Loads supervision request info
    ''' </summary>
    ''' <returns>True if the current request exists</returns>
    ''' <remarks></remarks>
    Public Function Load() As Boolean
        Dim sql As New CSQL_sql

        ' The request table's ID column is compared with the execution ID, which is the same key
        ' CreateRequestRecord uses.
        sql.AddBigIntAsID("id", Me.ID)
        sql.Open("SELECT ID, ProbationOfficeID, v_ProbationRecordID, v_PersonAttended, v_DatePersonAttended, v_PersonDoesNotObserveObligations, " &
            "v_DatePersonDoesNotObserveObligations, v_SupervisionPeriodHasEnded, v_DateSupervisionPeriodHasEnded, " &
            "s_CourtsUserID, s_DateSended, s_NotificationStatus " &
            "FROM v_Executions_Penal_SupervisionRequest WHERE ID=@id")

        If sql.EOF() = False Then
            Me.ProbationOfficeID = sql.Da("ProbationOfficeID")
            ' The office name is looked up by ID at load time; it backs ProbationOfficeName and
            ' SystemInfoMessage.
            Me._ProbationOfficeName = Utilities.GetInstitutionName(Me.ProbationOfficeID)

            Me.v_PersonAttended = sql.Da("v_PersonAttended")
            Me.v_DatePersonAttended = sql.Da("v_DatePersonAttended")
            Me.v_PersonDoesNotObserveObligations = sql.Da("v_PersonDoesNotObserveObligations")
            Me.v_DatePersonDoesNotObserveObligations = sql.Da("v_DatePersonDoesNotObserveObligations")
            Me.v_SupervisionPeriodHasEnded = sql.Da("v_SupervisionPeriodHasEnded")
            Me.v_DateSupervisionPeriodHasEnded = sql.Da("v_DateSupervisionPeriodHasEnded")
            Me.s_CourtsUserID = sql.Da("s_CourtsUserID")
            Me.s_DateSended = sql.Da("s_DateSended")
            Me.s_NotificationStatus = sql.Da("s_NotificationStatus")
            Me.v_ProbationRecordID = sql.Da("v_ProbationRecordID")

            Me._RequestExists = True

            Me.Message = String.Empty

            ' build a message to show the notification result in probation into the court admin
            If Me.v_PersonAttended.HasValue Then
                If sql.DaBitAsBoolean("v_PersonAttended") Then
                    Me.Message += GlobalResources.Person_attended_the_probation_office_Date & " " & sql.DaAsDateString("v_DatePersonAttended")
                Else
                    Me.Message += GlobalResources.Person_did_not_attended_the_probation_office_Date & " " & sql.DaAsDateString("v_DatePersonAttended")
                End If
            End If

            ' CheckMessageEnding is called between entries so each non-empty part ends with "<br
            ' />". Example: after the attendance line, one "<br />" is added; the second call sees
            ' that ending and adds nothing, so skipped entries do not double the breaks.
            CheckMessageEnding(Me.Message)

            If sql.DaBitAsBoolean("v_PersonDoesNotObserveObligations") Then
                Me.Message += GlobalResources.Person_does_not_observe_obligations_Date & " " & sql.DaAsDateString("v_DatePersonDoesNotObserveObligations")
            End If

            CheckMessageEnding(Me.Message)

            ' The period-end entry is last and gets no break after it, so Message may still end in
            ' "<br />" when this flag is False.
            If sql.DaBitAsBoolean("v_SupervisionPeriodHasEnded") Then
                Me.Message += GlobalResources.Supervision_period_has_ended_Date & " " & sql.DaAsDateString("v_DateSupervisionPeriodHasEnded")
            End If

            Me.StatusMessage = NotificationStatusUtils.GetMessage(Me.s_NotificationStatus)

            Return True
        Else
            ' With no stored request, the office comes from the probation service on the execution
            ' itself, and the current user becomes the sender. These values prepare a new request
            ' for SendSupervisionRequest.
            Me.ProbationOfficeID = Utilities.GetValueAsInt(Utilities.GetScalarValue("SELECT N_ProbationService_ID FROM dbo.v_Executions_Penal_FlatData " &
                    "WHERE id_execution=@id", _
                New SqlClient.SqlParameter("id", Me.ID)))

            Me._RequestExists = False
            Me.s_CourtsUserID = Utilities.User_ID
            Return False
        End If
    End Function

    Protected Sub CheckMessageEnding(ByRef str As String)
        ' Adds "<br />" only to non-empty text that does not already end with it, so an empty
        ' Message stays empty.
        If Not String.IsNullOrEmpty(str) AndAlso Not str.EndsWith("<br />") Then str += "<br />"
    End Sub

    ''' <summary>
    ''' The full message - get after loaded
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFullMessage() As String
        Dim str As String = String.Empty

        ' A request that is confirmed and processed shows a fixed success text; every other status
        ' shows StatusMessage from Load.
        If Me.s_NotificationStatus = NotificationStatus.ConfirmedAndProcessed Then
            str = GlobalResources.Supervision_Request_Succesfully_Initiated_and_accepted
        Else
            str = Me.StatusMessage
        End If

        ' Both separators are always added, even when SystemInfoMessage or Message is empty.
        str += "<br />"
        str += Me.SystemInfoMessage
        str += "<br />"
        str += Me.Message

        Return str
    End Function

    ''' <summary>
    ''' Creates request record (if not exists)
    ''' </summary>
    ''' <returns>True if request record was successfully created</returns>
    ''' <remarks></remarks>
    Protected Function CreateRequestRecord() As Boolean
        ' Looks up an existing row first. A null result means no row exists, so a new one is
        ' created with the current status and the current time as the send date.
        Dim ID As Object = Utilities.GetScalarValue("SELECT ID FROM v_Executions_Penal_SupervisionRequest WHERE ID=@id", _
                New SqlClient.SqlParameter("id", Me.ID))

        If Utilities.IsNullValue(ID) Then

            Dim sql As New CStoredProcSQL("Executions_Penal_SupervisionRequest_Create")

            sql.AddBigIntAsID("execution_id", Me.ID)
            sql.AddIntAsID("ProbationOfficeID", Me.ProbationOfficeID)

            sql.AddBigIntAsID("s_CourtsUserID", Me.s_CourtsUserID)
            sql.AddSmallInt("s_NotificationStatus ", Me.s_NotificationStatus)
            sql.AddSmallDateTime("s_DateSended", DateTime.Now)

            Return sql.Run = 0
        Else
            ' An existing row is reset for re-sending: the probation record ID, the attendance
            ' values and all outcome dates are cleared, and both outcome flags are set to False.
            ' The send date becomes now, and the status is written as the literal 1 rather than
            ' Me.s_NotificationStatus.
            Dim sql As New CStoredProcSQL("Executions_Penal_SupervisionRequest_Modify")

            sql.AddBigIntAsID("ID", Me.ID)
            sql.AddIntAsID("ProbationOfficeID", Me.ProbationOfficeID)

            sql.AddInt("v_ProbationRecordID", DBNull.Value)
            sql.AddBoolean("v_PersonAttended", DBNull.Value)
            sql.AddSmallDateTime("v_DatePersonAttended", DBNull.Value)
            sql.AddBoolean("v_PersonDoesNotObserveObligations", False)
            sql.AddSmallDateTime("v_DatePersonDoesNotObserveObligations", DBNull.Value)
            sql.AddBoolean("v_SupervisionPeriodHasEnded", False)
            sql.AddSmallDateTime("v_DateSupervisionPeriodHasEnded", DBNull.Value)

            sql.AddIntAsID("s_CourtsUserID", Me.s_CourtsUserID)
            sql.AddSmallDateTime("s_DateSended", DateTime.Now)
            sql.AddSmallInt("s_NotificationStatus", 1)

            Return sql.Run = 0
        End If
    End Function
End Class
