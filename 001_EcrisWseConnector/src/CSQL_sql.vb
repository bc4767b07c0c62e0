' Wraps a DataSet as a cursor over the first table of a SQL result, for pages built on PageBase.
' Open, OpenDB and OpenX run text SQL through SqlHelper with the base class's parameters, while
' SetDataSet and SetDataRow load data that already exists; each one first clears the old data and
' resets the position to the first row. Callers then read the current row with Da and the DaAs
' converters, and move with MoveNext, MoveTo, MoveFirst and MoveLast until EOF turns true. Read
' errors are written and logged through ParentPage, together with the last query text, when a page
' is set. The FilterByID overloads copy matching rows into a new instance.
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient

Public Class CSQL_sql
    Inherits DataAccessBaseClass

#Region "Variables"

    ''' <summary>
    ''' Holds the loaded result. Every reader, mover and filter looks only at Tables(0).
    ''' </summary>
    Private ds As DataSet 'ca sa pastrez datele apartinand tabelului
    ''' <summary>
    ''' Zero-based index of the current row in Tables(0). It equals the row count once MoveNext has
    ''' stepped past the last row, which is the state EOF reports.
    ''' </summary>
    Private currentRecord As Int64 = 0
    ''' <summary>
    ''' Last query text, kept only so error log entries can show which query was being read.
    ''' </summary>
    Private sqlQuery As String

#End Region

