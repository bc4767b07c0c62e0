Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

''' <summary>
''' A dossier's summons lists and communications (the dossier menu's "Citaţii/Citative/Comunicări"):
''' a summons list is made for a hearing of the dossier, with a summons for each party or participant
''' chosen at his address and its notes (those of the previous list offered, GetPartyNotesFromPreviousCitativ);
''' the lists by hearing date, each with its print (128) and its publication (126), and the chosen summons
''' of a list deleted; the prior communications (030) and the preliminary chamber's (097), whose delete
''' returns here.
''' </summary>
Public Class DosarCitative
    Inherits PageBase

    Protected WithEvents phCampuri As PlaceHolder

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        phCampuri.SetRenderMethodDelegate(AddressOf ScrieCampuri)
    End Sub

    Private Function Citeste(ByVal query As String) As DataTable
        Return SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, query, New SqlParameter("@id_dosar", CLng(id_dosar))).Tables(0)
    End Function

    ' The rights check of the action asked, the list made or its chosen summons deleted, the form, the
    ' dossier's lists and its communications.
    Private Sub ScrieCampuri(ByVal w As HtmlTextWriter, ByVal container As Control)
        libSecurity_load() : libSecurity_check() : libHeader()
        Dim sedinta As Long = GetParamValueAsLong("id_sedinta"), citativ As Long = GetParamValueAsLong("id_citativ")
        ' Each party and participant of the dossier with each of his addresses (0 for none).
        Dim persoane As DataTable = Citeste("SELECT 'p' AS tip, p.id_parte AS id, p.nume, p.tipcalitateparte AS calitate, ISNULL(a.id_adresa, 0) AS id_adresa, a.adresa, p.ordine " &
            "FROM v_Parte_Parte_Detalii p LEFT OUTER JOIN v_Adresa_Adresa_Detalii a ON a.id_parte = p.id_parte WHERE p.id_dosar = @id_dosar " &
            "UNION ALL SELECT 'r', r.id_participant, r.nume, t.nume, ISNULL(a.id_adresa, 0), a.adresa, 3 FROM Participant r " &
            "LEFT OUTER JOIN N_TipParteInDosar t ON t.id = r.id_tipparticipant LEFT OUTER JOIN v_Adresa_Adresa_Detalii a ON a.id_participant = r.id_participant " &
            "WHERE r.id_dosar = @id_dosar ORDER BY ordine, nume")
        ' A person's row at an address, as the form names its box and its notes.
        Dim cheie = Function(r As DataRow) r("tip") & "_" & r("id") & "_" & r("id_adresa")
        If actiune = "adauga" Then
            If sedinta = 0 Then
                w.Write("<div class=mesajEroare>Alegeţi şedinţa pentru care se face citativul.</div>")
            Else
                Dim cmd As New CStoredProcSQL(Me, "Citativ_Adauga")
                cmd.AddRetVal() : cmd.AddBigInt("id_dosar", id_dosar) : cmd.AddBigInt("id_sedinta", sedinta) : cmd.AddBigIntOut("id_citativ")
                cmd.AddBoolean("cu_complet", GetParamValue("cu_complet") = "1") : cmd.AddBoolean("IncludeMatter", GetParamValue("IncludeMatter") = "1")
                cmd.Run()
                Dim alese As String() = Split(GetParamValue("citat"), ", ")
                For Each r As DataRow In persoane.Rows
                    If Array.IndexOf(alese, cheie(r)) < 0 Then Continue For
                    Dim c As New CStoredProcSQL(Me, "Citatie_Adauga")
                    c.AddRetVal() : c.AddBigInt("id_citativ", cmd.Param("id_citativ")) : c.AddBigInt("id_parte", If(r("tip") = "p", r("id"), DBNull.Value))
                    c.AddBigInt("id_participant", If(r("tip") = "r", r("id"), DBNull.Value)) : c.AddBigInt("id_adresa", If(r("id_adresa") = 0, DBNull.Value, r("id_adresa")))
                    c.AddParam("informatii", SqlDbType.NVarChar, ParameterDirection.Input, 1000) : c.Param("informatii") = GetParamValue("informatii_" & cheie(r))
                    c.Run()
                Next
                w.Write("<div class=mesajInformare>Citativul a fost creat.</div>")
            End If
        ElseIf actiune = "sterge" And GetParamValue("id_citatie") <> "" Then
            Dim lista As DataRow() = Citeste("SELECT id_citativ, id_sedinta FROM v_Citativ WHERE id_dosar = @id_dosar").Select("id_citativ = " & citativ)
            If lista.Length > 0 Then
                StergereCitatiiCitativ(id_dosar, lista(0)("id_sedinta").ToString(), GetParamValue("id_citatie"))
                For Each id As String In Split(GetParamValue("id_citatie"), ",")
                    Dim c As New CStoredProcSQL(Me, "Citatie_Sterge")
                    c.AddRetVal() : c.AddBigInt("id_citativ", citativ) : c.AddBigInt("id_citatie", CLng(id)) : c.Run()
                Next
                w.Write("<div class=mesajInformare>Citaţiile alese au fost şterse.</div>")
            End If
        End If
        w.Write("<form method=""post"" action=""dosar_citative.aspx""><input type=""hidden"" name=""actiune"" /><input type=""hidden"" name=""id_dosar"" value=""" & id_dosar & """ />" &
                "<input type=""hidden"" name=""id_citativ"" /><table><tr><td>Şedinţa</td><td>")
        ' Choosing the hearing posts the form again, which offers the notes of its previous list.
        Dim cb As New CCombo(Me)
        cb.CmbBegin("id_sedinta", False, sedinta, "onchange=""this.form.submit();""") : cb.AddDefault()
        For Each r As DataRow In Citeste("SELECT id_sedinta, CONVERT(varchar(10), data, 103) + ' ' + ISNULL(ora, '') + ' ' + complet AS nume FROM v_Sedinta_Dosar_Simplu WHERE id_dosar = @id_dosar ORDER BY data").Rows
            cb.AddCol(r("nume"), r("id_sedinta").ToString())
        Next
        cb.CmbEnd()
        w.Write("</td></tr></table><table>")
        For Each r As DataRow In persoane.Rows
            Dim note As String = If(sedinta = 0, "", Utilities.GetPartyNotesFromPreviousCitativ(id_dosar, sedinta, r("id").ToString(), r("id_adresa"), False))
            w.Write("<tr><td><input type=""checkbox"" name=""citat"" value=""" & cheie(r) & """ /></td><td>" & Inloc(r("nume")) & "</td><td>" & Inloc(r("calitate")) & "</td><td>" & Inloc(r("adresa")) &
                    "</td><td><input type=""text"" name=""informatii_" & cheie(r) & """ value=""" & Inloc(note) & """ /></td></tr>")
        Next
        w.Write("</table>Cu completul <input type=""checkbox"" name=""cu_complet"" value=""1"" /> Cu materia <input type=""checkbox"" name=""IncludeMatter"" value=""1"" /> " &
                "<input type=""submit"" name=""btn_adauga"" value=""Creează citativul"" onclick=""this.form.actiune.value='adauga';"" />")
        ' The lists by hearing date, each with its summons.
        Dim citatii As DataTable = Citeste("SELECT v.id_citativ, v.id_citatie, v.numar, v.nume, v.tipparteindosar, v.adresa, c.informatii FROM v_Citativ_Citatie_Parte v " &
            "INNER JOIN Citatie c ON c.id_citatie = v.id_citatie WHERE v.id_dosar = @id_dosar ORDER BY v.numar")
        For Each l As DataRow In Citeste("SELECT ct.id_citativ, ct.id_sedinta, CONVERT(varchar(10), ct.data, 103) AS data, CONVERT(varchar(10), s.data, 103) AS data_sedinta, s.ora, s.complet " &
                "FROM v_Citativ ct INNER JOIN v_Sedinta_Dosar_Simplu s ON s.id_sedinta = ct.id_sedinta AND s.id_dosar = ct.id_dosar WHERE ct.id_dosar = @id_dosar ORDER BY s.data, ct.id_citativ").Rows
            Dim q As String = "?id_dosar=" & id_dosar & "&amp;id_sedinta=" & l("id_sedinta") & "&amp;id_citativ=" & l("id_citativ")
            w.Write("<h4>Şedinţa din " & l("data_sedinta") & " ora " & Inloc(l("ora")) & ", " & Inloc(l("complet")) & ": citativul din " & l("data") &
                    " <a href=""dosar_citativ_tiparire2.aspx" & q & """>Tipăreşte</a> <a href=""ixridex/IxridexCitatie.aspx" & q & """>Citaţie BPI</a></h4><table>")
            For Each c As DataRow In citatii.Select("id_citativ = " & l("id_citativ"))
                w.Write("<tr><td><input type=""checkbox"" name=""id_citatie"" value=""" & c("id_citatie") & """ /></td><td>" & c("numar") & "</td><td>" & Inloc(c("nume")) & "</td><td>" &
                        Inloc(c("tipparteindosar")) & "</td><td>" & Inloc(c("adresa")) & "</td><td>" & Inloc(c("informatii")) & "</td></tr>")
            Next
            w.Write("</table><input type=""submit"" name=""btn_sterge_" & l("id_citativ") & """ value=""Şterge citaţiile alese"" onclick=""this.form.actiune.value='sterge';this.form.id_citativ.value='" & l("id_citativ") & "';"" />")
        Next
        ' The prior communications by version, and the preliminary chamber's.
        w.Write("</form><h4>Comunicări</h4><table>")
        For Each v As DataRow In Citeste("SELECT v.id_versiune, CONVERT(varchar(10), v.data, 103) AS data, COUNT(*) AS numar FROM ComunicarePrealabilaVersiune v " &
                "INNER JOIN ComunicarePrealabila c ON c.id_versiune = v.id_versiune WHERE v.id_dosar = @id_dosar GROUP BY v.id_versiune, v.data ORDER BY v.id_versiune").Rows
            w.Write("<tr><td><a href=""dosar_comunicarep_creare.aspx?id_dosar=" & id_dosar & "&amp;id_versiune=" & v("id_versiune") & """>Comunicări prealabile din " & v("data") & "</a></td><td>" & v("numar") & "</td></tr>")
        Next
        w.Write("<tr><td><a href=""dosar_camerapreliminara_creare.aspx?id_dosar=" & id_dosar & """>Camera preliminară</a></td><td>" &
                Citeste("SELECT COUNT(*) AS numar FROM CameraPreliminara WHERE id_dosar = @id_dosar").Rows(0)("numar") & "</td></tr></table>" &
                "<a href=""dosar_comunicarep_creare.aspx?id_dosar=" & id_dosar & """>Comunicare prealabilă nouă</a>")
    End Sub

End Class
