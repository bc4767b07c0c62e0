' CParam keeps an ordered list of name/value pairs and escapes ";" and "=" inside values, so the
' pairs can be written as a "name=value;" string and read back by QueryString. CreateHTTPString
' builds an ampersand-joined, URL-encoded query instead. CStoredProcSQL runs a named stored
' procedure through SqlHelper, using the parameters and connection string of its base class. Every
' constructor makes sure a "RetVal" return-value parameter exists, and GetRetVal reads it after
' execution. Failures are logged under the page type name, or under the procedure name when there
' is no page, and are then rethrown.
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient

#Region "Generic Classes"

''' <summary>
''' Names and values sit in two parallel CFlatList objects that share the same index, with Count as
''' the next free slot, so every add or delete must touch both lists.
''' </summary>
Public Class CParam
    Private ListParams
    Private ListValues
    Private Count

    Public Sub New()
        ListParams = New CFlatList
        ListValues = New CFlatList
        Count = 0
    End Sub

    ''' <summary>
    ''' No duplicate check is made, and lookups stop at the first match, so a repeated name added
    ''' later is never found. Example: "a=b;c" is stored as "a&amp;061#b&amp;059#c".
    ''' </summary>
    Public Sub AddParam(ByVal Name, ByVal Value)
        Value = Replace(Value, ";", "&059#")
        Value = Replace(Value, "=", "&061#")
        ListParams.Data(Count) = Name
        ListValues.Data(Count) = Value
        Count = Count + 1
    End Sub

    ''' <summary>
    ''' Only the first matching entry is removed, from both lists, which keeps them aligned.
    ''' </summary>
    Public Sub DelParam(ByVal Name)
        Dim i As Integer
        For i = ListParams.StartIndex To ListParams.StopIndex
            If Name = ListParams.Data(i) Then
                ListParams.Delete(i)
                ListValues.Delete(i)
                Count = Count - 1
                Exit For
            End If
        Next i
    End Sub

    Default Public Property Item(ByVal Name) 'As String
        Get
            Dim Val As String = ""
            Dim I As Integer
            For I = ListParams.StartIndex To ListParams.StopIndex
                If Name = ListParams.Data(I) Then
                    ' The markers are reversed here, so callers get the original text back. An
                    ' unknown name returns "".
                    Val = Replace(Replace(ListValues.Data(I), "&061#", "="), "&059#", ";")
                    Exit For
                End If
            Next I
            Item = Val
        End Get
        Set(ByVal value)
            ' Unlike AddParam, the setter does nothing when the name is absent.
            Dim I As Integer
            For I = ListParams.StartIndex To ListParams.StopIndex
                If Name = ListParams.Data(I) Then
                    value = Replace(value, ";", "&059#")
                    value = Replace(value, "=", "&061#")
                    ListValues.Data(I) = value
                    Exit For
                End If
            Next I
        End Set
    End Property

    ''' <summary>
    ''' Same escaping and behaviour as the Item setter; a missing name is silently ignored.
    ''' </summary>
    Public Sub SetParam(ByVal Name, ByVal Value)
        Dim I As Integer
        Value = Replace(Value, ";", "&059#")
        Value = Replace(Value, "=", "&061#")
        For I = ListParams.StartIndex To ListParams.StopIndex
            If Name = ListParams.Data(I) Then
                ListValues.Data(I) = Value
                Exit For
            End If
        Next I
    End Sub

    ''' <summary>
    ''' Each pair gets a trailing ";", so the output is the format QueryString parses. Example: a=1
    ''' and b="x;y" give "a=1;b=x&amp;059#y;". With Encode set, the whole string is URL-encoded at
    ''' once.
    ''' </summary>
    Public Function CreateString(ByVal Encode As Boolean, ByRef Server As System.Web.HttpServerUtility)
        Dim S As Object = ""
        Dim I As Integer
        For I = ListParams.StartIndex To ListParams.StopIndex
            S = S + ListParams.Data(I) & "=" & ListValues.Data(I) & ";"
        Next
        If Encode Then
            CreateString = Server.UrlEncode(S)
        Else
            CreateString = S
        End If
    End Function

    ''' <summary>
    ''' Values are URL-encoded in their stored, escaped form. The empty accumulator marks the first
    ''' pair, which gets no leading "&amp;".
    ''' </summary>
    ReadOnly Property CreateHTTPString(ByVal Server As System.Web.HttpServerUtility)
        Get
            Dim S As Object = ""
            Dim I As Integer
            For I = ListParams.StartIndex To ListParams.StopIndex
                If S = "" Then
                    S = ListParams.Data(I) & "="
                    S = S & Server.UrlEncode(ListValues.Data(I))
                Else
                    S = S & "&"
                    S = S & ListParams.Data(I) & "="
                    S = S & Server.UrlEncode(ListValues.Data(I))
                End If
            Next
            CreateHTTPString = S
        End Get
    End Property


    ''' <summary>
    ''' Replaces all current pairs. Only text ending in ";" is parsed, so with "a=1;b=2" just a is
    ''' read. Segments without "=" are skipped, and each segment splits on its first "=", so
    ''' "k=x=y;" gives k with value "x=y".
    ''' </summary>
    Public Sub QueryString(ByVal Str)
        Dim PozSep1, OldPozSep1
        Count = 0
        ListParams = Nothing
        ListValues = Nothing
        ListParams = New CFlatList
        ListValues = New CFlatList
        OldPozSep1 = 1
        PozSep1 = InStr(1, Str, ";", vbTextCompare)
        Do While PozSep1 <> 0
            Dim St, VPoz
            St = Mid(Str, OldPozSep1, PozSep1 - OldPozSep1)
            VPoz = InStr(1, St, "=", vbTextCompare)
            If VPoz <> 0 Then
                ListParams.Data(Count) = Mid(St, 1, VPoz - 1)
                ListValues.Data(Count) = Mid(St, VPoz + 1)
                ListValues.Data(Count) = Replace(Replace(ListValues.Data(Count), "&061#", "="), "&059#", ";")
                Count = Count + 1
            End If
            OldPozSep1 = PozSep1 + 1
            PozSep1 = InStr(PozSep1 + 1, Str, ";", vbTextCompare)
        Loop
    End Sub
