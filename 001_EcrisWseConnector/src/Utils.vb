Imports System.Data.SqlClient
Imports System.Web
Imports log4net

Imports adodb.DataTypeEnum
Imports ECRIS.Court.Entities.School.ADS
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities.School.ADS.Comm
Imports ECRIS.Court.Entities.School
Imports ECRIS.Court.Entities.School.Utils

Partial Class PageBase
    Inherits System.Web.UI.Page

    Public id_dosar As Object
    Public id_departament As Object
    Public id_user As Integer

    ''' <summary>
    ''' Description: arunca un js cu redirect in caz de login fail
    ''' </summary>
    Protected Sub JSIndexRedirect()
        Dim sb As Text.StringBuilder = New Text.StringBuilder()
        sb.Append("<script type=""text/javascript"" language=""javascript"">")
        ' Admin pages are sent to the admin index, all others to the site index.
        If Utilities.IsAdminPage(Me) Then
            sb.AppendFormat("window.navigate('{0}');", ResolveClientUrl("~/admin/index.aspx"))
        Else
            sb.AppendFormat("window.navigate('{0}');", ResolveClientUrl("~/index.aspx"))
        End If
        sb.Append("</script>")

        Response.Write(sb.ToString)
        Return
    End Sub

    'I dont plan on putting any comments here as the name of the function describes what it does
    Protected Sub postVars(ByVal post_string, ByVal post_url)
        ' Writes a form that submits itself, reposting the case id from the request and the user,
        ' session and department ids from the session to post_url.
        Response.Write( _
        String.Format("<form id='postForm' name='postForm' action=""{0}"" method=post>", Server.HtmlEncode(Convert.ToString(post_url))) & _
        String.Format("<input type='hidden' name='id_dosar' value=""{0}"" ID='id_dosar'>", Server.HtmlEncode(Convert.ToString(GetParamValue("id_dosar")))) & _
        String.Format("<input type='hidden' name='id_user' value='{0}' ID='id_user'>", Server.UrlEncode(Session("id_user"))) & _
        String.Format("<input type='hidden' name='id_sesiune' value='{0}' ID='id_sesiune'>", Server.UrlEncode(Session("id_sesiune"))) & _
        String.Format("<input type='hidden' name='id_departament' value='{0}' ID='id_departament'>", Server.UrlEncode(Session("id_departament"))) & _
        "</form>" & _
        "<script language=javascript>" & _
        "document.forms[""postForm""].submit();" & _
        "</script>")
    End Sub

    Protected Function GetDataAsStringForLogInfo() As String
        Dim strPlaceHolder As New System.Text.StringBuilder
        Dim retVal As String
        Dim excludeExcluded As System.Collections.ArrayList = New System.Collections.ArrayList

        ' View state, postback event and validation fields are left out of the log text.
        excludeExcluded.Add("__VIEWSTATE")
        excludeExcluded.Add(Me.postEventSourceID)
        excludeExcluded.Add(Me.postEventArgumentID)
        excludeExcluded.Add("__EVENTVALIDATION")
        excludeExcluded.Add("__PREVIOUSPAGE")

        ' For POST, form fields are joined as key=value pairs, each ending in "&". For example,
        ' fields a=1 and b=2 give "a=1&b=2&". Values are not encoded. For other methods the raw
        ' query string is used.
        If Request.ServerVariables("REQUEST_METHOD") = "POST" Then
            Dim param As String

            For Each param In Request.Form.AllKeys
                If (Not excludeExcluded.Contains(param)) Then
                    strPlaceHolder.Append(String.Format("{0}={1}&", param, Request.Form(param)))
                End If
            Next
        Else
            strPlaceHolder.Append(Request.ServerVariables("QUERY_STRING"))
        End If

        retVal = strPlaceHolder.ToString

        Return retVal
    End Function

    Protected Function ControlVisibility(ByVal pageName As String, ByVal action As String)
        ' A missing session department converts to 0.
        Dim hashMap As Hashtable = PermissionController.CheckPermission(pageName, action, Session("id_user"), Convert.ToInt32(Session("id_departament")))
        ' If the result has no "UserIsAuthorised" entry, this gives False.
        ControlVisibility = Convert.ToBoolean(hashMap("UserIsAuthorised"))
    End Function

End Class

Public Class CStoredProc

    'class CStoredProc
    Public Cmd_local As ADODB.Command
    Public Count As Object
    Public RetVal As Object
    Public ProcName As Object
    Public Eroare As Object
    'myPage used for error handling
    Private myPage As PageBase
    Private Str As Object

    'Private Subs Class_Initialize
    Public Sub New(ByRef _page As System.Web.UI.Page)
        ' The page is stored as a PageBase and used for error output, so it must derive from
        ' PageBase.
        myPage = _page
        Cmd_local = CreateObject("ADODB.Command")
        ' Uses the connection kept in the session under "conexiune".
        Cmd_local.ActiveConnection = _page.Session("conexiune")
        Count = 0
        RetVal = 0
        ProcName = ""
    End Sub

    'Sub AddParam 	- (byval Name, byval DataType, byval RetType)
    'Sub AddParamEx	- (byval Name, byval DataType, byval RetType, byval Length)
    'Name		-	is the name for the new param
    'RetType 	- 	directionality of the param, 1 = input, 2 = output, 4 = retval
    'DataType	-	the type of data being used (adodb.datatypeEnum) 
    'Length		-	sizeof the data to be put in the param
    'Note		-	Params must be added in the same order in which
    '				the stored procedure declares them
    Public Sub AddParam(ByVal Name As String, ByVal DataType As ADODB.DataTypeEnum, ByVal RetType As ADODB.ParameterDirectionEnum)
        ' A return value fills the "?=" slot, so it is not counted among the argument
        ' placeholders.
        If RetType = ADODB.ParameterDirectionEnum.adParamReturnValue Then
            RetVal = 1
        Else
            Count = Count + 1
        End If
        Cmd_local.Parameters.Append(Cmd_local.CreateParameter(Name, DataType, RetType, 0, Reflection.Missing.Value))
    End Sub

    Public Sub AddParamEx(ByVal Name, ByVal DataType, ByVal RetType, ByVal Length)
        ' Unlike AddParam, this counts every parameter it appends, whatever its direction.
        If RetType = 4 Then RetVal = 1
        Cmd_local.Parameters.Append(Cmd_local.CreateParameter(Name, DataType, RetType, Length, Reflection.Missing.Value))
        Count = Count + 1
    End Sub

    Public Sub ParamADDWITHOUTCHECK(ByVal Name, ByVal value)
        Cmd_local.Parameters(Name).Value = value
    End Sub

    'Property let param
    Default Public WriteOnly Property Param(ByVal Name, ByVal OverrideChecks)
        Set(ByVal value)
            Cmd_local.Parameters(Name).Value = value
        End Set
    End Property

    'Property let param
    Default Public Property Param(ByVal Name As String)
        Get
            If Utilities.IsNullValue(Cmd_local.Parameters(Name).Value) Then
                Param = Nothing
            Else
                Param = Cmd_local.Parameters(Name).Value
            End If
        End Get
        Set(ByVal value)
            ' Any failure while setting the value is written to the page and logged instead of
            ' being raised.
            On Error Resume Next
            If Cmd_local.Parameters(Name).Type = 200 Or Cmd_local.Parameters(Name).Type = 201 Then
                If Utilities.IsNullValue(value) Then
                    value = DBNull.Value
                Else
                    value = CStr(value)
                    ' Text longer than the declared size is cut to fit. For example, Size 5 and
                    ' "abcdefg" give "abcde".
                    If Len(value) > Cmd_local.Parameters(Name).Size Then
                        value = Left(value, Cmd_local.Parameters(Name).Size)
                    End If
                End If
            End If
            If Cmd_local.Parameters(Name).Type = 3 OrElse Cmd_local.Parameters(Name).Type = 20 Then
                If Utilities.IsNullValue(value, True) Then
                    value = DBNull.Value
                End If
            End If

            ' Boolean parameters (type 11) are never turned into DBNull here.
            If Not (Cmd_local.Parameters(Name).Type = 11) And Utilities.IsNullValue(value, True) Then
                value = DBNull.Value
            End If
            Cmd_local.Parameters(Name).Value = value
            If Err.Number <> 0 Then
                myPage.Response.Write("<div class=mesajEroare>EROARE LA PROCESAREA DATELOR (Property Let Param), <br>")
                myPage.Response.Write(myPage.Inloc(Err.Description) & " ")
                myPage.Response.Write(Name & "=" & myPage.Inloc(value) & "</div>")
                If ProcName <> "Eroare_Istoric_Adauga" Then myPage.Log_Error(Err.Description & " - " & Name & "=" & value, "")
            End If
        End Set
    End Property

    'Function run - Params => none
    '					 - Returns int 
    'This is used to run a stored proc that has already been loaded with Params
    'with AddParam. It will return the int of the RetVal (the return value is automaticaly
    'inserted by most stored procs at the end of their execution as 0) unless Err.Number <> 0
    '
    'If Err.Number <> 0 then run returns 1.
    Public Function Run() As Integer
        Dim i As Integer

        ' Builds an ODBC call escape from the flags. For example, RetVal = 1, Count = 2 and
        ' ProcName "X" give "{?=call X(?,?)}". Placeholders bind by position, so parameters must
        ' be appended in the order the procedure declares them.
        If RetVal Then Str = "{?=" Else Str = "{"
        Str = Str & "call "
        Str = Str & ProcName & "("

        For i = 1 To Count
            Str = Str & "?"
            If i < Count Then Str = Str & ","
        Next
        Str = Str & ")}"

        Cmd_local.CommandText = Str
        On Error Resume Next
        Cmd_local.Execute()

        If Err.Number Then
            myPage.Response.Write("<div class=mesajEroare>EROARE LA PROCESAREA DATELOR, <br>")
            myPage.Response.Write(Err.Description & "<!--")
            myPage.Response.Write(Cmd_local.CommandText & "--></div>")
            ' Failures of Eroare_Istoric_Adauga are shown on the page but not passed to Log_Error.
            If ProcName <> "Eroare_Istoric_Adauga" Then myPage.Log_Error(Err.Description & " - " & Cmd_local.CommandText, "")
            ' Failure returns 1 and sets Eroare, which lets GetRetVal tell a failed run from a
            ' real 0.
            Run = 1
            Eroare = 1
            Exit Function
        Else
            Eroare = 0
            ' Reads the parameter named "RetVal", so AddRetVal must have been called. A null
            ' return becomes 0.
            Run = Cmd_local.Parameters("RetVal").Value
            If Utilities.IsNullValue(Run) Then Run = 0
        End If
    End Function

    'Function getRetVal
    '					 - Params: none
    '					 - Returns the RetVal param, which is created
    '						with AddRetVal; returns 1000 when RetVal is 0
    '						after a failed run.
    Public Function GetRetVal()
        Dim retValParam As Object = Cmd_local.Parameters("RetVal").Value

        ' Daca aparem exc RetVal = 0 pentru a semnala eroare, am facut modificarile astea pe 16.06.8
        If retValParam = 0 AndAlso Eroare = 1 Then
            retValParam = 1000
        End If
        GetRetVal = retValParam
    End Function

    'Sub AddRetVal	- This procedure is used to add a RetVal-param
    '					(return value, RetType = 4), which run reads
    '					after the stored procedure has executed.
    Public Sub AddRetVal()
        ' The "?=" placeholder comes first in the call text, so this must be called before any
        ' other Add method.
        AddParam("RetVal", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamReturnValue)
    End Sub

    'Sub AddVarChar	- (vchar name, vchar value, vchar length)
    'this procedure will take the 3 inputed values and
    'put them into one additional param to use by a 
    'future run statement
    '				- True is an optional forth param which tells the 
    '				script to save itself the trouble of checking the
    '				Datatype and length, and just save the param
    Public Sub AddVarChar(ByVal nume, ByVal val, ByVal lung)
        AddVarChar(nume, val, CInt(lung), False)
    End Sub
    ''' <summary>
    ''' With OverideChecks the value is stored as given, with no truncation or null conversion.
    ''' </summary>
    Public Sub AddVarChar(ByVal nume As String, ByVal val As Object, ByVal lung As Integer, ByVal OverideChecks As Boolean)
        AddParamEx(nume, 200, 1, lung)
        If OverideChecks Then
            ParamADDWITHOUTCHECK(nume, val)
        Else
            Param(nume) = val
        End If
    End Sub

    'Sub AddLongVarChar
    Public Sub AddLongVarChar(ByVal nume, ByVal val, ByVal lung)
        AddParamEx(nume, 201, 1, lung)
        Param(nume) = val
    End Sub

    'Sub AddInt
    Public Sub AddInt(ByVal nume As String, ByVal val As Object)
        AddInt(nume, val, False)
    End Sub
    Public Sub AddInt(ByVal nume As String, ByVal val As Object, ByVal overideChecks As Boolean)
        ' DBNull is turned into Nothing before the checked setter sees it.
        If overideChecks = False AndAlso IsDBNull(val) Then val = Nothing
        AddParam(nume, ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput)
        If overideChecks = False Then
            Param(nume) = val
        Else
            Cmd_local.Parameters(nume).Value = val
        End If
    End Sub

    'Sub Addbol
    Public Sub AddBoolean(ByVal nume As String, ByVal val As Boolean)
        AddParam(nume, ADODB.DataTypeEnum.adBoolean, ADODB.ParameterDirectionEnum.adParamInput)
        Param(nume) = val
    End Sub


    'Sub AddBigInt
    Public Sub AddBigInt(ByVal nume, ByVal val)
        AddParam(nume, 20, 1)
        Param(nume) = val
    End Sub

    'Sub AddIntOut
    Public Sub AddIntOut(ByVal nume)
        AddParam(nume, ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamOutput)
    End Sub

    'Sub AddBigIntOut
    Public Sub AddBigIntOut(ByVal nume)
        AddParam(nume, ADODB.DataTypeEnum.adBigInt, ADODB.ParameterDirectionEnum.adParamOutput)
    End Sub

    'Sub AddMoney
    Public Sub AddMoney(ByVal nume, ByVal val)
        AddParam(nume, ADODB.DataTypeEnum.adCurrency, ADODB.ParameterDirectionEnum.adParamInput)
        Param(nume) = val
    End Sub

End Class
