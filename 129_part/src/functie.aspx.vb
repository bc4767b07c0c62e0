' Runs an administration page for the list of functions: it shows every entry in a grid, loads one
' selected entry into a form, and adds, modifies or deletes entries through stored procedures.
' Each request, Page_Load reads the action and id parameters, builds the name's title field and
' hooks ScrieCampuri to write hidden fields, so the current id goes back with the next post. The
' button handlers depend on the id that Page_Load has just read. After a successful save or delete
' they rebind the grid and clear the form and id, so the next render carries no selection.
Imports System.Web.UI.WebControls
Imports EcrisControl

Public Class AdminFunctie
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents TopMenu1 As Global._controls_TopMenu
    Protected WithEvents mpMessage As Global._controls_wcMessagePlaceholder
    Protected WithEvents nume As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents in_complet As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents btnAdd As Global.ECRIS.Court.Controls.CourtButton
    Protected WithEvents btnModify As Global.ECRIS.Court.Controls.CourtButton
    Protected WithEvents btnDelete As Global.ECRIS.Court.Controls.CourtButton
    Protected WithEvents grdFunctie As Global.EcrisControl.CourtsGridView
    Protected WithEvents phCampuri As Global.System.Web.UI.WebControls.PlaceHolder

    ''' <summary>
    ''' Untyped, so it holds whatever the request gave (usually the id as text); it is reset to ""
    ''' when the entry is missing or after any successful action.
    ''' </summary>
    Protected id_functie
    Protected c_nume As CTitlu_Camp_Form

    Protected Shadows ReadOnly Property Profile() As Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The administration's check and log of the request, as its lost markup made them.
        str_date = GetDataAsStringForLogInfo() : LoadAdminSecurity() : CheckAdminSecurity()
        Try
            actiune = GetParamValue("actiune")
            id_functie = GetParamValue("id_functie")


            ' Built on every request, because both ValidateInput (to flag the field) and
            ' ScrieCampuri (to render it) use it.
            c_nume = New CTitlu_Camp_Form(Page)
            c_nume.text = "Nume funcţie"
            phCampuri.SetRenderMethodDelegate(AddressOf ScrieCampuri)

            ' The record is loaded only when no action is named and an id is present, which fills
            ' the form for the selected entry.
            If actiune = "" And Not Utilities.IsNullValue(id_functie) Then
                Dim rs
                rs = New CSQL_sql(Page)
                ' CLng makes a non-numeric id throw before the query runs; the exception is caught
                ' below and its message shown.
                rs.OpenX("SELECT nume, in_complet FROM v_L_Functie WITH(NOLOCK) WHERE id_functie = " & CLng(id_functie))

                If rs.EOF Then
                    mpMessage.ErrorMessage = "Nu există această funcţie în nomenclator."
                    ' Clearing the id here makes Modify and Delete report that nothing is
                    ' selected.
                    id_functie = ""
                    nume.Text = ""
                Else
                    If Utilities.IsNullValue(rs.Da("nume")) Then
                        nume.Text = ""
                    Else
                        nume.Text = rs.Da("nume")
                    End If

                    in_complet.Checked = rs.DaBitAsBoolean("in_complet")
                End If

            End If

            ' The grid is bound only on the first load; later binds come from successful actions
            ' and from paging or sorting.
            If Not (Page.IsPostBack) Then
                GridDatabind()
            End If

        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try

    End Sub

    Protected Sub btnAdd_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If Not ValidateInput() Then Exit Sub

            With New CStoredProcSQL(Page)

                .ProcedureName = "L_Functie_Salveaza"
                ' A null id is what separates an insert from the update in btnModify_Click, which
                ' calls the same procedure with the real id.
                .AddInt("id_functie", DBNull.Value)
                .AddVarChar("nume", nume.Text, 100)
                .AddBoolean("in_complet", in_complet.Checked)

                .Run()

                ' A RetVal other than zero counts as failure, and the form is then left as typed.
                If .Param("RetVal") <> 0 Then
                    mpMessage.ErrorMessage = "Adăugare eşuată."
                Else
                    mpMessage.SuccesfulMessage = "Adăugare efectuată."
                    GridDatabind()
                    nume.Text = ""
                    actiune = ""
                    id_functie = ""
                    in_complet.Checked = False
                End If

            End With

        Catch ex As Exception
            mpMessage.ErrorMessage = "Adăugare eşuată."
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub btnModify_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Modify needs the id that Page_Load read from the request; without one nothing is
            ' sent.
            If Utilities.IsNullValue(id_functie) Then
                mpMessage.ErrorMessage = "Selectaţi mai întâi ceva din listă."
                Exit Sub
            End If


            If Not ValidateInput() Then Exit Sub

            With New CStoredProcSQL(Page)

                .ProcedureName = "L_Functie_Salveaza"
                .AddInt("id_functie", id_functie)
                .AddVarChar("nume", nume.Text, 100)
                .AddBoolean("in_complet", in_complet.Checked)

                .Run()

                If .Param("RetVal") <> 0 Then
                    mpMessage.ErrorMessage = "Modificare eşuată."
                Else
                    mpMessage.SuccesfulMessage = "Modificare efectuată."
                    GridDatabind()
                    nume.Text = ""
                    actiune = ""
                    id_functie = ""
                    in_complet.Checked = False
                End If

            End With
        Catch ex As Exception
            mpMessage.ErrorMessage = "Modificare eşuată."
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub


    Protected Sub btnDelete_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Delete has its own test: CStr turns Nothing into "", and an id of "0" is also
            ' treated as no selection.
            If CStr(id_functie) = "" Or CStr(id_functie) = "0" Then
                mpMessage.ErrorMessage = "Selectaţi mai întâi ceva din listă."
                Exit Sub
            End If

            With New CStoredProcSQL(Page)

                .ProcedureName = "L_Functie_Sterge"
                .AddInt("id_functie", id_functie)

                .Run()

                If .Param("RetVal") <> 0 Then
                    mpMessage.ErrorMessage = "Ştergere eşuată."
                Else
                    mpMessage.SuccesfulMessage = "Ştergere efectuată."
                    GridDatabind()
                    nume.Text = ""
                    actiune = ""
                    id_functie = ""
                    in_complet.Checked = False
                End If

            End With
        Catch ex As Exception
            mpMessage.ErrorMessage = "Ştergere eşuată."
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub grdFunctie_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles grdFunctie.PageIndexChanging
        Try
            ' Paging and sorting both re-run the full query and rebind.
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub grdFunctie_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles grdFunctie.Sorting
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Private Sub GridDatabind()
        Dim sql As String

        ' The CASE turns the flag into display text: 1 gives 'DA', 0 gives 'NU', and anything
        ' else, such as NULL, gives an empty string.
        sql = "SELECT nume, id_functie AS id, CASE in_complet WHEN 1 THEN 'DA' WHEN '0' THEN 'NU' ELSE ''END AS in_complet FROM v_L_Functie NOLOCK "
        ' Only the query text goes into session under this key, not the rows it returns.
        Session("dataSetExport") = sql
        grdFunctie.DataSource = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sql)
        grdFunctie.DataBind()
    End Sub

    Private Function ValidateInput() As Boolean
        ValidateInput = True

        ' Accepted names are 1 to 100 characters long, which matches the 100 sent as the parameter
        ' size; a 101-character name fails and marks the title field as wrong.
        If nume.Text.Length = 0 OrElse nume.Text.Length > 100 Then
            mpMessage.ErrorMessage = "Numele specificat este incorect (ori este şir vid ori depăşeşte 100 de caractere) !"
            c_nume.eronat = True
            ValidateInput = False
            Exit Function
        End If
    End Function

    ' The hidden fields and the name's title, written at phCampuri as the markup wrote them inline.
    Private Sub ScrieCampuri(ByVal w As HtmlTextWriter, ByVal container As Control)
        ' The id is written back into the page so that the next post carries the current
        ' selection, and the action field is posted empty.
        w.Write("<input type=""hidden"" name=""actiune"" /><input type=""hidden"" name=""id_functie"" value=""" & Inloc(id_functie) & """ />")
        c_nume.Scrie()
    End Sub

End Class
