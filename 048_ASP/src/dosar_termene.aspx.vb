''' <summary>
''' A dossier's terms (dosar_termene.aspx): the dossier on the hearing of a panel of its department
''' on a date and hour. A term is added (Sedinta_Dosar_Complet_Adauga takes the panel's hearing of
''' that day, or makes it); opened from a row of the list (id_sedinta), it is changed as 011 changes it.
''' </summary>
Public Class DosarTermene
    Inherits PageBase

    Protected WithEvents phCampuri As System.Web.UI.WebControls.PlaceHolder

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        phCampuri.SetRenderMethodDelegate(AddressOf ScrieCampuri)
    End Sub

    ' Where the page stands: the security check and the header, the term loaded from the list or
    ' the action asked (add, modify) with its checks, the form and the dossier's terms.
    Private Sub ScrieCampuri(ByVal w As HtmlTextWriter, ByVal container As Control)
        libSecurity_load() : libSecurity_check() : libHeader()
        Dim id_sedinta As String = GetParamValue("id_sedinta"), ora As String = GetParamValue("ora"), id_complet As String = GetParamValue("id_complet"), motiv As String = GetParamValue("motiv")
        Dim data As New CEditDate(Me)
        data.ReadParamValue("data")
        If actiune = "" And id_sedinta <> "" Then
            sql = New CSQL(Me)
            sql.Open("SELECT data, ora, id_complet FROM v_Sedinta_Dosar_Simplu WHERE id_sedinta = " & CLng(id_sedinta) & " AND id_dosar = " & CLng(id_dosar))
            If Not sql.EOF Then data.Init(Day(sql.Da("data")), Month(sql.Da("data")), Year(sql.Da("data"))) : ora = sql.Da("ora") : id_complet = sql.Da("id_complet")
        ElseIf actiune = "adauga" Or actiune = "modifica" Then
            If Val(id_complet) = 0 Then
                w.Write("<div class=mesajEroare>Alegeţi completul de judecată.</div>")
            ElseIf Not data.IsValid() Then
                w.Write("<div class=mesajEroare>Data şedinţei este incorectă.</div>")
            Else
                Dim cmd As New CStoredProcSQL(Me, If(actiune = "adauga", "Sedinta_Dosar_Complet_Adauga", "Sedinta_Dosar_Complet_Modifica"))
                cmd.AddRetVal()
                If actiune = "modifica" Then cmd.AddBigInt("id_sedinta_old", id_sedinta) : cmd.AddVarChar("motiv", motiv, 300)
                cmd.AddBigInt("id_dosar", id_dosar) : cmd.AddVarChar("data", data.ToStr(), 10) : cmd.AddVarChar("ora", ora, 5) : cmd.AddInt("id_complet", id_complet)
                cmd.AddInt("id_departament", Convert.ToInt32(Session("id_departament"))) : cmd.AddInt("id_personal", Convert.ToInt32(Session("id_user"))) : cmd.AddVarcharOut("raspuns", 100)
                Try
                    cmd.Run()
                    w.Write("<div class=mesajInformare>" & If(actiune = "adauga", "Termenul a fost adăugat.", "Termenul a fost modificat.") & " " & Inloc(cmd.Param("raspuns")) & "</div>")
                    id_sedinta = "" : ora = "" : id_complet = "" : motiv = "" : data.SetNull()
                Catch ex As Exception
                    w.Write("<div class=mesajEroare>" & Inloc(ex.Message) & "</div>")
                End Try
            End If
        End If
        w.Write("<input type=""hidden"" name=""id_dosar"" value=""" & id_dosar & """ /><input type=""hidden"" name=""id_sedinta"" value=""" & Inloc(id_sedinta) & """ /><input type=""hidden"" name=""actiune"" /><table><tr><td>Data</td><td>")
        data.Write("data")
        w.Write("</td></tr><tr><td>Ora</td><td><input type=""text"" name=""ora"" value=""" & Inloc(ora) & """ /></td></tr><tr><td>Complet</td><td>")
        Dim cb As New CCombo(Me)
        cb.FillCombo("id_complet", "SELECT id_complet, nume FROM v_Complet WHERE activ = 1 AND id_departament = " & Convert.ToInt32(Session("id_departament")) & " ORDER BY nume", id_complet)
        w.Write("</td></tr><tr><td>Motiv</td><td><input type=""text"" name=""motiv"" value=""" & Inloc(motiv) & """ /></td></tr></table>")
        w.Write("<input type=""submit"" name=""btn_adauga"" value=""Adaugă"" onclick=""this.form.actiune.value='adauga';"" /> ")
        If id_sedinta <> "" Then w.Write("<input type=""submit"" name=""btn_modifica"" value=""Modifică"" onclick=""this.form.actiune.value='modifica';"" />")
        AddTable("dosar_termene", "id_dosar = " & CLng(id_dosar), 10, 300)
    End Sub

End Class
