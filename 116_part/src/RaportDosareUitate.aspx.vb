' Builds a report of the session department's cases whose recommended date has already passed,
' showing panel, presiding judge, stage and object for each case. Page_Load fills the judge and
' panel drop-downs on the first request and runs the search once. After that, the search button,
' paging and sorting all rebuild the same query from the current filter controls through
' GridDatabind. Each run binds one DataSet to both the screen grid and the print grid. The print
' and back buttons only swap which panel is visible.
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports ECRIS.Court
Imports ECRIS.Court.Components
Imports System.String
Imports System.Web.UI.WebControls
Imports Microsoft.ApplicationBlocks.Data


Partial Class RaportDosareUitate
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' A new page instance serves each request, so this flag starts False every time and holds True
    ''' only for the request in which btnPrint_Click runs.
    ''' </summary>
    Protected _PrintMode As Boolean = False

#Region "Properties"

    ''' <summary>
    ''' Exposes the context profile and application instance as their typed forms, hiding the base
    ''' members of the same name.
    ''' </summary>
    Protected Overloads ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected Overloads ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Starts from a fixed query limited to the session department and to past recommended dates.
    ''' It then appends one AND clause and one parameter for each filter that is set, and binds the
    ''' result to both grids.
    ''' </summary>
    Private Sub GridDatabind()
        Dim sql As String
        Dim parameters As New List(Of SqlParameter)

        ' DISTINCT collapses the repeated rows that the left joins to ComunicariPrealabileVersiune
        ' and sedinta_dosar give when a case has several matching rows there.
        sql = "select distinct d.automat, " & _
                    "cmp.nume NumeComplet, " & _
                    "da.RecommendedDate, " & _
                    "p.functie + ' ' + p.nume + ' ' + p.prenume PresedinteDosar, " & _
                    "d.id_dosar, d.numar_national, dpt.nume NumeDepartament , " & _
                    "d.data, tip.nume TipStadiu,obj.denumire DenumireObiect " & _
                    "from v_dosar_informatii_complete d " & _
                    "inner join dosarealocatecomplet da on d.id_dosar=da.dosarid " & _
                    "left outer join v_Personal_Informatii_Complete p on p.id_personal=da.JudgeId " & _
                    "left outer join ComunicariPrealabileVersiune cp on da.DosarId=cp.id_dosar " & _
                    "left outer join sedinta_dosar s_d on s_d.id_dosar=da.DosarId " & _
                    "inner join complet cmp on cmp.id_complet=da.completid " & _
                    "inner join Departament dpt on d.id_departament=dpt.id_departament " & _
                    "inner join N_TipStadiuProcesual tip on d.id_tipstadiuprocesual = tip.id " & _
                    "inner join N_TipObiectDosar obj on d.id_tipobiectdosar=obj.id_tipobiectdosar " & _
                    " where data_recomandata<getdate() and d.id_departament=@id_departament"
        parameters.Add(New SqlParameter("@id_departament", Session("id_departament")))

        Dim id_judecator, id_complet As Object

        id_judecator = id_presedinte.SelectedValue
        ' "0" is the value of the placeholder rows bound in Page_Load and CompletBind, so leaving
        ' a list on its placeholder adds no judge or panel filter.
        If Not (String.IsNullOrEmpty(id_judecator)) And id_judecator <> "0" Then
            sql = sql + " and da.JudgeId = @JudgeId"
            parameters.Add(New SqlParameter("@JudgeId", id_judecator))
        End If

        id_complet = Me.id_complet.SelectedValue
        If Not (String.IsNullOrEmpty(id_complet)) And id_complet <> "0" Then
            sql = sql + " and da.CompletId = @CompletId"
            parameters.Add(New SqlParameter("@CompletId", id_complet))
        End If

        ' Because cp is left joined, testing its key for null keeps only cases with no row at all
        ' in ComunicariPrealabileVersiune. The check on s_d below does the same for hearings.
        If chkLipsaComunicare.Checked Then
            sql = sql + " and cp.id_comunicare_prealabila_versiune is null "
        End If
        If chkLipsaTermen.Checked Then
            sql = sql + " and s_d.id_sedinta is null "
        End If

        If (dpRepartizareDateFrom.isValid And Not dpRepartizareDateFrom.isEmpty) Then
            ' Style 103 reads the text as day/month/year, and appending midnight makes the whole
            ' start day count.
            sql += " AND da.RecommendedDate  >= CONVERT(DATETIME, @DateFrom + ' 00:00:00.000', 103) "
            parameters.Add(New SqlParameter("@DateFrom", dpRepartizareDateFrom.sDate))
        Else
            ' A bad or empty entry is blanked, so the box shows that no lower bound was applied.
            dpRepartizareDateFrom.sDate = ""
        End If

        If dpRepartizareDateTo.isValid And Not dpRepartizareDateTo.isEmpty Then
            ' .997 is the last time SQL Server's datetime type can hold within a day; .999 would
            ' round up to the next midnight and take in that day too.
            sql += " AND da.RecommendedDate   <= CONVERT(DATETIME, @DateTo + ' 23:59:59.997', 103) "
            parameters.Add(New SqlParameter("@DateTo", dpRepartizareDateTo.sDate))
        Else
            dpRepartizareDateTo.sDate = ""
        End If

        Dim resultsDataSet As DataSet
        resultsDataSet = New DataSet

        resultsDataSet = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sql, parameters.ToArray())

        gvSearchResults.EmptyDataText = "Nu există inregistrări care să respecte condiţiile specificate."
        gvSearchResults.DataSource = resultsDataSet
        gvSearchResults.DataBind()

        ' The print grid takes the same DataSet, so the print view always matches the last search.
        gvPrint.DataSource = resultsDataSet
        gvPrint.DataBind()

    End Sub


    ''' <summary>
    ''' Both this handler and the sorting handler only rerun the query with the current filters;
    ''' neither reads its event arguments. Errors are shown in mpMessage instead of propagating.
    ''' </summary>
    Protected Sub gvSearchResults_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs)
        Try
            GridDatabind()

        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub btnSearch_Click(sender As Object, e As System.EventArgs)
        Try

            gvSearchResults.Visible = True
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub gvSearchResults_Sorting(sender As Object, e As System.Web.UI.WebControls.GridViewSortEventArgs)
        Try
            GridDatabind()

        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Private Sub CompletBind()

        ' Lists only panels that have cases allocated in the session department, plus a
        ' placeholder row with id 0 meaning any panel.
        id_complet.DataSource = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, _
                                                      "SELECT 0 As id_complet, '-- Alegeţi din listă --' As nume_complet UNION " & _
                                                      "SELECT DISTINCT " & _
                                                      "c.id_complet, " & _
                                                      "c.nume as nume_complet " & _
                                                      "FROM DosareAlocatecomplet a inner join Complet c on a.CompletId=c.id_complet inner join Dosar d on a.DosarId=d.id_dosar " & _
                                                      "WHERE d.id_departament =@id_departament " & _
                                                      "ORDER BY nume_complet", _
                                                      New SqlParameter("@id_departament", Session("id_departament")))

        id_complet.DataTextField = "nume_complet"
        id_complet.DataValueField = "id_complet"
        id_complet.DataBind()

    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The rights check its lost markup ran, as the menu's other pages make it.
        libSecurity_load() : libSecurity_check()
        If Not IsPostBack Then

            ' The "all judges" placeholder gets id 0 and id_functie 100, so the descending sort
            ' puts it above any position with a lower id. The list holds active personnel marked
            ' as sitting on a panel.
            str_sql = "SELECT 0 as id_personal, 'Toti judecatorii' as persoana, 100 As id_functie " & _
                          "UNION " & _
                          "SELECT id_personal,(functie + ' - ' + nume + ' ' + prenume) as persoana, id_functie " & _
                            "FROM v_Personal_Informatii_Complete NOLOCK " & _
                            "WHERE in_complet = 1 AND activ=1 " & _
                            "ORDER by id_functie desc, persoana"

            Dim res_dataset As DataSet = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, str_sql)
            id_presedinte.DataSource = res_dataset
            id_presedinte.DataValueField = "id_personal"
            id_presedinte.DataTextField = "persoana"
            id_presedinte.DataBind()

            CompletBind()

            ' Runs the report once with every filter at its default, so the list is shown on first
            ' load without a search click.
            GridDatabind()


        End If

    End Sub


    ''' <summary>
    ''' Restores the menu and search panel and hides the print panel, undoing btnPrint_Click.
    ''' </summary>
    Protected Sub btnBack_Click(ByVal sender As Object, ByVal e As EventArgs)
        _PrintMode = False
        uxMainMenu.Visible = True
        pnlNormal.Visible = True
        pnlPrint.Visible = False


    End Sub

    ''' <summary>
    ''' Runs no new query; it shows pnlPrint with gvPrint as bound by the most recent GridDatabind
    ''' call.
    ''' </summary>
    Protected Sub btnPrint_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try

            _PrintMode = True

            uxMainMenu.Visible = False
            pnlNormal.Visible = False
            pnlPrint.Visible = True
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub



End Class