#Region "Metods"

    Sub New()

    End Sub

    Sub New(ByRef page As PageBase)
        MyBase.New(page)
    End Sub

    ''' <summary>
    ''' Called at the start of every load, so data from an earlier query is never read with a
    ''' position left over from it.
    ''' </summary>
    Public Sub Close()
        ds = Nothing
        currentRecord = 0
    End Sub

    ''' <summary>
    ''' Throws when nothing is loaded, because ds is Nothing after Close or before any load. EOF is
    ''' the check that tolerates that state.
    ''' </summary>
    Public ReadOnly Property RecordCount()
        Get
            Return ds.Tables(0).Rows.Count
        End Get
    End Property

    ''' <summary>
    ''' If the load reports failure and a page is set, the response is ended so the page stops
    ''' rendering at this point.
    ''' </summary>
    Public Function OpenX(ByVal str_sql As String) As Boolean
        Dim result = Open(str_sql)

        If result = False AndAlso ParentPage IsNot Nothing Then
            ParentPage.Response.End()
        End If

        Return result
    End Function

    ''' <summary>
    ''' Same as OpenX, but runs against the archive connection string from the base class.
    ''' </summary>
    Public Function OpenXArhive(ByVal str_sql As String) As Boolean

        Dim result = OpenDB(str_sql, _ConnectionStringArhive)

        If result = False AndAlso ParentPage IsNot Nothing Then
            ParentPage.Response.End()
        End If

        Return result
    End Function

    ''' <summary>
    ''' Leaves ds and currentRecord untouched, so the cursor methods do not see this result. The
    ''' caller owns the reader and must close it to release its connection.
    ''' </summary>
    Public Function OpenAndGetReader(ByVal str_sql As String) As SqlDataReader
        sqlQuery = str_sql

        Return SqlHelper.ExecuteReader(_ConnectionString, CommandType.Text, str_sql, Me.GetSqlParameters())
    End Function

    ''' <summary>
    ''' If ExecuteDataset throws, the exception reaches the caller and the cursor stays closed,
    ''' because Close has already run.
    ''' </summary>
    Public Function OpenDB(ByVal str_sql As String, ByVal conStr As String) As Boolean
        Dim result As Boolean = True

        Me.Close()

        sqlQuery = str_sql

        ds = SqlHelper.ExecuteDataset(conStr, CommandType.Text, str_sql, Me.GetSqlParameters())

        OpenDB = result
    End Function
    Public Function Open(ByVal str_sql As String) As Boolean
        Dim result As Boolean = True

        Me.Close()

        sqlQuery = str_sql

        ds = SqlHelper.ExecuteDataset(_ConnectionString, CommandType.Text, str_sql, Me.GetSqlParameters())

        Open = result
    End Function

    ''' <summary>
    ''' Keeps a reference to the caller's DataSet, so changes either side makes are seen by the
    ''' other.
    ''' </summary>
    Public Function SetDataSet(ByVal data As DataSet) As Boolean
        Dim result As Boolean = True

        Me.Close()

        ds = data

        Return result
    End Function

    ''' <summary>
    ''' A Nothing row returns False before Close runs, so the data already loaded stays in place.
    ''' </summary>
    Public Function SetDataRow(ByVal row As DataRow) As Boolean
        If IsNothing(row) Then
            Return False
        End If

        Dim result As Boolean = True

        Me.Close()

        Dim tempDS As New DataSet

        ' Clone copies only the schema. ImportRow then copies this one row's values, which gives a
        ' one-row result with the original column types.
        tempDS.Tables.Add(row.Table.Clone)
        tempDS.Tables(0).ImportRow(row)

        ds = tempDS

        Return result
    End Function

    Public Function DaNoCheck(ByVal nume) 'no check
        Dim value As Object

        value = Da(nume, False)

        Return value
    End Function

    ''' <summary>
    ''' DBNull comes back as Nothing. The value keeps its database type and is not converted.
    ''' </summary>
    Public Function Da(ByVal nume)
        Dim value As Object

        value = Da(nume, True)

        'datele nu sant returnate ca tipul asteptat
        Return value
    End Function

    ''' <summary>
    ''' Numeric nume (Int32, Int64, Decimal) picks a column by ordinal. Anything else is passed to
    ''' Item, so a string picks by column name.
    ''' </summary>
    Private Function Da(ByVal nume As Object, ByVal CheckForDBNull As Boolean)
        ' Under Resume Next, even the exception thrown below for EOF does not leave this method.
        ' It sets Err, the row lookup fails too, value stays Nothing, and the error is reported
        ' through ParentPage when one is set.
        On Error Resume Next

        Dim value As Object

        If Me.EOF Then
            Throw New ApplicationException("Current record position is after the last row form the result set!!")
        End If

        If TypeOf (nume) Is Int32 OrElse TypeOf (nume) Is Int64 OrElse TypeOf (nume) Is Decimal Then
            value = ds.Tables(0).Rows(currentRecord)(CInt(nume))
        Else
            value = ds.Tables(0).Rows(currentRecord).Item(nume)
        End If

        If Err.Number <> 0 Then
            If Not ParentPage Is Nothing Then
                ParentPage.WriteErrorMessage("CSQL.Da('" & nume & "') " & Err.Description)
                ParentPage.Log_Error(Err.Description & " - CSQl.Da('" & nume & "') - " & sqlQuery, "")
            End If
        End If

        If CheckForDBNull Then
            If IsDBNull(value) Then
                Return Nothing
            End If
        End If

        Return value
    End Function
    ''' <summary>
    ''' index is a Long, so Da always looks the column up by ordinal here. For example, DaEx(2)
    ''' reads the third column.
    ''' </summary>
    Public Function DaEx(ByVal index As Long)
        On Error Resume Next

        Dim value As Object
        value = Me.Da(index)

        If Err.Number <> 0 Then
            If Not ParentPage Is Nothing Then
                ParentPage.WriteErrorMessage("CSQL.DaEx(" & index & ") " & Err.Description)
                Me.ParentPage.Log_Error(Err.Description & " - CSQL.DaEx(" & index & ") - " & sqlQuery, "")
            End If
        End If

        Return value
    End Function

    'funcita asta o consider ciudata !! :))
    'o form vrea un string si nu ia in considerare si DBNull
    Public Function DaX(ByVal nume)

        Dim value As Object

        value = Me.Da(nume)

        ' After Da, DBNull is already Nothing, so this turns a missing value into "" for callers
        ' that expect a string.
        If Utilities.IsNullValue(value) Then
            value = ""
        End If

        Return value
    End Function

    ''' <summary>
    ''' Unlike Da, this never throws at EOF, because it reads only the column schema.
    ''' </summary>
    Public Function DaGetType(ByVal nume) As Type
        On Error Resume Next

        Dim val As Type = Nothing
        If Utilities.IsNullValue(nume) Then
            Return Nothing
        End If

        If Not ds Is Nothing Then
            If ds.Tables.Count > 0 Then
                Dim index As Integer
                ' A numeric string counts as an ordinal: "2" gives the type of the third column
                ' when there are at least three. A negative number fails the Columns lookup, and
                ' Resume Next leaves the result as Nothing.
                If Int32.TryParse(nume, index) Then
                    If ds.Tables(0).Columns.Count > index Then
                        val = ds.Tables(0).Columns(index).DataType
                    End If
                ElseIf ds.Tables(0).Columns.Contains(nume.ToString) Then
                    val = ds.Tables(0).Columns.Item(nume).DataType
                End If
            End If
        End If
        Return val
    End Function

    ''' <summary>
    ''' No error handler here, so calling this at EOF throws when the row is looked up.
    ''' </summary>
    Public Function GetCurrentRow() As DataRow
        If Not ds Is Nothing Then
            If ds.Tables.Count > 0 Then
                Return ds.Tables(0).Rows(currentRecord)
            End If
        End If
        Return Nothing
    End Function

    Public Function GetDataSet() As DataSet
        Return ds
    End Function

#Region "DaAsTypeX"

    Public Function DaAsDateString(ByVal nume) As String

        Dim res As String
        Dim value = Me.Da(nume)

        If Utilities.IsNullValue(value) Then
            res = String.Empty
        Else
            Dim outDate As Date
            ' Non-date values fail the parse and give "". The date is then written in the short
            ' format of the current culture.
            If Date.TryParse(value, outDate) Then
                res = outDate.ToShortDateString
            Else
                res = String.Empty
            End If
        End If

        Return res
    End Function

    Public Function DaAsDate(ByVal nume) As Date
        ' res is a String, so the Date passes through its culture-formatted text and back through
        ' CDate. Null or unparsable values give Date.MinValue.
        Dim res As String
        Dim value = Me.Da(nume)

        If Utilities.IsNullValue(value) Then
            res = Date.MinValue
        Else
            Dim outDate As Date
            If Date.TryParse(value, outDate) Then
                res = outDate
            Else
                res = Date.MinValue
            End If
        End If

        Return CDate(res)
    End Function

    Public Function DaAsDateNullable(ByVal nume) As DateTime?
        Dim res As DateTime?
        Dim value = Me.Da(nume)

        res = Nothing
        Dim outDate As Date
        ' Null, DBNull or unparsable values all give Nothing instead of Date.MinValue.
        If Utilities.HasValue(value) AndAlso Date.TryParse(value, outDate) Then
            res = outDate
        End If

        Return res
    End Function

    Public Function DaAsDecimal(ByVal nume) As Decimal?
        Dim value = Me.Da(nume)

        Dim outDecimal As Decimal
        ' Returns Nothing on a null or unparsable value, so callers can tell "no value" apart from
        ' 0.
        If Utilities.HasValue(value) AndAlso Decimal.TryParse(value, outDecimal) Then
            Return outDecimal
        End If

        Return Nothing
    End Function

    Public Function DaAsString(ByVal nume) As String
        On Error Resume Next

        ' Assigning Da's Object result to a String converts it here. A failed conversion is caught
        ' by Resume Next and logged like a failed read.
        Dim value As String = Me.Da(nume)

        If Err.Number <> 0 Then
            If Not ParentPage Is Nothing Then
                ParentPage.WriteErrorMessage("CSQL.Da('" & nume & "') " & Err.Description)
                Me.ParentPage.Log_Error(Err.Description & " - CSQl.Da('" & nume & "') - " & sqlQuery, "")
            End If
        End If

        If Utilities.IsNullValue(value) Then
            value = String.Empty
        End If

        Return value.ToString
    End Function

    Public Function DaAsLong(ByVal nume) As Long
        Dim value = Me.Da(nume)

        Dim outValue As Long = 0
        If Utilities.HasValue(value) Then
            ' TryParse works on the value's text, so a fractional value such as 12.5 fails and
            ' gives 0, as does any null value.
            If Long.TryParse(value, outValue) Then
                Return outValue
            Else
                outValue = 0
            End If
        End If

        Return outValue
    End Function

    Public Function DaAsInt(ByVal nume) As Integer
        Dim value = Me.Da(nume)

        Dim outInt As Integer = 0
        If Utilities.HasValue(value) Then
            If Integer.TryParse(value, outInt) Then
                Return outInt
            Else
                outInt = 0
            End If
        End If

        Return outInt
    End Function

    Public Function DaAsShort(ByVal nume) As Integer
        Dim value = Me.Da(nume)

        Dim outShort As Short = 0
        If Utilities.HasValue(value) Then
            ' Values outside the Short range fail the parse. For example, 40000 gives 0. The
            ' result is widened to Integer on return.
            If Short.TryParse(value, outShort) Then
                Return outShort
            Else
                outShort = 0
            End If
        End If

        Return outShort
    End Function

    'EditBox Currency
    Public Function DaAsIntAsCurrency(ByVal nume) As Integer
        Dim value = Me.Da(nume)

        ' Starts at 1 so that a null value returns 1, while a value that is present but unparsable
        ' returns 0 and a parsable one returns itself.
        Dim outInt As Integer = 1
        If Utilities.HasValue(value) Then
            If Integer.TryParse(value, outInt) Then
                Return outInt
            Else
                Return 0
            End If
        End If

        Return outInt
    End Function

    'CheckBox Bit - contolul nu poate prelua valoarea null
    Public Function DaBitAsInt(ByVal nume) As Integer
        ' Da is called twice, once for the null test and again for CBool. A null gives 0, a true
        ' value 1, anything else 0.
        If Utilities.IsNullValue(Me.Da(nume), True) Then
            Return CInt(False)
        ElseIf CBool(Me.Da(nume)) Then
            Return 1
        Else
            Return CInt(False)
        End If
    End Function

    'CheckBox Bit - contolul nu poate prelua valoarea null
    Public Function DaBitAsBoolean(ByVal nume) As Integer
        ' CInt(True) is -1 in VB, so a true bit comes back as -1 and a false or null one as 0.
        If Utilities.IsNullValue(Me.Da(nume), True) Then
            Return CInt(False)
        ElseIf CBool(Me.Da(nume)) Then
            Return CInt(True)
        Else
            Return CInt(False)
        End If
    End Function


#End Region

    Public Sub MoveFirst()
        currentRecord = 0
    End Sub

    ''' <summary>
    ''' pos may be any numeric value or string. It is accepted only when data is loaded and 0 &lt;=
    ''' pos &lt; row count: with 3 rows, "2" moves to the last row and 3 returns False without
    ''' moving.
    ''' </summary>
    Public Function MoveTo(ByVal pos) As Boolean
        'verificam "pos"
        If Utilities.HasValue(pos) AndAlso IsNumeric(pos) AndAlso IsReaderOpen() AndAlso ds.Tables.Count > 0 AndAlso CLng(pos) >= 0 AndAlso CLng(pos) < ds.Tables(0).Rows.Count Then
            currentRecord = CLng(pos)
            Return True
        Else
            Return False
        End If

    End Function

    Public Function MoveLast() As Boolean
        On Error Resume Next

        ' On an empty table EOF is already true, so this returns False and the position stays at
        ' 0.
        If Me.EOF = False AndAlso ds.Tables(0).Rows.Count > currentRecord Then
            currentRecord = ds.Tables(0).Rows.Count - 1
            Return True
        Else
            Return False
        End If

    End Function

    Public Function MoveNext() As Boolean
        On Error Resume Next

        ' With 2 rows the position goes 0 to 1 to 2. At 2 EOF becomes true, so the next call logs
        ' and returns False.
        If Me.EOF = False AndAlso ds.Tables(0).Rows.Count > currentRecord Then
            'daca nu sunt pe EOF pe asta parte atunci mut 
            currentRecord += 1
            Return True
        Else
            If Not ParentPage Is Nothing Then
                ParentPage.Log_Error("Sunt pe EOF. Nu pot sa fac MoveNext()", "")
            End If
            Return False
        End If

    End Function

    'nu prea ii bun def asta
    Private Function IsReaderOpen() As Boolean
        If ds Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Function BOF() As Boolean
        ' True only for a negative position, which the Move methods do not set.
        Return (0 > currentRecord)
    End Function

    Public Function EOF() As Boolean
        ' Nothing loaded counts as EOF. For an empty table, 0 > -1 also gives True, so a read loop
        ' over an empty result never enters.
        If ds Is Nothing OrElse ds.Tables.Count <= 0 Then
            Return True
        Else
            Return (currentRecord > (ds.Tables(0).Rows.Count - 1))
        End If
    End Function
