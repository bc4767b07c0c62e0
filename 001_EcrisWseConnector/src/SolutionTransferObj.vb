''' <summary>
''' Carries a court decision record from the current institution to others, and stores such records
''' when they arrive from elsewhere. On the sending side, SendNotifications must run ReadSourceData,
''' then FindReceivers, then SendAllNotifications in that order: the record is read from a view,
''' cloned once per institution in the dossier's history, and each clone is sent as a one-row
''' DataSet. On the receiving side, the shared ReceiveNotification rebuilds an object from that
''' DataSet with SetDataFromNotification. It then resolves the local id_dosar by national number and
''' inserts the record through a stored procedure. The DataSet column names written by
''' GetDataForNotification and read by SetDataFromNotification must stay identical.
''' </summary>
Public Class SolutionTransferObj

  ''' <summary>
  ''' Holds one clone per destination, built by FindReceivers. It stays Nothing until then, so
  ''' SendAllNotifications needs FindReceivers to have run first.
  ''' </summary>
  Public Receivers As List(Of SolutionTransferObj)

  Protected _id As Long
  Protected _source_institute_ID As Int32

  Protected _source_dosar_id As Long
  Protected _source_document_id As Long

  Protected _source_numar_national As String

  Protected _source_session_date As Date?
  Protected _source_solution_type_id As Integer?
  Protected _source_minutes As String
  Protected _source_solution_document_number As String

  Protected _d_received_date As Date

  ''' <summary>
  ''' Nullable because the receiving side may find no local dossier with the incoming national
  ''' number; it is then saved as Nothing.
  ''' </summary>
  Protected _d_dosar_id As Long?

  Protected _d_numar_national As String

  Protected _destination_institute_ID As Int32

  Protected source_procedural_stage_id As Int32

  ''' <summary>
  ''' Used by Clone and ReceiveNotification, which fill the fields afterwards.
  ''' </summary>
  Protected Sub New()

  End Sub

  ''' <summary>
  ''' Sets only the lookup keys; ReadSourceData loads the other source fields from them.
  ''' </summary>
  Public Sub New(ByVal id_dosar As Long, ByVal id_document As Long)
    _source_dosar_id = id_dosar
    _source_document_id = id_document
  End Sub


  ''' <summary>
  ''' Reads only the first matching row and returns False if there is none. The institute id comes
  ''' from the current institution, not from the view.
  ''' </summary>
  Protected Function ReadSourceData() As Boolean
    Dim sql As New CSQL_sql
    sql.AddBigIntAsID("idDosar", _source_dosar_id)
    sql.AddBigIntAsID("idDocument", _source_document_id)
    sql.Open("SELECT data_pronuntare, id_tipdecizie, minutes, numar_document, numar_national, Id_tipstadiuprocesual FROM v_DataForSolutionTransfer WHERE id_dosar=@idDosar AND id_document=@idDocument")

    If Not sql.EOF() Then

      _source_numar_national = sql.DaAsString("numar_national")

      _source_session_date = sql.Da("data_pronuntare")
      _source_solution_type_id = sql.Da("id_tipdecizie")
      _source_minutes = sql.Da("minutes")
      _source_solution_document_number = sql.Da("numar_document")
      _source_institute_ID = Utilities.GetCurrentInstitutionID()
      source_procedural_stage_id = sql.Da("Id_tipstadiuprocesual")
      Return True

    End If
    Return False
  End Function

  Public Sub SendNotifications()
    ' With no source row, nothing is sent and the caller gets no signal.
    If Not ReadSourceData() Then Return
    FindReceivers()
    SendAllNotifications()
  End Sub

  Protected Sub SendAllNotifications()

    ' Each receiver is a clone carrying its own destination fields, so the DataSet built in
    ' SendInstanceNotification differs per institution.
    For Each receiver As SolutionTransferObj In Receivers
      receiver.SendInstanceNotification()
    Next


  End Sub


  Protected Sub SendInstanceNotification()
    Dim notification_type As String = NotificationTypeLiterals.SolutionAutoNotification
    Dim notification_data As DataSet = GetDataForNotification()
    Utilities.SendNotification(notification_type, notification_data, Me._destination_institute_ID)
  End Sub

  Protected Sub FindReceivers()

    Receivers = New List(Of SolutionTransferObj)

    ' An empty history sends nothing. A history listing the same institution twice yields two
    ' clones and two notifications.
    For Each instdossier As InstitutionDossierInfo In Utilities.GetInstitutionsHistoryList(_source_dosar_id)
      Dim solutionSendCopy As SolutionTransferObj = Clone()
      solutionSendCopy._destination_institute_ID = instdossier.Institution_ID
      solutionSendCopy._d_numar_national = instdossier.Dossier_National_Number
      Receivers.Add(solutionSendCopy)
    Next

  End Sub

  ''' <summary>
  ''' Tries v_Dosar_Lista, then v_Arhiva_Dosar, then v_Version_Dosar, stopping at the first view
  ''' that returns a value. For example, if only the archive view has the number, its id is used and
  ''' the version view is never queried. The record is saved even when all three miss, with
  ''' _d_dosar_id left Nothing. Returns False if the DataSet is rejected or the insert does not
  ''' return 0.
  ''' </summary>
  Public Function SetReceivedSolutionNotification(ByVal ds As DataSet) As Boolean
    Dim ret_val As Boolean = False
    If SetDataFromNotification(ds) Then

      Dim sql As String = "SELECT id_dosar FROM v_Dosar_Lista WHERE numar_national = @NationalNumber"
      Dim pars(0) As SqlClient.SqlParameter
      pars(0) = New SqlClient.SqlParameter("NationalNumber", _d_numar_national)

      Dim dosar_id As Object = Utilities.GetScalarValue(sql, pars)

      If Utilities.IsNullValue(dosar_id, True) Then

        sql = "SELECT id_dosar FROM v_Arhiva_Dosar WHERE numar_national = @NationalNumber"
        ReDim pars(0)
        pars(0) = New SqlClient.SqlParameter("NationalNumber", _d_numar_national)
        dosar_id = Utilities.GetScalarValue(sql, pars)

        If Utilities.IsNullValue(dosar_id, True) Then

          sql = "SELECT id_dosar FROM v_Version_Dosar WHERE numar_national = @NationalNumber"
          ReDim pars(0)
          pars(0) = New SqlClient.SqlParameter("NationalNumber", _d_numar_national)
          dosar_id = Utilities.GetScalarValue(sql, pars)

        End If

      End If
      ' Guards the assignment, so a null or empty lookup result keeps _d_dosar_id as Nothing
      ' rather than assigning a database null.
      If Utilities.HasValue(dosar_id, True) Then
        _d_dosar_id = dosar_id
      End If

      ret_val = SaveReceivedNotification()

    End If

    Return ret_val
  End Function

  ''' <summary>
  ''' Succeeds only when the procedure returns 0. Both national numbers are capped at 25 characters
  ''' and the document number at 50 by the parameter helpers.
  ''' </summary>
  Protected Function SaveReceivedNotification() As Boolean
    Dim sp As New CStoredProcSQL
    sp.ProcedureName = "SolutionsFromOtherCourts_Insert"

    sp.AddBigIntAsID("source_dosar_id", _source_dosar_id)

    sp.AddBigIntAsID("source_document_id", _source_document_id)

    sp.AddVarCharNotEmpty("source_numar_national", _source_numar_national, 25)

    sp.AddBigIntAsID("source_institute_id", _source_institute_ID)
    sp.AddSmallDateTime("source_session_date", _source_session_date)
    sp.AddIntAsID("source_solution_type_id", _source_solution_type_id)
    sp.AddText("source_minutes", _source_minutes)
    sp.AddVarChar("source_solution_document_number", _source_solution_document_number, 50)
    sp.AddIntAsID("source_procedural_stage_id", source_procedural_stage_id)

    sp.AddBigIntAsID("d_dosar_id", _d_dosar_id)

    sp.AddVarCharNotEmpty("d_numar_national", _d_numar_national, 25)

    Return (sp.Run() = 0)

  End Function

  ''' <summary>
  ''' Copies only the source fields. The destination fields and Receivers keep their defaults so
  ''' that FindReceivers can set them on each copy independently.
  ''' </summary>
  Public Function Clone() As SolutionTransferObj
    Dim cloned_obj As New SolutionTransferObj()

    cloned_obj._source_dosar_id = _source_dosar_id
    cloned_obj._source_document_id = _source_document_id
    cloned_obj._source_numar_national = _source_numar_national
    cloned_obj._source_solution_type_id = _source_solution_type_id
    cloned_obj._source_minutes = _source_minutes
    cloned_obj._source_session_date = _source_session_date
    cloned_obj._source_solution_document_number = _source_solution_document_number
    cloned_obj._source_institute_ID = _source_institute_ID
    cloned_obj.source_procedural_stage_id = source_procedural_stage_id
    Return cloned_obj

  End Function

  ''' <summary>
  ''' Builds a single table with exactly one row. SetDataFromNotification recognises the table by
  ''' its name and reads the columns by these names, so both sides must change together.
  ''' </summary>
  Protected Function GetDataForNotification() As DataSet
    Dim ds As New DataSet
    Dim dt As DataTable = ds.Tables.Add("SolutionNotificationData")
    dt.Columns.Add("_source_dosar_id", GetType(Long))
    dt.Columns.Add("_source_institute_ID", GetType(Integer))
    dt.Columns.Add("_source_document_id", GetType(Long))
    dt.Columns.Add("_source_numar_national", GetType(String))
    dt.Columns.Add("_source_session_date", GetType(Date))
    dt.Columns.Add("_source_solution_type_id", GetType(Integer))
    dt.Columns.Add("_source_minutes", GetType(String))
    dt.Columns.Add("_source_solution_document_number", GetType(String))
    dt.Columns.Add("source_procedural_stage_id", GetType(Integer))
    dt.Columns.Add("_d_numar_national", GetType(String))
    dt.Columns.Add("_destination_institute_ID", GetType(Integer))
    dt.Rows.Add(_source_dosar_id, _source_institute_ID, _source_document_id, _source_numar_national, _source_session_date, _source_solution_type_id, _source_minutes, _source_solution_document_number, source_procedural_stage_id, _d_numar_national, _destination_institute_ID)
    Return ds
  End Function

  ''' <summary>
  ''' Rejects a null DataSet or one whose first table has another name. Only row 0 is read, so a
  ''' table without rows throws here; ReceiveNotification then catches and logs the exception. Null
  ''' columns leave the matching field at its default.
  ''' </summary>
  Protected Function SetDataFromNotification(ByVal ds As DataSet) As Boolean
    If ds IsNot Nothing Then
      If ds.Tables.Count > 0 AndAlso ds.Tables(0).TableName = "SolutionNotificationData" Then
        With ds.Tables(0)
          If Not Utilities.IsNullValue(.Rows(0)("_source_dosar_id")) Then _source_dosar_id = .Rows(0)("_source_dosar_id")
          If Not Utilities.IsNullValue(.Rows(0)("_source_institute_ID")) Then _source_institute_ID = .Rows(0)("_source_institute_ID")
          If Not Utilities.IsNullValue(.Rows(0)("_source_document_id")) Then _source_document_id = .Rows(0)("_source_document_id")
          If Not Utilities.IsNullValue(.Rows(0)("_source_numar_national")) Then _source_numar_national = .Rows(0)("_source_numar_national")
          If Not Utilities.IsNullValue(.Rows(0)("_source_session_date")) Then _source_session_date = .Rows(0)("_source_session_date")
          If Not Utilities.IsNullValue(.Rows(0)("_source_solution_type_id")) Then _source_solution_type_id = .Rows(0)("_source_solution_type_id")
          If Not Utilities.IsNullValue(.Rows(0)("_source_minutes")) Then _source_minutes = .Rows(0)("_source_minutes")
          If Not Utilities.IsNullValue(.Rows(0)("_source_solution_document_number")) Then _source_solution_document_number = .Rows(0)("_source_solution_document_number")
          If Not Utilities.IsNullValue(.Rows(0)("source_procedural_stage_id")) Then source_procedural_stage_id = .Rows(0)("source_procedural_stage_id")
          If Not Utilities.IsNullValue(.Rows(0)("_d_numar_national")) Then _d_numar_national = .Rows(0)("_d_numar_national")
          If Not Utilities.IsNullValue(.Rows(0)("_destination_institute_ID")) Then _destination_institute_ID = .Rows(0)("_destination_institute_ID")

          Return True
        End With
      End If

    End If
    Return False
  End Function

  ''' <summary>
  ''' Entry point for incoming notifications. A rejected or unsaved notification and a thrown
  ''' exception are both logged under the same title, so the message text is what tells them apart.
  ''' </summary>
  Public Shared Sub ReceiveNotification(ByVal ds As DataSet)
    Dim data_obj As SolutionTransferObj
    Try

      data_obj = New SolutionTransferObj()
      If Not data_obj.SetReceivedSolutionNotification(ds) Then
        PageBase.Log_Generic_Error("Incoming Solution Notification", "Solution notification was not saved.", -1)
      End If

    Catch ex As Exception
      PageBase.Log_Generic_Error("Incoming Solution Notification", ex.ToString(), -1)
    End Try
  End Sub

End Class
