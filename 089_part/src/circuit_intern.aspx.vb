' Maintains a list of internal locations: a grid lists them, and an administrator can add, rename
' or delete one through stored procedures. Page_Load reads the action, the selected id and the
' name from request parameters into page fields. When no action is given and an id is present, it
' loads that location's name for the form. The button handlers validate those fields, call the
' save or delete procedure, and on a zero return value clear the fields and rebind the grid.
' ScrieCampuri writes the form at render time, so it shows whatever the handlers left in the
' fields.
Imports System.Data

Partial Public Class AdminCircuitIntern
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState


    Protected WithEvents TopMenu1 As _controls_TopMenu
    Protected WithEvents mpMessage As _controls_wcMessagePlaceholder
    Protected WithEvents btnAdauga As ECRIS.Court.Controls.CourtButton
    Protected WithEvents btnModifica As ECRIS.Court.Controls.CourtButton
    Protected WithEvents btnSterge As ECRIS.Court.Controls.CourtButton
    Protected WithEvents grdLocatieIntern As EcrisControl.CourtsGridView
    Protected WithEvents phCampuri As System.Web.UI.WebControls.PlaceHolder
    ''' <summary>
    ''' Untyped id of the selected location, taken from the request and posted back through a hidden
    ''' field; handlers set it to "0" to clear the selection.
    ''' </summary>
    Protected id_circuit
    ''' <summary>
    ''' Label for the name field; ValidateInput marks it as erroneous when the name is rejected.
    ''' </summary>
    Protected c_nume As CTitlu_Camp_Form

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The administration's check and log of the request, as its lost markup made them.
        str_date = GetDataAsStringForLogInfo() : LoadAdminSecurity() : CheckAdminSecurity()
        Dim oRec

        Try
            c_nume = New CTitlu_Camp_Form(Page)
            c_nume.text = "Locaţie"
            ' The delegate runs during rendering, after the click handlers, so the fields it
            ' writes reflect any values those handlers reset.
            phCampuri.SetRenderMethodDelegate(AddressOf ScrieCampuri)
            actiune = Me.GetParamValue("actiune")
            id_circuit = Me.GetParamValue("id_circuit")
            nume = Me.GetParamValue("nume")

            oRec = New CSQL_sql(Page)
            ' The name is looked up only for a plain selection with no action. CLng turns the id
            ' into a number before it goes into the SQL text, so a non-numeric id throws and ends
            ' up as an error message in the Catch below.
            If (actiune = "") And Not (este_null(id_circuit)) Then
                oRec.OpenX("SELECT nume FROM v_Locatie_Intern NOLOCK WHERE id_locatie_intern = " & CLng(id_circuit))
                If (oRec.EOF) Then
                    mpMessage.ErrorMessage = "Nu există această locaţie în nomenclator."
                    ' An unknown id clears both fields, so the form shows no selection.
                    id_circuit = "0"
                    nume = ""
                Else
                    nume = Inloc(oRec.Da("nume"))
                    If IsNull(nume) Then nume = ""

                End If

            End If
            ' The grid is bound here only on first load; on postbacks the handlers below rebind it
            ' themselves.
            If Not IsPostBack Then

                GridDatabind()
            End If

        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try


    End Sub

#Region "ButonClick"
    Protected Sub btnAdauga_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdauga.Click
        Dim oSP As CStoredProcSQL
        Try
            If Not ValidateInput() Then Exit Sub
            oSP = New CStoredProcSQL(Page)
            oSP.ProcedureName = "Locatie_Intern_Salveaza"
            ' A null id is what separates an add from a modify here; btnModifica_Click calls the
            ' same procedure with the selected id.
            oSP.AddInt("id_locatie_intern", DBNull.Value)
            oSP.AddVarChar("nume", nume, 100)

            oSP.Run()

            ' Success means RetVal equals 0; any other value leaves the fields and the message
            ' untouched.
            If Utilities.CompareValues(oSP.Param("RetVal"), 0, True) Then

                mpMessage.SuccesfulMessage = "Adăugarea a fost efectuată cu succes."
                nume = ""
                actiune = ""
                GridDatabind()
            End If
        Catch ex As Exception
            mpMessage.ErrorMessage = "Adăugare eşuată." + "<br />" + ex.Message
        End Try
    End Sub

    Protected Sub btnModifica_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnModifica.Click
        Dim oSP As CStoredProcSQL
        Try
            ' AndAlso skips validation, and its error message, when no row is selected.
            If Not Utilities.IsNullValue(id_circuit) AndAlso ValidateInput() Then
                oSP = New CStoredProcSQL(Page)
                oSP.ProcedureName = "Locatie_Intern_Salveaza"
                oSP.AddInt("id_locatie_intern", id_circuit)
                oSP.AddVarChar("nume", nume, 100)
                oSP.Run()

                If Utilities.CompareValues(oSP.Param("RetVal"), 0, True) Then
                    mpMessage.SuccesfulMessage = "Modificarea a fost efectuată cu succes."
                    nume = ""
                    actiune = ""
                    ' Clearing the id as well as the name empties the form after a successful
                    ' rename.
                    id_circuit = "0"
                    GridDatabind()

                End If
            Else
                mpMessage.ErrorMessage = "Selectaţi o înregistrare din listă."
            End If
        Catch ex As Exception
            mpMessage.ErrorMessage = "Modificare eşuată." + "<br />" + ex.Message
        End Try
    End Sub

    Protected Sub btnSterge_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSterge.Click
        Dim oSP As CStoredProcSQL
        Try
            ' Deletion runs only when the id passes this check; otherwise the user is asked to
            ' pick a row.
            If Utilities.HasValue(id_circuit, True) Then
                oSP = New CStoredProcSQL(Page)
                oSP.ProcedureName = "Locatie_Intern_Sterge"
                oSP.AddInt("id_locatie_intern", id_circuit)
                oSP.Run()

                If Utilities.CompareValues(oSP.Param("RetVal"), 0, True) Then
                    mpMessage.SuccesfulMessage = "Ştergerea a fost efectuată cu succes."
                    nume = ""
                    actiune = ""
                    id_circuit = "0"
                    GridDatabind()

                End If
            Else
                mpMessage.ErrorMessage = "Selectaţi o înregistrare din listă"
            End If


        Catch ex As Exception
            mpMessage.ErrorMessage = "Ştergerea a eşuat." + "<br />" + ex.Message
        End Try
    End Sub

#End Region

#Region " Grid events "

    Protected Sub grdLocatieIntern_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdLocatieIntern.PageIndexChanging
        Try
            ' A grid's DataSource is not kept across postbacks, so paging must query the data
            ' again.
            Me.GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub grdLocatieIntern_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grdLocatieIntern.Sorting
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

#End Region

#Region " Methods "

    Private Sub GridDatabind()
        Dim SQL_string As String = _
            "SELECT nume, id_locatie_intern FROM v_Locatie_Intern WITH(NOLOCK) "

        ' Stores the query text in session under "dataSetExport", where code reading that key can
        ' rerun it.
        Session("dataSetExport") = SQL_string
        grdLocatieIntern.DataSource = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, SQL_string)
        grdLocatieIntern.DataBind()

    End Sub

    Private Function ValidateInput() As Boolean
        Dim result As Boolean = True

        ' Len of Nothing is 0 in VB. A 100-character name passes, while an empty name or one of
        ' 101 characters fails.
        If Len(nume) = 0 Or Len(nume) > 100 Then
            result = False
            mpMessage.ErrorMessage = "Numele specificat este incorect (ori este şir vid ori depăşeşte 100 de caractere) !"
            c_nume.eronat = True
        End If

        Return result

    End Function

    ' The form's fields, written at phCampuri as the markup wrote them inline.
    Private Sub ScrieCampuri(ByVal w As HtmlTextWriter, ByVal container As Control)
        ' The action field is posted without a value, so a plain post arrives with an empty
        ' action.
        w.Write("<input type=""hidden"" name=""actiune"" /><input type=""hidden"" name=""id_circuit"" value=""" & Inloc(id_circuit) & """ />")
        c_nume.Scrie()
        ' The maxlength of 100 matches both ValidateInput's limit and the parameter size passed to
        ' the save procedure.
        w.Write(" <input type=""text"" name=""nume"" maxlength=""100"" value=""" & Inloc(nume) & """ />")
    End Sub

#End Region

End Class
