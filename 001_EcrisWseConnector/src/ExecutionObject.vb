Imports System.Data.SqlClient
Imports System.Text


''' <summary>
''' Each instance mirrors one row of v_Executions_Penal_Objects_FlatData. Load and SetValues read
''' it, CreateNew inserts it through a stored procedure inside a caller's transaction, and
''' ObjectDetails holds its child detail rows.
''' </summary>
Public Class ExecutionObject
  Inherits ExecutionBaseObject

  ''' <summary>
  ''' id stays 0 until a load or insert sets it. Load, LoadAttributes and SetAttributes return False
  ''' for values below 1.
  ''' </summary>
  Public id As Int64
  Public DossierObject_ID As Int64
  Public TipObject_ID As Integer
  Public ObjectExtraInfo As String
  Public IsMainDossierObject As Boolean
  Public Art13CP As Boolean
  ''' <summary>
  ''' Nullable fields keep a missing value distinct from False or 0.
  ''' </summary>
  Public FamilyViolence As Boolean?
  Public N_TypeOfSolution_ID As Integer?
  Public SolutionText As String
  Public IsImprisonmentEnabled As Boolean
  ''' <summary>
  ''' The period and both money amounts are created with the object, so SetValues can write into
  ''' them without null checks.
  ''' </summary>
  Public Imprisonment As New ExecutionPeriod
  Public IsFineEnabled As Boolean
  Public Fine As New ExecutionMoneyAmount
  Public IsAdministrativeFineEnabled As Boolean
  Public AdministrativeFine As New ExecutionMoneyAmount
  Public ChangeComments As String
  Public IsMerged As Boolean
  Public IsClosed As Boolean

  ''' <summary>
  ''' The child rows belong to this object through ExecutionObjectID. LoadAttributes or
  ''' SetAttributes fill them, and CreateNew saves them only when SaveAttributes is True.
  ''' </summary>
  Public ObjectDetails As New List(Of ExecutionObjectDetails)

  Public Sub New()

  End Sub

  Public Sub New(ByVal ObjectID As Int64)
    Me.id = ObjectID
  End Sub

  Public Function Load(ByVal ObjectID As Int64) As Boolean
    Me.id = ObjectID
    Return Me.Load()
  End Function

  Public Function Load() As Boolean
    If Me.id < 1 Then Return False
    Dim sql As New CSQL_sql()

    sql.AddBigInt("id", Me.id)
    ' GetSELECT has no WHERE clause, so the id filter is appended here.
    sql.Open(Me.GetSELECT + "  WHERE id = @id")

    Return Me.SetValues(sql)
  End Function

  ''' <summary>
  ''' The DataRow is wrapped in a CSQL_sql so that table rows and open queries share one column
  ''' mapping.
  ''' </summary>
  Public Function SetValues(ByRef row As DataRow)
    Dim sql As New CSQL_sql
    sql.SetDataRow(row)
    Return Me.SetValues(sql)
  End Function

  ''' <summary>
  ''' The current row is copied into the fields, and the function returns True. On EOF it returns
  ''' False and leaves the fields untouched. The column names must match those in GetSELECT.
  ''' </summary>
  Public Function SetValues(ByRef sql As CSQL_sql)
    Dim nullBool As Boolean?
    Dim nullInt As Integer?
    Dim nullInt16 As Nullable(Of Int16)
    Dim nullDec As Nullable(Of Decimal)

    If Not sql.EOF Then
      Me.id = sql.Da("id")
      Me.Execution_ID = sql.Da("Execution_ID")
      Me.DossierObject_ID = sql.Da("DossierObject_ID")
      Me.TipObject_ID = sql.Da("TipObject_ID")
      Me.ObjectExtraInfo = sql.Da("ObjectExtraInfo")
      Me.IsMainDossierObject = sql.Da("IsMainDossierObject")
      Me.Art13CP = sql.Da("Art13CP")
      ' The two-argument If keeps the column value unless Da returns Nothing, and in that case the
      ' field gets an empty nullable.
      Me.FamilyViolence = If(sql.Da("FamilyViolence"), nullBool)
      Me.N_TypeOfSolution_ID = If(sql.Da("N_TypeOfSolution_ID"), nullInt)
      Me.SolutionText = sql.Da("SolutionText")
      Me.IsImprisonmentEnabled = sql.Da("IsImprisonmentEnabled")
      Me.Imprisonment.Days = If(sql.Da("ImprisonmentDays"), nullInt16)
      Me.Imprisonment.Months = If(sql.Da("ImprisonmentMonths"), nullInt16)
      Me.Imprisonment.Years = If(sql.Da("ImprisonmentYears"), nullInt16)
      Me.IsFineEnabled = sql.Da("IsFineEnabled")
      Me.Fine.Ammount = If(sql.Da("Fine"), nullDec)
      Me.Fine.Currency_ID = sql.Da("FineCurrency_ID")
      Me.IsAdministrativeFineEnabled = sql.Da("IsAdministrativeFineEnabled")
      Me.AdministrativeFine.Ammount = If(sql.Da("AdministrativeFine"), nullDec)
      Me.AdministrativeFine.Currency_ID = sql.Da("AdministrativeFineCurrency_ID")
      Me.ChangeComments = sql.Da("ChangeComments")
      Me.IsMerged = sql.Da("IsMerged")
      Me.IsClosed = sql.Da("IsClosed")

      Return True
    Else
      Return False
    End If
  End Function

  Public Function LoadAttributes() As Boolean
    If Me.id < 1 Then Return False

    ' The list is cleared first so that repeated calls do not duplicate entries. The function
    ' returns True even when no detail rows exist.
    Me.ObjectDetails.Clear()

    Dim att As New ExecutionObjectDetails
    Dim sql As New CSQL_sql

    sql.AddBigInt("execObjID", id)
    sql.Open(ExecutionObjectDetails.GetSELECT & " WHERE ExecutionObjectID=@execObjID")

    While Not sql.EOF
      att = New ExecutionObjectDetails
      att.SetValues(sql)
      Me.ObjectDetails.Add(att)
      sql.MoveNext()
    End While

    Return True

  End Function

  ''' <summary>
  ''' Only rows whose ExecutionObjectID equals this id are kept from a table that may hold several
  ''' objects' details. For example, rows for objects 5, 7 and 5 give object 5 two details.
  ''' </summary>
  Public Function SetAttributes(ByRef dt As DataTable) As Boolean
    If Me.id < 1 Then Return False

    Me.ObjectDetails.Clear()

    Dim atRow As DataRow
    Dim newAtt As ExecutionObjectDetails
    For Each atRow In dt.Rows
      If atRow("ExecutionObjectID") = id Then
        newAtt = New ExecutionObjectDetails
        newAtt.SetValues(atRow)
        Me.ObjectDetails.Add(newAtt)
      End If
    Next

    Return True

  End Function

  ''' <summary>
  ''' The returned value is the status from Executions_Penal_Object_Create, and 0 is the only status
  ''' that reads back the generated id. When SaveAttributes is True, each detail is stamped with
  ''' that id and Execution_ID and inserted in the same transaction. The first non-zero status stops
  ''' the loop and is returned.
  ''' </summary>
  Public Function CreateNew(ByRef transaction As SqlTransaction, ByVal SaveAttributes As Boolean) As Integer
    Dim sql As New CStoredProcSQL("Executions_Penal_Object_Create")
    sql.AddBigIntAsID("Execution_ID", Me.Execution_ID)
    sql.AddBigIntAsID("DossierObject_ID", Me.DossierObject_ID)
    sql.AddIntAsID("TipObject_ID", Me.TipObject_ID)
    sql.AddVarChar("ObjectExtraInfo", Me.ObjectExtraInfo, 200)
    sql.AddBoolean("IsMainDossierObject", Me.IsMainDossierObject)
    sql.AddBoolean("Art13CP", Me.Art13CP)
    sql.AddBoolean("FamilyViolence", Me.FamilyViolence)
    sql.AddIntAsID("N_TypeOfSolution_ID", Me.N_TypeOfSolution_ID)
    sql.AddVarChar("SolutionText", Me.SolutionText, 255)
    sql.AddBoolean("IsImprisonmentEnabled", Me.IsImprisonmentEnabled)
    sql.AddSmallInt("ImprisonmentDays", Me.Imprisonment.Days)
    sql.AddSmallInt("ImprisonmentMonths", Me.Imprisonment.Months)
    sql.AddSmallInt("ImprisonmentYears", Me.Imprisonment.Years)
    sql.AddBoolean("IsFineEnabled", Me.IsFineEnabled)
    sql.AddMoney("Fine", Me.Fine.Ammount)
    sql.AddIntAsID("FineCurrency_ID", Me.Fine.Currency_ID)
    sql.AddBoolean("IsAdministrativeFineEnabled", Me.IsAdministrativeFineEnabled)
    sql.AddMoney("AdministrativeFine", Me.AdministrativeFine.Ammount)
    sql.AddIntAsID("AdministrativeFineCurrency_ID", Me.AdministrativeFine.Currency_ID)
    sql.AddVarChar("ChangeComments", Me.ChangeComments, 255)
    sql.AddBoolean("IsMerged", Me.IsMerged)
    sql.AddBoolean("IsClosed", Me.IsClosed)
    sql.AddBigIntOut("@ObjectUniq_id")

    CreateNew = sql.RunNoCheck(transaction)

    ' This must run before the detail loop, because the details take their ExecutionObjectID from
    ' Me.id.
    If CreateNew = 0 Then Me.id = sql("@ObjectUniq_id")
    If (CreateNew = 0 AndAlso SaveAttributes) Then

      For Each att As ExecutionObjectDetails In Me.ObjectDetails
        att.ExecutionObjectID = Me.id
        att.Execution_ID = Me.Execution_ID
        CreateNew = att.CreateNew(transaction)
        If CreateNew <> 0 Then Exit For
      Next
    End If

    Return CreateNew
  End Function


  ''' <summary>
  ''' The column list must stay in step with the names SetValues reads, and callers append their own
  ''' WHERE clause.
  ''' </summary>
  Public Shared Function GetSELECT() As String
    Dim result As New System.Text.StringBuilder

    result.Append("SELECT ")
    result.Append("id ,")
    result.Append("Execution_ID, ")
    result.Append("DossierObject_ID ,")
    result.Append("TipObject_ID ,")
    result.Append("ObjectExtraInfo ,")
    result.Append("IsMainDossierObject ,")
    result.Append("Art13CP ,")
    result.Append("FamilyViolence ,")
    result.Append("N_TypeOfSolution_ID ,")
    result.Append("SolutionText ,")
    result.Append("IsImprisonmentEnabled ,")
    result.Append("ImprisonmentDays ,")
    result.Append("ImprisonmentMonths ,")
    result.Append("ImprisonmentYears ,")
    result.Append("IsFineEnabled ,")
    result.Append("Fine ,")
    result.Append("FineCurrency_ID ,")
    result.Append("IsAdministrativeFineEnabled ,")
    result.Append("AdministrativeFine ,")
    result.Append("AdministrativeFineCurrency_ID ,")
    result.Append("ChangeComments ,")
    result.Append("IsMerged ,")
    ' The last column has no trailing comma because FROM follows it.
    result.Append("IsClosed ")
    result.Append("FROM v_Executions_Penal_Objects_FlatData ")

    Return result.ToString
  End Function

End Class