#End Region

#Region "Filtrare"
    ''' <summary>
    ''' Copies values by position into Tables(0), so the columns must already exist and be in the
    ''' same order, as AddTableStructure sets them up.
    ''' </summary>
    Protected Sub AddRow(ByVal row As DataRow)
        If ds Is Nothing Then
            ds = New DataSet
        End If
        If ds.Tables.Count = 0 Then
            ds.Tables.Add()
        End If
        ds.Tables(0).Rows.Add(row.ItemArray)
    End Sub

    Protected Sub AddTableStructure(ByVal dt As DataTable)
        If ds Is Nothing Then
            ds = New DataSet
        End If
        If ds.Tables.Count = 0 Then
            ds.Tables.Add()
        End If
        For Each col As DataColumn In dt.Columns
            ' Adding a column by name alone gives it the String type. Rows copied into a filtered
            ' result therefore hold their values as text, and DaGetType reports String for every
            ' column.
            ds.Tables(0).Columns.Add(col.ColumnName)
        Next
    End Sub

    ''' <summary>
    ''' The result is a new instance created without a page, holding copies of the matching rows.
    ''' When the source is empty or not loaded, it returns an instance with nothing loaded, for
    ''' which EOF is true.
    ''' </summary>
    Public Function FilterByID(ByVal FieldName As String, ByVal FieldValue As String, Optional ByVal isEqual As Boolean = True) As CSQL_sql
        Dim Data As New CSQL_sql
        If Not Me.ds Is Nothing AndAlso Not Me.ds.Tables.Count = 0 AndAlso Me.ds.Tables(0).Rows.Count > 0 Then
            Data.AddTableStructure(Me.ds.Tables(0))
            For Each Row As DataRow In Me.ds.Tables(0).Rows
                If isEqual Then
                    ' Compares text forms. DBNull's text is "", so a null field matches an empty
                    ' FieldValue.
                    If Row(FieldName).ToString = FieldValue Then
                        'adaug row la data
                        Data.AddRow(Row)
                    End If
                Else
                    If Row(FieldName).ToString <> FieldValue Then
                        'adaug row la data
                        Data.AddRow(Row)
                    End If
                End If
            Next
        End If
        Return Data
    End Function

    Public Function FilterByID(ByVal FieldName As String, ByVal FieldValue As String, ByVal ValueForNull As String) As CSQL_sql
        Dim Data As New CSQL_sql
        Dim FieldValueParsed As String = ""
        If Not Me.ds Is Nothing AndAlso Not Me.ds.Tables.Count = 0 AndAlso Me.ds.Tables(0).Rows.Count > 0 Then
            Data.AddTableStructure(Me.ds.Tables(0))
            For Each Row As DataRow In Me.ds.Tables(0).Rows
                ' Null fields are compared as ValueForNull. For example, with ValueForNull "0" and
                ' FieldValue "0", rows holding either 0 or null are kept.
                If Utilities.IsNullValue(Row.Item(FieldName)) Then
                    FieldValueParsed = ValueForNull
                Else
                    FieldValueParsed = Row.Item(FieldName).ToString
                End If
                If FieldValueParsed = FieldValue Then
                    'adaug row la data
                    Data.AddRow(Row)
                End If
            Next
        End If
        Return Data
    End Function

    Public Function FilterByID(ByVal FieldName1 As String, ByVal FieldValue1 As String, ByVal ValueForNull1 As String,
                               ByVal FieldName2 As String, ByVal FieldValue2 As String, ByVal ValueForNull2 As String,
                               ByVal FieldName3 As String, ByVal FieldValue3 As String) As CSQL_sql
        Dim Data As New CSQL_sql
        Dim FieldValue1Parsed As String = ""
        Dim FieldValue2Parsed As String = ""
        If Not Me.ds Is Nothing AndAlso Not Me.ds.Tables.Count = 0 AndAlso Me.ds.Tables(0).Rows.Count > 0 Then
            Data.AddTableStructure(Me.ds.Tables(0))
            For Each Row As DataRow In Me.ds.Tables(0).Rows
                If Utilities.IsNullValue(Row.Item(FieldName1)) Then
                    FieldValue1Parsed = ValueForNull1
                Else
                    FieldValue1Parsed = Row.Item(FieldName1).ToString
                End If
                If Utilities.IsNullValue(Row.Item(FieldName2)) Then
                    FieldValue2Parsed = ValueForNull2
                Else
                    FieldValue2Parsed = Row.Item(FieldName2).ToString
                End If
                ' Rows whose third field is DBNull are always excluded. Otherwise that field is
                ' compared to FieldValue3 through late-bound equality, not through its text form.
                If FieldValue1Parsed = FieldValue1 AndAlso FieldValue2Parsed = FieldValue2 AndAlso Not IsDBNull(Row.Item(FieldName3)) AndAlso Row.Item(FieldName3) = FieldValue3 Then
                    'adaug row la data
                    Data.AddRow(Row)
                End If
            Next
        End If
        Return Data
    End Function

    Public Function FilterByID(ByVal FieldName1 As String, ByVal FieldValue1 As String,
                               ByVal FieldName2 As String, ByVal FieldValue2 As String) As CSQL_sql
        Dim Data As New CSQL_sql
        Dim FieldValue1Parsed As String = ""
        Dim FieldValue2Parsed As String = ""
        If Not Me.ds Is Nothing AndAlso Not Me.ds.Tables.Count = 0 AndAlso Me.ds.Tables(0).Rows.Count > 0 Then
            Data.AddTableStructure(Me.ds.Tables(0))
            For Each Row As DataRow In Me.ds.Tables(0).Rows
                ' No null substitution here: a DBNull field becomes "" and matches only an empty
                ' value.
                FieldValue1Parsed = Row.Item(FieldName1).ToString
                FieldValue2Parsed = Row.Item(FieldName2).ToString
                If FieldValue1Parsed = FieldValue1 AndAlso FieldValue2Parsed = FieldValue2 Then
                    'adaug row la data
                    Data.AddRow(Row)
                End If
            Next
        End If
        Return Data
    End Function

#End Region
End Class
