' Serves an administration page for permission groups: a paged, sortable grid lists every group
' with its count of interfaces, and an editor is written into the phCampuri placeholder. Page_Load
' reads the posted fields into the shared fields, saves through SalveazaGrup when actiune is
' adauga or modifica, and only then hooks ScrieGrup as the placeholder's render method. The editor
' is therefore written at render time and shows the id_grup and ok message left by any save. The
' editor posts back one checkbox per interface and letter, named p<id><letter>, and the comma list
' id_interfaces; SalveazaGrup reads both to rebuild each interface's rights string.
Imports System.Data
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Text


Public Class AdminGrupPermisiuni
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents TopMenu1 As _controls_TopMenu
    Protected WithEvents CourtsGridView1 As EcrisControl.CourtsGridView

    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    Protected toate As Boolean
    ''' <summary>
    ''' id_grup, descriere and nume_vechi are filled in Page_Load and read later by SalveazaGrup and
    ''' ScrieGrup; after a save, id_grup holds the id returned by the procedure.
    ''' </summary>
    Protected rc, fr, nidx, oidx, lc, lv, descriere, nume_vechi, sel, str_sql_cnt, numar, id_grup As Object
    Protected i, ii, j As Integer
    ''' <summary>
    ''' id_interfaces is the loop variable over posted ids in SalveazaGrup, and in ScrieGrup it
    ''' collects the comma list of shown ids.
    ''' </summary>
    Protected id_interfaces As Object
    ''' <summary>
    ''' ok is written into the editor without Inloc, so it is set either to fixed text or to text
    ''' already passed through Inloc.
    ''' </summary>
    Protected ok As Object
    Protected bifate_toate As Object
    Protected permisiuni As Object
    Protected nr_inregistrari As Object
    Protected cmd1 As ADODB.Command
    Protected lungime As Object
    Protected blnChecked As Boolean
    Protected temp As Object
    Protected verticala_1, verticala_2, verticala_3, verticala_4, verticala_5 As Boolean
    Protected rs, rs2 As CSQL_sql
    Protected valoare As Object


    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The administration's check and log of the request (with the form, which the users' log
        ' reads), then the group's editor: its fields, the rights of each interface and a person
        ' given the group, as the lost markup wrote and saved them.
        str_date = GetDataAsStringForLogInfo()
        LoadAdminSecurity()
        CheckAdminSecurity()
        ' A zero id_grup stands for a new group: no name is loaded for the editor and the save
        ' passes no id.
        id_grup = ConvertToInt(GetParamValue("id_grup"))
        nume = Trim(GetParamValue("nume"))
        descriere = Trim(GetParamValue("descriere"))
        nume_vechi = GetParamValue("nume_vechi")
        ' The save runs before the render hook so that the editor and the grid show the saved
        ' state.
        If actiune = "adauga" OrElse actiune = "modifica" Then SalveazaGrup()
        ' From here the placeholder's output comes from ScrieGrup instead of its child controls.
        FindControl("phCampuri").SetRenderMethodDelegate(AddressOf ScrieGrup)
        ' Any error is shown as the editor's message, so the page still renders.
        Try
            ' The grid is bound only on the first load; on postbacks it keeps its view state
            ' unless a save or a paging or sorting event binds it again.
            If Not IsPostBack Then
                GridDatabind()
            End If
        Catch ex As Exception
            ok = Inloc(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Binds the grid again with the same query; any error becomes the editor's message.
    ''' </summary>
    Protected Sub CourtsGridView1_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs)
        Try
            Me.GridDatabind()
        Catch ex As Exception
            ok = Inloc(ex.Message)
        End Try
    End Sub

    Protected Sub CourtsGridView1_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs)
        Try
            Me.GridDatabind()
        Catch ex As Exception
            ok = Inloc(ex.Message)
        End Try
    End Sub
    Protected Sub GridDatabind()
        Dim strSql As StringBuilder = New StringBuilder()

        ' nr counts each group's rows in the group-interface view through a subquery; the list is
        ' ordered by name.
        strSql.Append("SELECT l_g.nume_grup as nume, l_g.id , CAST(l_g.descriere as varchar(500)) as descriere,(select count(id_interface) FROM v_Local_Groups_Interfaces_Local_Interfaces WHERE id_grup = l_g.id) as nr FROM v_local_groups as l_g ORDER BY nume ASC")

        ' The query text stays in the session under dataSetExport, so it can be read back after
        ' the request.
        Session("dataSetExport") = strSql.ToString()
        Me.CourtsGridView1.DataSource = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(connectionStr, System.Data.CommandType.Text, strSql.ToString())
        Me.CourtsGridView1.DataBind()
    End Sub

    ' Saves the group (a new one for adauga), the rights ticked for each interface of the form
    ' (p<id><letter>; a ticked column verticala_1..5 gives its right on every interface), and the
    ' group to the person chosen, in the department chosen. ok holds the message shown.
    Private Sub SalveazaGrup()
        ' nume is already trimmed, so a name made only of spaces also stops here, before any
        ' database call.
        If nume = "" Then
            ok = "Numele grupului nu conţine nici un caracter."
            Exit Sub
        End If
        Dim sp As New CStoredProcSQL(Page, "Grup_Salveaza")
        ' For adauga, and for modifica with a zero id, id_grup is left unset and the procedure
        ' returns it; for modifica it carries the group to update.
        sp.AddParam("id_grup", SqlDbType.Int, ParameterDirection.InputOutput)
        sp.AddVarChar("nume_grup", nume, 100)
        sp.AddVarChar("descriere", descriere, 1000)
        If actiune = "modifica" AndAlso id_grup <> 0 Then sp.Param("id_grup") = id_grup
        ' A nonzero result is reported as a name clash and stops before any rights are written.
        If sp.Run() <> 0 Then
            ok = "Există deja un grup cu numele " & Inloc(nume) & "."
            Exit Sub
        End If
        id_grup = sp.Param("id_grup")
        ' Letters are added in CAMST order: with p12C and p12S ticked and verticala_2 ticked,
        ' interface 12 gets "CAS". An interface with nothing ticked is still sent, with an empty
        ' string.
        For Each id_interfaces In Split(GetParamValue("id_interfaces"), ",")
            permisiuni = ""
            For i = 1 To 5
                If GetParamValue("p" & id_interfaces & Mid("CAMST", i, 1)) <> "" OrElse GetParamValue("verticala_" & i) <> "" Then permisiuni &= Mid("CAMST", i, 1)
            Next
            sp = New CStoredProcSQL(Page, "Grup_Interfata_Salveaza")
            sp.AddInt("id_grup", id_grup)
            sp.AddInt("id_interface", ConvertToInt(id_interfaces))
            sp.AddVarChar("permisiuni", permisiuni, 10)
            sp.Run()
        Next
        ' The group is given to a person only when one is chosen; a nonzero result is reported as
        ' a missing department and skips the grid rebind.
        If ConvertToInt(GetParamValue("id_personal")) <> 0 Then
            sp = New CStoredProcSQL(Page, "Grup_Utilizator_Adauga")
            sp.AddInt("id_grup", id_grup)
            sp.AddInt("id_personal", ConvertToInt(GetParamValue("id_personal")))
            sp.AddInt("id_departament", ConvertToInt(GetParamValue("id_departament")))
            If sp.Run() <> 0 Then ok = "Alegeţi departamentul persoanei." : Exit Sub
        End If
        ok = "Grupul a fost salvat."
        GridDatabind()
    End Sub

    ' The editor, written at phCampuri: the group's name and description (read again when a group
    ' is opened), its members, a person and a department to give it to, and the table of the
    ' interfaces with the rights C, A, M, S, T.
    Private Sub ScrieGrup(ByVal w As HtmlTextWriter, ByVal container As Control)
        rs = New CSQL_sql(Page)
        rs2 = New CSQL_sql(Page)
        ' Name and description are read from the database only when a group is opened with no
        ' action; after a save the posted values stay.
        If id_grup <> 0 AndAlso actiune = "" Then
            rs.OpenX("SELECT nume_grup, descriere FROM v_local_groups WHERE id = " & id_grup)
            If Not rs.EOF Then nume = Inloc(rs.Da("nume_grup")) : descriere = Inloc(rs.Da("descriere"))
        End If
        w.Write("<input type=""hidden"" name=""actiune"" /><input type=""hidden"" name=""id_grup"" value=""" & id_grup & """ />")
        w.Write("<input type=""hidden"" name=""nume_vechi"" value=""" & Inloc(nume) & """ /><p>" & ok & "</p><table>")
        w.Write("<tr><td>Nume</td><td><input type=""text"" name=""nume"" value=""" & Inloc(nume) & """ /></td></tr>")
        w.Write("<tr><td>Descriere</td><td><textarea name=""descriere"">" & Inloc(descriere) & "</textarea></td></tr><tr><td>Membri</td><td>")
        ' Members come from the group's personal configuration rows, each joined to its person and
        ' department; for id 0 the list is empty.
        rs.OpenX("SELECT p.nume + ' ' + p.prenume AS persoana, d.nume AS departament FROM v_local_personal_groups g INNER JOIN v_local_personal_cfg c ON c.id = g.id_personal_cfg " &
                 "INNER JOIN v_Personal p ON p.id_personal = c.id_personal INNER JOIN v_Departament d ON d.id_departament = c.id_departament WHERE g.id_grup = " & id_grup & " ORDER BY p.nume")
        Do While Not rs.EOF
            w.Write(Inloc(rs.Da("persoana")) & " (" & Inloc(rs.Da("departament")) & ")<br />")
            rs.MoveNext()
        Loop
        w.Write("</td></tr><tr><td>Dă grupul persoanei</td><td>")
        Dim combo As New CCombo(Me)
        combo.FillCombo("id_personal", "SELECT id_personal, nume + ' ' + prenume FROM v_Personal ORDER BY nume, prenume", 0)
        combo.FillCombo("id_departament", "SELECT id_departament, nume FROM v_Departament ORDER BY nume", 0)
        ' The Toate row holds verticala_1..5; ticking one gives that column's right to every
        ' listed interface on save.
        w.Write("</td></tr></table><table><tr><th>Interfaţa</th><th>C</th><th>A</th><th>M</th><th>S</th><th>T</th></tr><tr><td>Toate</td>")
        For i = 1 To 5
            w.Write("<td><input type=""checkbox"" name=""verticala_" & i & """ /></td>")
        Next
        w.Write("</tr>")
        ' drepturi maps each interface id, as text, to its stored rights, so every checkbox is set
        ' without a query per interface.
        Dim drepturi As New Dictionary(Of String, String)
        rs2.OpenX("SELECT id_interface, permisiuni FROM v_local_groups_interfaces WHERE id_grup = " & id_grup)
        Do While Not rs2.EOF
            drepturi(CStr(rs2.Da("id_interface"))) = rs2.Da("permisiuni")
            rs2.MoveNext()
        Loop
        ' Only interfaces with admin = 0 are listed, and only their ids enter id_interfaces, so a
        ' save writes rights for these alone.
        rs.OpenX("SELECT id, nume FROM v_local_interfaces WHERE admin = 0 ORDER BY nume")
        id_interfaces = ""
        Do While Not rs.EOF
            temp = CStr(rs.Da("id"))
            id_interfaces &= IIf(id_interfaces = "", "", ",") & temp
            w.Write("<tr><td>" & Inloc(rs.Da("nume")) & "</td>")
            For i = 1 To 5
                ' A box is ticked when the stored string holds its letter: "CAS" ticks C, A and S.
                blnChecked = drepturi.ContainsKey(temp) AndAlso InStr(drepturi(temp), Mid("CAMST", i, 1)) > 0
                w.Write("<td><input type=""checkbox"" name=""p" & temp & Mid("CAMST", i, 1) & """" & IIf(blnChecked, " checked", "") & " /></td>")
            Next
            w.Write("</tr>")
            rs.MoveNext()
        Loop
        ' The list goes back as, for example, "3,7,12", which SalveazaGrup splits on commas.
        w.Write("</table><input type=""hidden"" name=""id_interfaces"" value=""" & id_interfaces & """ />")
    End Sub
End Class
