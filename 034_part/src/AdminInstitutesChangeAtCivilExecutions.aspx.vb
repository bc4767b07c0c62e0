' Shows log entries for records added ("A") or modified ("M") through the civil execution case
' screen, for a month or day the administrator picks. Page_Load runs the admin security check and,
' on the first request only, fills the month and year lists. The filter button checks that the
' date exists before binding. Paging and sorting rebind the same query. GridDatabind builds the
' query from the controls' current values each time.
Imports ECRIS.Court.BusinessLayer
Imports ECRIS.Court.Controls
Imports System.Data
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text

Partial Class AdminInstitutesChangeAtCivilExecutions
    Inherits PageBase
    Implements IRequiresSessionState

    Private zile_start
    Private zile_stop
    Private eroare
    ''' <summary>
    ''' These hold the filter parts set by the filter button. GridDatabind reads the controls again
    ''' rather than these fields.
    ''' </summary>
    Private _day As String = 0
    Private _month As Integer = 0
    Private _year As Integer = 0

    ''' <summary>
    ''' Returns the profile of the current HTTP context, hiding the base page's member of the same
    ''' name.
    ''' </summary>
    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return HttpContext.Current.Profile
        End Get
    End Property

    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return HttpContext.Current.ApplicationInstance
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The administration's check and log of the request, as its lost markup made them.
        str_date = GetDataAsStringForLogInfo() : LoadAdminSecurity() : CheckAdminSecurity()
        If Not IsPostBack Then
            PopulateDropDownList()
        End If
    End Sub

    Protected Sub btnFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFilter.Click
        Try
            _day = String.Empty
            ' The list texts are zero-padded numbers such as "03", so CInt gives 3.
            _year = CInt(ddlYear.SelectedItem.Text)
            _month = CInt(ddlMonth.SelectedItem.Text)
            If Not Trim(txtDay.Text).Equals(String.Empty) Then
                Try
                    Dim _time As Date
                    _day = Integer.Parse(Trim(txtDay.Text))
                    ' Building the Date only checks the value. A day of 31 in month 02 throws and
                    ' shows the error message instead of binding.
                    _time = New Date(_year, _month, _day)
                Catch ex As Exception
                    mpMessage.ErrorMessage = "Data este incorectă"
                    Return
                End Try
            End If
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Rebinds with the month, year and day box as they stand now. The day box is read again
    ''' without the check the filter button makes.
    ''' </summary>
    Protected Sub CourtsGridView1_PageIndexChanging(sender As Object, e As System.Web.UI.WebControls.GridViewPageEventArgs)
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Protected Sub CourtsGridView1_Sorting(sender As Object, e As System.Web.UI.WebControls.GridViewSortEventArgs)
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    Private Sub GridDatabind()
        Dim sSQL As New StringBuilder()
        sSQL.Append("SELECT ")
        sSQL.Append("	v_Personal.nume, v_Personal.prenume, ")
        sSQL.Append("	L.data, ")
        sSQL.Append("	L.ip, ")
        ' Cuts out the text that follows "&birou_executor=" in L.date, up to the next '&'.
        ' PATINDEX gives the 1-based start of that 16-character marker, so +16 points just past
        ' '='. For "a=1&birou_executor=AB&c=2", the marker starts at 4, so the cut starts at 20.
        ' The '&' is at 2 in the remainder "B&c=2", which gives "AB".
        sSQL.Append("	replace(SUBSTRING( ")
        sSQL.Append("		L.date, ")
        sSQL.Append("		PATINDEX('%&birou_executor=%', L.date) + 16, ")
        sSQL.Append("		PATINDEX('%&%', RIGHT( convert(varchar(1000),L.date), LEN(convert(varchar(1000),L.date)) - PATINDEX('%&birou_executor=%', L.date) - 16)) ")
        sSQL.Append("	),'&','') as denumire, ")
        sSQL.Append("	v_Dosar.numar_national, ")
        sSQL.Append("	L.actiune ")
        sSQL.Append("FROM ecris_log.dbo.LogCdms L ")
        sSQL.Append("	INNER JOIN v_Dosar on L.id_dosar = v_Dosar.id_dosar ")
        sSQL.Append("	INNER JOIN v_Personal on L.id_utilizator = v_Personal.id_personal ")
        sSQL.Append("	INNER JOIN v_Local_Interfaces on L.id_local_interfaces = v_Local_Interfaces.id ")
        sSQL.Append("WHERE ")
        sSQL.Append("	(L.actiune = 'A' or L.actiune = 'M') ")
        sSQL.Append("	and v_Local_Interfaces.fisiere_asoc like '%dosar_executare_civila.aspx%' ")
        sSQL.Append("	and L.date like '%&denumire=%' ")

        _day = txtDay.Text
        ' An empty box or "0" means the whole month of the chosen year.
        If Not String.IsNullOrEmpty(_day) AndAlso Not _day.Trim() = "0" Then
            ' The text is parsed to an Integer, so only its numeric value reaches the SQL text.
            Dim dayNumber As Integer = Integer.Parse(_day.Trim())
            sSQL.Append("	and day(L.data) = " & dayNumber.ToString())
        End If
        sSQL.Append("	and month(L.data) = " & CInt(ddlMonth.SelectedValue) & " and year(L.data) = " & CInt(ddlYear.SelectedValue) & " ")

        sSQL.Append("	ORDER BY L.[data] desc ")
        ' Keeps the final query text in session under "dataSetExport", so the latest filter
        ' outlives this request.
        Session("dataSetExport") = sSQL.ToString()

        CourtsGridView1.DataSource = SqlHelper.ExecuteDataset(ConnectionStr, Data.CommandType.Text, sSQL.ToString())
        CourtsGridView1.DataBind()
    End Sub

    Private Sub PopulateDropDownList()
        Dim itemToAdd As ListItem
        For i As Integer = 1 To 12
            ' Value and text are both two-digit, so SelectedValue = Month(Now).ToString("00")
            ' matches an item.
            itemToAdd = New ListItem(i.ToString("00"), i.ToString("00"))
            ddlMonth.Items.Add(itemToAdd)
        Next

        ddlMonth.SelectedValue = Month(Now).ToString("00")

        ' Years run from 2000 up to the current year. The current year is selected by its
        ' four-digit text.
        For yearNumber As Integer = 2000 To Year(Now)
            itemToAdd = New ListItem(yearNumber.ToString("0000"), yearNumber.ToString("0000"))
            ddlYear.Items.Add(itemToAdd)
        Next
        ddlYear.SelectedValue = Year(Now)
    End Sub

    Private Sub SynchronizeLog()
        ' Runs the "SyncronizeLog" stored procedure on ConnectionString, while the grid query uses
        ' ConnectionStr.
        SqlHelper.ExecuteNonQuery(ConnectionString, Data.CommandType.StoredProcedure, "SyncronizeLog")
    End Sub

    Private Sub PopulateLastUpdated()
        Dim _SQL As String = "SELECT MAX(last_date) FROM ecris_log.dbo.ArchiveInfo"
        ' MAX gives the latest last_date in ArchiveInfo. The label is set only when a value comes
        ' back.
        Dim dtSqlresult As Date? = SqlHelper.ExecuteScalar(ConnectionString, Data.CommandType.Text, _SQL)
        If dtSqlresult.HasValue Then
            ltrLastUpdated.Text = " Data ultimei sincronizări: <b>" & dtSqlresult.ToString() & "</b>"
        End If
    End Sub

End Class