End Class

Public Class CStoredProcSQL
    Inherits DataAccessBaseClass

    Private RetVal As Integer = 0
    Private _procedureName As String
    ''' <summary>
    ''' GetRetVal turns a zero result into 1000 when this equals 1.
    ''' </summary>
    Private Eroare As Integer

    Public Property ProcedureName() As String
        Get
            Return _procedureName
        End Get
        Set(ByVal Value As String)
            _procedureName = Value
        End Set
    End Property

    Public Sub New()
        AddRetVal()
    End Sub

    ''' <summary>
    ''' Chains to the page constructor with an empty procedure name. The second AddRetVal call finds
    ''' the key already present and adds nothing.
    ''' </summary>
    Public Sub New(ByRef mpage As PageBase)
        Me.New(mpage, "")
        AddRetVal()
    End Sub

    Public Sub New(ByVal procedureName As String)
        MyBase.New()
        _procedureName = procedureName
        AddRetVal()
    End Sub

    Public Sub New(ByRef mpage As PageBase, ByVal procedureName As String)
        MyBase.New(mpage)
        _procedureName = procedureName
        AddRetVal()
    End Sub

    Default Public Overrides Property Param(ByVal name As String) As Object
        Get
            ' "RetVal" is answered with the interpreted integer from GetRetVal, not the raw
            ' SqlParameter value.
            If name = "RetVal" Then Return GetRetVal()
            Return MyBase.Param(name)
        End Get
        Set(ByVal Value As Object)
            MyBase.Param(name) = Value
        End Set
    End Property

    Public Function RunNoCheck() As Integer
        Return Run()
    End Function

    ''' <summary>
    ''' This overload neither catches nor logs errors, so exceptions reach the caller's transaction
    ''' handling directly.
    ''' </summary>
    Public Function RunNoCheck(ByVal transaction As SqlTransaction) As Integer
        SqlHelper.ExecuteNonQuery(transaction, CommandType.StoredProcedure, _procedureName, GetSqlParameters)
        Return GetRetVal()
    End Function

    Public Function RunQuery() As DataSet
        Try
            Dim Rez As New DataSet("ds")
            ' Results fill a table named "ds" in a dataset also named "ds".
            SqlHelper.FillDataset(_ConnectionString, CommandType.StoredProcedure, _procedureName, Rez, New String() {"ds"}, GetSqlParameters)
            Return Rez
        Catch ex As Exception
            Dim KeyMsg As String = ""
            If Not IsNothing(parentPage) Then
                KeyMsg = parentPage.GetType().Name
            Else
                KeyMsg = _procedureName
            End If
            PageBase.Log_Generic_Error(KeyMsg, ex.ToString(), Utilities.User_ID)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the procedure's return code on success. On failure the error is logged and then
    ''' rethrown.
    ''' </summary>
    Public Function Run() As Integer
        Dim RetVal As Integer = 1
        Try
            SqlHelper.ExecuteNonQuery(_ConnectionString, CommandType.StoredProcedure, _procedureName, GetSqlParameters)
            RetVal = GetRetVal()
        Catch ex As Exception
            Dim KeyMsg As String = ""
            If Not IsNothing(parentPage) Then
                KeyMsg = parentPage.GetType().Name
            Else
                KeyMsg = _procedureName
            End If
            PageBase.Log_Generic_Error(KeyMsg, ex.ToString(), Utilities.User_ID)
            RetVal = GetRetVal()
            If RetVal = 0 Then
                RetVal = 9999
            End If
            Throw ex
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Example: a null or non-numeric value gives 9999. A value of 0 gives 0, or 1000 when the
    ''' error flag is 1. A missing RetVal parameter throws an ApplicationException.
    ''' </summary>
    Public Function GetRetVal() As Integer
        Dim Rez As Integer
        If lstParams.ContainsKey("RetVal") Then
            Dim RetVal As Object = CType(lstParams("RetVal"), SqlParameter).Value
            If Utilities.IsNullValue(RetVal) Or Not IsNumeric(RetVal) Then
                Rez = 9999
            Else
                Rez = CType(lstParams("RetVal"), SqlParameter).Value
            End If
        Else
            Throw New ApplicationException("No RetVal parameter specified!")
        End If
        If Rez = 0 Then
            If Eroare = 1 Then Rez = 1000
        End If
        Return Rez
    End Function

    ''' <summary>
    ''' Guarded by ContainsKey, so repeated calls from chained constructors add the parameter only
    ''' once.
    ''' </summary>
    Public Sub AddRetVal()
        If Not lstParams.ContainsKey("RetVal") Then AddParam("RetVal", SqlDbType.Int, ParameterDirection.ReturnValue)
    End Sub

End Class

#End Region
