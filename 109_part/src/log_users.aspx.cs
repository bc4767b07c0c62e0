using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using Microsoft.ApplicationBlocks.Data;

/// <summary>
/// This page lists user-management log entries from the current log table or from a monthly archive
/// table, enriching each row with data parsed from its stored form data.
/// </summary>
public class AdminUsersEventLog : global::EcrisWseConnector.PageBase, System.Web.SessionState.IRequiresSessionState {
    /// <summary>
    /// TopMenu1 control.
    /// </summary>
    /// <remarks>
    /// Auto-generated field.
    /// To modify move field declaration from designer file to code-behind file.
    /// </remarks>
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Usage", "CA2213:DisposableFieldsShouldBeDisposed", Justification = "Auto-generated field.")]
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Security", "CA2123:OverrideLinkDemandsShouldBeIdenticalToBase", Justification = "Auto-generated field.")]
    protected global::_controls_TopMenu TopMenu1;

    /// <summary>
    /// mpMessage control.
    /// </summary>
    /// <remarks>
    /// Auto-generated field.
    /// To modify move field declaration from designer file to code-behind file.
    /// </remarks>
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Usage", "CA2213:DisposableFieldsShouldBeDisposed", Justification = "Auto-generated field.")]
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Security", "CA2123:OverrideLinkDemandsShouldBeIdenticalToBase", Justification = "Auto-generated field.")]
    protected global::_controls_wcMessagePlaceholder mpMessage;

    /// <summary>
    /// lastYear control.
    /// </summary>
    /// <remarks>
    /// Auto-generated field.
    /// To modify move field declaration from designer file to code-behind file.
    /// </remarks>
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Usage", "CA2213:DisposableFieldsShouldBeDisposed", Justification = "Auto-generated field.")]
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Security", "CA2123:OverrideLinkDemandsShouldBeIdenticalToBase", Justification = "Auto-generated field.")]
    protected global::System.Web.UI.HtmlControls.HtmlInputRadioButton lastYear;

    /// <summary>
    /// dpDateFrom control.
    /// </summary>
    /// <remarks>
    /// Auto-generated field.
    /// To modify move field declaration from designer file to code-behind file.
    /// </remarks>
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Usage", "CA2213:DisposableFieldsShouldBeDisposed", Justification = "Auto-generated field.")]
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Security", "CA2123:OverrideLinkDemandsShouldBeIdenticalToBase", Justification = "Auto-generated field.")]
    protected global::_controls_wcDateInput dpDateFrom;

    /// <summary>
    /// dpDateTo control.
    /// </summary>
    /// <remarks>
    /// Auto-generated field.
    /// To modify move field declaration from designer file to code-behind file.
    /// </remarks>
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Usage", "CA2213:DisposableFieldsShouldBeDisposed", Justification = "Auto-generated field.")]
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Security", "CA2123:OverrideLinkDemandsShouldBeIdenticalToBase", Justification = "Auto-generated field.")]
    protected global::_controls_wcDateInput dpDateTo;

    /// <summary>
    /// olderThanYear control.
    /// </summary>
    /// <remarks>
    /// Auto-generated field.
    /// To modify move field declaration from designer file to code-behind file.
    /// </remarks>
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Usage", "CA2213:DisposableFieldsShouldBeDisposed", Justification = "Auto-generated field.")]
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Security", "CA2123:OverrideLinkDemandsShouldBeIdenticalToBase", Justification = "Auto-generated field.")]
    protected global::System.Web.UI.HtmlControls.HtmlInputRadioButton olderThanYear;

    /// <summary>
    /// dpOldDateFrom control.
    /// </summary>
    /// <remarks>
    /// Auto-generated field.
    /// To modify move field declaration from designer file to code-behind file.
    /// </remarks>
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Usage", "CA2213:DisposableFieldsShouldBeDisposed", Justification = "Auto-generated field.")]
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Security", "CA2123:OverrideLinkDemandsShouldBeIdenticalToBase", Justification = "Auto-generated field.")]
    protected global::_controls_wcDateInput dpOldDateFrom;

    /// <summary>
    /// ddlUtilizator control.
    /// </summary>
    /// <remarks>
    /// Auto-generated field.
    /// To modify move field declaration from designer file to code-behind file.
    /// </remarks>
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Usage", "CA2213:DisposableFieldsShouldBeDisposed", Justification = "Auto-generated field.")]
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Security", "CA2123:OverrideLinkDemandsShouldBeIdenticalToBase", Justification = "Auto-generated field.")]
    protected global::System.Web.UI.WebControls.DropDownList ddlUtilizator;

