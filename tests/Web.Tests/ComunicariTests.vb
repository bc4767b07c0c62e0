Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports Xunit

' The communications group (issue 15), run as a user does it over HTTP: the proofs of publication
' in the insolvency bulletin (041) and the inbound SIMOWebService, the trade register's company
' search (043), the publication requests (061, 126), the prior communications (030, 007, 023) and
' the preliminary chamber (097, 004). The outside services are the stand-in of stubs/simo.
' Dossiers of this group are numbered 1500-1599.
Public Class ComunicariTests
    Private Const Simo As String = "http://127.0.0.1:8092/"

    Private Shared Function LogIn(ByVal user As String) As Browser
        Dim b As New Browser()
        b.Get("index.aspx")
        b.Post("btnLogin", "utilizator", user, "parola", user)
        Return b
    End Function

    ' A dossier of the first department; returns its id.
    Private Shared Function NewDossier(ByVal numar As Integer, Optional ByVal stadiu As Integer = 1, Optional ByVal categorie As Integer = 1) As Long
        Return CLng(Db.Scalar(String.Format(
            "INSERT INTO Dosar (numar, numar_national, data, data_initiala, id_departament, id_tipcategoriecaz, id_tipstadiuprocesual, id_tipobiectdosar, obiectdosar, automat, data_repartizare, creator) " &
            "SELECT {0}, '{0}/' + CAST(id AS varchar) + '/2026', GETDATE(), GETDATE(), 1, {2}, {1}, 1, N'insolvenţă', 1, GETDATE(), 1 FROM Institutie WHERE curenta = 1 " &
            "SELECT SCOPE_IDENTITY()", numar, stadiu, categorie)))
    End Function

    Private Shared Sub DropDossiers()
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
    End Sub
End Class
