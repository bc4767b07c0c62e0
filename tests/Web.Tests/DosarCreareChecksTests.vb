Imports Xunit

' The dossier's creation (054) as a new user met it: a day the month does not have, and
' the page opened by its address by the clerk, who has no right on it, as the other pages of the
' menus that checked nothing.
Public Class DosarCreareChecksTests

    <Fact>
    Public Sub CreationRefusesADayTheMonthLacksAndAUserWithoutTheRight()
        Try
            Dim b As Browser = LogIn("admin")
            b.Get("dosar_creare.aspx")
            b.PostBack("id_tipcategoriecaz_cnt", "", "id_tipcategoriecaz_cnt", "2", "uiSecondaryObjectsList", Nothing)
            b.Post("btnSalveaza", "actiune", "adauga", "data_dosar_ziua", "31", "data_dosar_luna", "2", "id_stadiuprocesual", "1", "id_tipobiect_cnt", "1",
                   "completare_obiect", "T9 31 februarie", "id_tipdocument", "3", "tip_sursa", "2", "uiSecondaryObjectsList", Nothing,
                   "numar_decizie_DC", "D'12", "numar_ordonata_val_DC", "O'7")
            Assert.Contains("Data specificată de dumneavoastră pentru dosar este incorectă.", b.Html)
            Assert.Contains("name=""data_dosar_ziua"" value=""31""", b.Html)
            Assert.Contains("name=""numar_decizie_DC"" value='D&#39;12'", b.Html)
            Assert.Contains("name=""numar_ordonata_val_DC"" value='O&#39;7'", b.Html)
            Assert.Contains("Nu aveţi permisiunea de a accesa această interfaţă", LogIn("grefier").Get("dosar_creare.aspx"))
            Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Dosar WHERE obiectdosar LIKE N'T9%'")))
        Finally
            DosarTests.Sterge()
        End Try
    End Sub

    <Fact>
    Public Sub MenuPagesRefuseTheClerkWithoutTheRight()
        ' A page of the main menu (the rights of its interface) and one of the administration's
        ' (its user only), opened by their address.
        Dim b As Browser = LogIn("grefier")
        Assert.Contains("Nu aveţi permisiunea de a accesa această interfaţă", b.Get("istoric_repartizare_dosare.aspx"))
        b.Get("admin/departamente.aspx")
        Assert.EndsWith("/admin/index.aspx", b.Url)
    End Sub
End Class