    /// <summary>
    /// ddlPersonal control.
    /// </summary>
    /// <remarks>
    /// Auto-generated field.
    /// To modify move field declaration from designer file to code-behind file.
    /// </remarks>
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Usage", "CA2213:DisposableFieldsShouldBeDisposed", Justification = "Auto-generated field.")]
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Security", "CA2123:OverrideLinkDemandsShouldBeIdenticalToBase", Justification = "Auto-generated field.")]
    protected global::System.Web.UI.WebControls.DropDownList ddlPersonal;

    /// <summary>
    /// ddlAction control.
    /// </summary>
    /// <remarks>
    /// Auto-generated field.
    /// To modify move field declaration from designer file to code-behind file.
    /// </remarks>
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Usage", "CA2213:DisposableFieldsShouldBeDisposed", Justification = "Auto-generated field.")]
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Security", "CA2123:OverrideLinkDemandsShouldBeIdenticalToBase", Justification = "Auto-generated field.")]
    protected global::System.Web.UI.WebControls.DropDownList ddlAction;

    /// <summary>
    /// txbIP control.
    /// </summary>
    /// <remarks>
    /// Auto-generated field.
    /// To modify move field declaration from designer file to code-behind file.
    /// </remarks>
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Usage", "CA2213:DisposableFieldsShouldBeDisposed", Justification = "Auto-generated field.")]
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Security", "CA2123:OverrideLinkDemandsShouldBeIdenticalToBase", Justification = "Auto-generated field.")]
    protected global::System.Web.UI.WebControls.TextBox txbIP;

    /// <summary>
    /// btnFilter control.
    /// </summary>
    /// <remarks>
    /// Auto-generated field.
    /// To modify move field declaration from designer file to code-behind file.
    /// </remarks>
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Usage", "CA2213:DisposableFieldsShouldBeDisposed", Justification = "Auto-generated field.")]
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Security", "CA2123:OverrideLinkDemandsShouldBeIdenticalToBase", Justification = "Auto-generated field.")]
    protected global::System.Web.UI.WebControls.Button btnFilter;

    /// <summary>
    /// ltrLastUpdated control.
    /// </summary>
    /// <remarks>
    /// Auto-generated field.
    /// To modify move field declaration from designer file to code-behind file.
    /// </remarks>
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Usage", "CA2213:DisposableFieldsShouldBeDisposed", Justification = "Auto-generated field.")]
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Security", "CA2123:OverrideLinkDemandsShouldBeIdenticalToBase", Justification = "Auto-generated field.")]
    protected global::System.Web.UI.WebControls.Literal ltrLastUpdated;

    /// <summary>
    /// gvUserLog control.
    /// </summary>
    /// <remarks>
    /// Auto-generated field.
    /// To modify move field declaration from designer file to code-behind file.
    /// </remarks>
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Usage", "CA2213:DisposableFieldsShouldBeDisposed", Justification = "Auto-generated field.")]
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Security", "CA2123:OverrideLinkDemandsShouldBeIdenticalToBase", Justification = "Auto-generated field.")]
    protected global::EcrisControl.CourtsGridView gvUserLog;

