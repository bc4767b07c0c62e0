Imports Xunit

' Page 064 (dosar_statistical_executions.aspx): a dossier's objects, added, modified and deleted,
' and the statistical attributes ticked for each of them.
Public Class ExecutionsStatisticsTests
    Implements IDisposable

    Public Sub New()
        Clean()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Clean()
    End Sub

    ' The dossier's main object (furt, "furt simplu"); returns its id.
    Private Shared Function MainObject(ByVal dossier As Long) As Long
        Return CLng(Db.Scalar("INSERT INTO Dosar_Obiect (id_dosar, id_tipobiectdosar, obiectdosar, principal) VALUES (" & dossier & ", 2, N'furt simplu', 1) SELECT SCOPE_IDENTITY()"))
    End Function

    ' The seed's statistical attribute of the object type furt (2) named name under the one named parent.
    Private Shared Function Attribute(ByVal name As String, ByVal parent As String) As Long
        Return CLng(Db.Scalar("SELECT a.id FROM N_ObjectAttributes a INNER JOIN N_ObjectAttributes p ON p.id = a.ParentAttribute_ID " &
                              "WHERE a.N_TipObiectDosar_ID = 2 AND a.Name = N'" & name & "' AND p.Name = N'" & parent & "'"))
    End Function

    Private Shared Function Page(ByVal dossier As Long) As Browser
        Dim b As Browser = LogIn()
        b.Get("dosar_statistical_executions.aspx?id_dosar=" & dossier)
        Return b
    End Function

    <Fact>
    Public Sub AnObjectsAttributesAreTickedDownToALeafAndSaved()
        Dim id As Long = Dossier(1670)
        Dim obj As Long = MainObject(id)
        Dim damage As Long = Attribute("prejudiciu", "furt (atribute statistice)")
        Dim recovered As Long = Attribute("recuperat", "prejudiciu")
        Dim b As Browser = Page(id)
        Assert.Contains("style=""font-style:italic;"">furt</a>", b.Html)
        b.PostBack("uxJFDossierObjectsGrid$ctl02$uxJFDossierObjectsGridLinkButton", "")
        ' The type's first level is left out: the tree starts from its children.
        Assert.DoesNotContain("(atribute statistice)", b.Html)
        Assert.Contains("recidivă", Net.WebUtility.HtmlDecode(b.Html))
        ' A branch ticked without a leaf of it is refused.
        b.Post("uxJFSaveObjectDetailsButton", "uxAttributesTreeView_cs_0", "on")
        Assert.Contains("prejudiciu: Selectaţi cel puţin un atribut din ultimul nivel al ierarhiei.", Net.WebUtility.HtmlDecode(b.Html))
        Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Dosar_ObiectDetails WHERE id_dosar_obiect = " & obj)))
        ' A leaf ticked ticks its branch; both are saved and the object is closed.
        b.Post("uxJFSaveObjectDetailsButton", "uxAttributesTreeView_cs_0", Nothing, "uxAttributesTreeView_cs_0_0", "on")
        Assert.Contains("Obiectele au fost salvate.", b.Html)
        Assert.Equal(damage & "," & recovered, String.Join(",", Db.Table("SELECT N_ObjectAttribute_ID FROM Dosar_ObiectDetails WHERE id_dosar_obiect = " & obj & " ORDER BY N_ObjectAttribute_ID").Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString())))
        Assert.Equal(True, Db.Scalar("SELECT Closed FROM Dosar_Obiect WHERE id_dosar_obiect = " & obj))
        Assert.Contains("style=""font-weight:bold;"">furt</a>", b.Html)
        ' Opened again, the object shows its ticked attributes.
        b = Page(id)
        b.PostBack("uxJFDossierObjectsGrid$ctl02$uxJFDossierObjectsGridLinkButton", "")
        Assert.Contains("name=""uxAttributesTreeView_cs_0_0"" type=""checkbox"" checked=""checked""", b.Html)
        Assert.Contains("name=""uxAttributesTreeView_cs_0_1"" type=""checkbox"" />", b.Html)
    End Sub

    <Fact>
    Public Sub ASecondaryObjectIsAddedWithItsFamilyViolence()
        Dim id As Long = Dossier(1671, 2)
        Dim b As Browser = Page(id)
        b.PostBack("ddlObject", "", "ddlObject", "1")
        Assert.DoesNotContain("name=""chkFamilyViolence""", b.Html)
        ' Only an object type of family violence asks whether the case is one.
        b.PostBack("ddlObject", "", "ddlObject", "4")
        b.Post("btnAddObject", "chkFamilyViolence", "on", "tbxCompletareObiect", "ordin 16")
        Assert.Contains("Obiectul dosarului a fost adaugat.", b.Html)
        Assert.Equal("4|ordin 16|False|True", String.Join("|", Db.Table("SELECT id_tipobiectdosar, obiectdosar, principal, family_violence FROM Dosar_Obiect WHERE id_dosar = " & id).Rows(0).ItemArray))
        Assert.Contains(">ordin de protecţie</a>", b.Html)
        ' A second object of the same type is refused.
        b.PostBack("ddlObject", "", "ddlObject", "4")
        b.Post("btnAddObject")
        Assert.Contains("Eroare la adaugarea obiectului dosarului.", b.Html)
        Assert.Equal(1, CInt(Db.Scalar("SELECT COUNT(*) FROM Dosar_Obiect WHERE id_dosar = " & id)))
    End Sub

    <Fact>
    Public Sub TheMainObjectIsModifiedAndASecondaryOneModifiedAndDeleted()
        Dim id As Long = Dossier(1672)
        MainObject(id)
        Dim secondary As Long = CLng(Db.Scalar("INSERT INTO Dosar_Obiect (id_dosar, id_tipobiectdosar, obiectdosar, principal) VALUES (" & id & ", 6, N'noaptea', 0) SELECT SCOPE_IDENTITY()"))
        Dim b As Browser = Page(id)
        b.PostBack("uxJFDossierObjectsGrid$ctl03$uxJFDossierObjectsGridLinkButton", "")
        b.Post("btnModifyObject", "tbxCompletareObiect", "noaptea, prin efractie")
        Assert.Contains("Obiectul dosarului a fost modificat.", b.Html)
        Assert.Equal("noaptea, prin efractie", Db.Scalar("SELECT obiectdosar FROM Dosar_Obiect WHERE id_dosar_obiect = " & secondary))
        b.PostBack("uxJFDossierObjectsGrid$ctl03$uxJFDossierObjectsGridLinkButton", "")
        b.Post("btnDeleteObject")
        Assert.Contains("Obiectul dosarului a fost sters.", b.Html)
        Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM Dosar_Obiect WHERE id_dosar_obiect = " & secondary)))
        Assert.Equal(6, CInt(Db.Scalar("SELECT TipObiectDosar FROM SecondaryObjectsDeletionLog WHERE DossierId = " & id)))
        ' The main object can't be deleted; modified, it is the dossier's object.
        b.PostBack("uxJFDossierObjectsGrid$ctl02$uxJFDossierObjectsGridLinkButton", "")
        Assert.Contains("name=""btnDeleteObject"" value=""Şterge"" disabled=""disabled""", b.Html)
        b.Post("btnModifyObject", "tbxCompletareObiect", "furt din buzunare", "chkCuAplicarea13", "on")
        Assert.Contains("Obiectul dosarului a fost modificat.", b.Html)
        Assert.Equal("furt din buzunare|True", String.Join("|", Db.Table("SELECT obiectdosar, obiectdosarart13cp FROM Dosar WHERE id_dosar = " & id).Rows(0).ItemArray))
        Assert.Equal("furt din buzunare", Db.Scalar("SELECT obiectdosar FROM Dosar_Obiect WHERE principal = 1 AND id_dosar = " & id))
    End Sub
End Class
