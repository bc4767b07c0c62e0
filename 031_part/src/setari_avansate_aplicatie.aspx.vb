' Lets an administrator list, filter, add, change and delete named configuration parameters, each
' holding a numeric, date or string value with a description. Page_Load copies the posted form
' fields into page members, reloads a stored parameter when a name arrives without an action, and
' hooks ScrieCampuri to draw the inputs. The add, modify and delete handlers validate those same
' members and call a stored procedure. On success they clear the members, call
' MasterConfigController.Initialize and rebind the grid. GridDatabind reuses the members as search
' filters, so the grid shows the parameters matching whatever is in the form.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports Microsoft.ApplicationBlocks.Data
Imports System.String
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities

''' <summary>
''' Every handler works on the request-field members below, which Page_Load fills before any button
''' or grid event runs.
''' </summary>
Public Class AdminSetariAvansateAplicatie
    Inherits PageBase

    Protected WithEvents TopMenu1 As _controls_TopMenu
    Protected WithEvents mpMessage As _controls_wcMessagePlaceholder
    Protected WithEvents btnAdd As ECRIS.Court.Controls.CourtButton
    Protected WithEvents btnModify As ECRIS.Court.Controls.CourtButton
    Protected WithEvents btnDelete As ECRIS.Court.Controls.CourtButton
    Protected WithEvents btnReset As ECRIS.Court.Controls.CourtButton
    Protected WithEvents btnSearch As ECRIS.Court.Controls.CourtButton
    Protected WithEvents grdSetariAvansate As EcrisControl.CourtsGridView
    Protected WithEvents frmAvansate As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents phCampuri As System.Web.UI.WebControls.PlaceHolder

    Protected _masterConfigController As New MasterConfigController
    ''' <summary>
    ''' Form values kept as Object, because they hold either request text or values taken from a
    ''' stored parameter, such as the integers returned by Day, Month and Year.
    ''' </summary>
    Protected nume_parametru, valoare_int, valoare_str, valoare_data_ziua, valoare_data_luna, valoare_data_anul As Object
    ''' <summary>
    ''' tip is 1, 2 or 3 for numeric, date and string, held either as text from the request or as an
    ''' integer from the stored type.
    ''' </summary>
    Protected tip, descriere As Object
    ''' <summary>
    ''' Field titles drawn by ScrieCampuri; ValidateInput flags a title through eronat when its
    ''' field fails a check.
    ''' </summary>
    Protected c_nume_parametru As CTitlu_Camp_Form
    Protected c_tip_parametru As CTitlu_Camp_Form
    Protected c_valoare_int As CTitlu_Camp_Form
    Protected c_valoare_data As CTitlu_Camp_Form
    Protected c_valoare_str As CTitlu_Camp_Form
    Protected c_descriere As CTitlu_Camp_Form
    Protected valoare_data_str As Object

    ''' <summary>
    ''' Created in Page_Load; the add, modify and delete handlers each declare a local rs that hides
    ''' this member inside them.
    ''' </summary>
    Protected rs As CSQL_sql

    Protected ReadOnly Property Profile As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' Runs before the button and grid handlers, so the members it fills are what those handlers
    ''' validate, save and filter on.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The administration's check and log of the request, as its lost markup made them.
        str_date = GetDataAsStringForLogInfo() : LoadAdminSecurity() : CheckAdminSecurity()
        Try

            rs = New CSQL_sql(Page)
            nume_parametru = GetParamValue("nume_parametru")
            valoare_int = GetParamValue("valoare_int")
            valoare_str = GetParamValue("valoare_str")
            valoare_data_ziua = GetParamValue("valoare_data_ziua")
            valoare_data_luna = GetParamValue("valoare_data_luna")
            valoare_data_anul = GetParamValue("valoare_data_anul")
            tip = GetParamValue("tip")
            ' A missing type, or "0", becomes 3, so a fresh form opens on the string type.
            If tip = "" Or tip = "0" Then tip = "3"
            descriere = GetParamValue("descriere")

            actiune = GetParamValue("actiune")

            ' With no action posted but a name present, the stored values replace the posted ones;
            ' a submitted edit keeps its typed values only when "actiune" arrives non-empty.
            If actiune = "" And nume_parametru <> "" Then
                'caz in care se doreste modificarea

                Dim m As MasterConfig = _masterConfigController.GetParameters(CType(nume_parametru, String))
                valoare_int = Inloc(m.Valoare_int)
                valoare_str = Inloc(m.Valoare_str)
                ' The date parts are only overwritten when the stored parameter has a date, so for
                ' other types they keep the posted values.
                If m.Valoare_data IsNot Nothing Then
                    valoare_data_ziua = Day(m.Valoare_data)
                    valoare_data_luna = Month(m.Valoare_data)
                    valoare_data_anul = Year(m.Valoare_data)
                End If
                descriere = Inloc(m.Descriere)
                ' Maps the stored type text to the same 1, 2, 3 codes used by the select list and
                ' the save handlers; any other text leaves tip as read from the request.
                Select Case m.Tip_valoare
                    Case "int"
                        tip = 1
                    Case "datetime"
                        tip = 2
                    Case "varchar"
                        tip = 3
                End Select
            End If

            c_nume_parametru = New CTitlu_Camp_Form(Page)
            c_nume_parametru.text = "Nume parametru"

            c_tip_parametru = New CTitlu_Camp_Form(Page)
            c_tip_parametru.text = "Tip parametru"

            c_valoare_int = New CTitlu_Camp_Form(Page)
            c_valoare_int.text = "Valoare numerică"

            c_valoare_data = New CTitlu_Camp_Form(Page)
            c_valoare_data.text = "Valoare dată calendaristică"

            c_valoare_str = New CTitlu_Camp_Form(Page)
            c_valoare_str.text = "Valoare şir de caractere"

            c_descriere = New CTitlu_Camp_Form(Page)
            c_descriere.text = "Descriere"
            ' The inputs are written when the placeholder renders, so values changed later by a
            ' handler, such as the fields cleared after a save, are the ones shown.
            phCampuri.SetRenderMethodDelegate(AddressOf ScrieCampuri)

            ' On a postback the grid is bound by the handler that fires instead, with any filters
            ' it applies.
            If Not Page.IsPostBack Then
                GridDatabind()
            End If

        Catch ex As Exception
            Me.mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub btnReset_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            GridDatabind()

        Catch ex As Exception
            Me.mpMessage.ErrorMessage = ex.Message
        End Try

    End Sub

    Protected Sub btnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            GridDatabind()

        Catch ex As Exception
            Me.mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Saves a new parameter only when ValidateInput passes. A non-zero RetVal from the procedure
    ''' counts as failure and leaves the form as typed.
    ''' </summary>
    Protected Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim rs As CStoredProcSQL

        Try

            If ValidateInput() = True Then

                rs = New CStoredProcSQL(Page)


                rs.ProcedureName = "Master_Config_Adauga"
                rs.AddVarChar("nume_parametru", nume_parametru, 100)

                ' Only the value slot matching the type is filled; the other slots get DBNull, and
                ' valoare_str always carries a text copy of the value.
                Select Case CStr(tip)
                    Case "1"
                        rs.AddVarChar("tip_valoare", "int", 50)
                        rs.AddInt("valoare_int", valoare_int)
                        rs.AddVarChar("valoare_data", DBNull.Value, 10)
                        rs.AddVarChar("valoare_str", valoare_int, 300)

                    Case "2"
                        rs.AddVarChar("tip_valoare", "datetime", 50)
                        rs.AddInt("valoare_int", DBNull.Value)
                        ' The date goes as day/month/year text; two-digit day and month with a
                        ' four-digit year make exactly ten characters, the declared size.
                        rs.AddVarChar("valoare_data", (valoare_data_ziua & "/" & valoare_data_luna & "/" & valoare_data_anul), 10)
                        rs.AddVarChar("valoare_str", (valoare_data_ziua & "/" & valoare_data_luna & "/" & valoare_data_anul), 300)

                    Case "3"
                        rs.AddVarChar("tip_valoare", "varchar", 50)
                        rs.AddInt("valoare_int", DBNull.Value)
                        rs.AddVarChar("valoare_data", DBNull.Value, 10)
                        rs.AddVarChar("valoare_str", valoare_str, 300)

                End Select


                rs.AddVarChar("descriere", descriere, 250)
                rs.Run()

                If rs.Param("RetVal") <> 0 Then
                    Me.mpMessage.ErrorMessage = "Adăugarea a eşuat."
                Else
                    Me.mpMessage.SuccesfulMessage = "Adăugare efectuată cu succes."

                    ' valoare_str is not among the cleared members, so after a successful save its
                    ' text stays in the form and in the next grid filter.
                    nume_parametru = ""
                    tip = "1"
                    valoare_int = ""
                    valoare_data_ziua = ""
                    valoare_data_luna = ""
                    valoare_data_anul = ""
                    valoare_data_str = ""
                    descriere = ""

                    ' Initialize is called after every successful change, before the grid is
                    ' rebound.
                    MasterConfigController.Initialize()
                    GridDatabind()
                End If

            End If


        Catch ex As Exception
            ' The exception's own text is assigned last, so it is the message left on the page.
            Me.mpMessage.ErrorMessage = "Adăugarea a eşuat."
            Me.mpMessage.ErrorMessage = ex.Message
        End Try

    End Sub

    ''' <summary>
    ''' Same parameter layout as adding, but passed to the modify procedure; the procedure's RetVal
    ''' decides success.
    ''' </summary>
    Protected Sub btnModify_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim rs As CStoredProcSQL

        Try

            ' When this condition is false, even because validation failed, the else branch
            ' replaces ValidateInput's message with the request to pick a row first.
            If ValidateInput() = True AndAlso Len(nume_parametru) > 0 Then

                rs = New CStoredProcSQL(Page)


                rs.ProcedureName = "Master_Config_Modifica"
                rs.AddVarChar("nume_parametru", nume_parametru, 100)


                Select Case CStr(tip)
                    Case "1"
                        rs.AddVarChar("tip_valoare", "int", 50)
                        rs.AddInt("valoare_int", valoare_int)
                        rs.AddVarChar("valoare_data", DBNull.Value, 10)
                        rs.AddVarChar("valoare_str", valoare_int, 300)

                    Case "2"
                        rs.AddVarChar("tip_valoare", "datetime", 50)
                        rs.AddInt("valoare_int", DBNull.Value)
                        rs.AddVarChar("valoare_data", (valoare_data_ziua & "/" & valoare_data_luna & "/" & valoare_data_anul), 10)
                        rs.AddVarChar("valoare_str", (valoare_data_ziua & "/" & valoare_data_luna & "/" & valoare_data_anul), 300)

                    Case "3"
                        rs.AddVarChar("tip_valoare", "varchar", 50)
                        rs.AddInt("valoare_int", DBNull.Value)
                        rs.AddVarChar("valoare_data", DBNull.Value, 10)
                        rs.AddVarChar("valoare_str", valoare_str, 300)

                End Select

                rs.AddVarChar("descriere", descriere, 250)

                rs.Run()

                If rs.Param("RetVal") <> 0 Then
                    Me.mpMessage.ErrorMessage = "Modificarea a eşuat."
                Else
                    Me.mpMessage.SuccesfulMessage = "Modificare efectuată cu succes."
                    nume_parametru = ""
                    tip = "1"
                    valoare_int = ""
                    valoare_data_ziua = ""
                    valoare_data_luna = ""
                    valoare_data_anul = ""
                    valoare_data_str = ""
                    descriere = ""

                    MasterConfigController.Initialize()
                    GridDatabind()
                End If
            Else
                Me.mpMessage.ErrorMessage = "Selectaţi mai întâi ceva din listă."

            End If

        Catch ex As Exception
            Me.mpMessage.ErrorMessage = "Modificarea a eşuat."
            Me.mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Needs only a name; no field validation runs before the delete procedure.
    ''' </summary>
    Protected Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim rs As CStoredProcSQL

        Try

            If Len(nume_parametru) > 0 Then


                rs = New CStoredProcSQL(Page)

                rs.ProcedureName = "Master_Config_Sterge"
                rs.AddVarChar("nume_parametru", nume_parametru, 100)
                rs.Run()

                If rs.Param("RetVal") <> 0 Then
                    Me.mpMessage.ErrorMessage = "Ştergerea a eşuat."
                Else
                    Me.mpMessage.SuccesfulMessage = "Ştergere efectuată cu succes."
                    nume_parametru = ""
                    tip = "1"
                    valoare_int = ""
                    valoare_data_ziua = ""
                    valoare_data_luna = ""
                    valoare_data_anul = ""
                    valoare_data_str = ""
                    descriere = ""

                    MasterConfigController.Initialize()
                    GridDatabind()
                End If


            Else
                Me.mpMessage.ErrorMessage = "Selectaţi mai întâi ceva din listă."

            End If

        Catch ex As Exception
            Me.mpMessage.ErrorMessage = "Ştergerea a eşuat."
            Me.mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Rebinds with the current filter members; paging and sorting both run the same query with the
    ''' same ORDER BY.
    ''' </summary>
    Protected Sub grdSetariAvansate_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdSetariAvansate.PageIndexChanging
        Try

            GridDatabind()

        Catch ex As Exception
            Me.mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub grdSetariAvansate_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grdSetariAvansate.Sorting
        Try

            GridDatabind()

        Catch ex As Exception
            Me.mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Builds the query text from the form members: "1=1" lets each filter be appended with AND,
    ''' and an empty member adds no condition.
    ''' </summary>
    Protected Sub GridDatabind()
        Dim s As New StringBuilder

        s.Append("SELECT nume_parametru, valoare_str, valoare_data, valoare_int, descriere from v_Master_Config NOLOCK WHERE 1=1 ")

        If nume_parametru <> "" Then
            ' Quotes are doubled, and underscores are bracketed so they match literally; for
            ' example a_b becomes LIKE '%a[_]b%'.
            s.Append(" AND nume_parametru LIKE '%" & Strings.Replace(Strings.Replace(CStr(nume_parametru), "'", "''"), "_", "[_]") & "%'")
        End If
        ' The tip comparisons accept both text and integer codes, because Object operands are
        ' compared at run time. CLng and CInt on non-numeric text throw here, outside this
        ' method's Try, so the caller's catch shows that error.
        If tip = 1 AndAlso valoare_int <> "" Then s.Append(" AND valoare_int=" & CLng(valoare_int))
        If tip = 3 AndAlso valoare_str <> "" Then s.Append(" AND valoare_str LIKE '%" & Strings.Replace(CStr(valoare_str), "'", "''") & "%'")

        ' Each date part filters alone, so entering only a year lists every date in that year.
        If tip = 2 Then
            If valoare_data_ziua.ToString <> "" Then
                s.Append(" AND Day(valoare_data)=" & CInt(valoare_data_ziua))
            End If
            If valoare_data_luna.ToString <> "" Then
                s.Append(" AND Month(valoare_data)=" & CInt(valoare_data_luna))
            End If
            If valoare_data_anul.ToString <> "" Then
                s.Append(" AND Year(valoare_data)=" & CInt(valoare_data_anul))
            End If
        End If

        If (descriere <> "") Then s.Append(" AND descriere LIKE '%" & Strings.Replace(CStr(descriere), "'", "''") & "%'")
        s.Append(" ORDER BY nume_parametru ASC ")

        ' The query text is stored in the session before it runs, so it is kept even when
        ' execution fails.
        Session("dataSetExport") = s.ToString()

        Try

            ' Any failure while running or binding shows one fixed message instead of the
            ' exception text.
            Me.grdSetariAvansate.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, s.ToString())
            Me.grdSetariAvansate.DataBind()

        Catch ex As Exception
            Me.mpMessage.ErrorMessage = "EROARE LA PROCESAREA DATELOR"
        End Try
    End Sub

    ''' <summary>
    ''' Runs every check, flags each failing title and sets a message. Later failures overwrite
    ''' earlier messages, so only the last one shows. Returns True only when no check changed
    ''' eroare_nr from 0.
    ''' </summary>
    Private Function ValidateInput() As Boolean
        eroare_nr = 0

        If Len(nume_parametru) = 0 Or nume_parametru = "" Then eroare_nr = 2 : c_nume_parametru.eronat = True : Me.mpMessage.ErrorMessage = "Nu aţi specificat numele parametrului."

        If CStr(tip) = "1" Then
            ' Only type 1 needs a number that fits a 32-bit integer; text such as "12a" or
            ' "3000000000" fails here.
            If Int32.TryParse(CStr(valoare_int), Nothing) = False Then eroare_nr = 1 : c_valoare_int.eronat = True : Me.mpMessage.ErrorMessage = "Valoare numerică este incorectă."
        End If

        ' Only type 2 checks the three date parts, through VerifyDate.
        If CStr(tip) = "2" AndAlso Not VerifyDate(valoare_data_ziua, valoare_data_luna, valoare_data_anul) Then eroare_nr = 1 : c_valoare_data.eronat = True : Me.mpMessage.ErrorMessage = "Data calendaristică specificată este incorectă."

        If Len(descriere) = 0 Then eroare_nr = 4 : c_descriere.eronat = True : Me.mpMessage.ErrorMessage = "Nu aţi specificat descrierea."

        ' Type 3 has no value check, so an empty string value is accepted.
        Return eroare_nr = 0
    End Function

    ' The form's fields, written at phCampuri as the markup wrote them inline.
    Private Sub ScrieCampuri(ByVal w As HtmlTextWriter, ByVal container As Control)
        ' The title is written through its own Scrie call between the two writer calls, which
        ' places it inside the left cell.
        Dim camp = Sub(c As CTitlu_Camp_Form, html As String)
                       w.Write("<tr><td>") : c.Scrie() : w.Write("</td><td>" & html & "</td></tr>")
                   End Sub
        ' Each value is passed through Inloc before being placed inside the quoted value
        ' attribute.
        Dim text = Function(name As String, value As Object, size As Integer) "<input type=""text"" name=""" & name & """ size=""" & size & """ value=""" & Inloc(value) & """ />"
        ' The hidden "actiune" input is written with no value, so the form posts it empty unless
        ' something on the page fills it.
        w.Write("<input type=""hidden"" name=""actiune"" /><table>")
        camp(c_nume_parametru, text("nume_parametru", nume_parametru, 50))
        Dim tipuri() As String = {"Numeric", "Dată calendaristică", "Şir de caractere"}, optiuni As String = ""
        ' Option i carries value i and the label at tipuri(i - 1), matching the 1 numeric, 2 date
        ' and 3 string codes; CStr makes the selected check work for both text and integer tip.
        For i As Integer = 1 To 3
            optiuni &= "<option value=""" & i & """" & IIf(CStr(tip) = CStr(i), " selected", "") & ">" & tipuri(i - 1) & "</option>"
        Next
        camp(c_tip_parametru, "<select name=""tip"">" & optiuni & "</select>")
        camp(c_valoare_int, text("valoare_int", valoare_int, 10))
        camp(c_valoare_data, text("valoare_data_ziua", valoare_data_ziua, 2) & "/" & text("valoare_data_luna", valoare_data_luna, 2) & "/" & text("valoare_data_anul", valoare_data_anul, 4))
        camp(c_valoare_str, text("valoare_str", valoare_str, 80))
        camp(c_descriere, text("descriere", descriere, 80))
        w.Write("</table>")
    End Sub

End Class