    /// <summary>
    /// frmUserLog control.
    /// </summary>
    /// <remarks>
    /// Auto-generated field.
    /// To modify move field declaration from designer file to code-behind file.
    /// </remarks>
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Usage", "CA2213:DisposableFieldsShouldBeDisposed", Justification = "Auto-generated field.")]
    [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Security", "CA2123:OverrideLinkDemandsShouldBeIdenticalToBase", Justification = "Auto-generated field.")]
    protected global::System.Web.UI.HtmlControls.HtmlForm frmUserLog;

    private const string LOGGED_PAGES_IDS = "66,102";

    public AdminUsersEventLog() {
        this.Load += new System.EventHandler(Page_Load);
    }
    
    /// <summary>
    /// Gets a strong-typed reference to the profile properties of ASP.NET application profile.
    /// </summary>
    protected new global::System.Web.Profile.DefaultProfile Profile {
        get {
            return ((global::System.Web.Profile.DefaultProfile)(this.Context.Profile));
        }
    }
    
    /// <summary>
    /// Gets a strong-typed reference to the application class. Acts as a replacement for Global.asax.
    /// </summary>
    protected new ASP.global_asax ApplicationInstance {
        get {
            return ((ASP.global_asax)(this.Context.ApplicationInstance));
        }
    }

    protected void Page_Load(object sender, EventArgs e) {
        // The administration's check and log of the request, as its lost markup made them.
        str_date = GetDataAsStringForLogInfo(); LoadAdminSecurity(); CheckAdminSecurity();
        try {
            // Typing in either range date clears the archive month input, and typing in the
            // archive month clears both range dates. This keeps only one filter mode populated at
            // a time.
            dpDateFrom.OnKeyDownClientScript = "clearDateValue('" + dpOldDateFrom.ClientID + "_date','_z','_l','_a');";
            dpDateTo.OnKeyDownClientScript = dpDateFrom.OnKeyDownClientScript;
            dpOldDateFrom.OnKeyDownClientScript = string.Format("clearDateValue('{0}_date','_z','_l','_a');clearDateValue('{1}_date','_z','_l','_a');", dpDateFrom.ClientID, dpDateTo.ClientID);
            // Each radio enables its own section, disables the other, and clears the inputs of the
            // mode being left.
            lastYear.Attributes.Add("onclick", "enableDisable('tbLastYear','tdOlder');" + dpDateFrom.OnKeyDownClientScript);
            olderThanYear.Attributes.Add("onclick", "enableDisable('tdOlder','tbLastYear');" + dpOldDateFrom.OnKeyDownClientScript);
            // The lists are filled only on the first request. On postbacks, view state restores
            // them, which keeps the selections intact.
            if (!this.IsPostBack) {
                PopulateLastUpdated();
                PopulatePersonal();
            }
        } catch (Exception ex) {
            // Errors are shown in the message placeholder instead of propagating, so the page
            // still renders.
            mpMessage.ErrorMessage = ex.Message;
        }
    }

    protected bool isValidOldDateFrom() {
        if (!dpOldDateFrom.isValid() || dpOldDateFrom.isEmptyStrict()) {
            return false;
        }
        if (string.IsNullOrEmpty(dpOldDateFrom.yearText) || string.IsNullOrEmpty(dpOldDateFrom.monthText)) {
            return false;
        }
        // The year must have exactly four characters, because it becomes part of the table name
        // and of the dd/mm/yyyy date string.
        if (dpOldDateFrom.yearText.Length != 4) {
            return false;
        }
        return true;
    }

    protected bool isValidDateFrom() {
        if (!dpDateFrom.isValid() || dpDateFrom.isEmpty()) {
            return false;
        }
        // A start date more than one year before today is rejected here. Older periods are reached
        // only through the monthly archive picker.
        if (DateTime.Compare(dpDateFrom.dDate, DateTime.Today.AddYears(-1)) < 0) {
            return false;
        }
        return true;
    }

    protected void btnFilter_Click(object sender, EventArgs e) {
        try {
            // A valid archive month takes precedence over the date range. The range is used only
            // when its start is valid, no older than a year, and its end is valid.
            if (isValidOldDateFrom() || (isValidDateFrom() && dpDateTo.isValid())) {
                GridDatabind();
            } else {
                mpMessage.ErrorMessage = "Nu există o data valida.";
            }
        } catch (Exception ex) {
            // Only the monthly-archive query can name a table containing the year. This text match
            // turns a missing-archive error into a friendly message; any other error text is shown
            // as-is.
            if (ex.Message.Contains("'ecris_log.dbo.LogCdms" + dpOldDateFrom.yearText)) {
                mpMessage.ErrorMessage = "Nu exista loguri in BD pentru perioada selectata";
            } else {
                mpMessage.ErrorMessage = ex.Message;
            }
        }
    }

    protected void gvUserLog_PageIndexChanging(object sender, System.Web.UI.WebControls.GridViewPageEventArgs e) {
        try {
            GridDatabind();
        } catch (Exception ex) {
            mpMessage.ErrorMessage = ex.Message;
        }
    }

    protected void gvUserLog_Sorting(object sender, System.Web.UI.WebControls.GridViewSortEventArgs e) {
        try {
            GridDatabind();
        } catch (Exception ex) {
            mpMessage.ErrorMessage = ex.Message;
        }
    }

    /// <summary>
    /// The result is a boxed bool, so callers must convert it.
    /// </summary>
    public object IsSecurityChange(string pageID) {
        bool isSecurity = false;
        if (pageID == "102") {
            isSecurity = true;
        }
        return isSecurity;
    }

    private void PopulateLastUpdated() {
        string sql = "SELECT MAX(last_date) FROM ecris_log.dbo.ArchiveInfo";
        object result = SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text, sql);
        // MAX over an empty table returns NULL, which arrives as DBNull. In that case the label is
        // left unchanged.
        DateTime? lastDate = (result == null || result == DBNull.Value) ? (DateTime?)null : (DateTime?)result;
        if (lastDate.HasValue) {
            ltrLastUpdated.Text = " Data ultimei sincronizări: <b>" + lastDate.ToString() + "</b>";
        }
    }

