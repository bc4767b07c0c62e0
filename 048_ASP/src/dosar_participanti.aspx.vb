Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Court.Entities

''' <summary>
''' The participants of a dossier (the dossier menu's "Participanţi": prosecutors, lawyers,
''' witnesses): one with his institution, the party he stands for and his address is added or,
''' opened from a row of the list (id_participant), modified or deleted; below, the list
''' (PageBase.lst_dosar_participanti).
''' </summary>
Public Class DosarParticipanti
    Inherits PageBase

    Protected WithEvents phCampuri As PlaceHolder

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        phCampuri.SetRenderMethodDelegate(AddressOf ScrieCampuri)
    End Sub

    ' The rights check of the action asked, the participant read from the form and saved or deleted,
    ' the form and the list (creaza_tabel.aspx).
    Private Sub ScrieCampuri(ByVal w As HtmlTextWriter, ByVal container As Control)
        libSecurity_load() : libSecurity_check() : libHeader()
        Dim id_participant As Long = GetParamValueAsLong("id_participant"), pc As New ParticipantController()
        Dim participant As Participant = If(id_participant = 0, New Participant(), pc.GetFullParticipantWithAdresa(id_participant))
        ' The e-mail address (082 offers the participants that have one), which ParticipantController does not carry.
        Dim email As String = If(actiune = "" And id_participant <> 0, GetScalarValueAsString("SELECT email_address FROM Participant WHERE id_participant = @id_participant", New SqlClient.SqlParameter("@id_participant", id_participant)), Trim(GetParamValue("email_address")))
        If actiune = "adauga" Or actiune = "modifica" Then
            participant.Id_dosar = CLng(id_dosar) : participant.Nume = Trim(GetParamValue("nume")) : participant.Id_tipparticipant = GetParamValueAsInt("id_tipparticipant")
            Dim institutie As Integer = GetParamValueAsInt("id_institutie_src") : participant.Id_institutie_src = If(institutie = 0, New Integer?(), institutie)
            participant.Nume_institutie_src = GetParamValue("nume_institutie_src") : participant.Dosar_Participant.Clear()
            If GetParamValueAsLong("id_parte") <> 0 Then participant.Dosar_Participant.Add(New Participant.DosarParticipant With {.Id_parte = GetParamValueAsLong("id_parte")})
            participant.Adresa.AdresaDetalii.Localitate = GetParamValue("localitate") : participant.Adresa.AdresaDetalii.Strada = GetParamValue("strada")
            participant.Adresa.AdresaDetalii.Numar = GetParamValue("numar") : participant.Adresa.Este_domiciliu = GetParamValue("este_domiciliu") = "1"
            participant.Adresa.Adresa = DosarParti.TextAdresa(participant.Adresa)
            If participant.Nume = "" Then
                Response.Write("<div class=""mesajEroare"">Scrieţi numele participantului.</div>")
            ElseIf actiune = "adauga" Then
                pc.Insert(participant)
                SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.Text, "UPDATE Participant SET email_address = NULLIF(@email, '') WHERE id_participant = (SELECT MAX(id_participant) FROM Participant WHERE id_dosar = @id_dosar)", New SqlClient.SqlParameter("@email", email), New SqlClient.SqlParameter("@id_dosar", participant.Id_dosar))
                Response.Write("<div class=""mesajInformare"">Participantul a fost adăugat.</div>")
                participant = New Participant() : id_participant = 0 : email = ""
            Else
                pc.Update(participant)
                SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.Text, "UPDATE Participant SET email_address = NULLIF(@email, '') WHERE id_participant = @id_participant", New SqlClient.SqlParameter("@email", email), New SqlClient.SqlParameter("@id_participant", id_participant))
                Response.Write("<div class=""mesajInformare"">Participantul a fost modificat.</div>")
            End If
        ElseIf actiune = "sterge" Then
            pc.Delete(participant)
            Response.Write("<div class=""mesajInformare"">Participantul a fost şters.</div>")
            participant = New Participant() : id_participant = 0 : email = ""
        End If
        Dim cb As New CCombo(Me), rand = Sub(titlu As String, scrie As Action)
                                             Response.Write("<tr><td>" & titlu & "</td><td>") : scrie() : Response.Write("</td></tr>")
                                         End Sub
        Dim camp = Sub(titlu As String, name As String, value As Object) rand(titlu, Sub() Response.Write("<input type=""text"" name=""" & name & """ value=""" & Inloc(value) & """ />"))
        Response.Write("<form method=""post"" action=""dosar_participanti.aspx""><input type=""hidden"" name=""actiune"" /><input type=""hidden"" name=""id_dosar"" value=""" & id_dosar & """ />" &
            "<input type=""hidden"" name=""id_participant"" value=""" & id_participant & """ /><table>")
        cb.AddDefaultOption = False
        rand("Calitate", Sub() cb.FillCombo("id_tipparticipant", "SELECT id, nume FROM v_N_TipParteInDosar WHERE participant = 1 AND activ = 1 ORDER BY nume", participant.Id_tipparticipant))
        camp("Nume", "nume", participant.Nume) : cb.AddDefaultOption = True
        rand("De la instituţia", Sub() cb.FillCombo("id_institutie_src", "SELECT id, nume FROM v_N_Institutie_InstantaParchetOrganCercetare WHERE activ = 1 ORDER BY nume", participant.Id_institutie_src))
        camp("sau", "nume_institutie_src", participant.Nume_institutie_src)
        rand("Reprezintă partea", Sub() cb.FillCombo("id_parte", "SELECT id_parte, nume FROM v_Parte WHERE id_dosar = " & CLng(id_dosar) & " ORDER BY nume",
            participant.Dosar_Participant.Select(Function(d) d.Id_parte).FirstOrDefault()))
        camp("Localitate", "localitate", participant.Adresa.AdresaDetalii.Localitate)
        camp("Strada", "strada", participant.Adresa.AdresaDetalii.Strada) : camp("Număr", "numar", participant.Adresa.AdresaDetalii.Numar) : camp("E-mail", "email_address", email)
        rand("Adresa de domiciliu", Sub() Response.Write("<input type=""checkbox"" name=""este_domiciliu"" value=""1""" & If(participant.Adresa.Este_domiciliu.GetValueOrDefault(), " checked", "") & " />"))
        Response.Write("</table>")
        For Each a As String() In If(id_participant = 0, {New String() {"adauga", "Adaugă"}}, {New String() {"adauga", "Adaugă"}, New String() {"modifica", "Modifică"}, New String() {"sterge", "Şterge"}})
            Response.Write("<input type=""submit"" name=""btn_" & a(0) & """ value=""" & a(1) & """ onclick=""this.form.actiune.value='" & a(0) & "';"" /> ")
        Next
        Response.Write("</form>")
        AddTable("dosar_participanti", CLng(id_dosar), 10, 250)
    End Sub

End Class
