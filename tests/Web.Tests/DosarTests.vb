Imports System.Data
Imports System.Text.RegularExpressions
Imports Xunit

' The dossier's pages, as a user runs them over HTTP: the creation (054), the search (005),
' the general data (008), the associated (053), related (073) dossiers, the versions (080), the
' responsible judge (050).
' Every dossier a test makes has the completion of object "T9 ..." and is removed after.
Public Class DosarTests

    ' Registers a dossier as the procedure the creation page calls; returns its id.
    Friend Shared Function Dosar(ByVal obiect As String, Optional ByVal departament As Integer = 1, Optional ByVal data As String = Nothing,
                                 Optional ByVal tipobiect As Integer = 1, Optional ByVal numar As String = Nothing, Optional ByVal categorie As Integer = 2) As Long
        Return CLng(Db.Scalar("DECLARE @id bigint, @nr varchar(25), @dep int SET @dep = " & departament & " " &
            "EXEC Dosar_Adauga @id_departament = @dep OUTPUT, @data_dosar = '" & If(data, Date.Today.ToString("dd/MM/yyyy")) & "', " &
            "@id_tipcategoriecaz = " & categorie & ", @Id_StadiuProcesual = 1, @id_tipobiect = " & tipobiect & ", @obiectdosar = N'" & obiect & "', " &
            "@id_user = 1, @id_dosar = @id OUTPUT, @numar_unic_caz_out = @nr OUTPUT, @numar_unic_caz = " & If(numar Is Nothing, "NULL", "'" & numar & "'") & " SELECT @id"))
    End Function

    ' Removes the test's dossiers (completion of object starting with T9), what they hold, their
    ' copies in the archive and the logs of their deletions (reason starting with T9).
    Friend Shared Sub Sterge()
        Const ids As String = "(SELECT id_dosar FROM Dosar WHERE obiectdosar LIKE N'T9%')"
        Const arhiva As String = "(SELECT id_dosar FROM ecris_cdms_arhiva.dbo.Arhiva_Dosar WHERE obiectdosar LIKE N'T9%')"
        Db.Exec("DELETE FROM Document_Flux_Extern WHERE id_document IN (SELECT id_document FROM Document WHERE id_dosar IN " & ids & ") " &
                "DELETE FROM Document WHERE id_dosar IN " & ids & " DELETE FROM Dosar_Obiect WHERE id_dosar IN " & ids & " " &
                "DELETE FROM Dosar_Inclus WHERE id_dosar IN " & ids & " DELETE FROM Dosar_Registru_Unic WHERE id_dosar IN " & ids & " " &
                "DELETE FROM Dosar_Repartizare_Departament WHERE id_dosar IN " & ids & " " &
                "DELETE FROM Dosar_Associated WHERE numar_national IN (SELECT numar_national FROM Dosar WHERE obiectdosar LIKE N'T9%') " &
                "DELETE FROM SecondaryObjectsDeletionLog WHERE DossierId IN " & ids & " " &
                "DELETE FROM Version_History WHERE id_dosar_src IN " & ids & " OR id_dosar_dst IN " & ids & " " &
                "DELETE FROM Sedinta_Dosar WHERE id_dosar IN " & ids & " DELETE FROM Relatie WHERE id_sursa IN " & ids & " " &
                "DELETE FROM Parte_Detalii WHERE id_parte IN (SELECT id_parte FROM Parte WHERE id_dosar IN " & ids & ") DELETE FROM Parte WHERE id_dosar IN " & ids & " " &
                "DELETE FROM Dosar_Registru_Unic WHERE id_dosar IS NULL AND CAST(numar_national AS varchar(10)) + '/2/' + CAST(an AS varchar(4)) IN (SELECT numar_national FROM Dosar_Sters WHERE motiv LIKE N'T9%') " &
                "DELETE FROM Dosar_Sters WHERE motiv LIKE N'T9%' " &
                "DELETE FROM ecris_cdms_arhiva.dbo.Arhiva_Dosar_Obiect WHERE id_dosar IN " & arhiva & " " &
                "DELETE FROM ecris_cdms_arhiva.dbo.Arhiva_Document WHERE id_dosar IN " & arhiva & " " &
                "DELETE FROM ecris_cdms_arhiva.dbo.Arhiva_Dosar_Inclus WHERE id_dosar IN " & arhiva & " " &
                "DELETE FROM ecris_cdms_arhiva.dbo.Arhiva_Dosar WHERE obiectdosar LIKE N'T9%' " &
                "DELETE FROM Dosar WHERE obiectdosar LIKE N'T9%'")
    End Sub

    ' Opens a dossier's general data from the search's result, as a user does.
    Private Shared Function Deschide(ByVal b As Browser, ByVal id As Long) As String
        b.Get("Dosar_cautare.aspx")
        b.Post("btnSearch", "numar_unic_contine", CStr(Db.Scalar("SELECT numar_national FROM Dosar WHERE id_dosar = " & id)))
        Return b.Get(Regex.Match(b.Html, "href=""(dosar_info_generale.aspx\?id_dosar=" & id & ")""").Groups(1).Value)
    End Function

    ' The lists of the general data page that hold nothing chosen (a browser posts none of them).
    Private Shared ReadOnly Liste() As String = {"lstMinoriArestati", Nothing, "lstAltePersAlertabile", Nothing, "lstDepartments", Nothing}

    ' The rows of a query as "a:b,c:d".
    Friend Shared Function Randuri(ByVal sql As String) As String
        Dim rows As New List(Of String)
        For Each r As DataRow In Db.Table(sql).Rows
            rows.Add(String.Join(":", r.ItemArray))
        Next
        Return String.Join(",", rows)
    End Function

    ' Opens the creation form from the menu and chooses the civil matter (the object lists follow).
    Private Shared Function FormularCivil() As Browser
        Dim b As Browser = LogIn("admin")
        b.Get(Regex.Match(b.Get("Default.aspx"), "href=""([^""]*dosar_creare.aspx)""").Groups(1).Value)
        b.PostBack("id_tipcategoriecaz_cnt", "", "id_tipcategoriecaz_cnt", "2", "uiSecondaryObjectsList", Nothing)
        Return b
    End Function

    <Fact>
    Public Sub ClerkRegistersADossier()
        ' A civil dossier at first instance, its main object with a completion, a secondary object,
        ' started by a person's claim; the register gives it the next national number of the year.
        Try
            Dim b As Browser = FormularCivil()
            Assert.Contains(">pretenţii</option>", b.Html)
            b.Post("btnSalveaza", "actiune", "adauga", "id_stadiuprocesual", "1", "id_tipobiect_cnt", "1", "completare_obiect", "T9 contract",
                   "uiSecondaryObjectsList", "3", "id_tipdocument", "3", "tip_sursa", "1", "text_src", "Ion Popescu", "uxNumberOfPersonsText", "3")
            Dim numar As String = Regex.Match(b.Html, "Numărul unic al dosarului este:&nbsp;&nbsp;<font class=mesajGenerareNumarUnic>([^<]*)</font>").Groups(1).Value
            Assert.Contains("saved=1", b.Url)
            Dim d As DataTable = Db.Table("SELECT id_dosar, numar_national, creator, NumberOfParties, id_tipcategoriecaz FROM Dosar WHERE obiectdosar = N'T9 contract'")
            Assert.Equal(1, d.Rows.Count)
            Assert.Equal(numar, d.Rows(0)("numar_national"))
            Assert.Matches("^\d+/2/" & Date.Today.Year & "$", numar)
            Assert.Equal(3, CInt(d.Rows(0)("NumberOfParties")))
            Dim id As Long = CLng(d.Rows(0)("id_dosar"))
            Assert.Equal("1:True,3:False", Randuri("SELECT id_tipobiectdosar, principal FROM Dosar_Obiect WHERE id_dosar = " & id & " ORDER BY id_tipobiectdosar"))
            Assert.Equal("Ion Popescu", Db.Scalar("SELECT f.denumire FROM Document_Flux_Extern f JOIN Document d ON d.id_document = f.id_document WHERE d.genereaza_dosar = 1 AND d.id_dosar = " & id))
            ' The list of the department's dossiers shows it; its link loads it into the form.
            Assert.Contains("<b>" & numar & "</b>", b.Html)
        Finally
            Sterge()
        End Try
    End Sub
    <Fact>
    Public Sub CreationRefusesAnIncompleteOrExistingDossier()
        Try
            Dim existent As String = CStr(Db.Scalar("SELECT numar_national FROM Dosar WHERE id_dosar = " & Dosar("T9 existent")))
            Dim b As Browser = FormularCivil()
            Dim campuri() As String = {"actiune", "adauga", "id_stadiuprocesual", "1", "id_tipdocument", "3", "tip_sursa", "2", "completare_obiect", "T9 refuzat", "uiSecondaryObjectsList", Nothing}
            ' Without an object the dossier is not saved.
            b.Post("btnSalveaza", campuri)
            Assert.Contains("Specificaţi obiectul dosarului.", b.Html)
            ' A national number that is in use already: the procedure's message (50001) is shown.
            b.Post("btnSalveaza", campuri.Concat({"id_tipobiect_cnt", "1", "genereaza_numar_unic", "2", "numar_unic_caz", existent}).ToArray())
            Assert.Contains("Dosarul cu numărul " & existent & " există deja.", b.Html)
            Assert.Contains("Dosarul nu a putut fi creat.", b.Html)
            ' A secondary object the dossier already has (its main one): the object's procedure
            ' refuses it and the whole dossier is rolled back.
            b.Post("btnSalveaza", campuri.Concat({"id_tipobiect_cnt", "1", "genereaza_numar_unic", "1", "uiSecondaryObjectsList", "1"}).ToArray())
            Assert.Contains("SECONDARY OBJECT FAILED TO SAVE", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Dosar WHERE obiectdosar = N'T9 refuzat'")))
        Finally
            Sterge()
        End Try
    End Sub

    <Fact>
    Public Sub RegistrySendsTheDossierItRegistersToADepartment()
        ' With the distribution to departments on (set on the settings page, which renews the
        ' settings the site keeps), the registry (department 1) sends the dossier it registers to
        ' a department that is not a registry, and lists the dossiers it sent.
        Dim admin As New Browser()
        admin.Get("admin/index.aspx") : admin.Post("btnLogin", "utilizator", "admin", "parola", "admin")
        Dim modul As String = CStr(Db.Scalar("SELECT valoare_str FROM Master_Config WHERE nume_parametru = 'are_modul_repartizare_dosare_sectie'"))
        Dim seteaza = Sub(valoare As String)
                          admin.Get("admin/setari_avansate_aplicatie.aspx?nume_parametru=are_modul_repartizare_dosare_sectie")
                          admin.Post("btnModify", "tip", "1", "valoare_int", valoare, "actiune", "modifica")
                      End Sub
        Try
            seteaza("1")
            Dim b As Browser = FormularCivil()
            Assert.Contains("checked=""checked""", Regex.Match(b.Html, "<input[^>]*chbDistributionPerDepartment[^>]*>").Value)
            b.Post("btnSalveaza", "actiune", "adauga", "id_stadiuprocesual", "1", "id_tipobiect_cnt", "1", "completare_obiect", "T9 registratura",
                   "id_tipdocument", "3", "tip_sursa", "2", "uiSecondaryObjectsList", Nothing)
            Assert.Contains("din departamentul:  <font class=mesajGenerareNumarUnic>Secţia penală</font>", b.Html)
            Dim id As String = CStr(Db.Scalar("SELECT id_dosar FROM Dosar WHERE obiectdosar = N'T9 registratura'"))
            Assert.Equal("2", Randuri("SELECT id_departament FROM Dosar WHERE id_dosar = " & id))
            Assert.Equal("2:1:True", Randuri("SELECT id_departament, id_personal, automat FROM Dosar_Repartizare_Departament WHERE id_dosar = " & id))
            Assert.Matches("<b>" & CStr(Db.Scalar("SELECT numar_national FROM Dosar WHERE id_dosar = " & id)) & "</b>[\s\S]*?<td>Secţia penală</td>", b.Html)
        Finally
            seteaza(modul)
            Sterge()
        End Try
    End Sub

    <Fact>
    Public Sub OldFormatNumberInUseIsKeptOnlyWhenConfirmed()
        Try
            Dim an As String = CStr(Date.Today.Year)
            Db.Exec("UPDATE Dosar SET numar_chr = '9901/" & an & "' WHERE id_dosar = " & Dosar("T9 vechi"))
            Dim b As Browser = FormularCivil()
            Dim campuri() As String = {"actiune", "adauga", "id_stadiuprocesual", "1", "id_tipobiect_cnt", "1", "id_tipdocument", "3", "tip_sursa", "2",
                                       "completare_obiect", "T9 numar vechi", "uiSecondaryObjectsList", Nothing}
            ' The old-format number has the dossier's year.
            b.Post("btnSalveaza", campuri.Concat({"numar_chr", "9901/1999"}).ToArray())
            Assert.Contains("Anul din componenţa numărului de dosar diferă de cel din data dosarului.", b.Html)
            ' One another dossier has: the user is asked to keep it, and the dossier is saved once asked.
            b.Post("btnSalveaza", campuri.Concat({"numar_chr", "9901/" & an}).ToArray())
            Assert.Contains("Numărul vechi de dosar există deja.", b.Html)
            Assert.Contains("name=""uxOverrideNumarChar""", b.Html)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Dosar WHERE obiectdosar = N'T9 numar vechi'")))
            b.Post("btnSalveaza", campuri.Concat({"numar_chr", "9901/" & an, "uxOverrideNumarChar", "on"}).ToArray())
            Assert.Contains("saved=1", b.Url)
            Assert.Equal("9901/" & an & ":9901", Randuri("SELECT numar_chr, numar FROM Dosar WHERE obiectdosar = N'T9 numar vechi'"))
        Finally
            Sterge()
        End Try
    End Sub

    <Fact>
    Public Sub SearchFindsDossiersByTheirCriteria()
        Try
            Dim unu As Long = Dosar("T9 cautare unu", data:="02/03/2025")
            Dim doi As Long = Dosar("T9 cautare doi", tipobiect:=3)
            Db.Exec("EXEC Dosar_Obiect_Adauga @id_dosar = " & doi & ", @id_tipobiectdosar = 5")
            Dim numar As String = CStr(Db.Scalar("SELECT numar_national FROM Dosar WHERE id_dosar = " & unu))
            Dim b As Browser = LogIn("admin")
            b.Get("Dosar_cautare.aspx")
            Dim gasite = Function() String.Join(",", Regex.Matches(b.Html, "dosar_info_generale.aspx\?id_dosar=(\d+)").Cast(Of Match).Select(Function(m) m.Groups(1).Value))
            b.Post("btnSearch", "numar_unic_contine", numar)
            Assert.Equal(unu.ToString(), gasite())
            b.Post("btnSearch", "numar_unic_contine", "", "data_dosar_ziua", "2", "data_dosar_luna", "3", "data_dosar_anul", "2025")
            Assert.Equal(unu.ToString(), gasite())
            b.Post("btnSearch", "data_dosar_ziua", "", "data_dosar_luna", "", "data_dosar_anul", "", "obiect", "T9 cautare")
            Assert.Equal(doi & "," & unu, gasite())
            b.Post("btnSearch", "obiect", "", "id_tipobiectsec", "5")
            Assert.Equal(doi.ToString(), gasite())
            ' A dossier associated to one of the filtered department's is listed only when asked for.
            Dim trei As Long = Dosar("T9 asociat")
            Db.Exec("INSERT INTO Dosar_Associated (numar_national, ParentNumarNational, Identical) SELECT numar_national, '" & numar & "', 1 FROM Dosar WHERE id_dosar = " & trei)
            Assert.Contains("Nu există inregistrări", b.Post("btnSearch", "id_tipobiectsec", "0", "obiect", "T9 asociat"))
            b.Post("btnSearch", "chkAssociated", "on")
            Assert.Equal(trei.ToString(), gasite())
            ' Another department's dossiers only when the department filter is taken off.
            Db.Exec("UPDATE Dosar SET id_departament = 2 WHERE id_dosar = " & unu)
            b.Post("btnSearch", "id_tipobiectsec", "0", "obiect", "T9 cautare")
            Assert.Equal(doi.ToString(), gasite())
            b.Post("btnSearch", "id_departament_filter", "0")
            Assert.Equal(doi & "," & unu, gasite())
            Assert.Contains("Nu există inregistrări", b.Post("btnSearch", "obiect", "T9 nimic"))
            ' The quick look-up by unique number from a link.
            b.Get("Dosar_cautare.aspx?mode=1&dunic=" & numar)
            Assert.Equal(unu.ToString(), gasite())
            ' The matter whose objects the penal code sorts offers the code; the lists of objects keep the code's.
            Db.Exec("INSERT INTO N_TipObiectDosar (id_tipobiectdosar, denumire, id_tipcategoriecaz, filtru1) VALUES (9901, N'T9 obiect NCPP', 1, 2)")
            b.Get("Dosar_cautare.aspx")
            b.Post("btnSearch", "id_categorie_caz", "1")
            Assert.Equal(2, Regex.Matches(b.Post("btnSearch", "cbPenalCode", "1"), """9901"">T9 obiect NCPP").Count)
            Assert.DoesNotContain(""">furt calificat", b.Html)
            Assert.DoesNotContain("""9901"">", b.Post("btnSearch", "cbPenalCode", "0"))
            Assert.Equal(2, Regex.Matches(b.Html, """6"">furt calificat").Count)
        Finally
            Db.Exec("DELETE FROM N_TipObiectDosar WHERE id_tipobiectdosar = 9901")
            Sterge()
        End Try
    End Sub
    <Fact>
    Public Sub CreationFormFollowsTheChosenObjects()
        Try
            Dim b As Browser = FormularCivil()
            ' Found by its code, an object of the matter is chosen; another code is not in the list.
            b.Post("btnObjectCauta", "txtObjectId", "99", "uiSecondaryObjectsList", Nothing)
            Assert.Contains("Obiectul cu acest cod nu există în lista materiei.", b.Html)
            b.Post("btnObjectCauta", "txtObjectId", "4", "uiSecondaryObjectsList", Nothing)
            Assert.Contains("<option selected=""selected"" value=""4"">ordin de protecţie</option>", b.Html)
            ' A family-violence object asks whether the dossier is one.
            Dim campuri() As String = {"actiune", "adauga", "id_stadiuprocesual", "1", "id_tipdocument", "3", "tip_sursa", "2", "completare_obiect", "T9 violenta", "uiSecondaryObjectsList", Nothing}
            b.Post("btnSalveaza", campuri)
            Assert.Contains("Specificaţi dacă este violenţă în familie.", b.Html)
            b.Post("btnSalveaza", campuri.Concat({"violent", "ViolentYes"}).ToArray())
            Assert.Equal("4:True", Randuri("SELECT id_tipobiectdosar, family_violence FROM Dosar WHERE obiectdosar = N'T9 violenta'"))
            ' Penal objects under the new code (NCPP) only.
            b = FormularCivil()
            b.PostBack("id_tipcategoriecaz_cnt", "", "id_tipcategoriecaz_cnt", "1", "uiSecondaryObjectsList", Nothing)
            Assert.Contains(">furt calificat</option>", b.Html)
            b.PostBack("cbPenalCode", "", "cbPenalCode", "1", "uiSecondaryObjectsList", Nothing)
            Assert.Contains(">furt</option>", b.Html)
            Assert.DoesNotContain(">furt calificat</option>", b.Html)
        Finally
            Sterge()
        End Try
    End Sub

    <Fact>
    Public Sub DossierFromAnotherCourtKeepsItsSourceAndTheCountThere()
        ' Registered under the national number another court gave: the dossier there, its decision,
        ' and how many dossiers that court has under the number, asked through the transfer
        ' service (the courts of the network answer from their own database).
        Dim adresa As Object = Db.Scalar("SELECT ECRIS_appserver FROM Institutie WHERE id = 4")
        Try
            Db.Exec("UPDATE Institutie SET ECRIS_appserver = (SELECT ECRIS_appserver FROM Institutie WHERE curenta = 1) WHERE id = 4")
            Dim b As Browser = FormularCivil()
            Dim an As String = CStr(Date.Today.Year - 1)
            b.Post("btnSalveaza", "actiune", "adauga", "id_stadiuprocesual", "2", "id_tipobiect_cnt", "1", "id_tipdocument", "3", "completare_obiect", "T9 apel",
                   "tip_sursa", "0", "id_institutie_src", "4", "nr_dosar_src", "7709/4/" & an, "genereaza_numar_unic", "2", "numar_unic_caz", "7709/4/" & an,
                   "data_dosar_anul", an, "data_initiala_dosar_anul", an, "dt_DC_z", "10", "dt_DC_l", "2", "dt_DC_a", an, "sectia_DC", "civilă",
                   "id_tipstadiuprocesual_DC", "1", "numar_decizie_DC", "12", "dt_dec_DC_z", "1", "dt_dec_DC_l", "3", "dt_dec_DC_a", an, "id_tip_decizie_DC", "2",
                   "uiSecondaryObjectsList", Nothing)
            Assert.Contains("saved=1", b.Url)
            Dim id As String = CStr(Db.Scalar("SELECT id_dosar FROM Dosar WHERE obiectdosar = N'T9 apel'"))
            Assert.Equal("7709/4/" & an & ":0", Randuri("SELECT numar_national, CreatedDossiersNumber FROM Dosar WHERE id_dosar = " & id))
            Assert.Equal("7709/4/" & an & ":4:civilă:1:2:12:" & an & "-02-10", Randuri("SELECT numar, id_institutie, sectia, id_tipstadiuprocesual, id_tip_decizie, numar_decizie, " &
                         "CONVERT(varchar(10), data, 120) FROM Dosar_Inclus WHERE id_dosar = " & id))
            ' A source court out of reach: the dossier is registered without the count. It is registered
            ' today, under the year of its source document.
            Db.Exec("UPDATE Institutie SET ECRIS_appserver = NULL WHERE id = 4")
            b = FormularCivil()
            b.Post("btnSalveaza", "actiune", "adauga", "id_stadiuprocesual", "2", "id_tipobiect_cnt", "1", "id_tipdocument", "3", "completare_obiect", "T9 apel 2",
                   "tip_sursa", "0", "id_institutie_src", "4", "nr_dosar_src", "7710/4/" & an, "genereaza_numar_unic", "2", "numar_unic_caz", "7710/4/" & an,
                   "data_document_ziua", "10", "data_document_luna", "2", "data_document_anul", an, "data_initiala_dosar_anul", an, "uiSecondaryObjectsList", Nothing)
            Assert.Contains("saved=1", b.Url)
            Assert.Equal("7710/4/" & an & ":", Randuri("SELECT numar_national, CreatedDossiersNumber FROM Dosar WHERE obiectdosar = N'T9 apel 2'"))
            ' The source court's number must have the court's year.
            b = FormularCivil()
            b.Post("btnSalveaza", "actiune", "adauga", "id_stadiuprocesual", "2", "id_tipobiect_cnt", "1", "id_tipdocument", "3", "tip_sursa", "0",
                   "id_institutie_src", "4", "nr_dosar_src", "x", "uiSecondaryObjectsList", Nothing)
            Assert.Contains("Numărul dosarului sursă introdus nu este în formatul corect.", b.Html)
        Finally
            Db.Exec("UPDATE Institutie SET ECRIS_appserver = " & If(IsDBNull(adresa), "NULL", "'" & CStr(adresa) & "'") & " WHERE id = 4")
            Sterge()
        End Try
    End Sub

    <Fact>
    Public Sub ExistingDossierFillsTheForm()
        Try
            Dim id As Long = Dosar("T9 model", tipobiect:=3)
            Db.Exec("EXEC Dosar_Obiect_Adauga @id_dosar = " & id & ", @id_tipobiectdosar = 5")
            ' One of another matter, which the civil list does not hold.
            Db.Exec("EXEC Dosar_Obiect_Adauga @id_dosar = " & id & ", @id_tipobiectdosar = 6")
            Dim numar As String = CStr(Db.Scalar("SELECT numar_national FROM Dosar WHERE id_dosar = " & id))
            Dim b As Browser = LogIn("admin")
            ' From the list of the department's dossiers, as from a link with its id.
            b.Get("dosar_creare.aspx")
            b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;(CourtsGridView1[^&]*lnkDosar)&#39;,&#39;&#39;\)""><b>" & numar & "</b>").Groups(1).Value, "", "uiSecondaryObjectsList", Nothing)
            For Each html As String In {b.Html, b.Get("dosar_creare.aspx?id_dosar=" & id)}
                Assert.Contains("name=""numar_unic_caz"" value=""" & numar & """", html)
                Assert.Contains("name=""genereaza_numar_unic"" value=""2"" checked", html)
                Assert.Contains("name=""completare_obiect"" value=""T9 model""", html)
                Assert.Contains("<option selected=""selected"" value=""3"">contestaţie la executare</option>", html)
                Assert.Contains("<option selected=""selected"" value=""5"">divorţ</option>", html)
            Next
        Finally
            Sterge()
        End Try
    End Sub

    <Fact>
    Public Sub InsolvencyApplicationReceivesTheDossier()
        ' With the address of the insolvency application set, the creation and the search send a
        ' dossier asked of them (controlvar=1) to its sheet, with the user, session and department.
        Dim admin As New Browser()
        admin.Get("admin/index.aspx")
        admin.Post("btnLogin", "utilizator", "admin", "parola", "admin")
        Dim seteaza = Sub(url As String)
                          admin.Get("admin/setari_avansate_aplicatie.aspx?nume_parametru=url_app_insolventa")
                          admin.Post("btnModify", "tip", "3", "valoare_str", url, "actiune", "modifica")
                      End Sub
        Try
            seteaza("http://127.0.0.1:8099/insolventa")
            Dim b As Browser = LogIn("admin")
            For Each pagina As String In {"dosar_creare.aspx", "Dosar_cautare.aspx"}
                Dim html As String = b.Get(pagina & "?controlvar=1&id_dosar=905")
                Assert.Contains("<form id='postForm' name='postForm' action=""http://127.0.0.1:8099/insolventa/FisaDosar.aspx"" method=post><input type='hidden' name='id_dosar' value=""905""", html)
                Assert.Matches("name='id_sesiune' value='\d+'.*name='id_departament' value='1'", html)
            Next
        Finally
            seteaza("")
        End Try
        Assert.DoesNotContain("postForm", LogIn("admin").Get("dosar_creare.aspx?controlvar=1&id_dosar=905"))
    End Sub

    <Fact>
    Public Sub SearchFindsWordsOfDocumentsAndAttachmentsAndTheProsecutorsNumber()
        Try
            Dim unu As Long = Dosar("T9 cuvinte unu"), doi As Long = Dosar("T9 cuvinte doi"), trei As Long = Dosar("T9 cuvinte trei")
            Db.Exec("INSERT INTO Document (id_dosar, id_departament, id_tipdocument, DocumentContent) VALUES (" & unu & ", 1, 2, CAST(N'Încheiere: contractul T9uzufruct se reziliază' AS varbinary(max))) " &
                    "INSERT INTO Document (id_dosar, id_departament, id_tipdocument) VALUES (" & doi & ", 1, 3) " &
                    "INSERT INTO Attachment (DocumentId, AttachmentName, AttachmentSize, AttachmentContent) SELECT id_document, 'cerere.txt', 20, CAST('cerere T9ipoteca' AS varbinary(max)) FROM Document WHERE id_dosar = " & doi & " " &
                    "INSERT INTO ProsecutorDossiers (id_dosar, ProsecutorNumarNational) VALUES (" & trei & ", '9009/P/2025')")
            Dim b As Browser = LogIn("admin")
            b.Get("Dosar_cautare.aspx")
            Dim gasite = Function() String.Join(",", Regex.Matches(b.Html, "dosar_info_generale.aspx\?id_dosar=(\d+)").Cast(Of Match).Select(Function(m) m.Groups(1).Value))
            ' A word's beginning is enough; its letters' case does not count.
            b.Post("btnSearch", "document_keyword", "t9uzufr")
            Assert.Equal(unu.ToString(), gasite())
            b.Post("btnSearch", "document_keyword", "", "attachment_keyword", "T9ipoteca")
            Assert.Equal(doi.ToString(), gasite())
            b.Post("btnSearch", "attachment_keyword", "", "txtProsecutorNumarNational", "9009/P/2025")
            Assert.Equal(trei.ToString(), gasite())
        Finally
            Db.Exec("DELETE FROM ProsecutorDossiers WHERE ProsecutorNumarNational = '9009/P/2025' " &
                    "DELETE FROM Attachment WHERE DocumentId IN (SELECT id_document FROM Document WHERE id_dosar IN (SELECT id_dosar FROM Dosar WHERE obiectdosar LIKE N'T9%'))")
            Sterge()
        End Try
    End Sub

    <Fact>
    Public Sub SearchFindsPartiesPagesSortsAndClears()
        Try
            Dim ids As New List(Of Long)
            For i As Integer = 1 To 11
                ids.Add(Dosar("T9 pagina " & i))
            Next
            Db.Exec("INSERT INTO Parte (id_dosar, nume, numar_identificare) VALUES (" & ids(3) & ", N'Popescu Ion T9', '1800101000009') " &
                    "INSERT INTO Parte_Detalii (id_parte, pf_nume, pf_prenume) SELECT id_parte, N'Popescu', N'Ion T9' FROM Parte WHERE id_dosar = " & ids(3))
            Dim b As Browser = LogIn("admin")
            b.Get("Dosar_cautare.aspx")
            Dim gasite = Function() Regex.Matches(b.Html, "dosar_info_generale.aspx\?id_dosar=(\d+)").Cast(Of Match).Select(Function(m) CLng(m.Groups(1).Value)).ToList()
            b.Post("btnSearch", "prenume_parte_in_dosar", "Ion T9")
            Assert.Equal({ids(3)}, gasite())
            b.Post("btnSearch", "prenume_parte_in_dosar", "", "numar_identificare", "1800101000009")
            Assert.Equal({ids(3)}, gasite())
            ' Ten a page, the newest first; the next page holds the oldest; sorted by number, from the first page.
            b.Post("btnSearch", "numar_identificare", "", "obiect", "T9 pagina")
            Assert.Equal(Enumerable.Reverse(ids).Take(10), gasite())
            b.PostBack("gvSearchResults", "Page$2")
            Assert.Equal({ids(0)}, gasite())
            b.Post("btnSearch")
            b.PostBack("gvSearchResults", "Sort$numar_national")
            Assert.Equal(ids.OrderBy(Function(id) CStr(Db.Scalar("SELECT numar_national FROM Dosar WHERE id_dosar = " & id)), StringComparer.Ordinal).Take(10), gasite())
            b.Post("btnClear")
            Assert.Empty(gasite())
        Finally
            Sterge()
        End Try
    End Sub

    <Fact>
    Public Sub DossierIsOpenedAndModified()
        ' From the search's result to the general data; the date is read day first.
        Try
            Dim id As Long = Dosar("T9 general")
            Dim b As Browser = LogIn("admin")
            Assert.Contains("value=""T9 general""", Deschide(b, id))
            b.Post("btnDosarModifica", Liste.Concat({"tbxCompletareObiect", "T9 general modificat", "txtNumberOfPersons", "4",
                   "data_dosar_ziua", "5", "data_dosar_luna", "3", "data_dosar_anul", "2025", "data_dosar_ora", "9",
                   "WcDataInitiala$date_z", "4", "WcDataInitiala$date_l", "3", "WcDataInitiala$date_a", "2025", "lstMinoriArestati", "2"}).ToArray())
            Assert.Contains("Informaţiile au fost salvate.", b.Html)
            Assert.Equal("T9 general modificat:4:2025-03-05 09:00:2025-03-04:|2|", Randuri("SELECT obiectdosar, NumberOfParties, CONVERT(varchar(16), data, 120), " &
                         "CONVERT(varchar(10), data_initiala, 120), minori_arestati FROM Dosar WHERE id_dosar = " & id))
            ' The main object follows the dossier's.
            Assert.Equal("T9 general modificat", Db.Scalar("SELECT obiectdosar FROM Dosar_Obiect WHERE principal = 1 AND id_dosar = " & id))
            ' A date after today is refused.
            b.Post("btnDosarModifica", Liste.Concat({"data_dosar_anul", CStr(Date.Today.Year + 1)}).ToArray())
            Assert.Contains("Data specificată de dumneavoastră trebuie să fie mai mică sau egală cu data curentă.", b.Html)
        Finally
            Sterge()
        End Try
    End Sub

    <Fact>
    Public Sub DossierIsArchivedAndFoundInTheArchive()
        Try
            Dim id As Long = Dosar("T9 arhivat")
            Dim b As Browser = LogIn("admin")
            Deschide(b, id)
            b.Post("btnArchivare", Liste)
            Assert.Contains("Nu aţi specificat perioada de arhivare.", b.Html)
            b.Post("btnArchivare", Liste.Concat({"cmbPerioadaArhivare", "5"}).ToArray())
            Assert.EndsWith("/arhivare_dosar_cautare.aspx", b.Url)
            Assert.Equal("5", Randuri("SELECT perioada_arhivare FROM ecris_cdms_arhiva.dbo.Arhiva_Dosar WHERE id_dosar = " & id))
            Assert.NotNull(Db.Scalar("SELECT ArchivingDate FROM Dosar WHERE id_dosar = " & id))
            ' The search in the archive finds it; it is archived once.
            b.Get("Dosar_cautare.aspx")
            b.Post("btnSearch", "obiect", "T9 arhivat", "chbSearchArchive", "on")
            Assert.Contains(">T9 arhivat</td>", b.Html)
            Deschide(b, id)
            b.Post("btnArchivare", Liste.Concat({"cmbPerioadaArhivare", "5"}).ToArray())
            Assert.Contains("Eroare la arhivarea dosarului.Dosarul este deja arhivat.", b.Html)
        Finally
            Sterge()
        End Try
    End Sub

    <Fact>
    Public Sub DossierIsDeletedWithAReasonUnlessHeardOrVersioned()
        Try
            Dim sters As Long = Dosar("T9 sters"), judecat As Long = Dosar("T9 judecat"), versionat As Long = Dosar("T9 versionat")
            Db.Exec("INSERT INTO Sedinta_Dosar (id_sedinta, id_dosar) VALUES (0, " & judecat & ") " &
                    "INSERT INTO Version_History (national_no_firstversion, id_dosar_src) SELECT numar_national, id_dosar FROM Dosar WHERE id_dosar = " & versionat)
            Dim b As Browser = LogIn("admin")
            Deschide(b, sters)
            b.Post("btnStergeDossar", Liste.Concat({"txtMotivulStergerii", "T9 greşeală"}).ToArray())
            Assert.EndsWith("/dosar_creare.aspx", b.Url)
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Dosar WHERE id_dosar = " & sters)))
            Assert.Equal("T9 greşeală:D", Randuri("SELECT motiv, actiune FROM Dosar_Sters WHERE id_dosar = " & sters))
            Deschide(b, judecat)
            b.Post("btnStergeDossar", Liste.Concat({"txtMotivulStergerii", "T9 greşeală"}).ToArray())
            Assert.Contains("Detalii: dosarul are termene de judecată; nu poate fi şters.", b.Html)
            Deschide(b, versionat)
            b.Post("btnStergeDossar", Liste.Concat({"txtMotivulStergerii", "T9 greşeală"}).ToArray())
            Assert.Contains("Dosarul a fost versionat, ştergerea nu este permisă.", b.Html)
            Assert.Equal(2, CInt(Db.Scalar("SELECT COUNT(*) FROM Dosar WHERE id_dosar IN (" & judecat & ", " & versionat & ")")))
        Finally
            Sterge()
        End Try
    End Sub

    <Fact>
    Public Sub SecondaryObjectsAreAddedModifiedAndDeleted()
        Try
            Dim id As Long = Dosar("T9 secundare")
            Dim b As Browser = LogIn("admin")
            Deschide(b, id)
            b.Post("btnAdaugaSecondaryObject", Liste)
            Assert.Contains("Nu se poate adăuga un obiect nou.", b.Html)
            b.Post("btnAdaugaSecondaryObject", Liste.Concat({"WcComboObiectulSec$DropDownList1", "5", "tbxCompletareObiectSecundar", "partaj"}).ToArray())
            Assert.Contains("Obiectul dosarului a fost adaugat.", b.Html)
            Dim obiect As String = Regex.Match(b.Html, "id_dosar_obiect_secondary=(\d+)"">Civil - divorţ</a>").Groups(1).Value
            ' The object loaded from the list; its completion changed.
            b.Get("dosar_info_generale.aspx?id_dosar=" & id & "&id_dosar_obiect_secondary=" & obiect)
            b.Post("btnModificaSecondaryObject", Liste.Concat({"tbxCompletareObiectSecundar", "partaj bunuri"}).ToArray())
            Assert.Contains("Obiectul dosarului a fost modificat.", b.Html)
            Assert.Equal("5:partaj bunuri", Randuri("SELECT id_tipobiectdosar, obiectdosar FROM Dosar_Obiect WHERE id_dosar_obiect = " & obiect))
            ' A search of another object by its code tells when the secondary object's type went out
            ' of use meanwhile (and of the main object's, only the main object's search).
            b.Get("dosar_info_generale.aspx?id_dosar=" & id & "&id_dosar_obiect_secondary=" & obiect)
            Db.Exec("UPDATE N_TipObiectDosar SET activ = 0 WHERE id_tipobiectdosar IN (1, 5)")
            b.Post("btnSecondaryCauta", Liste.Concat({"txtSecondaryObjectId", "3"}).ToArray())
            Db.Exec("UPDATE N_TipObiectDosar SET activ = 1 WHERE id_tipobiectdosar IN (1, 5)")
            Assert.Contains("Inactive obiect: divorţ", b.Html)
            Assert.DoesNotContain("Inactive obiect: pretenţii", b.Html)
            b.Get("dosar_info_generale.aspx?id_dosar=" & id & "&id_dosar_obiect_secondary=" & obiect)
            b.Post("btnStergeSecondaryObject", Liste)
            Assert.Contains("Obiectul dosarului a fost sters.", b.Html)
            Assert.Equal("5", Randuri("SELECT TipObiectDosar FROM SecondaryObjectsDeletionLog WHERE DossierId = " & id))
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Dosar_Obiect WHERE principal = 0 AND id_dosar = " & id)))
        Finally
            Db.Exec("UPDATE N_TipObiectDosar SET activ = 1 WHERE id_tipobiectdosar IN (1, 3, 5)")
            Sterge()
        End Try
    End Sub
    <Fact>
    Public Sub MatterAndPenalCodeChangeTheDossiersObject()
        ' Another matter lists its own objects; the main object found among them by its code is saved
        ' with the dossier and its main object row. Under the matter the code filters by penal code, the
        ' new code (NCPP) keeps the objects marked for it.
        Try
            Dim id As Long = Dosar("T9 materie")
            Db.Exec("INSERT INTO N_TipObiectDosar (id_tipobiectdosar, denumire, id_tipcategoriecaz, filtru1) VALUES (9901, N'T9 obiect NCPP', 1, 2)")
            Dim b As Browser = LogIn("admin")
            Deschide(b, id)
            b.PostBack("WcComboIdCategorieCaz$DropDownList1", "", Liste.Concat({"WcComboIdCategorieCaz$DropDownList1", "1"}).ToArray())
            Assert.Contains(">furt calificat</option>", b.Html)
            Assert.DoesNotContain(">pretenţii</option>", b.Html)
            ' Found by its code among the matter's objects.
            b.Post("btnCauta", Liste.Concat({"txtObjectId", "1"}).ToArray())
            Assert.Contains("Obiectul cu acest cod nu există în lista materiei.", b.Html)
            b.Post("btnCauta", Liste.Concat({"txtObjectId", "6"}).ToArray())
            Assert.Contains("<option selected=""selected"" value=""6"">furt calificat</option>", b.Html)
            b.Post("btnDosarModifica", Liste.Concat({"tbxCompletareObiect", "T9 materie penala"}).ToArray())
            Assert.Contains("Informaţiile au fost salvate.", b.Html)
            Assert.Equal("1:6", Randuri("SELECT id_tipcategoriecaz, id_tipobiectdosar FROM Dosar WHERE id_dosar = " & id))
            Assert.Equal("6:T9 materie penala", Randuri("SELECT id_tipobiectdosar, obiectdosar FROM Dosar_Obiect WHERE principal = 1 AND id_dosar = " & id))
            b.PostBack("WcComboIdCategorieCaz$DropDownList1", "", Liste.Concat({"WcComboIdCategorieCaz$DropDownList1", "1"}).ToArray())
            Assert.Contains(">furt calificat</option>", b.Html)
            b.PostBack("cbPenalCode", "", Liste.Concat({"cbPenalCode", "1"}).ToArray())
            Assert.Contains(">T9 obiect NCPP</option>", b.Html)
            Assert.DoesNotContain(">furt calificat</option>", b.Html)
        Finally
            Sterge()
            Db.Exec("DELETE FROM N_TipObiectDosar WHERE id_tipobiectdosar = 9901")
        End Try
    End Sub

    <Fact>
    Public Sub OtherNumberBoxOpensAnotherDossierOfTheDepartment()
        ' The box over a dossier's pages (132) opens the dossier of the number typed, when it is of
        ' the user's department and the user created it or it is visible.
        Try
            Dim unu As Long = Dosar("T9 alt numar unu"), doi As Long = Dosar("T9 alt numar doi")
            Dim penal As Long = Dosar("T9 alt numar penal", departament:=2), ascuns As Long = Dosar("T9 alt numar ascuns")
            Db.Exec("UPDATE Dosar SET creator = 2, DossierIsVisible = 0 WHERE id_dosar = " & ascuns)
            Dim n = Function(id As Long) CStr(Db.Scalar("SELECT numar_national FROM Dosar WHERE id_dosar = " & id))
            Dim b As Browser = LogIn("admin")
            Assert.Contains("value=""" & n(unu) & """", Deschide(b, unu))
            b.Post("WcAltNrDosar1$btnSearchNrDosar", Liste.Concat({"WcAltNrDosar1$tbxAltNrDosar", n(doi)}).ToArray())
            Assert.EndsWith("/dosar_info_generale.aspx?id_dosar=" & doi, b.Url)
            Assert.Contains("value=""T9 alt numar doi""", b.Html)
            For Each caz In {New With {.nr = "1/1/1900", .mesaj = "Dosar inexistent"}, New With {.nr = n(penal), .mesaj = "Dosar inexistent"},
                             New With {.nr = n(ascuns), .mesaj = "Dosar confidential"}}
                b.Post("WcAltNrDosar1$btnSearchNrDosar", Liste.Concat({"WcAltNrDosar1$tbxAltNrDosar", caz.nr}).ToArray())
                Assert.EndsWith("/dosar_info_generale.aspx?id_dosar=" & doi, b.Url)
                Assert.Contains(">" & caz.mesaj & "</span>", b.Html)
                Assert.Contains("value=""" & n(doi) & """", b.Html)
            Next
        Finally
            Sterge()
        End Try
    End Sub

    <Fact>
    Public Sub AssociatedAndIdenticalDossiersAreListed()
        Try
            Dim unu As Long = Dosar("T9 asociat unu"), doi As Long = Dosar("T9 asociat doi"), trei As Long = Dosar("T9 asociat trei")
            Dim n = Function(id As Long) CStr(Db.Scalar("SELECT numar_national FROM Dosar WHERE id_dosar = " & id))
            Dim b As Browser = LogIn("admin")
            Assert.Contains("Nu există inregistrări", b.Get("associateddossier.aspx?id_dosar=" & unu))
            ' The dossier the second came from at another court is the first; the third is identical.
            Db.Exec("INSERT INTO Dosar_Inclus (id_dosar, numar) VALUES (" & doi & ", '" & n(unu) & "') " &
                    "INSERT INTO Dosar_Associated (numar_national, ParentNumarNational, Identical) VALUES ('" & n(trei) & "', '" & n(unu) & "', 1)")
            b.Get("associateddossier.aspx?id_dosar=" & unu)
            Dim tabel = Function(grid As String) Regex.Match(b.Html, "id=""" & grid & """[\s\S]*?</table>").Value
            Assert.Contains(">" & n(doi) & "</a>", tabel("CourtsGridView1"))
            Assert.DoesNotContain(">" & n(trei) & "</a>", tabel("CourtsGridView1"))
            Assert.Contains(">" & n(trei) & "</a>", tabel("CourtsGridView2"))
            Assert.Contains(">" & n(unu) & "</a>", b.Get("associateddossier.aspx?id_dosar=" & doi))
        Finally
            Sterge()
        End Try
    End Sub

    <Fact>
    Public Sub RelationsAreAddedModifiedAndDeleted()
        Try
            Dim unu As Long = Dosar("T9 relatie unu"), doi As Long = Dosar("T9 relatie doi")
            Dim nr As String = CStr(Db.Scalar("SELECT numar_national FROM Dosar WHERE id_dosar = " & doi))
            Dim b As Browser = LogIn("admin")
            b.Get("dosar_relatie.aspx?id_dosar=" & unu)
            b.Post("btnAdd", "txbNumarDestinatie", "1/1/1900", "txbTipRelatie", "conexare")
            Assert.Contains("Detalii: În baza de date nu există dosarul / lucrarea cu numărul specificat de dvs.", b.Html)
            b.Post("btnAdd", "txbNumarDestinatie", nr, "txbTipRelatie", "conexare", "WcComboWaysOfRelatingDossiers$DropDownList1", "1")
            Assert.Contains("dosar_relatie.aspx?id_dosar=" & unu & "&msg=", b.Url)
            Assert.Equal(doi & ":conexare:1", Randuri("SELECT id_destinatie, tiprelatie, WayOfRelatingDossiers FROM Relatie WHERE id_sursa = " & unu))
            ' The other dossier lists it too; shown from the list, it is modified, then deleted.
            Assert.Contains(">conexare</td>", b.Get("dosar_relatie.aspx?id_dosar=" & doi))
            b.Get("dosar_relatie.aspx?id_dosar=" & unu)
            b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;(gvDosarRelatie[^&]*)&#39;").Groups(1).Value, "")
            Assert.Contains("value=""" & nr & """", b.Html)
            b.Post("btnModify", "txbTipRelatie", "disjungere", "rblTipDestinatie", "1")
            Assert.Equal(":disjungere:1", Randuri("SELECT id_destinatie, tiprelatie, tip_destinatie FROM Relatie WHERE id_sursa = " & unu))
            Assert.Contains(">disjungere</td>", b.Html)
            b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;(gvDosarRelatie[^&]*)&#39;").Groups(1).Value, "")
            b.Post("btnDelete")
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Relatie WHERE id_sursa = " & unu)))
        Finally
            Sterge()
        End Try
    End Sub

    <Fact>
    Public Sub VersionsOfADossierAreListed()
        Try
            Dim prima As Long = Dosar("T9 versiune unu"), aDoua As Long = Dosar("T9 versiune doi")
            Dim nr As String = CStr(Db.Scalar("SELECT numar_national FROM Dosar WHERE id_dosar = " & prima))
            Db.Exec("INSERT INTO Version_History (national_no_firstversion, id_dosar_src, id_dosar_dst, numar_national, DateOfMovement, TypeOfMovement, id_departament_sursa, id_departament_destinatie) " &
                    "VALUES ('" & nr & "', " & prima & ", " & aDoua & ", '" & nr & "', '20250304', N'reinregistrare', 1, 2)")
            Dim b As Browser = LogIn("admin")
            Dim html As String = b.Get("dosar_versions.aspx?id_dosar=" & aDoua)
            Assert.Contains("<td>04/03/2025</td><td>reinregistrare</td><td>&nbsp;</td><td>Secţia I civilă</td><td>Secţia penală</td>", html)
            Assert.Contains("dosar_info_generale.aspx?id_dosar=" & aDoua & """>" & nr & "</a>", b.Get("dosar_versions.aspx?id_dosar=" & prima))
        Finally
            Sterge()
        End Try
    End Sub

    <Fact>
    Public Sub ResponsibleJudgeAndPersonsToAlertAreAssigned()
        Try
            Db.Exec("INSERT INTO Personal (nume, prenume, id_departament, utilizator, parola, id_functie, activ) VALUES (N'Judecător', N'T9', 1, 't9judecator', 'x', 2, 1) " &
                    "INSERT INTO local_personal_cfg (id_personal, id_departament, model) SELECT id_personal, 1, 0 FROM Personal WHERE utilizator = 't9judecator'")
            Dim judecator As String = CStr(Db.Scalar("SELECT id_personal FROM Personal WHERE utilizator = 't9judecator'"))
            Dim unu As Long = Dosar("T9 responsabil unu", categorie:=2, tipobiect:=1), doi As Long = Dosar("T9 responsabil doi", categorie:=2, tipobiect:=1)
            Db.Exec("UPDATE Dosar SET complet_responsabil = 1 WHERE id_dosar IN (" & unu & ", " & doi & ")")
            Dim b As Browser = LogIn("admin")
            b.Get("dosar_asociere_responsabil.aspx")
            b.Post("btnSearch", "numar_unic", "", "lstAltePersAlertabile", Nothing)
            Dim rand As Match = Regex.Match(b.Html, "name='(chk_dosar_\d+)' value='" & unu & "'")
            Assert.True(rand.Success)
            Assert.Contains("value='" & doi & "'", b.Html)
            b.Post("btnAssign", "lstAltePersAlertabile", Nothing)
            Assert.Contains("Selectati persoana responsabila si / sau persoanele alertabile", b.Html)
            b.Post("btnAssign", "id_presedinte", judecator, "lstAltePersAlertabile", "1", rand.Groups(1).Value, CStr(unu))
            Assert.Contains("Asocierea persoanelor la dosare s-a realizat cu succes!", b.Html)
            Assert.Equal(judecator & ":|1|", Randuri("SELECT judecator_responsabil, alte_persoane_alertabile FROM Dosar WHERE id_dosar = " & unu))
            Assert.Equal(":", Randuri("SELECT judecator_responsabil, alte_persoane_alertabile FROM Dosar WHERE id_dosar = " & doi))
            ' The dossiers with a responsible judge, found by the judge.
            b.Post("btnSearch", "responsabil_selectat", "2", "id_responsabil_filter", judecator, "lstAltePersAlertabile", Nothing)
            Assert.Contains("value='" & unu & "'", b.Html)
            Assert.DoesNotContain("value='" & doi & "'", b.Html)
        Finally
            Sterge()
            Db.Exec("DELETE FROM local_personal_cfg WHERE id_personal IN (SELECT id_personal FROM Personal WHERE utilizator = 't9judecator') DELETE FROM Personal WHERE utilizator = 't9judecator'")
        End Try
    End Sub
End Class

' The controls of a dossier object's qualification (056 container, 108 rows) and the solution
' list (117), as the execution's details page (104) holds them for the object of its dossier; the
' dossier and execution are made as the executions' tests make them (number 1691) and removed after.
Public Class DosarObiectControaleTests
    Private Const P As String = "ctl00$ContentPlaceHolder1$"

    ' Opens the execution's qualification tab and the dossier's object in it.
    Private Shared Function Obiect() As Browser
        Dim b As Browser = ExecutionsData.LogIn()
        b.Get("Executions_Details_ncpp.aspx?id_execution=" & ExecutionsData.Execution(ExecutionsData.Dossier(1691), 1))
        b.PostBack(P & "butLeft1", "")
        b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;([^&]*uxJFDossierObjectsGridLinkButton)&#39;").Groups(1).Value, "")
        Return b
    End Function

    <Fact>
    Public Sub QualificationRowsAreAddedSavedAndRemoved()
        Try
            Dim b As Browser = Obiect()
            Const rows As String = P & "uxJFObjectFrameworkDetails$RepeaterAttributeRows$"
            Dim randuri = Function() Regex.Matches(b.Html, "name=""[^""]*(ctl\d+)\$row\$uxAssociationTypeList""").Count
            Assert.Equal(1, randuri())
            ' An association type on the last row adds a row after it.
            b.PostBack(rows & "ctl00$row$uxAssociationTypeList", "", rows & "ctl00$row$uxAssociationTypeList", "1")
            Assert.Equal(2, randuri())
            ' A postback of a row itself raises its event, which asks no change of the rows.
            b.PostBack(rows & "ctl00$row", "")
            Assert.Equal(2, randuri())
            b.Post(P & "uxJFSaveObjectDetailsButton", rows & "ctl00$row$uxArticleTextBox", "229", rows & "ctl00$row$uxAlineatTextBox", "2", rows & "ctl00$row$uxActNormativList", "1",
                   rows & "ctl01$row$uxArticleTextBox", "228", rows & "ctl01$row$uxAlineatTextBox", "1", rows & "ctl01$row$uxActNormativList", "1",
                   P & "uxJFObjectPunishmentPrisonYears", "3", P & "uxJFObjectSolutionTypeFreeTxt_Value", "condamnare")
            Assert.Contains("Detaliile obiectului au fost salvate.", b.Html)
            Const detalii As String = "SELECT Articol, Alineat, N_TypeOfObjectAssociation_ID, RecordIndex FROM Executions_Penal_ObjectDetails WHERE ExecutionObjectID IN " &
                                      "(SELECT id FROM Executions_Penal_Objects WHERE Execution_ID IN (SELECT id_execution FROM Executions_Penal WHERE Dossier_ID IN (SELECT id_dosar FROM Dosar WHERE numar = 1691))) ORDER BY RecordIndex"
            Assert.Equal("229:2:1:1,228:1::2", DosarTests.Randuri(detalii))
            ' The penultimate row taken back to no association removes the last row; saved, it
            ' is deleted.
            b.PostBack(rows & "ctl00$row$uxAssociationTypeList", "", rows & "ctl00$row$uxAssociationTypeList", "0")
            Assert.Equal(1, randuri())
            b.Post(P & "uxJFSaveObjectDetailsButton")
            Assert.Equal("229:2::1", DosarTests.Randuri(detalii))
        Finally
            ExecutionsData.Clean()
        End Try
    End Sub

    <Fact>
    Public Sub SolutionListShowsItsBranchesAndTakesTheChoice()
        Try
            Db.Exec("INSERT INTO N_TipDecizie (id, id_parinte, nume, calea_completa, urma, filtru_rezervat) VALUES (909, 0, N'T9 rezervat', N'T9 rezervat', '|0|909|', 'ICCJ')")
            Dim b As Browser = Obiect()
            Const tree As String = P & "uxJFObjectSolutionTypesList_Value$uxSolutionsTreeView"
            ' The top of the tree: the types kept for every court or for this kind of court.
            Assert.Contains(">Soluţionat</a>", b.Html)
            Assert.Contains(">Amânat</a>", b.Html)
            Assert.DoesNotContain("T9 rezervat", b.Html)
            Assert.DoesNotContain(">Admite</a>", b.Html)
            ' A branch opened is filled from the server (a client callback).
            Dim nod As Match = Regex.Match(b.Html, "TreeView_ToggleExpand \(&#39;[^&]*&#39;,&#39;(\d+)&#39;,&#39;(\d+)&#39;")
            Dim pagina As String = b.Url
            b.Post(Nothing, "__CALLBACKID", tree, "__CALLBACKPARAM", nod.Groups(1).Value & "|" & nod.Groups(2).Value & "|||")
            Assert.Contains(">Admite</a>", b.Html)
            Assert.Contains(">Respinge</a>", b.Html)
            ' A type chosen is the list's value.
            b.Get(pagina)
            b.PostBack(P & "butLeft1", "")
            b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;([^&]*uxJFDossierObjectsGridLinkButton)&#39;").Groups(1).Value, "")
            b.PostBack(tree, Regex.Match(b.Html, "&#39;(sel\|\d+)&#39;\)"">Amânat</a>").Groups(1).Value)
            Assert.Matches("name=""[^""]*uxSelectedValue""[^>]*value=""4""", b.Html)
        Finally
            Db.Exec("DELETE FROM N_TipDecizie WHERE id = 909")
            ExecutionsData.Clean()
        End Try
    End Sub
End Class
