Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports ECRIS.Court.BusinessLogic

''' <summary>
''' The log-in, of index.aspx and admin/index.aspx. Checks the user and the password against the
''' staff (v_Personal), opens a session (table Sesiune) and fills the session keys the pages read,
''' with the user's permissions. The administration takes only a user whose function is the
''' administrator's (master config id_functie_admin).
''' </summary>
Public Class Index
    Inherits PageBase

    Protected WithEvents utilizator As TextBox
    Protected WithEvents parola As TextBox
    Protected WithEvents btnLogin As Button
    Protected WithEvents lblMesaj As Label

    Protected Sub btnLogin_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLogin.Click
        Dim admin As Boolean = Utilities.IsAdminPage(Me)
        Dim users As DataTable = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, _
            "SELECT p.id_personal, p.nume, p.prenume, p.parola, p.id_departament, p.id_functie, d.nume AS nume_dep, d.este_registratura " & _
            "FROM v_Personal p INNER JOIN v_Departament d ON d.id_departament = p.id_departament " & _
            "WHERE p.utilizator = @utilizator AND p.activ = 1", New SqlParameter("@utilizator", utilizator.Text.Trim())).Tables(0)

        ' The password is compared here, so that its case counts.
        If users.Rows.Count = 0 OrElse CStr(users.Rows(0)("parola")) <> parola.Text Then
            lblMesaj.Text = "Utilizator sau parolă incorecte."
            Return
        End If
        Dim user As DataRow = users.Rows(0)
        If admin AndAlso Utilities.GetValueAsInt(user("id_functie")) <> Utilities.GetMasterConfigParameterINT("id_functie_admin") Then
            lblMesaj.Text = "Nu aveţi drepturi de administrare."
            Return
        End If

        Dim id_personal As Integer = CInt(user("id_personal"))
        Dim id_sesiune As Long = CLng(SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text, _
            "INSERT INTO Sesiune (id_personal, ip) VALUES (@id_personal, @ip) SELECT SCOPE_IDENTITY()", _
            New SqlParameter("@id_personal", id_personal), New SqlParameter("@ip", Request.ServerVariables("REMOTE_ADDR"))))
        Dim institutie As DataRow = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, _
            "SELECT id, nume, localitate, judet, codECLI FROM v_Institutie_Curenta").Tables(0).Rows(0)
        Dim drepturi_dosar As Integer = CInt(SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text, _
            "SELECT COUNT(*) FROM v_local_personal_drepturi_dosar WHERE id_personal = @id_personal", New SqlParameter("@id_personal", id_personal)))

        Session("id_sesiune") = id_sesiune
        Session("UNIQID") = IIf(admin, "admin_", "user_") & id_sesiune
        Session("id_user") = id_personal
        Session("nume_user") = user("nume") & " " & user("prenume")
        Session("id_departament") = CInt(user("id_departament"))
        Session("nume_dep") = user("nume_dep")
        Session("este_registratura") = user("este_registratura")
        Session("id_institutie_curenta") = CInt(institutie("id"))
        Session("nume_institutie") = institutie("nume")
        Session("localitate_institutie") = institutie("localitate")
        Session("judet_institutie") = institutie("judet")
        Session("codECLI") = institutie("codECLI")
        Session("contine_drepturi_dosar") = IIf(drepturi_dosar > 0, 1, 0)
        PermissionController.InitializePermissions(CStr(id_personal))

        Response.Redirect(IIf(admin, "~/admin/personal.aspx", "~/main.aspx"))
    End Sub
End Class
