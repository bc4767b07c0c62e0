' Lets an administrator search audit log rows, read either from the current log table or from a
' monthly archive table whose name is built from a four-digit year and a month. Page_Load wires
' client scripts that keep the two date modes exclusive. On the first request it also fills the
' filter lists, the last-sync text and a session dictionary of department names, which
' GetDepartmentName reads. A filter click validates the dates before GridDatabind runs.
' GridDatabind checks that the target table exists, runs the query from GenerateSQL and keeps an
' export copy of that SQL in session. Paging and sorting rebind from the current filter controls.
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports Microsoft.ApplicationBlocks.Data.SqlHelper
Imports System.Text
Imports System.Web.UI.WebControls
Imports EcrisControl

''' <summary>
''' Keeps two session entries shared across requests: the department id-to-name dictionary and the
''' export SQL string.
''' </summary>
Public Class AdminEventLog
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState
    Protected WithEvents TopMenu1 As _controls_TopMenu
    Protected WithEvents mpMessage As _controls_wcMessagePlaceholder
    Protected WithEvents lastYear As System.Web.UI.HtmlControls.HtmlInputRadioButton
    Protected WithEvents dpDateFrom As _controls_wcDateInput
    Protected WithEvents dpDateTo As _controls_wcDateInput
    Protected WithEvents olderThanYear As System.Web.UI.HtmlControls.HtmlInputRadioButton
    Protected WithEvents dpOldDateFrom As _controls_wcDateInput
    Protected WithEvents ddlUtilizator As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlDepartments As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txbDosar As System.Web.UI.WebControls.TextBox
    Protected WithEvents ddlInterfaces As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddlAction As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txbIP As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnFilter As ECRIS.Court.Controls.CourtButton
    Protected WithEvents ltrLastUpdated As System.Web.UI.WebControls.Literal
    Protected WithEvents gvLog As EcrisControl.CourtsGridView
    Protected WithEvents frmLog As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' CType throws InvalidCastException if the context profile is not a DefaultProfile.
    ''' </summary>
    Protected Overloads ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected Overloads ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The administration's check and log of the request, as its lost markup made them.
        str_date = GetDataAsStringForLogInfo() : LoadAdminSecurity() : CheckAdminSecurity()
        ' Typing in either recent-range input clears the archive month input, so only one filter
        ' mode stays filled. The three suffix arguments are passed unchanged to the client
        ' function.
        dpDateFrom.OnKeyDownClientScript = "clearDateValue('" & dpOldDateFrom.ClientID & "_date','_z','_l','_a');"
        dpDateTo.OnKeyDownClientScript = dpDateFrom.OnKeyDownClientScript
        ' The archive input does the reverse and clears both recent-range inputs.
        dpOldDateFrom.OnKeyDownClientScript = String.Format("clearDateValue('{0}_date','_z','_l','_a');clearDateValue('{1}_date','_z','_l','_a');", dpDateFrom.ClientID, dpDateTo.ClientID)

        ' Each radio button enables its own block, disables the other and reuses the clearing
        ' script of the opposite mode.
        lastYear.Attributes.Add("onclick", "enableDisable('tbLastYear','tdOlder');" & dpDateFrom.OnKeyDownClientScript)
        olderThanYear.Attributes.Add("onclick", "enableDisable('tdOlder','tbLastYear');" & dpOldDateFrom.OnKeyDownClientScript)
        Try
            ' Lists and the session dictionary are filled only on the first request. On postbacks
            ' the list items come back from view state.
            If Not IsPostBack Then
                PopulateLastUpdated()
                PopulateUtilizator()

                PopulateInterfaces()
                PopulateDepartments()
            End If
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' True only when the control is valid and not strictly empty, year and month are present and
    ''' digit-only, and the year has exactly four digits. For example, year "2020" with month "3"
    ''' passes and later yields the table suffix "202003".
    ''' </summary>
    Protected Function isValidOldDateFrom() As Boolean
        If Not dpOldDateFrom.isValid OrElse dpOldDateFrom.isEmptyStrict Then
            Return False
        Else
            If String.IsNullOrEmpty(dpOldDateFrom.yearText) OrElse String.IsNullOrEmpty(dpOldDateFrom.monthText) Then
                Return False
            End If

            If Not IsDigits(dpOldDateFrom.yearText) OrElse Not IsDigits(dpOldDateFrom.monthText) Then
                Return False
            End If

            If dpOldDateFrom.yearText.Length <> 4 Then
                Return False
            Else
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Accepts ASCII 0-9 only. An empty string returns True, which is why the caller tests for
    ''' empty text first.
    ''' </summary>
    Private Shared Function IsDigits(ByVal value As String) As Boolean
        For Each c As Char In value
            If c < "0"c OrElse c > "9"c Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' The start date must be no earlier than one year before today. If today is the 10th of a
    ''' month, the earliest accepted start is the 10th of that month a year earlier.
    ''' </summary>
    Protected Function isValidDateFrom() As Boolean
        If Not dpDateFrom.isValid OrElse dpDateFrom.isEmpty Then
            Return False
        Else
            Dim yearLimit As Date = Date.Today
            If dpDateFrom.dDate < yearLimit.AddYears(-1) Then
                Return False
            Else
                Return True
            End If
        End If
    End Function

    Protected Sub btnFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' A valid archive month takes precedence. Otherwise a recent start date and a valid
            ' end control are required.
            If isValidOldDateFrom() OrElse (isValidDateFrom() AndAlso dpDateTo.isValid) Then
                GridDatabind()
            Else
                mpMessage.ErrorMessage = "Nu există o data valida."
            End If
        Catch ex As Exception
            ' The error text is matched against the archive table name prefix for the chosen year,
            ' so a missing table shows a "no logs" message instead of the raw SQL error.
            If ex.Message.Contains("'ecris_log.dbo.LogCdms" & dpOldDateFrom.yearText) Then
                mpMessage.ErrorMessage = "Nu exista loguri in BD pentru perioada selectata"
            Else
                mpMessage.ErrorMessage = ex.Message
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Rebinds from the current filter controls. The event arguments are not read here.
    ''' </summary>
    Protected Sub gvLog_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs)
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' The same rebinding as paging. The sort expression is not passed into the query.
    ''' </summary>
    Protected Sub gvLog_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs)
        Try
            GridDatabind()
        Catch ex As Exception
            mpMessage.ErrorMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Maps a one-letter action code to a display name. Any other code, including an empty one,
    ''' gives an empty string. Without an As clause the return type is Object.
    ''' </summary>
    Public Function GetActionName(ByVal actionCode As String)
        Dim actionName As String = ""
        Select Case actionCode
            Case "C"
                actionName = "Citeşte"
            Case "A"
                actionName = "Adaugă"
            Case "M"
                actionName = "Modifică"
            Case "S"
                actionName = "Şterge"
            Case "T"
                actionName = "Tipăreşte"
        End Select
        Return actionName
    End Function

    ''' <summary>
    ''' Returns an empty string when the id has no value, when the session dictionary is absent, or
    ''' when the id is not a key, since KeyNotFoundException is swallowed.
    ''' </summary>
    Protected Function GetDepartmentName(ByVal id_department As Object) As String
        Dim retVal As String = String.Empty
        If Utilities.HasValue(id_department, True) Then
            Try
                Dim lstDeptNames As Dictionary(Of Integer, String) = Session("DepartmentNamesList")
                If Not lstDeptNames Is Nothing Then
                    retVal = lstDeptNames.Item(CInt(id_department))
                End If

            Catch ex As Collections.Generic.KeyNotFoundException
            End Try
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Looks up the record id by its trimmed national number. When no row matches, ExecuteScalar
    ''' returns Nothing, which converts to 0, so the later filter becomes id_dosar=0.
    ''' </summary>
    Private Function GetDosarID(ByVal dosarNumber As String) As Long
        Dim id_dosar As Long = 0
        Dim sql As String = "SELECT id_dosar FROM v_Dosar WHERE numar_national = @numar_national"
        Dim result As Object = ExecuteScalar(ConnectionString, CommandType.Text, sql, New SqlParameter("@numar_national", dosarNumber.Trim()))
        id_dosar = result
        Return id_dosar
    End Function

    Private Sub PopulateLastUpdated()
        ' With no ArchiveInfo rows, ISNULL yields the current time plus five days. That value is
        ' in the future, so the check below shows the no-sync message.
        Dim sql As String = "SELECT ISNULL(MAX(last_date), getdate() + 5) FROM ecris_log.dbo.ArchiveInfo"
        Dim maxDate As Nullable(Of DateTime) = ExecuteScalar(ConnectionString, CommandType.Text, sql)
        If maxDate.HasValue Then
            If maxDate > DateTime.Now Then
                ltrLastUpdated.Text = " Nu s-a facut nicio sincronizare de loguri."
            Else
                ltrLastUpdated.Text = String.Concat(" Data ultimei sincronizări: <b>", maxDate.ToString(), "</b>")
            End If
        End If
    End Sub

    Private Sub PopulateUtilizator()
        Dim sql As String = "SELECT id_personal,nume + ' ' + prenume AS fullname FROM v_Personal ORDER BY nume"
        ddlUtilizator.DataSource = ExecuteDataset(ConnectionString, CommandType.Text, sql)
        ddlUtilizator.DataValueField = "id_personal"
        ddlUtilizator.DataTextField = "fullname"
        ddlUtilizator.DataBind()
        ' The first item has an empty value and means "no filter". GenerateSQL skips any condition
        ' whose SelectedValue is empty.
        ddlUtilizator.Items.Insert(0, New ListItem("-- Alegeţi din listă --", ""))
    End Sub

    Private Sub PopulateInterfaces()
        Dim sql As String = "SELECT id,nume FROM v_local_interfaces ORDER BY nume"
        ddlInterfaces.DataSource = ExecuteDataset(ConnectionString, CommandType.Text, sql)
        ddlInterfaces.DataValueField = "id"
        ddlInterfaces.DataTextField = "nume"
        ddlInterfaces.DataBind()
        ddlInterfaces.Items.Insert(0, New ListItem("-- Alegeţi din listă --", ""))
    End Sub

    Private Sub PopulateDepartments()
        Dim sql As String = "SELECT id_departament ,nume FROM v_Departament ORDER BY nume"
        Dim dataset As DataSet = ExecuteDataset(ConnectionString, CommandType.Text, sql)
        ddlDepartments.DataSource = dataset
        ddlDepartments.DataValueField = "id_departament"
        ddlDepartments.DataTextField = "nume"
        ddlDepartments.DataBind()

        ddlDepartments.Items.Insert(0, New ListItem("-- Alegeţi din listă --", ""))
        ' Keyed by department id. Add throws on a duplicate id, and the catch in Page_Load reports
        ' it.
        Dim dictionary As New Dictionary(Of Integer, String)
        Dim row As DataRow
        For Each row In dataset.Tables(0).Rows
            dictionary.Add(row("id_departament"), row("nume"))
        Next
        Session("DepartmentNamesList") = dictionary
    End Sub

    ''' <summary>
    ''' Builds the table name with the same rule as GenerateSQL, so the existence check and the
    ''' query target the same table.
    ''' </summary>
    Private Sub GridDatabind()
        Dim sqlPart1 As String = GenerateSQL()

        Dim checkTableSql As StringBuilder = New StringBuilder
        Dim ds As DataSet = New DataSet
        Dim LogArchiveTable As String = "LogCdms"
        If isValidOldDateFrom() Then
            LogArchiveTable &= dpOldDateFrom.yearText & dpOldDateFrom.monthText.PadLeft(2, "0")
        End If

        ' OBJECT_ID with type 'U' returns NULL when no such user table exists. In that case the
        ' message is shown, the query is skipped and the grid is left as it was.
        checkTableSql.Append("select OBJECT_ID ('ecris_log.dbo." & LogArchiveTable & "','U')")
        Dim isTableExists As Object = SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text, checkTableSql.ToString)
        If isTableExists Is DBNull.Value Then
            mpMessage.ErrorMessage = String.Format("Nu există tabela '{0}' in baza de date.", "ecris_log.dbo." & LogArchiveTable)
        Else
            ' @IP is passed on every call. The SQL references it only when the IP box is
            ' non-empty.
            ds = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sqlPart1, New SqlParameter("@IP", txbIP.Text.Trim()))

            If ds.Tables(0).Rows.Count = 0 Then
                mpMessage.ErrorMessage = "Nu există informaţii despre operaţiile efectuate în perioada specificată."
                gvLog.Visible = False
            Else
                gvLog.Visible = True
                Session("dataSetExport") = sqlPart1.Replace("@IP", "'" & txbIP.Text.Trim().Replace("'", "''") & "'")
                gvLog.DataSource = ds
                gvLog.DataBind()
            End If
        End If
    End Sub

    Private Sub SynchronizeLog()
        ' Runs the stored procedure without parameters.
        ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "SyncronizeLog")
    End Sub

    ''' <summary>
    ''' Assembles the query text from the filter controls. WHERE 1=1 lets each active filter simply
    ''' append its own AND clause.
    ''' </summary>
    Private Function GenerateSQL() As String
        Dim sql As StringBuilder = New StringBuilder
        Dim id_dosar As Long = 0
        If txbDosar.Text.Length > 0 Then
            id_dosar = GetDosarID(txbDosar.Text)
        End If

        ' "LogCdms" alone in recent mode. In archive mode the month is padded to two digits, so
        ' year 2020 and month 3 give LogCdms202003.
        Dim LogArchiveTable As String = "LogCdms"
        If isValidOldDateFrom() Then
            LogArchiveTable &= dpOldDateFrom.yearText & dpOldDateFrom.monthText.PadLeft(2, "0")
        End If

        sql.Append("SELECT L.id, /*L.id_from_logtable,*/ P.nume + ' ' + P.prenume as nume, L.data, L.ip, L.id_department, L.id_local_interfaces, LI.nume as nume_local_interfaces, L.metoda, L.actiune, L.autorizare, L.date  ")
        sql.AppendFormat("FROM ecris_log.dbo.{0} L ", LogArchiveTable)
        sql.Append("INNER JOIN dbo.v_local_interfaces LI ON L.id_local_interfaces = LI.id ")
        sql.Append("LEFT OUTER JOIN dbo.v_Personal P ON L.id_utilizator = P.id_personal ")

        sql.Append("WHERE 1=1 ")
        If ddlInterfaces.SelectedValue <> String.Empty Then
            ' CLng throws on a non-numeric value, and the calling handler's catch reports it.
            sql.AppendFormat("AND L.id_local_interfaces = {0} ", CLng(ddlInterfaces.SelectedValue))
        End If
        If ddlDepartments.SelectedValue <> String.Empty Then
            sql.AppendFormat("AND L.id_department = {0} ", CLng(ddlDepartments.SelectedValue))
        End If

        If isValidOldDateFrom() Then
            ' Archive mode sets only a lower bound: the first day of the chosen month, parsed with
            ' style 103 (dd/mm/yyyy). No upper bound is added.
            sql.AppendFormat("AND L.data >= CONVERT(DATETIME, '{0} 00:00:00.000', 103) ", "01/" & dpOldDateFrom.monthText & "/" & dpOldDateFrom.yearText)
        Else
            ' The invariant dd/MM/yyyy format matches style 103, so the parsed day does not depend
            ' on the server culture.
            sql.AppendFormat("AND L.data >= CONVERT(DATETIME, '{0} 00:00:00.000', 103) ", CDate(dpDateFrom.dDate).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture))

            If Not dpDateTo.isEmpty Then
                ' The end day is inclusive through 23:59:59.997, the last value SQL Server
                ' datetime can hold before midnight.
                sql.AppendFormat("AND L.data <= CONVERT(DATETIME, '{0} 23:59:59.997', 103) ", CDate(dpDateTo.dDate).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture))
            End If
        End If

        If txbDosar.Text.Length > 0 Then
            ' id_dosar is a Long from GetDosarID, so it is inlined as a number.
            sql.AppendFormat("AND L.id_dosar={0} ", id_dosar)
        End If
        If ddlUtilizator.SelectedValue <> String.Empty Then
            sql.AppendFormat("AND L.id_utilizator = {0} ", CLng(ddlUtilizator.SelectedValue))
        End If
        If ddlAction.SelectedValue <> String.Empty Then
            ' The action value is quoted with single quotes doubled.
            sql.AppendFormat("AND L.actiune = '{0}' ", ddlAction.SelectedValue.Replace("'", "''"))
        End If
        If txbIP.Text.Trim <> String.Empty Then
            sql.Append("AND L.ip=@IP ")
        End If

        ' Rows always come back in date order. Grid sorting does not change this clause.
        sql.Append("ORDER BY L.data ")

        Return sql.ToString()
    End Function

    ''' <summary>
    ''' Gives the archive suffix, year plus two-digit month, in archive mode, and an empty string
    ''' otherwise.
    ''' </summary>
    Protected ReadOnly Property FromLogTable() As String
        Get
            If isValidOldDateFrom() Then
                Return dpOldDateFrom.yearText & dpOldDateFrom.monthText.PadLeft(2, "0")
            Else
                Return String.Empty
            End If
        End Get
    End Property
End Class
