Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities

Partial Class DosarRelatie
    Inherits CommonPage

    ''' <summary>
    ''' Id of the dossier whose relations are shown. It is read from the query string on every
    ''' request, because page fields do not survive a postback.
    ''' </summary>
    Protected _id_dosar As Long
    ''' <summary>
    ''' Id of the relation being edited. It stays 0 until it is set, either from the posted hidden
    ''' field or from a grid command, and the hidden field written at render sends it back on the
    ''' next postback.
    ''' </summary>
    Protected _id_relatie As Integer
    ' The relation shown in the form, kept as the lost markup kept it, in a raw field.
    Protected WithEvents phIdRelatie As Global.System.Web.UI.WebControls.PlaceHolder

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' Each radio option calls the client script with the label text for its number type. Index
        ' 0 is the unique dossier number and index 1 is the work number, so the list needs at
        ' least two items, in this order.
        rblTipDestinatie.Items(0).Attributes.Add("onclick", "Afiseaza_Titlu('Număr unic dosar');")
        rblTipDestinatie.Items(1).Attributes.Add("onclick", "Afiseaza_Titlu('Număr lucrare');")
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The delegate runs at render time, not when it is registered. The hidden field therefore
        ' carries whatever _id_relatie holds after the event handlers have run, such as the id
        ' chosen in blShow_Click.
        phIdRelatie.SetRenderMethodDelegate(Sub(w As HtmlTextWriter, c As Control) w.Write("<input type=""hidden"" name=""id_relatie"" value=""" & _id_relatie & """ />"))
        Try
            ' A missing or non-numeric id_dosar ends up in the Catch below. The message is shown
            ' and the rest of the load, including binding, is skipped.
            If Request.QueryString("id_dosar") IsNot Nothing Then
                _id_dosar = Convert.ToInt64(Request.QueryString("id_dosar"))
            Else
                Throw New Exception("Ecranul de lucru nu poate fi încărcat, contactaţi administratorul pentru detalii.")
            End If

            ' The relation id comes back from the hidden field rendered on the previous response,
            ' so Modify and Delete act on the relation that was last loaded.
            If Not (Request.Form("id_relatie") Is Nothing) Then
                _id_relatie = Convert.ToInt32(Request.Form("id_relatie"))
            End If

            ' Show update message
            If Not (Request.QueryString("msg") Is Nothing) Then
                ' The msg parameter is set by the redirects after a successful add, modify or
                ' delete. It is HTML-encoded because any caller can put text in the query string.
                mpMessage.SuccesfulMessage = Server.HtmlEncode(Convert.ToString(Request.QueryString("msg")))
            End If

            ' Enable/disable controls based on page url
            btnAdd.Visible = ControlVisibility(GetCurrentPageName, "A")
            ' The permission check takes the page name and a one-letter code, one code per button.
            btnModify.Visible = ControlVisibility(GetCurrentPageName, "M")
            btnDelete.Visible = ControlVisibility(GetCurrentPageName, "S")

            ' Databinding
            If Not IsPostBack Then
                ' On the first load no relation is selected yet, so Modify and Delete are hidden
                ' whatever the permission check returned. blShow_Click shows them again.
                btnModify.Visible = False
                btnDelete.Visible = False

                GridDatabind()

                ' The value "0" is read as no choice when saving, and it is also what a null
                ' column is mapped back to when a relation is loaded.
                WcComboWaysOfRelatingDossiers.AddDefaultItem = True
                ' Active entries come first, then entries are sorted by name.
                WcComboWaysOfRelatingDossiers.BindWithSql("SELECT id, nume, activ FROM v_N_WaysOfRelatingDossiers ORDER BY activ DESC, nume ASC", Nothing)
            End If
        Catch ex As Exception
            DisplayError(ex.Message)
        End Try
    End Sub

    Protected Sub blShow_Click(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs)
        Try
            ' The grid's command argument carries the relation id. The hidden field then returns
            ' it to the server on the next postback.
            _id_relatie = Convert.ToInt32(e.CommandArgument)

            LoadRelationData()

            btnModify.Visible = ControlVisibility(GetCurrentPageName, "M")
            btnDelete.Visible = ControlVisibility(GetCurrentPageName, "S")
        Catch ex As Exception
            DisplayError(ex.Message)
        End Try
    End Sub

    Protected Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Try
            If Page.IsValid Then
                ' Nothing here means the dossier was not found for the session's department. It
                ' serves as the access check before any write.
                Dim numar_unic_dosar As String = GetNumarNational()
                If numar_unic_dosar Is Nothing Then
                    Throw New Exception("Nu aveţi dreptul sa accesaţi această lucrare deoarece nu face parte din secţia dvs.")
                ElseIf txbNumarDestinatie.Text.Trim = String.Empty Then
                    Throw New Exception("EROARE LA PROCESAREA DATELOR, <br />Detalii: În baza de date nu există dosarul / lucrarea cu numărul specificat de dvs.")
                Else

                    Dim Parameters(9) As SqlParameter
                    Parameters(0) = New SqlParameter("@id_sursa", _id_dosar)
                    Parameters(1) = New SqlParameter("@numar_sursa", numar_unic_dosar)
                    Parameters(2) = New SqlParameter("@tip_sursa", 0)
                    Parameters(3) = New SqlParameter("@numar_destinatie", txbNumarDestinatie.Text.Trim)
                    Parameters(4) = New SqlParameter("@tip_destinatie", rblTipDestinatie.SelectedValue)

                    ' The relation text is cut to at most 200 characters. For example, 250
                    ' characters become Substring(0, 200), and 50 characters stay whole as
                    ' Substring(0, 50).
                    Parameters(5) = New SqlParameter("@tiprelatie", txbTipRelatie.Text.Substring(0, IIf(txbTipRelatie.Text.Length <= 200, txbTipRelatie.Text.Length, 200)))
                    ' When the combo is left on "0", the parameter value is Nothing instead of the
                    ' string "0".
                    Parameters(6) = New SqlParameter("@WayOfRelatingDossiers", IIf(WcComboWaysOfRelatingDossiers.combo.SelectedValue = "0", Nothing, WcComboWaysOfRelatingDossiers.combo.SelectedValue))

                    ' For an add, @id_relatie is created with a type but given no value.
                    Parameters(7) = New SqlParameter("@id_relatie", SqlDbType.BigInt)

                    Parameters(8) = New SqlParameter("@RETURN_VALUE", SqlDbType.Int)
                    Parameters(8).Direction = ParameterDirection.ReturnValue

                    ' The return value is only filled in after ExecuteNonQuery completes, so it is
                    ' read afterwards.
                    SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "Relatie_Adauga", Parameters)

                    ' 0 if save succeed, 1 otherwise
                    Dim _retValue As Integer = Convert.ToInt32(Parameters(8).Value)
                    ' On failure the page stays as it is, with the error shown. On success the
                    ' browser is redirected, so a refresh does not post the form again, and the
                    ' message travels in the query string.
                    If _retValue <> 0 Then
                        mpMessage.ErrorMessage = "Înregistrarea relaţiei a eşuat."
                    Else
                        Response.Redirect(String.Format("~/dosar_relatie.aspx?id_dosar={0}&msg={1}", _id_dosar, "Relaţia a fost înregistrată cu succes."))
                    End If
                End If
            Else
                DisplayError(DisplayErrorMessage())
            End If
        Catch ex As Exception
            DisplayError(ex.Message)
        End Try
    End Sub

    Protected Sub btnModify_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnModify.Click
        Try
            If Page.IsValid Then
                Dim numar_unic_dosar As String = GetNumarNational()
                If numar_unic_dosar Is Nothing Then
                    Throw New Exception("Nu aveţi dreptul sa accesaţi această lucrare deoarece nu face parte din secţia dvs.")
                ElseIf txbNumarDestinatie.Text.Trim = String.Empty Then
                    Throw New Exception("EROARE LA PROCESAREA DATELOR, <br />Detalii: În baza de date nu există dosarul / lucrarea cu numărul specificat de dvs.")
                Else
                    Dim Parameters(9) As SqlParameter
                    Parameters(0) = New SqlParameter("@id_sursa", _id_dosar)
                    Parameters(1) = New SqlParameter("@numar_sursa", numar_unic_dosar)
                    Parameters(2) = New SqlParameter("@tip_sursa", 0)
                    Parameters(3) = New SqlParameter("@numar_destinatie", txbNumarDestinatie.Text.Trim)
                    Parameters(4) = New SqlParameter("@tip_destinatie", rblTipDestinatie.SelectedValue)

                    Parameters(5) = New SqlParameter("@tiprelatie", txbTipRelatie.Text.Substring(0, IIf(txbTipRelatie.Text.Length <= 200, txbTipRelatie.Text.Length, 200)))
                    Parameters(6) = New SqlParameter("@WayOfRelatingDossiers", IIf(WcComboWaysOfRelatingDossiers.combo.SelectedValue = "0", Nothing, WcComboWaysOfRelatingDossiers.combo.SelectedValue))

                    ' Modify calls the same stored procedure as add. The difference is that it
                    ' passes the current relation id in @id_relatie.
                    Parameters(7) = New SqlParameter("@id_relatie", _id_relatie)

                    Parameters(8) = New SqlParameter("@RETURN_VALUE", SqlDbType.Int)
                    Parameters(8).Direction = ParameterDirection.ReturnValue

                    SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "Relatie_Adauga", Parameters)

                    ' 0 if save succeed, 1 otherwise
                    Dim _retValue As Integer = Convert.ToInt32(Parameters(8).Value)
                    If _retValue <> 0 Then
                        mpMessage.ErrorMessage = "Înregistrarea relaţiei a eşuat."
                    Else
                        Response.Redirect(String.Format("~/dosar_relatie.aspx?id_dosar={0}&msg={1}", _id_dosar, "Relaţia a fost modifica cu succes."))
                    End If
                End If
            Else
                DisplayError(DisplayErrorMessage())
            End If
        Catch ex As Exception
            DisplayError(ex.Message)
        End Try
    End Sub

    Protected Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        ' The parameters are matched by name, so their order in the array does not matter. The
        ' return value is at index 1 here, not the last index.
        Dim Parameters(2) As SqlParameter
        Parameters(0) = New SqlParameter("@id_relatie", _id_relatie)
        Parameters(1) = New SqlParameter("@RETURN_VALUE", SqlDbType.Int)
        Parameters(1).Direction = ParameterDirection.ReturnValue
        Parameters(2) = New SqlParameter("@id_dosar", _id_dosar)

        Try
            ' The same department check as add and modify runs before the delete.
            If GetNumarNational() Is Nothing Then
                Throw New Exception("Nu aveţi dreptul sa accesaţi această lucrare deoarece nu face parte din secţia dvs.")
            End If
            SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "Relatie_Sterge", Parameters)

            ' 0 if save succeed, 1 otherwise
            Dim _retValue As Integer = Convert.ToInt32(Parameters(1).Value)
            If _retValue <> 0 Then
                mpMessage.ErrorMessage = "Ştergerea relaţiei a eşuat."
            Else
                Response.Redirect(String.Format("~/dosar_relatie.aspx?id_dosar={0}&msg={1}", _id_dosar, "Relaţia a fost ştearsă cu succes."))
            End If
        Catch ex As Exception
            DisplayError(ex.Message)
        End Try
    End Sub

    Protected Sub gvDosarRelatie_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles gvDosarRelatie.PageIndexChanging
        Try
            ' Paging only re-runs the query and rebinds the grid. The event arguments are not read
            ' here.
            GridDatabind()
        Catch ex As Exception
            DisplayError(ex.Message)
        End Try
    End Sub

    Protected Sub gvDosarRelatie_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles gvDosarRelatie.Sorting
        Try
            ' Sorting rebinds the same unsorted query. The sort expression is not applied here.
            GridDatabind()
        Catch ex As Exception
            DisplayError(ex.Message)
        End Try
    End Sub

    Private Sub DisplayError(ByVal message As String)
        ' Every message is prefixed with a line break, and some thrown messages embed another one.
        mpMessage.ErrorMessage = String.Empty + "<br />" + message
    End Sub

    ''' <summary>
    ''' The department id comes from session. If it is missing from session, Convert.ToInt32 turns
    ''' it into 0. The function returns the dossier's national number, or Nothing when the dossier
    ''' does not belong to that department.
    ''' </summary>
    Private Function GetNumarNational() As String
        Dim numar_national As String = Nothing
        Dim dosarController As New DossierController
        Dim dosar As Dossier = dosarController.GetDosarByDosarIDDepartmentID(_id_dosar, Convert.ToInt32(Session("id_departament")))

        If Not (dosar Is Nothing) Then
            numar_national = dosar.Numar_national
        End If

        Return numar_national
    End Function

    ''' <summary>
    ''' The function fills the form from one relation row. If no row matches, the fields are left as
    ''' they were.
    ''' </summary>
    Private Sub LoadRelationData()
        Dim _sql As Object = String.Empty
        _sql = "SELECT * FROM v_Relatie WHERE id_relatie = @id_relatie"
        Dim dr As SqlDataReader
        dr = SqlHelper.ExecuteReader(ConnectionString, CommandType.Text, CStr(_sql), New SqlParameter("@id_relatie", _id_relatie))

        If (dr.Read) Then
            Dim id_sursa As Long = CLng(dr("id_sursa"))

            ' A relation can be stored with the current dossier on either side, and the form
            ' always shows the other side. For example, a relation with source 5 and destination
            ' 9, viewed from dossier 9, has id_sursa 5 ≠ 9. The form therefore shows the source's
            ' type and number.
            If id_sursa = _id_dosar Then
                rblTipDestinatie.SelectedValue = Convert.ToInt32(dr("tip_destinatie"))
                txbNumarDestinatie.Text = Convert.ToString(dr("numar_destinatie"))
            Else
                rblTipDestinatie.SelectedValue = Convert.ToInt32(dr("tip_sursa"))
                txbNumarDestinatie.Text = Convert.ToString(dr("numar_sursa"))
            End If

            ' The label is matched to the loaded type: 0 gives the unique dossier number label,
            ' and anything else gives the work number label. This mirrors the client-side labels
            ' set in Page_PreRender.
            lblTitle.Text = IIf(CDbl(rblTipDestinatie.SelectedValue) = 0, "Număr unic dosar", "Număr lucrare")

            txbTipRelatie.Text = Convert.ToString(dr("tiprelatie"))
            ' A null way of relating maps to "0", so the combo falls back to that entry.
            WcComboWaysOfRelatingDossiers.combo.SelectedValue = IIf(dr("WayOfRelatingDossiers") Is DBNull.Value, "0", dr("WayOfRelatingDossiers"))
        End If
        dr.Close()
    End Sub

    Private Sub GridDatabind()
        ' The query lists relations where this dossier is the source or the destination with type
        ' 0. Type 0 is the value labelled as a unique dossier number, which is why both sides are
        ' checked.
        Dim sqlCmd As String = "SELECT id_relatie,id_sursa,numar_sursa,tip_sursa,id_destinatie,numar_destinatie,tip_destinatie,tiprelatie FROM v_Relatie WHERE (tip_sursa = 0 And id_sursa = @id_dosar) OR (tip_destinatie=0 AND id_destinatie=@id_dosar)"
        gvDosarRelatie.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sqlCmd, New SqlParameter("@id_dosar", _id_dosar))
        gvDosarRelatie.DataBind()
    End Sub
End Class