    public NameValueCollection ParseQueryString(string queryString) {
        NameValueCollection values = new NameValueCollection();
        char[] pairSeparator = new char[] { '&' };
        char[] valueSeparator = new char[] { '=' };
        // An empty input yields one pair with an empty key and an empty value.
        foreach (string pair in queryString.Split(pairSeparator)) {
            // Splitting with a count of 2 keeps any further '=' inside the value. For example,
            // "a=b=c" gives key "a" and value "b=c". Values are not URL-decoded.
            string[] parts = pair.Split(valueSeparator, 2);
            string key = parts[0];
            string value = string.Empty;
            if (parts.Length > 1) {
                value = parts[1];
            }
            // NameValueCollection keeps duplicate keys as multiple values. The getters that use
            // this parser read only the first value.
            values.Add(key, value);
        }
        return values;
    }

    private void PopulatePersonal() {
        DataSet dsPersonal = new DataSet();
        string sql = "SELECT id_personal,nume + ' ' + prenume AS fullname, utilizator FROM v_Personal ORDER BY nume";
        string[] tableNames = new string[] { "dtPersonal" };
        SqlHelper.FillDataset(ConnectionString, CommandType.Text, sql, dsPersonal, tableNames);

        ddlPersonal.DataSource = dsPersonal.Tables["dtPersonal"];
        ddlPersonal.DataValueField = "id_personal";
        ddlPersonal.DataTextField = "fullname";
        ddlPersonal.DataBind();
        // The empty-valued first item means "no filter". GenerateSQL skips a filter whenever the
        // selected value is empty.
        ddlPersonal.Items.Insert(0, new System.Web.UI.WebControls.ListItem("-- Alegeţi din listă --", ""));

        // The user-name list reuses the same table through its DefaultView, sorted by login, while
        // the name list above keeps the nume order.
        DataView dvUsers = dsPersonal.Tables["dtPersonal"].DefaultView;
        dvUsers.Sort = "utilizator ASC";
        ddlUtilizator.DataSource = dvUsers;
        ddlUtilizator.DataValueField = "id_personal";
        ddlUtilizator.DataTextField = "utilizator";
        ddlUtilizator.DataBind();
        ddlUtilizator.Items.Insert(0, new System.Web.UI.WebControls.ListItem("-- Alegeţi din listă --", ""));
    }

