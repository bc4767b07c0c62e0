' Shows three alert grids: the department's hearings more than a day old that still have no
' solution, the department's suspended cases with 90 or fewer remaining suspension days, and
' prisoner movement notifications from the last 72 hours. OnInit ties each grid to its own
' GridBinder. When a grid needs data, its binder raises NewGridData, and the handler returns a
' GridState holding the connection string, query text, field list and default sort. Each region
' also has a Bind method that runs a matching query and binds the DataSet straight to the grid.
Imports System.Configuration
Imports System.Web.UI
Imports ECRIS.Court.BusinessLogic.Misc
Imports ECRIS.Court.BusinessLogic

Public Class Alerts
    Inherits CommonPage
    Implements System.Web.SessionState.IRequiresSessionState


    Protected WithEvents ScriptManager1 As System.Web.UI.ScriptManager
    Protected WithEvents UpdateProgress1 As System.Web.UI.UpdateProgress
    Protected WithEvents CourtsGridView1 As EcrisControl.NewCourtGridView
    Protected WithEvents FirstGridPanel As System.Web.UI.UpdatePanel
    Protected WithEvents CourtsGridView2 As EcrisControl.NewCourtGridView
    Protected WithEvents UpdatePanel2 As System.Web.UI.UpdatePanel
    Protected WithEvents GridPersonMovements As EcrisControl.NewCourtGridView
    Protected WithEvents PanelPersonMovements As System.Web.UI.UpdatePanel
    ''' <summary>
    ''' The three binders are paired one-to-one with the grids above and are built in OnInit, so
    ''' they are Nothing before Init.
    ''' </summary>
    Protected gbFirst As EcrisControl.GridBinder
    Protected gbSecond As EcrisControl.GridBinder
    Protected gbThird As EcrisControl.GridBinder

#Region " Web Form Designer Generated Code "

    Private components As System.ComponentModel.Container

    ''' <summary>
    ''' The returned Context.Profile is narrowed to DefaultProfile, and ApplicationInstance is
    ''' narrowed to the generated global_asax type.
    ''' </summary>
    Protected ReadOnly Property Profile As System.Web.Profile.DefaultProfile
        Get
            Return Context.Profile
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance As ASP.global_asax
        Get
            Return Context.ApplicationInstance
        End Get
    End Property

#End Region

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Not IsPostBack Then
        End If
    End Sub

    ''' <summary>
    ''' All binders are created with the shared components container, so they are disposed along
    ''' with it.
    ''' </summary>
    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        components = New System.ComponentModel.Container
        gbFirst = New EcrisControl.GridBinder(components)
        gbFirst.Grid = CourtsGridView1
        gbFirst.Page = Me
        ' At run time the page is the ASP.NET-generated subclass, so BaseType resolves to this
        ' class. Each grid therefore gets its own session key, and that key is shared by every
        ' request to this page.
        gbFirst.SessionKey = "gbFirst_" & Me.GetType().BaseType.ToString()
        AddHandler gbFirst.NewGridData, AddressOf gbFirst_GetNewGridData

        gbSecond = New EcrisControl.GridBinder(components)
        gbSecond.Grid = CourtsGridView2
        gbSecond.Page = Me
        gbSecond.SessionKey = "gbSecond_" & Me.GetType().BaseType.ToString()
        AddHandler gbSecond.NewGridData, AddressOf gbSecond_GetNewGridData

        gbThird = New EcrisControl.GridBinder(components)
        gbThird.Grid = GridPersonMovements
        gbThird.Page = Me
        gbThird.SessionKey = "gbThird_" & Me.GetType().BaseType.ToString()
        AddHandler gbThird.NewGridData, AddressOf gbThird_GetNewGridData

        ' The base OnInit is called last, so Init handlers already find all three binders wired.
        MyBase.OnInit(e)
    End Sub


#Region "Alerts For Delayed Hearings"
    Protected Sub BindFirstGrid()
        Dim oSQL_sql As New CSQL_sql(Me)
        oSQL_sql.AddIntAsID("id_departament", Department_id)
#Disable Warning BC42016 ' Conversion from string to integer type implicitly.
        ' NumarNumber is the text before the first slash and NumarYear the text after the last
        ' slash. For example, "123/45/2020" gives "123" and "2020". Both assume at least one
        ' slash. DATEDIFF counts day boundaries, so a hearing two days ago yields 2 and is listed,
        ' while yesterday's yields 1 and is not.
        oSQL_sql.Open("SELECT v_Dosar_Lista.id_dosar,v_Dosar_Lista.numar_national,v_Sedinta_Dosar.data, v_Dosar_Lista.tipstadiuprocesual,v_Dosar_Lista.obiectdosar,  substring(v_Dosar_Lista.numar_national,1,CHARINDEX('/',v_Dosar_Lista.numar_national)-1) as NumarNumber, REVERSE(substring(REVERSE(v_Dosar_Lista.numar_national),1,CHARINDEX('/',REVERSE(v_Dosar_Lista.numar_national))-1)) as NumarYear, DATEDIFF(d,v_Sedinta_Dosar.data,getDate()) AS DelayedDays FROM v_Sedinta_Dosar, v_Dosar_Lista WHERE v_Sedinta_Dosar.id_dosar = v_Dosar_Lista.id_dosar AND DATEDIFF(d,v_Sedinta_Dosar.data,getDate()) > 1 AND v_Dosar_Lista.id_departament = @id_departament AND dbo.HasSolution(v_Sedinta_Dosar.id_sedinta, v_Sedinta_Dosar.id_dosar) = 0 ORDER BY v_Sedinta_Dosar.data DESC, v_Sedinta_Dosar.id_dosar DESC")
