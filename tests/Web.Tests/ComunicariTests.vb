Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports Xunit

' The communications group, run as a user does it over HTTP: the proofs of publication
' in the insolvency bulletin (041) and the inbound SIMOWebService, the trade register's company
' search (043), the publication requests (061, 126), the prior communications (030, 007, 023) and
' the preliminary chamber (097, 004). The outside services are the stand-in of stubs/simo.
' Dossiers of this group are numbered 1500-1599.
Public Class ComunicariTests
    Private Const Simo As String = "http://127.0.0.1:8092/"
    ' The names of the controls of a page with a master page.
    Private Const Cp As String = "ctl00$ContentPlaceHolder1$"

    ' The value of the input named name, and whether it is checked.
    Private Shared Function Field(ByVal html As String, ByVal name As String) As String
        Return Regex.Match(Regex.Match(html, "<input[^>]*name=""" & Regex.Escape(name) & """[^>]*>").Value, "value=""([^""]*)""").Groups(1).Value
    End Function
    Private Shared Function Checked(ByVal html As String, ByVal name As String) As Boolean
        Return Regex.Match(html, "<input[^>]*name=""" & Regex.Escape(name) & """[^>]*>").Value.Contains("checked")
    End Function

    ' A dossier of the first department; returns its id.
    Private Shared Function NewDossier(ByVal numar As Integer, Optional ByVal stadiu As Integer = 1, Optional ByVal categorie As Integer = 1, Optional ByVal departament As Integer = 1) As Long
        Return CLng(Db.Scalar(String.Format(
            "INSERT INTO Dosar (numar, numar_national, data, data_initiala, id_departament, id_tipcategoriecaz, id_tipstadiuprocesual, id_tipobiectdosar, obiectdosar, automat, data_repartizare, creator) " &
            "SELECT {0}, '{0}/' + CAST(id AS varchar) + '/2026', GETDATE(), GETDATE(), {3}, {2}, {1}, 1, N'insolvenţă', 1, GETDATE(), 1 FROM Institutie WHERE curenta = 1 " &
            "SELECT SCOPE_IDENTITY()", numar, stadiu, categorie, departament)))
    End Function

    Private Shared Sub DropDossiers()
        For Each folder As String In IO.Directory.GetDirectories(AppDomain.CurrentDomain.BaseDirectory, "i15ixridex*")
            IO.Directory.Delete(folder, True)
        Next
        Db.Exec("DELETE FROM Parte_Detalii WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar BETWEEN 1500 AND 1599))")
        Db.Exec("DELETE FROM Adresa_Detalii WHERE id_adresa IN (SELECT id_adresa FROM Adresa WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar BETWEEN 1500 AND 1599)) OR id_participant IN (SELECT id_participant FROM Participant WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar BETWEEN 1500 AND 1599))) " &
                "DELETE FROM Adresa WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar BETWEEN 1500 AND 1599)) OR id_participant IN (SELECT id_participant FROM Participant WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar BETWEEN 1500 AND 1599)) " &
                "DELETE FROM Participant WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar BETWEEN 1500 AND 1599) " &
                "DELETE FROM Parte WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar BETWEEN 1500 AND 1599) " &
                "DELETE FROM ComunicarePrealabilaVersiune WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar BETWEEN 1500 AND 1599)")
        Db.Exec("DELETE FROM Citatie WHERE id_citativ IN (SELECT id_citativ FROM Citativ WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar BETWEEN 1500 AND 1599)) " &
                "DELETE FROM Citativ WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar BETWEEN 1500 AND 1599) " &
                "DELETE FROM Comunicare WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar BETWEEN 1500 AND 1599) " &
                "DELETE FROM L_Cale_Fisier WHERE cale_fisier LIKE '%i15ixridex%'")
        Db.Exec("DELETE FROM CameraPreliminara WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar BETWEEN 1500 AND 1599)")
        Db.Exec("DELETE FROM ComunicarePrealabila WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar BETWEEN 1500 AND 1599) " &
                "DELETE FROM Sedinta_Componenta WHERE id_sedinta IN (SELECT id_sedinta FROM Sedinta_Dosar WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar BETWEEN 1500 AND 1599)) " &
                "DELETE FROM Sedinta WHERE id_sedinta IN (SELECT id_sedinta FROM Sedinta_Dosar WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar BETWEEN 1500 AND 1599)) " &
                "DELETE FROM Sedinta_Dosar WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE numar BETWEEN 1500 AND 1599)")
        Db.Exec("DELETE FROM BPI_DovadaPublicare WHERE IdCererePublicare IN (SELECT id FROM BPI_CererePublicare WHERE IdDosar IN (SELECT id_dosar FROM Dosar WHERE numar BETWEEN 1500 AND 1599)) " &
                "DELETE FROM BPI_CererePublicare WHERE IdDosar IN (SELECT id_dosar FROM Dosar WHERE numar BETWEEN 1500 AND 1599) " &
                "DELETE FROM Dosar WHERE numar BETWEEN 1500 AND 1599")
    End Sub

    ' A SOAP 1.1 call with the body given; returns the answer.
    Private Shared Function Soap(ByVal url As String, ByVal action As String, ByVal body As String) As String
        Using w As New WebClient()
            w.Encoding = Encoding.UTF8
            w.Headers("Content-Type") = "text/xml; charset=utf-8"
            w.Headers("SOAPAction") = """" & action & """"
            Return w.UploadString(url, "<s:Envelope xmlns:s=""http://schemas.xmlsoap.org/soap/envelope/""><s:Body>" & body & "</s:Body></s:Envelope>")
        End Using
    End Function

    ' Waits (at most 30 s) for the proof of publication the bulletin sends for request g.
    Private Shared Function ProofOf(ByVal g As Guid) As Integer
        For i As Integer = 1 To 60
            Dim id As Object = Db.Scalar("SELECT Id FROM BPI_DovadaPublicare WHERE IdMesajOriginal = '" & g.ToString() & "'")
            If id IsNot Nothing Then Return CInt(id)
            Threading.Thread.Sleep(500)
        Next
        Throw New Exception("no proof of publication arrived")
    End Function

    <Fact>
    Public Sub ProofOfPublicationIsListedConfirmedOpenedAndDownloaded()
        DropDossiers()
        Try
            Dim d As Long = NewDossier(1501)
            ' A request the court recorded as sent, then the same request as the bulletin receives it.
            Dim g As Guid = Guid.NewGuid()
            Db.Exec("INSERT INTO BPI_CererePublicare (IdDosar, IdMesaj, Status, TipCerere, DataCreare) VALUES (" & d & ", '" & g.ToString() & "', 1, 2, GETDATE())")
            Dim answer As String = Soap(Simo & "SIMO.CererePublicare/CererePublicareService.svc", "CererePublicareOperation",
                "<CererePublicare xmlns=""http://SIMO.Schemas.CererePublicare.CererePublicare""><Debitor xmlns="""">ALFA CONSTRUCT SRL</Debitor><NumarDosar xmlns="""">1501/2/2026</NumarDosar>" &
                "<ListaFisiere xmlns=""""><Fisier><DenumireFisier>1-ixridex.doc</DenumireFisier><ContinutFisier>PGh0bWw+PC9odG1sPg==</ContinutFisier></Fisier></ListaFisiere>" &
                "<IDTranzactie xmlns="""">" & g.ToString() & "</IDTranzactie><TipulCererii xmlns="""">Comunicare</TipulCererii></CererePublicare>")
            Assert.Contains("<Admis", answer)
            Dim proof As Integer = ProofOf(g)
            Dim numar As String = Db.Scalar("SELECT NumarDovada FROM BPI_DovadaPublicare WHERE Id = " & proof).ToString()

            Dim b As Browser = LogIn("admin")
            b.Get("interactionexternal.aspx?id_dosar=" & d)
            Assert.Contains("<td>" & numar & "</td>", b.Html)
            b.Post("CourtsGridView1$ctl02$butVizualizat")
            Assert.Contains("Confirmarea a fost prelucrata cu succes!", b.Html)
            Assert.DoesNotContain("CourtsGridView1$ctl02$butVizualizat", b.Html)
            Assert.Contains(">Vizualizat</span>", b.Html)
            Assert.Equal(Db.Scalar("SELECT id_personal FROM Personal WHERE utilizator = 'admin'"), Db.Scalar("SELECT IdPersoanaConfirmare FROM BPI_DovadaPublicare WHERE Id = " & proof))

            ' The bulletin the proof names, on the bulletin's site.
            b.Post("CourtsGridView1$ctl02$butBuletin")
            Assert.StartsWith(Simo & "BPI/Buletin", b.Url)
            Assert.Contains("dosar 1501/2/2026", b.Html)

            b.Get("interactionexternal.aspx?id_dosar=" & d)
            b.Post("CourtsGridView1$ctl02$butDovada")
            Assert.Equal("attachment;filename=Dovada.pdf", b.Headers("Content-Disposition"))
            Assert.StartsWith("%PDF", Encoding.ASCII.GetString(b.Bytes, 0, 4))
            Assert.Contains("Dovada publicarii nr. " & numar, Encoding.ASCII.GetString(b.Bytes))
        Finally
            DropDossiers()
        End Try
    End Sub

    <Fact>
    Public Sub ProofsTheBulletinDidNotIssueAreRefused()
        DropDossiers()
        Try
            Dim d As Long = NewDossier(1502)
            ' The court's service admits a proof only for a request it sent.
            Dim answer As String = Soap(Browser.Root & "SIMOWebService.asmx", "http://service.example/DovadaPublicareOperation",
                "<DovadaPublicareOperation xmlns=""http://service.example/""><request><NumarInregistrare xmlns="""">7</NumarInregistrare><DataInregistrare xmlns="""">2026-01-05</DataInregistrare>" &
                "<Buletin xmlns=""""><NumarBuletin>3</NumarBuletin><DataBuletin>2026-01-05</DataBuletin></Buletin><DataTransmiterii xmlns="""">2026-01-05</DataTransmiterii>" &
                "<IDMesajInitial xmlns="""">" & Guid.NewGuid().ToString() & "</IDMesajInitial><NumarDovada xmlns="""">7</NumarDovada><DataDovada xmlns="""">2026-01-05</DataDovada><Dovada xmlns="""">JVBERg==</Dovada></request></DovadaPublicareOperation>")
            Assert.Contains("<CodEroare>-1000</CodEroare>", answer)
            Assert.Contains("nu s-a gasit cererea corespunzatoare", answer)

            ' A proof the bulletin never issued: neither confirmed nor opened; the filters pick the rows.
            Db.Exec("INSERT INTO BPI_CererePublicare (IdDosar, IdMesaj, Status, TipCerere, DataCreare) VALUES (" & d & ", NEWID(), 1, 1, GETDATE()) " &
                    "INSERT INTO BPI_DovadaPublicare (NumarPublicare, DataPublicare, NumarDovada, DataDovada, DataTransmitere, IdCererePublicare) SELECT 9901, '20260105', 9902, '20260105', '20260105', id FROM BPI_CererePublicare WHERE IdDosar = " & d)
            Dim b As Browser = LogIn("admin")
            b.Get("interactionexternal.aspx?id_dosar=" & d)
            b.Post("CourtsGridView1$ctl02$butVizualizat")
            Assert.Contains("Cererea nu a putut fi prelucrata: 3 : Dovada nr. 9902 din 2026-01-05 nu a fost emisa.", b.Html)
            Assert.Equal(DBNull.Value, Db.Scalar("SELECT IdPersoanaConfirmare FROM BPI_DovadaPublicare WHERE NumarDovada = 9902"))
            b.Post("CourtsGridView1$ctl02$butBuletin")
            Assert.Contains("Buletinul nr. 9901 din 2026-01-05 nu a fost publicat.", b.Html)
            Assert.Contains("<td>9902</td>", b.Post("btnFiltreaza", "tbxNrDovada", "9902"))
            Assert.DoesNotContain("<td>9902</td>", b.Post("btnFiltreaza", "tbxNrDovada", "9903"))
        Finally
            DropDossiers()
        End Try
    End Sub

    <Fact>
    Public Sub CompanyIsFoundInTheTradeRegisterAndSelected()
        Dim b As Browser = LogIn("admin")
        b.Get("CautaIXRIDEX.aspx")
        b.Post("btnCauta", "txtDenumire", "alfa")
        Assert.Contains("<td>ALFA TRANS SA</td><td>RO1000029</td><td>J12/220/1998</td>", b.Html)
        ' The select button hands the company to the page that opened the search.
        Dim onclick As String = Regex.Match(WebUtility.HtmlDecode(b.Html), "onClick=""(SelectPJ\('ALFA CONSTRUCT[^""]*)""", RegexOptions.IgnoreCase).Groups(1).Value
        Assert.Equal("SelectPJ('ALFA CONSTRUCT SRL', '', '', '', '', '', '', '', '', 'RO1000011', '', ''); return false;", onclick)
    End Sub

    <Fact>
    Public Sub CompanySearchNeedsACriterionAndSaysWhenNothingIsFound()
        Dim b As Browser = LogIn("admin")
        b.Get("CautaIXRIDEX.aspx")
        Assert.Contains("Trebuie sa completati cel putin unul dintre campuri", b.Post("btnCauta", "txtDenumire", " "))
        Assert.Contains("Nu a fost gasita nicio inregistrare.", b.Post("btnCauta", "txtDenumire", "alfa", "txtCUI", "2000015"))
        Dim html As String = b.Post("btnCauta", "txtDenumire", "", "txtCUI", "2000015")
        Assert.Contains("<td>BETA AGRO SRL</td>", html)
        Assert.DoesNotContain("ALFA", html)
        html = b.Post("btnCauta", "txtCUI", "", "txtJ", "J22/4410/2010")
        Assert.Contains("<td>GAMA MOBILA SRL</td>", html)
        Assert.DoesNotContain("BETA", html)
    End Sub

    ' A hearing of the dossier by panel C1 of the first department with the administrator in it; returns its id.
    Private Shared Function Hearing(ByVal d As Long) As Long
        Return CLng(Db.Scalar("DECLARE @s bigint INSERT INTO Sedinta (data, id_complet, id_departament, ora) SELECT GETDATE(), id_complet, 1, '09:00' FROM Complet WHERE nume = 'C1' " &
                "SET @s = SCOPE_IDENTITY() INSERT INTO Sedinta_Dosar (id_sedinta, id_dosar) VALUES (@s, " & d & ") " &
                "INSERT INTO Sedinta_Componenta (id_sedinta, id_personal) SELECT @s, id_personal FROM Personal WHERE utilizator = 'admin' SELECT @s"))
    End Function

    <Fact>
    Public Sub AlertOfAPriorCommunicationIsListedAndOpened()
        DropDossiers()
        Try
            Dim d As Long = NewDossier(1510)
            Hearing(d)
            Dim c As Long = CLng(Db.Scalar("INSERT INTO ComunicarePrealabila (id_dosar, id_versiune, tipcomunicare, dataEmitereComunicare, termenComunicare) VALUES (" & d & ", 7, 1, GETDATE(), GETDATE() + 10) SELECT SCOPE_IDENTITY()"))
            Dim b As Browser = LogIn("admin")
            b.Get("Comunicari_Alerts.aspx")
            ' Unread: bold.
            Dim row As String = Regex.Match(b.Html, "<tr[^>]*>(?:(?!</tr>)[\s\S])*1510/\d+/2026(?:(?!</tr>)[\s\S])*</tr>").Value
            Assert.Contains("font-weight:bold", row.Replace(" ", ""))
            Dim button As String = Regex.Match(row, "name=""([^""]*GridDetailsBtn)""").Groups(1).Value
            b.Post(button)
            Assert.Contains("dosar_comunicarep_creare.aspx?id_dosar=" & d & "&id_versiune=7&ts=", b.Url)
            Assert.Equal(True, Db.Scalar("SELECT IsReaded FROM ComunicarePrealabila WHERE id_comunicare_prealabila = " & c))
            row = Regex.Match(b.Get("Comunicari_Alerts.aspx"), "<tr[^>]*>(?:(?!</tr>)[\s\S])*1510/\d+/2026(?:(?!</tr>)[\s\S])*</tr>").Value
            Assert.DoesNotContain("bold", row)
            Assert.Contains("background-color:#f5f7df", row.Replace(" ", ""))
        Finally
            DropDossiers()
        End Try
    End Sub

    <Fact>
    Public Sub AlertsFollowTheJudgeAndThePanelChosen()
        DropDossiers()
        Try
            Dim d As Long = NewDossier(1511)
            Hearing(d)
            Db.Exec("INSERT INTO ComunicarePrealabila (id_dosar, id_versiune, tipcomunicare, dataEmitereComunicare) VALUES (" & d & ", 1, 1, GETDATE())")
            Dim b As Browser = LogIn("admin")
            b.Get("Comunicari_Alerts.aspx")
            Dim admin As String = Db.Scalar("SELECT id_personal FROM Personal WHERE utilizator = 'admin'").ToString()
            Dim c1 As String = Db.Scalar("SELECT id_complet FROM Complet WHERE nume = 'C1'").ToString()
            Assert.Matches("1511/\d+/2026", b.Post(Cp & "btnSearch", Cp & "id_presedinte", admin, Cp & "id_complet", c1))
            Dim grefier As String = Db.Scalar("SELECT id_personal FROM Personal WHERE utilizator = 'grefier'").ToString()
            Db.Exec("UPDATE Sedinta_Componenta SET id_personal = " & grefier & " WHERE id_sedinta IN (SELECT id_sedinta FROM Sedinta_Dosar WHERE id_dosar = " & d & ")")
            Assert.DoesNotMatch("1511/\d+/2026", b.Post(Cp & "btnSearch", Cp & "id_presedinte", admin, Cp & "id_complet", "0"))
            Assert.Matches("1511/\d+/2026", b.Post(Cp & "btnSearch", Cp & "id_presedinte", "0", Cp & "id_complet", c1))
            Db.Exec("INSERT INTO Complet (nume, id_departament) VALUES ('C1510', 1)")
            Dim other As String = Db.Scalar("SELECT id_complet FROM Complet WHERE nume = 'C1510'").ToString()
            b.Get("Comunicari_Alerts.aspx")
            Assert.DoesNotMatch("1511/\d+/2026", b.Post(Cp & "btnSearch", Cp & "id_presedinte", "0", Cp & "id_complet", other))
        Finally
            Db.Exec("DELETE FROM Complet WHERE nume = 'C1510'")
            DropDossiers()
        End Try
    End Sub

    ' A party of the dossier (role: 1 Reclamant, 2 Pârât, 3 Debitor) with one address where summons
    ' go, in the given locality; returns the party's id.
    Private Shared Function NewParty(ByVal d As Long, ByVal nume As String, ByVal rol As Integer, ByVal ordine As Integer, ByVal localitate As String) As Long
        Dim p As Long = CLng(Db.Scalar("INSERT INTO Parte (id_dosar, nume, id_tipcalitateparte, ordine) VALUES (" & d & ", N'" & nume & "', " & rol & ", " & ordine & ") SELECT SCOPE_IDENTITY()"))
        Db.Exec("DECLARE @a bigint INSERT INTO Adresa (id_parte, adresa, este_domiciliu, se_emit_citatii) VALUES (" & p & ", N'" & localitate & ", str. Lungă nr. " & ordine & "', 1, 1) " &
                "SET @a = SCOPE_IDENTITY() INSERT INTO Adresa_Detalii (id_adresa, localitate, strada, numar) VALUES (@a, N'" & localitate & "', N'Lungă', '" & ordine & "')")
        Return p
    End Function

    <Fact>
    Public Sub PriorCommunicationsAreSavedShownAndDeleted()
        DropDossiers()
        Try
            Dim d As Long = NewDossier(1520)
            Dim reclamant As Long = NewParty(d, "Popescu Ion", 1, 1, "Cluj-Napoca")
            NewParty(d, "Ionescu Dan", 2, 2, "Turda")
            Dim b As Browser = LogIn("admin")
            b.Get("dosar_comunicarep_creare.aspx?id_dosar=" & d)
            Assert.Contains("Popescu Ion (Reclamant) - Cluj-Napoca, str. Lungă nr. 1", b.Html)
            Assert.Contains("Ionescu Dan (Pârât)", b.Html)
            ' The claimant is asked to file the documents in 2 copies; the defendant's row stays unselected.
            b.Post("submitButton", "actiune", "adauga", "partiRepeater$ctl00$parteSelected", "on", "partiRepeater$ctl00$chkComunicare", "on",
                   "partiRepeater$ctl00$depuneInExemplare", "on", "partiRepeater$ctl00$nrExemplare", "2", "partiRepeater$ctl00$chkCerereChemare", "on")
            Dim saved As Data.DataTable = Db.Table("SELECT id_parte, id_versiune, depuneActe, nrExemplare, cerereChemare, nrZileComunicare, dataEmitereComunicare FROM ComunicarePrealabila WHERE id_dosar = " & d)
            Assert.Equal(1, saved.Rows.Count)
            Assert.Equal(reclamant, CLng(saved.Rows(0)("id_parte")))
            Assert.Equal(True, saved.Rows(0)("depuneActe"))
            Assert.Equal(2, CInt(saved.Rows(0)("nrExemplare")))
            Assert.Equal(10, CInt(saved.Rows(0)("nrZileComunicare")))
            Assert.Equal(Date.Today, CDate(saved.Rows(0)("dataEmitereComunicare")).Date)
            ' The page shows what was saved, to be changed or deleted.
            Assert.Contains("value=""Modifică comunicare""", b.Html)
            Assert.True(Checked(b.Html, "partiRepeater$ctl00$parteSelected"))
            Assert.Equal("2", Field(b.Html, "partiRepeater$ctl00$nrExemplare"))
            b.Post("deleteButton", "actiune", "sterge")
            Assert.Contains("dosar_citative.aspx?id_dosar=" & d, b.Url)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM ComunicarePrealabila WHERE id_dosar = " & d)))
        Finally
            DropDossiers()
        End Try
    End Sub

    <Fact>
    Public Sub PriorCommunicationRowsAreChangedResetAndSentToTheRepresentative()
        DropDossiers()
        Try
            Dim d As Long = NewDossier(1521)
            Dim reclamant As Long = NewParty(d, "Popescu Ion", 1, 1, "Cluj-Napoca")
            Dim parat As Long = NewParty(d, "Ionescu Dan", 2, 2, "Turda")
            ' The defendant's lawyer, with his office as domicile.
            Dim avocat As Long = CLng(Db.Scalar("INSERT INTO Participant (id_dosar, id_parte, nume) VALUES (" & d & ", " & parat & ", N'Av. Marin') SELECT SCOPE_IDENTITY()"))
            Dim birou As Long = CLng(Db.Scalar("INSERT INTO Adresa (id_participant, adresa, este_domiciliu, se_emit_citatii) VALUES (" & avocat & ", N'Cluj-Napoca, Piaţa Unirii 1', 1, 1) SELECT SCOPE_IDENTITY()"))
            Dim b As Browser = LogIn("admin")
            b.Get("dosar_comunicarep_creare.aspx?id_dosar=" & d)
            ' A selected row needs a communication of its own.
            b.Post("submitButton", "actiune", "adauga", "partiRepeater$ctl00$parteSelected", "on")
            Assert.Contains("Nu ati selectat nicio comunicare pentru cel putin una din parti!", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM ComunicarePrealabila WHERE id_dosar = " & d)))
            ' Only the defendant's row offers the representative.
            Assert.DoesNotContain("img_citare_reprezentant_" & reclamant, b.Html)
            Dim hidden As String = Regex.Match(b.Html, "name=""(partiRepeater\$ctl01\$citare_reprezentant)""").Groups(1).Value
            b.Get("dosar_comunicarep_creare.aspx?id_dosar=" & d)
            b.Post("submitButton", "actiune", "adauga", "partiRepeater$ctl01$parteSelected", "on", "partiRepeater$ctl01$comunicareParat", "on", hidden, avocat.ToString())
            Dim row As Data.DataRow = Db.Table("SELECT id_comunicare_prealabila, id_participant, id_adresa, comunicareParat, nrZileParat, id_versiune FROM ComunicarePrealabila WHERE id_dosar = " & d).Rows(0)
            Assert.Equal(avocat, CLng(row("id_participant")))
            Assert.Equal(birou, CLng(row("id_adresa")))
            Assert.Equal(25, CInt(row("nrZileParat")))
            Assert.Contains("images/check.gif", b.Html)
            ' Saved again, the same communication changes.
            b.Post("submitButton", "actiune", "modifica", "partiRepeater$ctl01$txtZileParat", "30",
                   "partiRepeater$ctl01$dataTermenParat$date_z", "27", "partiRepeater$ctl01$dataTermenParat$date_l", "03", "partiRepeater$ctl01$dataTermenParat$date_a", "2026")
            Dim rows As Data.DataTable = Db.Table("SELECT id_comunicare_prealabila, nrZileParat, id_versiune, termenParat FROM ComunicarePrealabila WHERE id_dosar = " & d)
            Assert.Equal(1, rows.Rows.Count)
            Assert.Equal(row("id_comunicare_prealabila"), rows.Rows(0)("id_comunicare_prealabila"))
            Assert.Equal(row("id_versiune"), rows.Rows(0)("id_versiune"))
            Assert.Equal(30, CInt(rows.Rows(0)("nrZileParat")))
            Assert.Equal(New Date(2026, 3, 27), CDate(rows.Rows(0)("termenParat")))
            ' "Comunicare nouă" clears the row; saved, it replaces the old communication.
            b.Post("partiRepeater$ctl01$btnComunicareNoua", "actiune", "noua")
            Assert.False(Checked(b.Html, "partiRepeater$ctl01$comunicareParat"))
            Assert.Equal("25", Field(b.Html, "partiRepeater$ctl01$txtZileParat"))
            b.Post("submitButton", "actiune", "modifica", "partiRepeater$ctl01$parteSelected", "on", "partiRepeater$ctl01$comunicareReclamant", "on")
            rows = Db.Table("SELECT id_comunicare_prealabila, comunicareParat, comunicareReclamant FROM ComunicarePrealabila WHERE id_dosar = " & d)
            Assert.Equal(2, rows.Rows.Count)
        Finally
            DropDossiers()
        End Try
    End Sub

    <Fact>
    Public Sub PreliminaryChamberPageWithoutADossierGetsTheConversionError()
        ' The page opened by its address without a dossier: its procedure gets '' for a bigint and
        ' answers with a conversion error, as SQL Server does, on a connection that lives on.
        Dim b As Browser = LogIn("admin")
        b.Get("dosar_camerapreliminara_creare.aspx")
        Assert.Contains("Conversion failed", b.Html)
        Assert.DoesNotContain("Snix_Read", b.Html)
    End Sub

    <Fact>
    Public Sub PreliminaryChamberCommunicationsAreSavedShownAndDeleted()
        DropDossiers()
        Try
            Dim d As Long = NewDossier(1530, 1, 2)
            Dim inculpat As Long = NewParty(d, "Vasile Mihai", 5, 1, "Cluj-Napoca")
            Dim b As Browser = LogIn("admin")
            b.Get("dosar_camerapreliminara_creare.aspx?id_dosar=" & d)
            Assert.Contains("Vasile Mihai (Inculpat) - Cluj-Napoca", b.Html)
            ' Nothing to communicate: refused.
            b.Post("submitButton", "actiune", "adauga", "partiRepeater$ctl00$parteSelected", "on")
            Assert.Contains("Nu ati selectat nicio comunicare pentru cel putin una din parti!", b.Html)
            ' The indictment communicated on 3 March, 20 days for requests and exceptions; the final solution: trial begins.
            b.Get("dosar_camerapreliminara_creare.aspx?id_dosar=" & d)
            b.Post("submitButton", "actiune", "adauga", "partiRepeater$ctl00$parteSelected", "on", "partiRepeater$ctl00$chkRechizitoriu", "on",
                   "partiRepeater$ctl00$dtRechizitoriu$date_z", "03", "partiRepeater$ctl00$dtRechizitoriu$date_l", "03", "partiRepeater$ctl00$dtRechizitoriu$date_a", "2026",
                   "partiRepeater$ctl00$txtTermenCereri", "20", "partiRepeater$ctl00$rbSolutieFinala", "1",
                   "partiRepeater$ctl00$dtIncepereJudecata$date_z", "10", "partiRepeater$ctl00$dtIncepereJudecata$date_l", "04", "partiRepeater$ctl00$dtIncepereJudecata$date_a", "2026")
            Dim row As Data.DataRow = Db.Table("SELECT id_parte, comunicareRechizitoriu, dataComunicareRechizitoriu, termenFormulareCereri, id_decizieFinala, dataIncepereJudecare FROM CameraPreliminara WHERE id_dosar = " & d).Rows(0)
            Assert.Equal(inculpat, CLng(row("id_parte")))
            Assert.Equal(New Date(2026, 3, 3), CDate(row("dataComunicareRechizitoriu")))
            Assert.Equal(20, CInt(row("termenFormulareCereri")))
            Assert.Equal(New Date(2026, 4, 10), CDate(row("dataIncepereJudecare")))
            Assert.Contains("value=""Modifică comunicare""", b.Html)
            Assert.Equal("20", Field(b.Html, "partiRepeater$ctl00$txtTermenCereri"))
            b.Post("deleteButton", "actiune", "sterge")
            Assert.Contains("dosar_citative.aspx?id_dosar=" & d, b.Url)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM CameraPreliminara WHERE id_dosar = " & d)))
        Finally
            DropDossiers()
        End Try
    End Sub

    ' The folder where the communications' (tip 1) or the summons' (tip 0) files are kept.
    Private Shared Function Folder(ByVal tip As Integer) As Integer
        Dim path As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "i15ixridex" & tip)
        IO.Directory.CreateDirectory(path)
        Return CInt(Db.Scalar("INSERT INTO L_Cale_Fisier (cale_fisier, tip) VALUES ('" & path & "', " & tip & ") SELECT SCOPE_IDENTITY()"))
    End Function

    ' The debtor of an insolvency dossier heard in a hearing, to whom the hearing's solution is communicated.
    Private Shared Function Communication(ByVal d As Long, ByVal s As Long) As Long
        Dim p As Long = NewParty(d, "ALFA CONSTRUCT SRL", 3, 1, "Cluj-Napoca")
        Db.Exec("UPDATE Parte SET numar_identificare = 'RO1000011', id_tipnumaridentificare = 1 WHERE id_parte = " & p)
        Db.Exec("INSERT INTO Comunicare (id_sedinta, id_dosar, id_parte, id_adresa, tip, numar, id_cale_fisier) SELECT " & s & ", " & d & ", id_parte, id_adresa, 1, 1, " & Folder(1) & " FROM Adresa WHERE id_parte = " & p)
        Return p
    End Function

    <Fact>
    Public Sub CommunicationIsSavedAsWordAndItsPublicationIsRequestedAndProved()
        DropDossiers()
        Try
            Dim d As Long = NewDossier(1540)
            Dim s As Long = Hearing(d)
            Communication(d, s)
            Dim b As Browser = LogIn("admin")
            b.Get("ixridex/IxridexComunicare.aspx?id_dosar=" & d & "&id_sedinta=" & s)
            Assert.Contains("<b>ALFA CONSTRUCT SRL</b>, Debitor, Cluj-Napoca, str. Lungă nr. 1", b.Html)
            Assert.Matches("Dosar nr. 1540/\d+/2026", b.Html)
            ' The court and its section, as the bulletin receives them.
            Dim court As Data.DataRow = Db.Table("SELECT i.nume, d.nume AS sectie FROM Institutie i, Departament d WHERE i.curenta = 1 AND d.id_departament = 1").Rows(0)
            Assert.Contains(court("nume").ToString() & "<br />" & court("sectie").ToString() & "<br />", WebUtility.HtmlDecode(b.Html))
            b.Post("btnSendToBPI")
            Assert.Contains("Cererea a fost transmisă cu succes la BPI.", b.Html)
            Dim g As Guid = CType(Db.Scalar("SELECT IdMesaj FROM BPI_CererePublicare WHERE IdDosar = " & d & " AND TipCerere = 2"), Guid)
            ' The bulletin publishes it and sends its proof back to the court.
            Dim proof As Integer = ProofOf(g)
            b.Get("interactionexternal.aspx?id_dosar=" & d)
            Assert.Contains("<td>" & Db.Scalar("SELECT NumarDovada FROM BPI_DovadaPublicare WHERE Id = " & proof).ToString() & "</td>", b.Html)
            ' The communication as a Word document.
            b.Get("ixridex/IxridexComunicare.aspx?id_dosar=" & d & "&id_sedinta=" & s)
            b.Post("btnSaveWord")
            Assert.Matches("inline;filename=ComunicareIXRIDEX-1540/\d+/2026.doc", b.Headers("Content-Disposition"))
            Assert.Contains("COMUNICARE", b.Html)
            Assert.Contains("ALFA CONSTRUCT SRL", b.Html)
        Finally
            DropDossiers()
        End Try
    End Sub

    <Fact>
    Public Sub PublicationRequestWithoutTheDossierNumberIsRefusedByTheBulletin()
        DropDossiers()
        Try
            ' A dossier of the other department has no number for this department's user.
            Dim d As Long = NewDossier(1541, departament:=2)
            Dim s As Long = Hearing(d)
            Communication(d, s)
            Dim b As Browser = LogIn("admin")
            b.Get("ixridex/IxridexComunicare.aspx?id_dosar=" & d & "&id_sedinta=" & s)
            b.Post("btnSendToBPI")
            Assert.Contains("Cererea n-a putut fi transmisă: Cod eroare 1 (Cererea nu indica dosarul sau identificatorul tranzactiei.)", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM BPI_CererePublicare WHERE IdDosar = " & d)))
        Finally
            DropDossiers()
        End Try
    End Sub

    <Fact>
    Public Sub SummonsIsShownAndItsPublicationIsRequested()
        DropDossiers()
        Try
            Dim d As Long = NewDossier(1542)
            Dim s As Long = Hearing(d)
            Dim p As Long = NewParty(d, "BETA AGRO SRL", 3, 1, "Turda")
            Dim c As Long = CLng(Db.Scalar("INSERT INTO Citativ (id_dosar, id_sedinta, data) VALUES (" & d & ", " & s & ", '20260302') SELECT SCOPE_IDENTITY()"))
            Db.Exec("INSERT INTO Citatie (id_citativ, id_parte, id_adresa, id_cale_fisier, numar) SELECT " & c & ", id_parte, id_adresa, " & Folder(0) & ", 1 FROM Adresa WHERE id_parte = " & p)
            Dim b As Browser = LogIn("admin")
            b.Get("ixridex/IxridexCitatie.aspx?id_dosar=" & d & "&id_citativ=" & c & "&id_sedinta=" & s)
            Assert.Contains("Emisă ziua 02, luna 03, anul 2026", b.Html)
            Assert.Contains("<b>BETA AGRO SRL</b>, Debitor, Turda, str. Lungă nr. 1", b.Html)
            Assert.Contains("Sunteţi chemat la complet C1", WebUtility.HtmlDecode(b.Html))
            Assert.Contains("ora 09,00", b.Html)
            b.Post("btnSendToBPI")
            Assert.Contains("Cererea a fost transmisă cu succes la BPI.", b.Html)
            Assert.Equal(1, CInt(Db.Scalar("SELECT COUNT(*) FROM BPI_CererePublicare WHERE IdDosar = " & d & " AND TipCerere = 1")))
        Finally
            DropDossiers()
        End Try
    End Sub

    <Fact>
    Public Sub PreliminaryChamberFormsArePrinted()
        DropDossiers()
        Try
            Dim d As Long = NewDossier(1531, 1, 2)
            Dim p As Long = NewParty(d, "Vasile Mihai", 5, 1, "Constanţa")
            ' The defendant is aboard a ship: his address is the harbour master's office.
            Db.Exec("UPDATE Adresa_Detalii SET tip_locatie_adresa = 10, tip_locatie_detalii = N'Constanţa' WHERE id_adresa IN (SELECT id_adresa FROM Adresa WHERE id_parte = " & p & ") " &
                    "INSERT INTO Parte_Detalii (id_parte, sex, nume_tata, nume_mama) VALUES (" & p & ", '1', N'Ion', N'Ana') " &
                    "INSERT INTO CameraPreliminara (id_dosar, tipcomunicare, id_parte, id_adresa, comunicareRechizitoriu, dataComunicareRechizitoriu, termenFormulareCereri) " &
                    "SELECT " & d & ", 1, id_parte, id_adresa, 1, '20260303', 20 FROM Adresa WHERE id_parte = " & p)
            Dim html As String = WebUtility.HtmlDecode(LogIn("admin").Get("CameraPreliminaraTiparire.aspx?id_dosar=" & d & "&NrPageStart=1&NrPageEnd=10&format=0"))
            Assert.Matches("Dosar nr. <b>1531/\d+/2026</b>", html)
            Assert.Contains(" aflat în <b>Căpitănia Portului Constanţa, Constanţa, str. Lungă nr. 1", html)
            Assert.Contains("Vi se comunică rechizitoriul la data de 03.03.2026.", html)
            Assert.Contains("Termen de formulare a cererilor şi excepţiilor: 20 zile", html)
            Assert.Matches("S\.A\. [^,]*, nr. comunicare: 1 din 1", html)
        Finally
            DropDossiers()
        End Try
    End Sub

    <Fact>
    Public Sub PriorCommunicationFormsArePrinted()
        DropDossiers()
        Try
            Dim d As Long = NewDossier(1522)
            Dim reclamant As Long = NewParty(d, "Popescu Ion", 1, 1, "Cluj-Napoca")
            Dim parat As Long = NewParty(d, "Ionescu Dan", 2, 2, "Turda")
            Dim avocat As Long = CLng(Db.Scalar("INSERT INTO Participant (id_dosar, id_parte, nume, id_tipparticipant) VALUES (" & d & ", " & parat & ", N'Av. Marin', 7) SELECT SCOPE_IDENTITY()"))
            Dim v As Long = CLng(Db.Scalar("INSERT INTO ComunicarePrealabilaVersiune (id_dosar) VALUES (" & d & ") SELECT SCOPE_IDENTITY()"))
            ' The claimant files 2 copies of the claim; the defendant's lawyer gets the claim and the documents, at the court.
            Db.Exec("INSERT INTO ComunicarePrealabila (id_dosar, id_versiune, tipcomunicare, id_parte, id_adresa, depuneActe, nrExemplare, cerereChemare, dataEmitereComunicare) " &
                    "SELECT " & d & ", " & v & ", 1, id_parte, id_adresa, 1, 2, 1, '20260302' FROM Adresa WHERE id_parte = " & reclamant & " " &
                    "INSERT INTO ComunicarePrealabila (id_dosar, id_versiune, tipcomunicare, id_parte, id_participant, id_adresa, comunicareParat, dataEmitereParat, val_ActeTrimitere, val_LocatiePrezentare) " &
                    "SELECT " & d & ", " & v & ", 1, id_parte, " & avocat & ", id_adresa, 1, '20260302', '9,14', '1' FROM Adresa WHERE id_parte = " & parat)
            Dim html As String = WebUtility.HtmlDecode(LogIn("admin").Get("comunicarep_tiparire.aspx?id_dosar=" & d & "&id_versiune=" & v & "&NrPageStart=1&NrPageEnd=10&format=1"))
            Assert.Matches("Dosar nr. <b>1522/\d+/2026</b>", html)
            Assert.Contains("PORTO PLĂTIT conform contractului cu Poşta Română", html)
            Assert.Contains("Vă depuneţi în 2 exemplare: <span id=", html)
            Assert.Contains(">cererea de chemare în judecată, </span>", html)
            Assert.DoesNotContain(">înscrisurile, </span>", html)
            Assert.Contains("<b>Avocat</b> al Ionescu Dan cu calitatea de Pârât", html)
            Assert.Contains("cerere principală, înscrisuri, ", html)
            Assert.Contains("sediul Primăriei", html)
            Assert.Matches("nr. comunicare: 2 din 2", html)
        Finally
            DropDossiers()
        End Try
    End Sub
End Class