    private DataSet getPersonalByID(string personalID) {
        string sql = "SELECT id_personal,nume + ' ' + prenume AS fullname FROM v_Personal WHERE id_personal = @id_personal";
        return SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sql, new SqlParameter("@id_personal", personalID));
    }

    private DataSet getDepartmentByID(string departmentID) {
        string sql = "SELECT id_departament, nume FROM V_Departament WHERE id_departament = @id_departament";
        return SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sql, new SqlParameter("@id_departament", departmentID));
    }

    private string getDepartmentIDFromFormData(string formData) {
        string departmentID = string.Empty;
        NameValueCollection values = ParseQueryString(formData);
        string[] found = values.GetValues("id_departament");
        if (found != null) {
            departmentID = found[0];
        }
        return departmentID;
    }

    private string getPersonalIDFromFormData(string formData) {
        string personalID = string.Empty;
        NameValueCollection values = ParseQueryString(formData);
        // id_persoana_crt is preferred. id_personal is used only when the form data has no
        // id_persoana_crt key.
        string[] found = values.GetValues("id_persoana_crt");
        if (found == null) {
            found = values.GetValues("id_personal");
        }
        if (found != null) {
            personalID = found[0];
        }
        return personalID;
    }

    private string getActivFromFormData(string formData) {
        string activ = string.Empty;
        NameValueCollection values = ParseQueryString(formData);
        string[] found = values.GetValues("activ");
        if (found != null) {
            activ = found[0];
        }
        return activ;
    }

    private void GridDatabind() {
        DataSet dsLog = new DataSet();
        List<SqlParameter> parameters = new List<SqlParameter>();
        string sql = GenerateSQL(parameters);
        StringBuilder sbCheck = new StringBuilder();
        string tableName = "LogCdms";
        bool isOldLog = isValidOldDateFrom();
        if (isOldLog) {
            // The monthly archive table name is the year followed by a two-digit month. For
            // example, year "2019" and month "3" give LogCdms201903. GenerateSQL builds the same
            // name independently, so both places must stay in step.
            tableName += string.Concat(dpOldDateFrom.yearText, dpOldDateFrom.monthText.PadLeft(2, '0'));
        }
        sbCheck.Append("select OBJECT_ID (@tableName,'U')");
        // OBJECT_ID with type 'U' returns NULL when no user table of that name exists. That NULL
        // surfaces here as DBNull.Value, and the query is then skipped with a message.
        object tableID = SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text, sbCheck.ToString(), new SqlParameter("@tableName", "ecris_log.dbo." + tableName));
        if (tableID == DBNull.Value) {
            mpMessage.ErrorMessage = string.Format("Nu există tabela '{0}' in baza de date.", "ecris_log.dbo." + tableName);
        } else {
            try {
                // @ip is always added, after GenerateSQL has run. The SQL references it as @IP
                // only when the IP box is non-empty, so otherwise the parameter is sent but never
                // used.
                parameters.Add(new SqlParameter("@ip", txbIP.Text.Trim()));
                dsLog = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sql, parameters.ToArray());
                // When nothing matches, the method returns before the grid is rebound and before
                // the session export copy is replaced.
                if (dsLog.Tables[0].Rows.Count == 0) {
                    mpMessage.ErrorMessage = "Nu există informaţii despre operaţiile efectuate în perioada specificată.";
                    return;
                }
                AppendExtraColumns(ref dsLog);
                gvUserLog.DataSource = dsLog;
                gvUserLog.DataBind();
                // The enriched DataSet is kept in session, under the key "dataSetExport", for
                // later export. It is stored only when at least one row was returned.
                this.Session["dataSetExport"] = dsLog;
            } catch (Exception ex) {
                mpMessage.ErrorMessage = ex.Message;
            }
        }
    }

    private string GenerateSQL(List<SqlParameter> parameters) {
        StringBuilder sb = new StringBuilder();
        string tableName = "LogCdms";
        bool isOldLog = isValidOldDateFrom();
        if (isOldLog) {
            tableName += string.Concat(dpOldDateFrom.yearText, dpOldDateFrom.monthText.PadLeft(2, '0'));
        }
        sb.Append("SELECT L.id, P.nume + ' ' + P.prenume as nume, D.nume as departament, L.data, L.ip, L.id_local_interfaces, LI.nume as nume_local_interfaces, L.metoda, L.actiune, L.date  ");
        sb.AppendFormat("FROM ecris_log.dbo.{0} L ", tableName);
        sb.Append("INNER JOIN dbo.v_local_interfaces LI ON L.id_local_interfaces = LI.id ");
        sb.Append("LEFT OUTER JOIN dbo.v_Personal P ON L.id_utilizator = P.id_personal ");
        sb.Append("LEFT OUTER JOIN v_Departament D ON P.id_departament = D.id_departament ");
        // Only logged actions 'A', 'M' and 'S' are read. The ddlAction filter can only narrow
        // within this set.
        sb.Append("WHERE L.actiune IN ('A', 'M', 'S') ");
        // The page ids are written straight into the SQL text, so the constant must stay a
        // comma-separated list of integers.
        sb.Append("AND L.id_local_interfaces IN (" + LOGGED_PAGES_IDS + ") ");
        if (isOldLog) {
            sb.Append("AND L.data >= CONVERT(DATETIME, @dateFrom + ' 00:00:00.000', 103) ");
            // Style 103 reads dd/mm/yyyy, so the archive query starts on the first day of the
            // chosen month. No upper bound is applied, because the archive table holds only that
            // month.
            parameters.Add(new SqlParameter("@dateFrom", "01/" + dpOldDateFrom.monthText + "/" + dpOldDateFrom.yearText));
        } else {
            sb.Append("AND L.data >= CONVERT(DATETIME, @dateFrom + ' 00:00:00.000', 103) ");
            // A null date is sent as DBNull. Concatenating it with the time gives NULL, and the
            // comparison then matches no rows.
            parameters.Add(new SqlParameter("@dateFrom", (object)dpDateFrom.sDate ?? DBNull.Value));
            if (!dpDateTo.isEmpty()) {
                // 23:59:59.997 is the last value SQL Server datetime can hold before midnight. A
                // later fraction would round up into the next day.
                sb.Append("AND L.data <= CONVERT(DATETIME, @dateTo + ' 23:59:59.997', 103) ");
                parameters.Add(new SqlParameter("@dateTo", (object)dpDateTo.sDate ?? DBNull.Value));
            }
        }
        if (ddlUtilizator.SelectedValue != string.Empty) {
            sb.Append("AND L.id_utilizator=@id_utilizator ");
            parameters.Add(new SqlParameter("@id_utilizator", ddlUtilizator.SelectedValue));
        }
        if (ddlAction.SelectedValue != string.Empty) {
            sb.Append("AND L.actiune=@actiune ");
            parameters.Add(new SqlParameter("@actiune", ddlAction.SelectedValue));
        }
        if (txbIP.Text.Trim() != string.Empty) {
            sb.Append("AND L.ip=@IP ");
        }
        // Rows are ordered by the acting user's name. When that user is missing from v_Personal,
        // the LEFT JOIN gives NULLs, which sort first.
        sb.Append("ORDER BY P.nume, P.prenume ");
        return sb.ToString();
    }

    private void AppendExtraColumns(ref DataSet dsLog) {
        dsLog.Tables[0].Columns.Add("PersonalID");
        dsLog.Tables[0].Columns.Add("fullname");
        dsLog.Tables[0].Columns.Add("PersonalDepartment");
        dsLog.Tables[0].Columns.Add("Activ");
        dsLog.Tables[0].Columns.Add("IsSecurity");

        int index = 0;
        while (index < dsLog.Tables[0].Rows.Count) {
            DataRow row = dsLog.Tables[0].Rows[index];
            DataSet dsLookup;

            // The "date" column holds query-string-style form data ("k=v&k=v"), and each lookup
            // below parses it again. Each lookup that finds an id costs one extra database round
            // trip per row.
            string personalID = getPersonalIDFromFormData(Convert.ToString(row["date"]));
            if (personalID != string.Empty) {
                dsLookup = getPersonalByID(personalID);
                if (dsLookup.Tables[0].Rows.Count > 0) {
                    row["PersonalID"] = dsLookup.Tables[0].Rows[0]["id_personal"];
                    row["fullname"] = dsLookup.Tables[0].Rows[0]["fullname"];
                }
            }

            string departmentID = getDepartmentIDFromFormData(Convert.ToString(row["date"]));
            if (departmentID != string.Empty) {
                dsLookup = getDepartmentByID(departmentID);
                if (dsLookup.Tables[0].Rows.Count > 0) {
                    row["PersonalDepartment"] = dsLookup.Tables[0].Rows[0]["nume"];
                }
            }

            string activ = getActivFromFormData(Convert.ToString(row["date"]));
            if (activ != string.Empty) {
                row["Activ"] = activ;
            }

            // The flag is "DA" only when id_local_interfaces is "102". Every other page id,
            // including "66", gives "NU".
            row["IsSecurity"] = Convert.ToBoolean(IsSecurityChange(Convert.ToString(row["id_local_interfaces"]))) ? "DA" : "NU";

            // PersonalID is set only when the form data yields a person id that v_Personal
            // resolves. Rows for which it is not set are dropped from the result, including from
            // the exported DataSet.
            if (row.IsNull("PersonalID")) {
                // Delete followed by AcceptChanges removes the row from the collection at once, so
                // the next row moves into this index. That is why index is not advanced here, and
                // advanced only when a row is kept.
                dsLog.Tables[0].Rows[index].Delete();
                dsLog.AcceptChanges();
            } else if (ddlPersonal.SelectedValue != string.Empty) {
                // This compares the affected person parsed from the form data against the selected
                // person.
                if (Convert.ToString(row["PersonalID"]) != ddlPersonal.SelectedValue) {
                    dsLog.Tables[0].Rows[index].Delete();
                    dsLog.AcceptChanges();
                } else {
                    index++;
                }
            } else {
                index++;
            }
        }
    }
}