#Enable Warning BC42016 ' Conversion from string to integer type implicitly.

        Me.CourtsGridView1.DataSource = oSQL_sql.GetDataSet
        Me.CourtsGridView1.DataBind()
    End Sub


    ''' <summary>
    ''' Unlike BindFirstGrid, this reads precomputed columns from v_AlertsWithoutSolution. The
    ''' department id is concatenated into the text rather than passed as a parameter.
    ''' </summary>
    Protected Function gbFirst_GetNewGridData(ByVal sender As Object, ByVal e As System.EventArgs) As DataFetcher.GridState
        ' The HearingSolutionStartDateAlert setting is inserted as a quoted literal, so only
        ' hearings after that date appear. If the key is absent, AppSettings returns Nothing and
        ' ToString throws.
        Dim SQL = "select id_dosar, numar_national, data, tipstadiuprocesual, obiectdosar, NumarNumber, NumarYear, DelayedDays " & _
            " FROM dbo.v_AlertsWithoutSolution WHERE id_departament = " & Utilities.Department_id & " AND data > '" & System.Configuration.ConfigurationManager.AppSettings("HearingSolutionStartDateAlert").ToString() & "'"
        ' The field names go to GridState with the query. This list includes id_sedinta, which the
        ' select list does not return.
        Dim fields As String() = {"id_dosar", "id_sedinta"}

        Return New DataFetcher.GridState(ConnectionString, SQL, fields) _
        With {.SortExpression = " data DESC, id_dosar DESC"}

    End Function

#End Region

#Region "Alerts for Suspended cases"


    Protected Sub BindSecondGridGrid()
        Dim oSQL_sql As New CSQL_sql(Me)
        oSQL_sql.AddIntAsID("id_departament", Department_id)
        ' The same number and year split as in the first grid is applied here. Rows are ordered so
        ' the cases closest to the end of their suspension come first.
        oSQL_sql.Open("SELECT numar_national, id_dosar, data_pronuntare, RemainingSuspensionDays, substring(numar_national,1,CHARINDEX('/',numar_national)-1) as NumarNumber, REVERSE(substring(REVERSE(numar_national),1,CHARINDEX('/',REVERSE(numar_national))-1)) as NumarYear FROM v_Dosar_Suspended WHERE (id_departament = @id_departament) AND RemainingSuspensionDays <= 90 ORDER BY RemainingSuspensionDays ASC")
        Me.CourtsGridView2.DataSource = oSQL_sql.GetDataSet
        Me.CourtsGridView2.DataBind()
    End Sub

    Protected Function gbSecond_GetNewGridData(ByVal sender As Object, ByVal e As System.EventArgs) As DataFetcher.GridState
        Dim SQL = "SELECT numar_national, id_dosar, data_pronuntare, RemainingSuspensionDays, substring(numar_national,1,CHARINDEX('/',numar_national)-1) as NumarNumber, REVERSE(substring(REVERSE(numar_national),1,CHARINDEX('/',REVERSE(numar_national))-1)) as NumarYear FROM v_Dosar_Suspended WHERE (id_departament = " _
            & Utilities.Department_id & ") AND RemainingSuspensionDays <= 90"
        Dim fields As String() = {"id_dosar"}

        ' ORDER BY is left out of the query text, and the sort comes only from SortExpression.
        Return New DataFetcher.GridState(ConnectionString, SQL, fields) With {.SortExpression = " RemainingSuspensionDays ASC"}

    End Function


#End Region

#Region "Instiintare cu privire la miscarea inculpatului"
    ''' <summary>
    ''' The person movement query has no department filter, so every department sees the same
    ''' notifications.
    ''' </summary>
    Protected Sub BindPersonMovements()
        Dim oConnectionString As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        ' The connection string is read from the "ConnectionString" config entry, and SqlHelper
        ' runs the command as plain text. DATEDIFF in hours keeps transfers within the last 72
        ' hour boundaries.
        Dim ds As DataSet = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteDataset(oConnectionString, CommandType.Text, "select * from v_NotificationAboutPrisonerMovement where DATEDIFF(hh, dtTransferDate, getDate()) <= 72 order by dtTransferDate desc")
        Me.GridPersonMovements.DataSource = ds
        Me.GridPersonMovements.DataBind()
    End Sub

    Protected Function gbThird_GetNewGridData(ByVal sender As Object, ByVal e As System.EventArgs) As DataFetcher.GridState
        Dim SQL = "select * from v_NotificationAboutPrisonerMovement where DATEDIFF(hh, dtTransferDate, getDate()) <= 72"
        Dim fields As String() = {"Notification_id"}

        Return New DataFetcher.GridState(ConnectionString, SQL, fields) With {.SortExpression = " dtTransferDate desc"}

    End Function
#End Region


    ''' <summary>
    ''' The query text reads five columns from v_NotificationAboutExpiredAlerting, with no
    ''' department filter or ordering.
    ''' </summary>
    Private ReadOnly ExpiredAlerting_SQL As String = "SELECT " & _
    "Obiect_Dosar,data,id_dosar,tipstadiuprocesual,numar_national " & _
    "FROM v_NotificationAboutExpiredAlerting"

End Class
