Imports System
Imports Microsoft.VisualBasic
Imports System.Web
Imports ADODB

' ************************************************************************
' *** Clasa de acces la date.
' ************************************************************************
Public Class CSQL
    ''' <summary>
    ''' A single ADODB recordset reused by every Open call; each Open closes the previous result
    ''' first, so only one result set is live per instance.
    ''' </summary>
    Public rsFUNC As Recordset
    Private conex As Connection
    Private fraza_sql As String
    Private myPage As PageBase

    ''' <summary>
    ''' The connection comes from the session key "conexiune" and must already be there. If it is
    ''' absent, conex is Nothing and Open fails, writing and logging the error.
    ''' </summary>
    Public Sub New(ByRef _page As PageBase)
        myPage = _page
        conex = myPage.Session("conexiune")
        rsFUNC = New Recordset
        fraza_sql = ""
    End Sub

    'inchide recordset-ul
    Public Sub Close()
        ' Errors while closing are swallowed. fraza_sql is cleared only when the recordset was
        ' actually open.
        If rsFUNC.State <> ObjectStateEnum.adStateClosed Then
            Try
                rsFUNC.Close()
            Catch
            End Try
            fraza_sql = ""
        End If
    End Sub

    ''' <summary>
    ''' A closed recordset reports BOF and EOF as True, so a loop on Not EOF() ends at once instead
    ''' of touching rsFUNC.
    ''' </summary>
    Public Function BOF() As Boolean
        If IsOpen Then
            Return rsFUNC.BOF
        Else
            Return True
        End If
    End Function

    Public Function EOF() As Boolean
        If IsOpen Then
            Return rsFUNC.EOF
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' On failure it writes the error and ends the response. In ASP.NET, Response.End aborts the
    ''' request thread, so the caller continues only when the open succeeded.
    ''' </summary>
    Public Function OpenX(ByVal str_sql As String) As Boolean
        If Not Open(str_sql) Then
            myPage.WriteErrorMessage(Err.Description)
            myPage.Response.End()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Same flow as Open, but against the connection from myPage.ConnectToArhiveDB and with ADO's
    ''' default cursor and lock options.
    ''' </summary>
    Public Function OpenArhive(ByVal str_sql As String) As Boolean
        On Error Resume Next
        Close()
        rsFUNC.Open(str_sql, myPage.ConnectToArhiveDB)
        If Err.Number <> 0 Then
            myPage.WriteErrorMessage("CSQL.Open(" & str_sql & ") " & Err.Description)
            myPage.Log_Error(Err.Description, str_sql)
        End If
        fraza_sql = str_sql
        Return IsOpen
    End Function

    ''' <summary>
    ''' On Error Resume Next means a bad query never throws here: the error is written to the page
    ''' and logged, and the result is just IsOpen. fraza_sql is saved even on failure so later log
    ''' lines show the statement.
    ''' </summary>
    Public Function Open(ByVal str_sql As String) As Boolean
        On Error Resume Next
        Close()
        rsFUNC.Open(str_sql, conex, 3, 3)
        If Err.Number <> 0 Then
            myPage.WriteErrorMessage("CSQL.Open(" & str_sql & ") " & Err.Description)
            myPage.Log_Error(Err.Description, str_sql)
        End If
        fraza_sql = str_sql
        Return IsOpen
    End Function

    '*** functie ce returneaza valoarea unui camp citit
    Public Function Da(ByVal nume) As Object
        'nume is a string as field name or a integer as fieldindex in record
        On Error Resume Next
        Dim valoare As Object
        valoare = rsFUNC.Fields(nume).Value

        ' DBNull becomes Nothing, so callers test for Nothing, not DBNull.
        If IsDBNull(valoare) Then valoare = Nothing

        If Err.Number <> 0 Then
            myPage.Response.Write("<div class=mesajEroare>CSQL.Da('" & nume & "') " & Err.Description & "</div>")
            myPage.Log_Error(Err.Description & " - CSQl.Da('" & nume & "') - " & fraza_sql, "")
        End If
        Return valoare
    End Function

    Public Function HasValue(ByVal nume) As Boolean
        'test DBNull
        If IsDBNull(rsFUNC.Fields(nume).Value) Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Function DaEx(ByVal index As Integer) As Object
        'nume is a integer providing index parameter
        On Error Resume Next
        If Not IsNumeric(index) Then index = CLng(index)

        Dim valoare As Object
        ' Unlike Da, DaEx returns DBNull as it is.
        valoare = rsFUNC.Fields(index).Value

        If (Err.Number <> 0) Then
            myPage.Response.Write("<div class=mesajEroare>CSQL.DaEx(" & index & ") " & Err.Description & "</div>")
            myPage.Log_Error(Err.Description & " - CSQL.DaEx(" & index & ") - " & fraza_sql, "")
        End If
        Return valoare
    End Function

    '*** functie ce returneaza valoarea unui camp citit
    Public Function DaX(ByVal nume) As String
        'receive dbnull or "" as empty string but decimal type returns the string format
        Dim valoare = Da(nume)

        'test types making the variable empty for error prevention
        If valoare = Nothing Or IsDBNull(valoare) Then valoare = ""
        ' Converted to String on return, so numbers come back in their string form and a null
        ' field comes back as "".
        Return valoare
    End Function

    Public Function DaBitAsInt(ByVal nume) As Integer
        ' The field is evaluated as a Boolean; a null field (Nothing) gives 0.
        If Da(nume) Then
            Return 1
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Returns False, without moving, when the recordset is closed or empty, or when the move
    ''' fails.
    ''' </summary>
    Public Function MoveFirst() As Boolean
        On Error Resume Next
        If IsOpen Then
            If rsFUNC.RecordCount > 0 Then
                rsFUNC.MoveFirst()
                If Err.Number <> 0 Then
                    MoveFirst = False
                    myPage.Log_Error(Err.Description & " - MoveFirst() - " & fraza_sql, "")
                Else
                    MoveFirst = True
                End If
            End If
        Else
            MoveFirst = False
        End If
    End Function

    ''' <summary>
    ''' ADO Move is relative to the current record: MoveTo(2) on record 3 lands on record 5, not on
    ''' record 2.
    ''' </summary>
    Public Function MoveTo(ByVal pos As Integer) As Boolean
        On Error Resume Next
        rsFUNC.Move(pos)
        If Err.Number <> 0 Then
            MoveTo = False
            myPage.Log_Error(Err.Description & " - MoveTo(" & pos & ") - " & fraza_sql, "")
        Else
            MoveTo = True
        End If
    End Function

    ''' <summary>
    ''' At EOF it logs and returns False instead of raising, so loops can stop on the return value.
    ''' </summary>
    Public Function MoveNext() As Boolean
        On Error Resume Next
        If Not rsFUNC.EOF Then
            rsFUNC.MoveNext()
            If Err.Number <> 0 Then
                MoveNext = False
                myPage.Log_Error(Err.Description & " - MoveNext() - " & fraza_sql, "")
            Else
                MoveNext = True
            End If
        Else
            MoveNext = False
            myPage.Log_Error("Sunt pe EOF. Nu pot sa fac MoveNext()", "")
        End If
    End Function

    ''' <summary>
    ''' Any state other than closed, including connecting or executing, counts as open.
    ''' </summary>
    Public ReadOnly Property IsOpen() As Boolean
        Get
            Return rsFUNC.State <> ObjectStateEnum.adStateClosed
        End Get
    End Property
End Class
