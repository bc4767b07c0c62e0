' Base class for data-access code that collects named SqlParameter objects in a Hashtable keyed by
' parameter name, which a derived class obtains through GetSqlParameters. Each typed Add method
' first registers a parameter with its direction and a DBNull value through AddParam. It then
' assigns the value through the default Param property, after GetSafeValue has converted the input
' to the SQL type; this turns null, blank, unparsable or minimum-date input into DBNull. Param
' maps DBNull to Nothing on read and Nothing to DBNull on write, while ParamAsID and
' ParamNotEmptyString add numeric-ID and string rules on top of it. Both connection strings are
' read from configuration when an instance is created, and the optional page is used only to
' report errors from Param's setter.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Configuration

Public MustInherit Class DataAccessBaseClass

    ''' <summary>
    ''' Keyed by parameter name; Hashtable.Add throws ArgumentException on a duplicate key, so each
    ''' name can be registered only once per instance.
    ''' </summary>
    Protected lstParams As New System.Collections.Hashtable()
    Protected parentPage As PageBase
    ''' <summary>
    ''' Looked up by name in the connectionStrings configuration when the object is constructed;
    ''' ConnectionStrings returns Nothing for an unknown name, so a missing entry makes construction
    ''' throw.
    ''' </summary>
    Protected _ConnectionString As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
    Protected _ConnectionStringArhive As String = ConfigurationManager.ConnectionStrings("ConnectionStringArchive").ConnectionString

    Public Sub New()
    End Sub

    Public Sub New(ByVal pg As PageBase)
        parentPage = pg
    End Sub

    Public Sub AddParam(ByVal Name As String, ByVal DataType As SqlDbType, ByVal RetType As ParameterDirection)
        Dim parm As New SqlParameter(Name, DataType)
        parm.Direction = RetType
        ' Starts as DBNull so a parameter registered without a value is sent as SQL NULL and reads
        ' back as Nothing through Param.
        parm.Value = DBNull.Value
        Me.lstParams.Add(Name, parm)
    End Sub

    Public Sub AddParam(ByVal Name As String, ByVal DataType As SqlDbType, ByVal RetType As ParameterDirection, ByVal Length As Int32)
        AddParam(Name, DataType, RetType)

        ' Size is set after AddParam has stored the parameter, e.g. AddVarcharOut(name, 50) gives
        ' an output varchar parameter of size 50.
        DirectCast(Me.lstParams(Name), SqlParameter).Size = Length
    End Sub

    'Returneaza null pentru parametrii fara valoare pentru a putea genera usor oracle si sql
    Default Public Overridable Property Param(ByVal name As String) As Object

        Get
            ' Only registered names can be read; an unknown name, or one that fails
            ' Utilities.HasValue, throws ArgumentException instead of returning Nothing.
            If Utilities.HasValue(name) AndAlso Me.lstParams.ContainsKey(name) Then
                Dim val As Object

                val = DirectCast(Me.lstParams(name), SqlParameter).Value

                If IsDBNull(val) Then
                    Return Nothing
                Else
                    Return val
                End If
            Else
                Throw New System.ArgumentException("Invalid sql Parameter name requested.", name)
            End If
        End Get
        Set(ByVal value As Object)

            ' Under On Error Resume Next, failures here, including the ApplicationException for an
            ' unknown name, do not reach the caller. Execution continues, and the Err check below
            ' writes them to the page and passes them to Log_Error, or drops them when no page was
            ' supplied.
            On Error Resume Next
            If Utilities.HasValue(name) AndAlso Me.lstParams.ContainsKey(name) Then
                If value Is Nothing Then
                    value = DBNull.Value
                End If

                DirectCast(Me.lstParams(name), SqlParameter).Value = value
            Else
                Throw New System.ApplicationException("Invalid Parameter Name!!")
            End If

            If Err.Number Then
                If Not parentPage Is Nothing Then
                    parentPage.Response.Write("<div class=mesajEroare>EROARE LA PROCESAREA DATELOR (Property Let Param), <br>")
                    parentPage.Response.Write(Err.Description + "")

                    parentPage.Response.Write(name & "=" & value & "</div>")

                    parentPage.Log_Error(Err.Description & " - " & name & "=" & value, "")
                End If
            End If

        End Set
    End Property
    ''' <summary>
    ''' Reading returns the stored value only when Utilities.HasValue accepts it and it is numeric;
    ''' anything else, including NULL, reads as 0.
    ''' </summary>
    Public Property ParamAsID(ByVal name As String) As Object

        Get
            Dim v As Object = Me.Param(name)

            If Utilities.HasValue(v, True) AndAlso IsNumeric(v) Then 'validate

                Return v

            End If

            Return 0

        End Get
        Set(ByVal value As Object)
            ' Null-like input is stored as DBNull and positive numbers as given, while other
            ' values throw, e.g. 12 is stored and "abc" or -3 raise ApplicationException.
            If Utilities.IsNullValue(value, True) Then
                Me.Param(name) = DBNull.Value
            ElseIf IsNumeric(value) AndAlso value > 0 Then
                Me.Param(name) = value
            Else
                Throw New System.ApplicationException("ID VALUES ARE ONLY NUMERICS!!!!")
            End If
        End Set
    End Property

    Public Property ParamNotEmptyString(ByVal name As String) As String

        Get

            Dim v As Object = Me.Param(name)

            ' A missing value reads back as an empty string rather than Nothing, so callers can
            ' concatenate the result directly.
            If Utilities.HasValue(v) Then Return v.ToString()

            Return ""
        End Get

        Set(ByVal value As String)
            Dim oVal As Object = value

            If Utilities.IsNullValue(value) Then oVal = DBNull.Value

            'param check done in Set param
            Me.Param(name) = oVal
        End Set
    End Property

    Public Sub AddVarChar(ByVal name As String, ByVal val As Object, ByVal length As Integer)
        AddParam(name, SqlDbType.VarChar, ParameterDirection.Input)
        DirectCast(Me.lstParams(name), SqlParameter).Size = length

        ' Uses the one-argument GetSafeValue, which only maps Nothing or DBNull to DBNull; unlike
        ' AddVarCharNotEmpty, blank or whitespace-only text is stored as given.
        Me.Param(name) = GetSafeValue(val)
    End Sub

    Public Sub AddVarChar(ByVal name As String, ByVal length As Integer)
        AddParam(name, SqlDbType.VarChar, ParameterDirection.Input)
        DirectCast(Me.lstParams(name), SqlParameter).Size = length
    End Sub

    Public Sub AddVarCharNotEmpty(ByVal name As String, ByVal val As Object, ByVal length As Integer)
        AddParam(name, SqlDbType.VarChar, ParameterDirection.Input)

        ' GetSafeValue's VarChar case turns blank or whitespace-only text into DBNull, so the
        ' parameter goes out as NULL.
        Me.Param(name) = GetSafeValue(val, SqlDbType.VarChar)
    End Sub

    Public Sub AddLongVarChar(ByVal name As String, ByVal val As Object, ByVal length As Object)
        AddVarChar(name, val, length)
    End Sub

    Public Sub AddText(ByVal name As String, ByVal val As Object)
        AddParam(name, SqlDbType.Text, ParameterDirection.Input)

        Me.Param(name) = GetSafeValue(val, SqlDbType.Text)
    End Sub

    Public Sub AddTinyInt(ByVal name As String, ByVal val As Object)
        AddParam(name, SqlDbType.TinyInt, ParameterDirection.Input)
        Me.Param(name) = GetSafeValue(val, SqlDbType.TinyInt)
    End Sub

    Public Sub AddSmallInt(ByVal name As String)
        AddParam(name, SqlDbType.SmallInt, ParameterDirection.Input)
    End Sub

    Public Sub AddSmallInt(ByVal name As String, ByVal val As Object)
        AddParam(name, SqlDbType.SmallInt, ParameterDirection.Input)
        Me.Param(name) = GetSafeValue(val, SqlDbType.SmallInt)
    End Sub

    Public Sub AddSmallInt(ByVal name As String, ByVal val As Short?)
        AddParam(name, SqlDbType.SmallInt, ParameterDirection.Input)

        ' The nullable overloads send NULL when no value is given; a present value still goes
        ' through GetSafeValue for conversion.
        If val.HasValue Then
            Me.Param(name) = GetSafeValue(val.Value, SqlDbType.SmallInt)
        Else
            Me.Param(name) = DBNull.Value
        End If
    End Sub

    Public Sub AddSmallDateTime(ByVal name As String)
        AddParam(name, SqlDbType.SmallDateTime, ParameterDirection.Input)
    End Sub

    Public Sub AddSmallDateTime(ByVal name As String, ByVal val As Object)

        AddParam(name, SqlDbType.SmallDateTime, ParameterDirection.Input)
        Me.Param(name) = GetSafeValue(val, SqlDbType.SmallDateTime)
    End Sub

    Public Sub AddSmallDateTime(ByVal name As String, ByVal val As Nullable(Of DateTime))
        AddParam(name, SqlDbType.SmallDateTime, ParameterDirection.Input)

        If val.HasValue Then
            Me.Param(name) = GetSafeValue(val, SqlDbType.SmallDateTime)
        Else
            Me.Param(name) = DBNull.Value
        End If
    End Sub

    Public Sub AddInt(ByVal name As String)
        AddParam(name, SqlDbType.Int, ParameterDirection.Input)
    End Sub

    Public Sub AddInt(ByVal name As String, ByVal val As Object)
        AddParam(name, SqlDbType.Int, ParameterDirection.Input)
        Me.Param(name) = GetSafeValue(val, SqlDbType.Int)
    End Sub

    Public Sub AddIntAsID(ByVal name As String, ByVal val As Object)
        AddParam(name, SqlDbType.Int, ParameterDirection.Input)
        ' The value is converted to Int first, then ParamAsID's setter checks it, so a value it
        ' rejects throws instead of being stored.
        Me.ParamAsID(name) = GetSafeValue(val, SqlDbType.Int)
    End Sub

    Public Sub AddIntAsID(ByVal name As String, ByVal val As Nullable(Of Integer))
        AddParam(name, SqlDbType.Int, ParameterDirection.Input)

        If val.HasValue Then
            Me.ParamAsID(name) = GetSafeValue(val, SqlDbType.Int)
        Else
            ' An empty nullable bypasses ParamAsID and is set straight to DBNull.
            Me.Param(name) = DBNull.Value
        End If
    End Sub

    Public Sub AddBoolean(ByVal name As String, ByVal val As Object)
        AddParam(name, SqlDbType.Bit, ParameterDirection.Input)
        Me.Param(name) = GetSafeValue(val, SqlDbType.Bit)
    End Sub

    Public Sub AddBoolean(ByVal name As String, ByVal val As Nullable(Of Boolean))
        AddParam(name, SqlDbType.Bit, ParameterDirection.Input)
        If val.HasValue Then
            Me.Param(name) = GetSafeValue(val.Value, SqlDbType.Bit)
        Else
            Me.Param(name) = DBNull.Value
        End If

    End Sub

    Public Sub AddBoolean(ByVal name As String)
        AddParam(name, SqlDbType.Bit, ParameterDirection.Input)
    End Sub

    Public Sub AddBigInt(ByVal name As String, ByVal val As Object)
        AddParam(name, SqlDbType.BigInt, ParameterDirection.Input)
        Me.Param(name) = GetSafeValue(val, SqlDbType.BigInt)
    End Sub

    Public Sub AddBigIntAsID(ByVal name As String, ByVal val As Object)
        AddParam(name, SqlDbType.BigInt, ParameterDirection.Input)
        Me.ParamAsID(name) = GetSafeValue(val, SqlDbType.BigInt)
    End Sub

    Public Sub AddBigInt(ByVal name As String)
        AddParam(name, SqlDbType.BigInt, ParameterDirection.Input)
    End Sub

    Public Sub AddIntOut(ByVal name As String)
        AddParam(name, SqlDbType.Int, ParameterDirection.Output)
    End Sub

    Public Sub AddBigIntOut(ByVal name As String)
        AddParam(name, SqlDbType.BigInt, ParameterDirection.Output)
    End Sub

    Public Sub AddVarcharOut(ByVal name As String, ByVal lenght As Integer)
        AddParam(name, SqlDbType.VarChar, ParameterDirection.Output, lenght)
    End Sub

    Public Sub AddMoney(ByVal name As String, ByVal val As Object)
        AddParam(name, SqlDbType.Money, ParameterDirection.Input)
        Me.Param(name) = GetSafeValue(val, SqlDbType.Money)
    End Sub
    Public Sub AddMoney(ByVal name As String, ByVal val As Decimal?)
        AddParam(name, SqlDbType.Money, ParameterDirection.Input)

        If val.HasValue Then
            Me.Param(name) = GetSafeValue(val, SqlDbType.Money)
        Else
            Me.Param(name) = DBNull.Value
        End If
    End Sub
    Public Sub AddDecimal(ByVal name As String, ByVal val As Decimal?)
        AddParam(name, SqlDbType.Decimal, ParameterDirection.Input)


        If val.HasValue Then
            Me.Param(name) = GetSafeValue(val, SqlDbType.Decimal)
        Else
            Me.Param(name) = DBNull.Value
        End If
    End Sub

    Public Sub AddDate(ByVal name As String, ByVal val As Date?)
        AddParam(name, SqlDbType.DateTime, ParameterDirection.Input)

        If val.HasValue Then
            Me.Param(name) = GetSafeValue(val, SqlDbType.DateTime)
        Else
            Me.Param(name) = DBNull.Value
        End If
    End Sub


    Private Function GetSafeValue(ByVal val As Object) As Object
        ' -999 is not a SqlDbType member, so the Select Case falls through to Case Else, where
        ' this marker suppresses the exception and val comes back unchanged.
        Return GetSafeValue(val, CType(-999, Global.System.Data.SqlDbType))
    End Function

    Private Function GetSafeValue(ByVal val As Object, ByVal type As SqlDbType) As Object
        ' Null input maps to DBNull for every type, before any conversion.
        If val Is DBNull.Value OrElse val Is Nothing Then
            Return DBNull.Value
        End If

        Select Case type
            Case SqlDbType.SmallDateTime, SqlDbType.DateTime
                Dim dateVal As DateTime
                If Not TypeOf val Is DateTime Then

                    ' Text is parsed with DateTime.TryParse under the current culture. Unparsable
                    ' text and DateTime.MinValue, the value of an unset Date, both become DBNull,
                    ' e.g. "abc" and "0001-01-01" are sent as NULL. A DateTime argument is kept
                    ' unless it equals MinValue.
                    If Not DateTime.TryParse(val.ToString(), dateVal) Then
                        val = DBNull.Value
                    ElseIf DateTime.Compare(dateVal, DateTime.MinValue) = 0 Then
                        val = DBNull.Value
                    Else
                        val = dateVal
                    End If

                ElseIf val = DateTime.MinValue Then
                    val = DBNull.Value
                End If

            Case SqlDbType.SmallInt
                Dim shortVal As Short

                ' Out-of-range input also fails TryParse, e.g. "40000" for SmallInt becomes DBNull
                ' rather than overflowing.
                If Not Short.TryParse(val, shortVal) Then
                    val = DBNull.Value
                Else
                    val = shortVal
                End If

            Case SqlDbType.TinyInt
                Dim byteVal As Short

                If Not Byte.TryParse(val, byteVal) Then
                    val = DBNull.Value
                Else
                    val = byteVal
                End If

            Case SqlDbType.Int
                Dim intVal As Integer

                If Not Integer.TryParse(val, intVal) Then
                    val = DBNull.Value
                Else
                    val = intVal
                End If

            Case SqlDbType.Bit
                Dim _boolVal As Boolean
                Dim returnValue As Object = DBNull.Value

                ' Empty becomes False, "on" in any case or padding becomes True, "true"/"false" go
                ' through Boolean.TryParse, and whole numbers map nonzero to True, e.g. "2" gives
                ' True and "0" False. Anything else, such as "yes" or "1.5", which is numeric but
                ' not an Integer, stays DBNull.
                If String.IsNullOrEmpty(val) Then
                    returnValue = False

                ElseIf val.ToString().Trim().ToUpper() = "ON" Then
                    returnValue = True
                ElseIf Boolean.TryParse(val, _boolVal) Then
                    returnValue = _boolVal
                ElseIf IsNumeric(val) Then
                    Dim _i As Integer

                    If Integer.TryParse(val, _i) Then
                        Dim _b As Boolean = (_i <> 0)
                        returnValue = _b
                    End If

                End If

                ' Bit returns here with its own result instead of reaching the shared Return val
                ' at the end.
                Return returnValue

            Case SqlDbType.BigInt
                Dim longVal As Long

                If Not Long.TryParse(val.ToString(), longVal) Then
                    val = DBNull.Value
                Else
                    val = longVal
                End If

            ' Money values pass through unchanged, with no parsing.
            Case SqlDbType.Money

            Case SqlDbType.Decimal
                Dim m As Decimal

                ' Decimal.TryParse uses the current culture, so the decimal separator expected in
                ' text input follows the server's culture.
                If Not Decimal.TryParse(val.ToString(), m) Then
                    val = DBNull.Value
                Else
                    val = m
                End If

            Case SqlDbType.VarChar
                ' Whitespace-only text becomes NULL, but non-blank text keeps its surrounding
                ' spaces because only the test trims.
                If String.IsNullOrEmpty(val.ToString().Trim()) Then
                    val = DBNull.Value
                End If
            Case SqlDbType.Text
                If String.IsNullOrEmpty(val.ToString().Trim()) Then
                    val = DBNull.Value
                End If

            Case Else
                ' Only the -999 marker from the one-argument overload is exempt; any real
                ' SqlDbType without a case above throws NotImplementedException.
                If type <> -999 Then
                    Throw New NotImplementedException(String.Format("DataType: {0} is not implemented", type.ToString()))
                End If

        End Select

        Return val
    End Function


    Protected Function GetSqlParameters() As SqlParameter()

        ' VB array declarations take the upper bound, so Count - 1 yields exactly Count slots;
        ' with no parameters the bound is -1, giving an empty array.
        Dim lenght As Integer = Me.lstParams.Count - 1
        Dim parameters(lenght) As SqlParameter, i As Integer = 0

        Dim entry As DictionaryEntry

        ' Hashtable enumeration order is not guaranteed to match the order parameters were added,
        ' so the array order cannot be relied on to follow registration order.
        For Each entry In Me.lstParams
            parameters(i) = DirectCast(entry.Value, SqlParameter)
            i += 1
        Next

        Return parameters

    End Function

End Class
