Imports System.Data.SqlClient
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities

''' <summary>
''' The parties of a dossier (the dossier menu's "Părţi"): a party of one side of the dossier with
''' its address is added or, opened from a row of the sides' lists (id_parte, id_adresa), modified;
''' a natural person's name is made of his surname, initial and first name, as 009 shows it; below,
''' the lists of the two sides (ordine 1 and 2), whose rows open 009's statistical form too.
''' </summary>
Public Class DosarParti
    Inherits PageBase

    Protected WithEvents phCampuri As PlaceHolder

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        phCampuri.SetRenderMethodDelegate(AddressOf ScrieCampuri)
    End Sub

    ' The rights check of the action asked, the party read from the form and saved, the form and the
    ' two sides' lists (creaza_tabel.aspx).
    Private Sub ScrieCampuri(ByVal w As HtmlTextWriter, ByVal container As Control)
        libSecurity_load() : libSecurity_check() : libHeader()
        Dim id_parte As Long = GetParamValueAsLong("id_parte"), id_adresa As Long = GetParamValueAsLong("id_adresa")
        Dim parte As Parte = If(id_parte = 0, New Parte(), New ParteController().GetFullParteObject(id_parte))
        Dim adresa As Address = If(id_adresa = 0, New Address(), New AddressController().GetAddressObjectWithDetails(id_adresa))
        ' The e-mail address (082 offers the parties that have one), which ParteController does not carry.
        Dim email As String = If(actiune = "" And id_parte <> 0, GetScalarValueAsString("SELECT email_address FROM Parte WHERE id_parte = @id_parte", New SqlParameter("@id_parte", id_parte)), Trim(GetParamValue("email_address")))
        Dim ales = Function(name As String) As Integer?
                       If GetParamValueAsInt(name) = 0 Then Return Nothing
                       Return GetParamValueAsInt(name)
                   End Function
        If actiune = "adauga" Or actiune = "modifica" Then
            parte.Id_dosar = CLng(id_dosar) : parte.Nume = Trim(GetParamValue("nume")) : parte.Ordine = GetParamValueAsInt("ordine")
            parte.Id_tipcalitateparte = ales("id_tipcalitateparte") : parte.Completare_tipcalitateparte = GetParamValue("completare_tipcalitateparte")
            parte.Id_tipclass_fond = ales("id_tipclass_fond") : parte.Parte_detalii.Id_tiporganizatieparte = ales("id_tiporganizatieparte")
            Dim fizica As Boolean = parte.Parte_detalii.Id_tiporganizatieparte.GetValueOrDefault() = 1 ' a natural person, as 009 reads it
            parte.Parte_detalii.Pf_nume = If(fizica, parte.Nume, Nothing) : parte.Parte_detalii.Pf_initiala = If(fizica, Trim(GetParamValue("pf_initiala")), Nothing)
            parte.Parte_detalii.Pf_prenume = If(fizica, Trim(GetParamValue("pf_prenume")), Nothing)
            If fizica Then parte.Nume = String.Join(" ", {parte.Nume, parte.Parte_detalii.Pf_initiala, parte.Parte_detalii.Pf_prenume}.Where(Function(n) n <> ""))
            adresa.AdresaDetalii.Localitate = GetParamValue("localitate") : adresa.AdresaDetalii.Strada = GetParamValue("strada")
            adresa.AdresaDetalii.Numar = GetParamValue("numar") : adresa.Este_domiciliu = GetParamValue("este_domiciliu") = "1"
            adresa.Se_emit_citatii = GetParamValue("se_emit_citatii") = "1"
            adresa.Adresa = TextAdresa(adresa)
            If parte.Nume = "" Then
                Response.Write("<div class=""mesajEroare"">Scrieţi numele părţii.</div>")
            ElseIf actiune = "adauga" Then
                Using cn As New SqlConnection(ConnectionString)
                    cn.Open()
                    Dim t As SqlTransaction = cn.BeginTransaction()
                    Call New ParteController().Insert(parte, adresa, t)
                    SqlHelper.ExecuteNonQuery(t, CommandType.Text, "UPDATE Parte SET email_address = NULLIF(@email, '') WHERE id_parte = (SELECT MAX(id_parte) FROM Parte WHERE id_dosar = @id_dosar)", New SqlParameter("@email", email), New SqlParameter("@id_dosar", parte.Id_dosar))
                    t.Commit()
                End Using
                Response.Write("<div class=""mesajInformare"">Partea a fost adăugată.</div>")
                parte = New Parte() : adresa = New Address() : id_parte = 0 : id_adresa = 0 : email = ""
            Else
                Call New ParteController().Update(parte, adresa)
                SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.Text, "UPDATE Parte SET email_address = NULLIF(@email, '') WHERE id_parte = @id_parte", New SqlParameter("@email", email), New SqlParameter("@id_parte", id_parte))
                Response.Write("<div class=""mesajInformare"">Partea a fost modificată.</div>")
            End If
        End If
        Dim cb As New CCombo(Me), rand = Sub(titlu As String, scrie As Action)
                                             Response.Write("<tr><td>" & titlu & "</td><td>") : scrie() : Response.Write("</td></tr>")
                                         End Sub
        Dim camp = Sub(titlu As String, name As String, value As Object) rand(titlu, Sub() Response.Write("<input type=""text"" name=""" & name & """ value=""" & Inloc(value) & """ />"))
        Response.Write("<form method=""post"" action=""dosar_parti.aspx""><input type=""hidden"" name=""actiune"" /><input type=""hidden"" name=""id_dosar"" value=""" & id_dosar & """ />" &
            "<input type=""hidden"" name=""id_parte"" value=""" & id_parte & """ /><input type=""hidden"" name=""id_adresa"" value=""" & id_adresa & """ /><table>")
        rand("Partea", Sub()
                           cb.CmbBegin("ordine", False, parte.Ordine) : cb.AddCol("din stânga", "1") : cb.AddCol("din dreapta", "2") : cb.CmbEnd()
                       End Sub)
        rand("Calitate", Sub() cb.FillCombo("id_tipcalitateparte", "SELECT t.id, t.nume FROM v_N_TipParteInDosar t INNER JOIN v_N_TipCategorieCaz_X_TipParteInDosar x " &
            "ON x.id_TipParteInDosar = t.id INNER JOIN v_Dosar d ON d.id_tipcategoriecaz = x.id_TipCategorieCaz WHERE t.participant = 0 AND d.id_dosar = " & CLng(id_dosar) &
            " ORDER BY t.nume", parte.Id_tipcalitateparte))
        camp("Completare calitate", "completare_tipcalitateparte", parte.Completare_tipcalitateparte)
        rand("Clasa statistică", Sub() cb.FillCombo("id_tipclass_fond", "SELECT id, nume FROM v_N_TipClass WHERE activ = 1 ORDER BY id", parte.Id_tipclass_fond))
        cb.AddDefaultOption = False
        rand("Persoană", Sub() cb.FillCombo("id_tiporganizatieparte", "SELECT id, nume FROM v_N_TipOrganizatieParte WHERE activ = 1 ORDER BY id", parte.Parte_detalii.Id_tiporganizatieparte))
        ' A natural person's surname, initial and first name; a legal person's one name.
        camp("Nume", "nume", If(String.IsNullOrEmpty(parte.Parte_detalii.Pf_nume), parte.Nume, parte.Parte_detalii.Pf_nume))
        camp("Iniţiala (persoană fizică)", "pf_initiala", parte.Parte_detalii.Pf_initiala) : camp("Prenume (persoană fizică)", "pf_prenume", parte.Parte_detalii.Pf_prenume)
        camp("Localitate", "localitate", adresa.AdresaDetalii.Localitate)
        camp("Strada", "strada", adresa.AdresaDetalii.Strada) : camp("Număr", "numar", adresa.AdresaDetalii.Numar) : camp("E-mail", "email_address", email)
        rand("Adresa de domiciliu", Sub() Response.Write("<input type=""checkbox"" name=""este_domiciliu"" value=""1""" & If(adresa.Este_domiciliu.GetValueOrDefault(), " checked", "") & " />"))
        rand("Se emit citaţii", Sub() Response.Write("<input type=""checkbox"" name=""se_emit_citatii"" value=""1""" & If(adresa.Se_emit_citatii.GetValueOrDefault(), " checked", "") & " />"))
        Response.Write("</table>")
        For Each a As String() In If(id_parte = 0, {New String() {"adauga", "Adaugă"}}, {New String() {"adauga", "Adaugă"}, New String() {"modifica", "Modifică"}})
            Response.Write("<input type=""submit"" name=""btn_" & a(0) & """ value=""" & a(1) & """ onclick=""this.form.actiune.value='" & a(0) & "';"" /> ")
        Next
        Response.Write("</form>")
        AddTable("dosar_parti_stanga", "id_dosar = " & CLng(id_dosar), 10, 250)
        AddTable("dosar_parti_dreapta", "id_dosar = " & CLng(id_dosar), 10, 250)
    End Sub

    ' The address as text (locality, street, number), which the summons, their print (128) and 083 read.
    Friend Shared Function TextAdresa(ByVal adresa As Address) As String
        Return String.Join(", ", {adresa.AdresaDetalii.Localitate, adresa.AdresaDetalii.Strada, If(adresa.AdresaDetalii.Numar = "", "", "nr. " & adresa.AdresaDetalii.Numar)}.Where(Function(a) a <> ""))
    End Function

End Class
