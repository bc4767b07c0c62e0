' Maps one row of v_Executions_Penal_ObjectDetails to public fields, and writes a new row through
' a stored procedure. Reading goes from Load(id) to Load(), which builds the query from GetSELECT
' plus a WHERE on id, opens it through CSQL_sql and hands the cursor to SetValues. SetValues then
' copies each column into its field. SetValues can also take a single DataRow, which it wraps in a
' CSQL_sql so both paths share one column mapping. CreateNew sends the current field values inside
' the caller's transaction.
Imports ECRIS.Court.Entities.Penal
Imports ECRIS.Court.Entities
Imports System.Text


Public Class ExecutionObjectDetails
    Inherits ExecutionBaseObject

    Public ID As Long
    Public ExecutionObjectID As Long
    Public Articol As String
    Public ArticolIndex As String
    Public Alineat As String
    Public AlineatIndex As String
    Public Punct As String
    Public PunctIndex As String
    Public Teza As String
    Public TezaIndex As String
    Public Litera As String
    Public LiteraIndex As String
    Public N_ActNormativID As Integer?
    Public N_TypeOfObjectAssociation_ID As Integer?
    Public RecordIndex As Short
    Public N_ObjectAttribute_ID As Integer?

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Only stores the id; nothing is read until Load is called.
    ''' </summary>
    Public Sub New(ByVal ObjectID As Long)
        ID = ObjectID
    End Sub

    Public Function Load(ByVal id As Long) As Boolean
        Me.ID = id
        Return Load()
    End Function

    ''' <summary>
    ''' Seteaza valorile proprietatilor Obiectului
    ''' </summary>
    ''' <param name="row">DataRow in care se afla informatiile incarcate</param>
    Public Function SetValues(ByRef row As DataRow)
        Dim sql As New CSQL_sql
        sql.SetDataRow(row)
        Return SetValues(sql)
    End Function

    Public Function SetValues(ByRef sql As CSQL_sql)
        ' EOF means the query returned no row: the fields keep their previous values and False is
        ' returned, which is what Load reports for an unknown id.
        If Not sql.EOF Then
            ID = sql.Da("id")
            ExecutionObjectID = sql.Da("ExecutionObjectID")
            Articol = sql.Da("Articol")
            ArticolIndex = sql.Da("ArticolIndex")
            Alineat = sql.Da("Alineat")
            AlineatIndex = sql.Da("AlineatIndex")
            Punct = sql.Da("Punct")
            PunctIndex = sql.Da("PunctIndex")
            Teza = sql.Da("Teza")
            TezaIndex = sql.Da("TezaIndex")
            Litera = sql.Da("Litera")
            LiteraIndex = sql.Da("LiteraIndex")
            N_ActNormativID = sql.Da("N_ActNormativID")
            N_TypeOfObjectAssociation_ID = sql.Da("N_TypeOfObjectAssociation_ID")
            RecordIndex = sql.Da("RecordIndex")
            N_ObjectAttribute_ID = sql.Da("N_ObjectAttribute_ID")
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Incarca informatiile "ExecutionObjectAttribute"
    ''' </summary>
    Public Function Load() As Boolean
        ' Ids below 1 count as unset, so no query runs; for example, New() followed by Load() has
        ' ID 0 and returns False.
        If ID < 1 Then Return False

        Dim sql As New CSQL_sql
        sql.AddBigInt("id", ID)
        sql.Open(GetSELECT() + " WHERE id = @id")
        Return SetValues(sql)
    End Function

    ''' <summary>
    ''' Returns the column list and FROM clause without a filter, so callers append their own WHERE,
    ''' as Load does. Execution_ID is selected, but SetValues copies it into no field.
    ''' </summary>
    Public Shared Function GetSELECT() As String

        Dim sbSQL As New StringBuilder
        sbSQL.Append("SELECT ")
        sbSQL.Append("id ,")
        sbSQL.Append("ExecutionObjectID ,")
        sbSQL.Append("Execution_ID ,")
        sbSQL.Append("Articol ,")
        sbSQL.Append("ArticolIndex ,")
        sbSQL.Append("Alineat ,")
        sbSQL.Append("AlineatIndex ,")
        sbSQL.Append("Punct ,")
        sbSQL.Append("PunctIndex ,")
        sbSQL.Append("Teza ,")
        sbSQL.Append("TezaIndex ,")
        sbSQL.Append("Litera ,")
        sbSQL.Append("LiteraIndex ,")
        sbSQL.Append("N_ActNormativID ,")
        sbSQL.Append("N_TypeOfObjectAssociation_ID ,")
        sbSQL.Append("RecordIndex ,")
        sbSQL.Append("N_ObjectAttribute_ID ")

        sbSQL.Append("FROM v_Executions_Penal_ObjectDetails ")

        Return sbSQL.ToString

    End Function

    ''' <summary>
    ''' Each text part is sent as a varchar of length 20, and ID is not sent; the result of
    ''' RunNoCheck on the given transaction is returned as is.
    ''' </summary>
    Public Function CreateNew(ByRef transaction As SqlClient.SqlTransaction) As Integer

        Dim sp As New CStoredProcSQL("Executions_Penal_ObjectAttribute_Create")
        sp.AddBigIntAsID("ExecutionObjectID", ExecutionObjectID)
        sp.AddVarChar("Articol", Articol, 20)
        sp.AddVarChar("ArticolIndex", ArticolIndex, 20)
        sp.AddVarChar("Alineat", Alineat, 20)
        sp.AddVarChar("AlineatIndex", AlineatIndex, 20)
        sp.AddVarChar("Punct", Punct, 20)
        sp.AddVarChar("PunctIndex", PunctIndex, 20)
        sp.AddVarChar("Teza", Teza, 20)
        sp.AddVarChar("TezaIndex", TezaIndex, 20)
        sp.AddVarChar("Litera", Litera, 20)
        sp.AddVarChar("LiteraIndex", LiteraIndex, 20)
        sp.AddIntAsID("N_ActNormativID", N_ActNormativID)
        sp.AddIntAsID("N_TypeOfObjectAssociation_ID", N_TypeOfObjectAssociation_ID)
        sp.AddSmallInt("RecordIndex", RecordIndex)
        sp.AddIntAsID("N_ObjectAttribute_ID", N_ObjectAttribute_ID)

        Dim i As Integer = sp.RunNoCheck(transaction)

        Return i
    End Function

End Class
