Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ECRIS.Court.BusinessLogic
Imports ECRIS.Comm.Remoting
Imports System.Web.UI.Control
Imports System.Web.UI.HtmlControls
Imports Microsoft.ApplicationBlocks.Data
Imports ECRIS.Court.Entities
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions
Imports DataTransferUtilities
Imports System.Web.Script.Services

''' <summary>
''' Gathers the shared helpers of an ASP.NET court-records web application: input checks for e-mail
''' and phone fields, conversions of loosely typed database, session and form values into strings,
''' numbers, dates and booleans, ad hoc SQL lookups through SqlHelper against the "ConnectionString"
''' entry, and page chores such as report export, scroll reset, login redirects and label restyling.
''' Most conversions and lookups funnel through IsNullValue/HasValue and GetScalarValue, so a change
''' to the null or zero rules there shifts the results of GetValueAs*, CompareValues,
''' GetDossierStage and the institution lookups together. Shared state is limited to the cached
''' e-mail regex, one MasterConfigController instance used by IsDossierPenal,
''' GetCurrentInstitutionID and GetSourceDestinationIPs, the stage and dossier query prefixes, and
''' the cached macro version number. Dossier lookups search the active view first, then the archive
''' view, then the version view, stopping at the first hit.
''' </summary>
Public Class Utilities
    ''' <summary>
    ''' Session entry names; User_ID, Department_id and CheckUserLoginStatus read Session through
    ''' these constants, so changing a value makes data stored under the old name unreachable.
    ''' </summary>
    Public Class SessionKeys
        Public Const DEPARTMENT_ID As String = "id_departament"
        Public Const DEPARTMENT_NAME As String = "nume_dep"
        Public Const DEPARTMENT_LOCALITY As String = "localitate_departament"
        Public Const DEPARTMENT_ADDRESS As String = "adresa_departament"
        Public Const DEPARTMENT_POSTAL_CODE As String = "cod_postal_departament"
        Public Const DEPARTMENT_DATA_OPERATOR As String = "cod_operator_date"
        Public Const SESSION_ID As String = "id_sesiune"
        Public Const INSTITUTION_NAME As String = "nume_institutie"
        Public Const CURRENT_INSTITUTION_ID As String = "id_institutie_curenta"
        Public Const USER_ID As String = "id_user"

        Public Const EXPORT_DATASET As String = "dataSetExport"
        Public Const EXPORT_DATASET_GENERIC As String = "dataSetExportGeneric"
    End Class

    ''' <summary>
    ''' Query-string parameter names for dossier, document, party and address ids, held as constants
    ''' so the page that builds a URL and the page that reads it spell the parameter identically.
    ''' </summary>
    Public Class QueryKeys
        Public Const DOSSIER_ID As String = "id_dosar"
        Public Const DOCUMENT_ID As String = "id_document"
        Public Const PARTE_ID As String = "id_parte"
        Public Const ADDRESS_ID As String = "id_adresa"
    End Class

    Private Shared _emailRegex As Regex = New Regex("((^|;\s?)(\w(\.|-|\w)*\@\w(\w|-)*(\.\w+)?(\.[a-z]{2,4})))+$")
    ''' <summary>
    ''' Characters stripped from the end of an address list before matching, so a trailing "; " left
    ''' by the user does not fail the pattern.
    ''' </summary>
    Private Shared _emailSeparator() As Char = {CType(";", Char), CType(" ", Char)}
    ''' <summary>
    ''' Exposes the same instance IsEmailValid uses, so any other check built on it applies
    ''' identical rules.
    ''' </summary>
    Public Shared ReadOnly Property emailRegex() As Regex
        Get
            Return _emailRegex
        End Get
    End Property

    Public Shared Function IsEmailValid(ByRef email_address As String) As Boolean
        Dim bReturn As Boolean = True

        If (Not String.IsNullOrEmpty(email_address)) Then
            email_address = email_address.TrimEnd(_emailSeparator).Replace(" ", String.Empty)
            ' The 50-character limit is measured after trailing separators and all spaces are
            ' removed, so the stored text is what gets measured.
            If (Len(email_address) > 50) OrElse (Not _emailRegex.IsMatch(email_address)) Then
                bReturn = False
            End If
        End If

        Return bReturn
    End Function

    ''' <summary>
    ''' Empty or Nothing is valid; anything else must be exactly ten digits with no spaces, plus
    ''' sign or separators, so "0721 123 456" fails while "0721123456" passes. The argument is ByRef
    ''' but never changed, and the regex is rebuilt on every call.
    ''' </summary>
    Public Shared Function IsTelefonValid(ByRef telefon As String) As Boolean
        Dim bReturn As Boolean = True
        Dim _telefonRegex As Regex = New Regex("^\d{10}$")

        If (Not String.IsNullOrEmpty(telefon)) Then
            If (Not _telefonRegex.IsMatch(telefon)) Then
                bReturn = False
            End If
        End If

        Return bReturn
    End Function

    Shared flags As BindingFlags = BindingFlags.Instance Or _
           BindingFlags.Public Or _
           BindingFlags.InvokeMethod

    ''' <summary>
    ''' OutputType carries the id of the chosen radio button. For the three file formats the whole
    ''' response is replaced by a downloadable attachment whose body comes from
    ''' ReportsUtilities.FormatHtmlDocument; any other value, such as an on-screen choice, only
    ''' places the raw report HTML into divHtmlOutput and lets the page render normally.
    ''' </summary>
    Public Shared Sub exportReport(ByVal renderingPage As System.Web.UI.Page, ByVal OutputType As String, ByVal filename As String, ByVal raportContent As String, ByVal username As String, ByVal divHtmlOutput As System.Web.UI.HtmlControls.HtmlGenericControl)
        If (OutputType.Equals("radioDOC") OrElse OutputType.Equals("radioXLS")) OrElse OutputType.Equals("radioHTM") Then
            renderingPage.Response.Clear()
            ' Clear discards anything the page already wrote and Buffer holds headers and body
            ' until Response.End, so the download contains only the formatted report.
            renderingPage.Response.Buffer = True

            ' The .htm branch sets no ContentType, so the response keeps its default type while
            ' still being sent as an attachment.
            If OutputType.Equals("radioHTM") Then
                renderingPage.Response.AddHeader("Content-Disposition", "attachment; filename=" + filename + ".htm")
            ElseIf OutputType.Equals("radioDOC") Then
                renderingPage.Response.AddHeader("Content-Disposition", "attachment; filename=" + filename + ".doc")
                renderingPage.Response.ContentType = "application/msword"
            Else
                renderingPage.Response.AddHeader("Content-Disposition", "attachment; filename=" + filename + ".xls")
                renderingPage.Response.ContentType = "application/vnd.ms-excel"
            End If

            ' Text is encoded with the server's default ANSI code page and the charset is cleared,
            ' so the bytes must be read with that same code page by the program opening the file.
            renderingPage.Response.ContentEncoding = System.Text.Encoding.Default
            renderingPage.Response.Charset = ""
            renderingPage.EnableViewState = False

            renderingPage.Response.Write(ReportsUtilities.FormatHtmlDocument(raportContent, username))
            ' Response.End stops the request by raising ThreadAbortException, so code after
            ' exportReport in the caller never runs on the export path.
            renderingPage.Response.End()
        Else
            divHtmlOutput.InnerHtml = raportContent
        End If
    End Sub

    ''' <summary>
    ''' Adds the separator only when the builder already holds text, giving joins without a leading
    ''' separator: "a" into an empty builder gives "a", then "b" with ", " gives "a, b". Text
    ''' already in the builder from elsewhere also triggers the separator.
    ''' </summary>
    Public Shared Sub add_to_StringBuilder(ByVal builder As StringBuilder, ByVal value As String, ByVal separator As String)
        If (builder.Length > 0) Then builder.Append(separator)

        builder.Append(value)
    End Sub

    ''' <summary>
    ''' Adds interval calendar days, then keeps extending by the number of weekend days found until
    ''' an extension contains none. Example: Thursday + 3 reaches Sunday; Saturday and Sunday were
    ''' counted, so it recurses with Sunday + 2, which moves the start to Monday, reaches Tuesday
    ''' with no weekend day, and returns Tuesday. Monday + 4 returns Friday directly. A negative
    ''' interval ends before the loop and returns the start date.
    ''' </summary>
    Public Shared Function computeDeadline(ByVal startDate As DateTime, ByVal interval As Integer) As DateTime
        Dim validationDate As DateTime = startDate
        Dim proposedDate As DateTime = startDate.AddDays(interval)
        Dim additionalDaysOff As Integer = 0

        ' A weekend start moves one day forward so it is not itself counted; a Saturday start
        ' moves only to Sunday, which the loop still counts. With interval 0 and a Saturday start
        ' the shifted Sunday is already past the target, so Sunday is returned.
        If ((validationDate.DayOfWeek = DayOfWeek.Saturday) OrElse (validationDate.DayOfWeek = DayOfWeek.Sunday)) Then validationDate = validationDate.AddDays(1)

        ' Counts Saturdays and Sundays from validationDate up to and including proposedDate; the
        ' explicit exit leaves validationDate equal to proposedDate, which is what the return and
        ' the recursion start from.
        While (validationDate <= proposedDate)
            If ((validationDate.DayOfWeek = DayOfWeek.Saturday) OrElse (validationDate.DayOfWeek = DayOfWeek.Sunday)) Then
                additionalDaysOff = additionalDaysOff + 1
            End If

            If (validationDate = proposedDate) Then Exit While
            validationDate = validationDate.AddDays(1)
        End While

        'Verificam daca datele calculate cu zilele nelucratoare nu indica un week-end

        If (additionalDaysOff = 0) Then
            ' No weekend day fell inside the range, so the reached date is the deadline.
            Return validationDate
        Else
            ' The weekend days found become a new interval counted from the reached date;
            ' recursion stops once an extension of one or two days lands on weekdays only.
            Return computeDeadline(validationDate, additionalDaysOff)
        End If
    End Function

    ''' <summary>
    ''' Returneaza id-ul materiei dosarului.
    ''' Primul id al unei materii penale din tabela m_tipmaterie 
    ''' </summary>
    Public Shared Function GetPenalID() As Integer
        ' Returns a fixed 1 without reading the database; IsDossierPenal compares against the
        ' configured "id_materie_penala" value instead, so the two can differ if the configuration
        ' changes.
        Dim m_intID As Integer = 1
        Return m_intID
    End Function

    ''' <summary>
    ''' Turns a message into a count that can be summed: Nothing or "" gives 0, any other text, even
    ''' " ", gives 1.
    ''' </summary>
    Public Shared Function GetNoError(ByVal str As String) As Integer
        Dim m_Error As Integer

        If (String.IsNullOrEmpty(str)) Then
            m_Error = 0
        Else
            m_Error = 1
        End If

        Return m_Error
    End Function

    ''' <summary>
    ''' One controller created when the class is first used and shared by every request that goes
    ''' through IsDossierPenal, GetCurrentInstitutionID and GetSourceDestinationIPs; the
    ''' GetMasterConfigParameter* functions create their own instance per call instead.
    ''' </summary>
    Private Shared _masterConfigController As New MasterConfigController()

    ''' <summary>
    ''' Late-bound call: CallByName looks up methodName on the page object at run time and passes
    ''' args positionally, returning the method's result, or Nothing for a Sub. A misspelled name or
    ''' a wrong argument count fails only at run time with a MissingMemberException.
    ''' </summary>
    Public Shared Function RunMethod(ByRef sender As PageBase, ByVal methodName As String, ByVal ParamArray args() As Object) As Object
        Dim type As Type = sender.GetType()
        Return CallByName(sender, methodName, CallType.Method, args)
    End Function

    ''' <summary>
    ''' DateTime.MinValue, which is what a DateTime left unassigned or set to Nothing holds, is
    ''' turned into an empty Nullable; every other value, including an already empty one, is
    ''' returned unchanged.
    ''' </summary>
    Public Shared Function FixDate(ByVal val As Nullable(Of DateTime)) As Nullable(Of DateTime)
        Dim tempDate As Nullable(Of DateTime)

        If ((val.HasValue) AndAlso (val.Value = DateTime.MinValue)) Then
            Return tempDate
        Else
            Return val
        End If
    End Function

    ''' <summary>
    ''' Registers a client function that zeroes ASP.NET's hidden scroll-position fields plus a
    ''' startup call to it. Both registrations sit behind the check on the function block keyed by
    ''' page type, so repeated calls in one request add the scripts once. If
    ''' MaintainScrollPositionOnPostback is off the hidden fields are absent and the script does
    ''' nothing.
    ''' </summary>
    Public Shared Sub ResetScrollPosition(ByRef page As PageBase)
        If Not page.ClientScript.IsClientScriptBlockRegistered(page.GetType(), "CreateResetScrollPosition") Then
            page.ClientScript.RegisterClientScriptBlock(page.GetType(), "CreateResetScrollPosition", _
                                                        "function ResetScrollPosition() {" + vbCrLf + _
                                                        "  var scrollX = document.getElementById('__SCROLLPOSITIONX');" + vbCrLf + _
                                                        "  var scrollY = document.getElementById('__SCROLLPOSITIONY');" + vbCrLf + _
                                                        "  if (scrollX && scrollY) {" + vbCrLf + _
                                                        "    scrollX.value = 0;" + vbCrLf + _
                                                        "    scrollY.value = 0;" + vbCrLf + _
                                                        "  }" + vbCrLf + _
                                                        "}", True)

            ' A startup script is emitted at the end of the form, so the hidden fields already
            ' exist in the browser when the call runs.
            page.ClientScript.RegisterStartupScript(page.GetType(), "CallResetScrollPosition", "ResetScrollPosition();", True)
        End If
    End Sub


    ''' <summary>
    ''' Inverse of IsNullValue; ZeroIntIsNull = True makes 0, "0" and " 0 " count as having no
    ''' value.
    ''' </summary>
    Public Shared Function HasValue(ByVal obj As Object, ByVal ZeroIntIsNull As Boolean) As Boolean
        Return Not IsNullValue(obj, ZeroIntIsNull)
    End Function

    ''' <summary>
    ''' Zero counts as a value here; only DBNull, Nothing and "" are empty.
    ''' </summary>
    Public Shared Function HasValue(ByVal obj As Object) As Boolean
        Return Not IsNullValue(obj)
    End Function

    Public Shared Function IsNullValue(ByVal obj As Object) As Boolean
        Return IsNullValue(obj, False)
    End Function

    ''' <summary>
    ''' Central null rule used across this class. DBNull, Nothing and "" are always null; a
    ''' whitespace-only string is not. With CheckZero set, numeric zero and zero-like numeric
    ''' strings are null too. Example: IsNullValue(0) is False, IsNullValue(0, True) is True,
    ''' IsNullValue(" ", True) is False.
    ''' </summary>
    Public Shared Function IsNullValue(ByVal obj As Object, ByVal CheckZero As Boolean) As Boolean
        Dim bReturn As Boolean = False

        If (IsDBNull(obj)) Then
            bReturn = True
        ElseIf ((obj Is Nothing) AndAlso (Not IsNumeric(obj))) Then
            bReturn = True
        ElseIf ((TypeOf (obj) Is String) AndAlso (String.IsNullOrEmpty(obj.ToString()))) Then
            bReturn = True
        ElseIf (CheckZero) Then
            ' obj = 0 is a late-bound comparison, so numeric strings such as "0", "00" or "0.0"
            ' also pass here, not only numeric types.
            If ((IsNumeric(obj)) AndAlso (obj = 0)) Then
                bReturn = True
            ElseIf ((TypeOf (obj) Is String) AndAlso (obj.ToString().Trim() = "0")) Then
                bReturn = True
            End If
        End If
        Return bReturn
    End Function

    ''' <summary>
    ''' Uses the rule without the zero check, so 0 gives "0" and DBNull or Nothing gives "".
    ''' </summary>
    Public Shared Function GetString(ByVal obj As Object) As String
        Dim _value As String = String.Empty

        If (Utilities.HasValue(obj)) Then
            _value = obj.ToString()
        End If

        Return _value
    End Function

    Public Shared Function CompareValues(ByVal val1 As Object, ByVal val2 As Object) As Boolean
        Return CompareValues(val1, val2, False)
    End Function

    ''' <summary>
    ''' Two null values are equal, one null and one not are unequal, otherwise the trimmed ToString
    ''' forms are compared. Examples: 5 and "5 " are equal; 0 and DBNull are equal only when
    ''' TreatZeroNumericsAsNull is True; 5.0 as a Double ("5") and the string "5.0" are unequal.
    ''' </summary>
    Public Shared Function CompareValues(ByVal val1 As Object, ByVal val2 As Object, ByVal TreatZeroNumericsAsNull As Boolean) As Boolean
        Dim bReturn As Boolean = False

        If (Utilities.IsNullValue(val1, TreatZeroNumericsAsNull)) Then
            If (Utilities.IsNullValue(val2, TreatZeroNumericsAsNull)) Then
                bReturn = True
            Else
                bReturn = False
            End If
        Else
            If (Utilities.IsNullValue(val2, TreatZeroNumericsAsNull)) Then
                bReturn = False
            Else
                bReturn = (val1.ToString().Trim() = val2.ToString.Trim())
            End If
        End If

        Return bReturn
    End Function

    ''' <summary>
    ''' Rebuilds the posted form as a query string, skipping ASP.NET's hidden state fields listed in
    ''' vcal. A multi-valued field repeats its key once per value; values are URL-encoded but keys
    ''' are written as they are. Example: a=1, b="x y", b=z gives "a=1&amp;b=x+y&amp;b=z"; an empty
    ''' form gives "".
    ''' </summary>
    Public Shared Function ConvertRequestFormToQueryString(ByRef Request As HttpRequest) As String
        Dim qString As String
        Dim builder As StringBuilder = New StringBuilder()
        Dim vcal As ArrayList = New ArrayList()
        vcal.Add("__VIEWSTATE")
        vcal.Add("__EVENTTARGET")
        vcal.Add("__EVENTARGUMENT")
        vcal.Add("__EVENTVALIDATION")
        vcal.Add("__PREVIOUSPAGE")

        ' AllKeys and GetValues(i) are read by the same index, so keys(i) always names the values
        ' in v.
        Dim keys() As String = Request.Form.AllKeys


        For i As Integer = 0 To Request.Form.Count - 1
            Dim v() As String = Request.Form.GetValues(i)

            For j As Integer = 0 To v.GetUpperBound(0)
                If (Not vcal.Contains(keys(i))) Then
                    builder.AppendFormat("{0}={1}&", keys(i), HttpContext.Current.Server.UrlEncode(v(j)))
                End If
            Next
        Next

        If builder.Length > 0 Then
            ' Only the trailing "&" added after the last pair is removed here.
            qString = builder.ToString().TrimEnd("&")
        Else
            qString = String.Empty
        End If

        Return qString
    End Function

    'verifica daca dosarul este penal

    Public Shared Function IsDossierPenal(ByRef DossierID As Object) As Boolean
        Dim dossierId_BIGINT As Int64 = 0

        ' Missing, non-numeric or zero ids return False without querying. A numeric string that is
        ' not an integer, such as "12.0", fails TryParse, stays 0 and also returns False.
        If (HasValue(DossierID) AndAlso IsNumeric(DossierID)) Then
            Int64.TryParse(DossierID, dossierId_BIGINT)
        Else
            Return False
        End If

        If (dossierId_BIGINT = 0) Then
            Return False
        Else
            Dim connectionString As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
            ' The penal category id is read from configuration on each call through the shared
            ' controller, before the dossier query runs.
            Dim idPenalMaterieDB As Object = _masterConfigController.GetParameters("id_materie_penala").Valoare_int

            Dim sqlQuery As String = "select id_tipcategoriecaz from v_dosar WHERE id_dosar=@iddosar"
            Dim myParameter As SqlParameter = New SqlParameter("iddosar", SqlDbType.BigInt)
            myParameter.Value = dossierId_BIGINT
            Dim result As Object

            Try
                result = SqlHelper.ExecuteScalar(connectionString, CommandType.Text, sqlQuery, myParameter)
                ' A NULL or zero category returns False; otherwise the dossier's category is
                ' compared late-bound with the configured id.
                If (HasValue(result, True) AndAlso (result = idPenalMaterieDB)) Then
                    Return True
                Else
                    Return False
                End If
            Catch s As SqlException
                ' Rethrowing with a bare Throw keeps the original stack trace for the caller.
                Throw
            End Try
        End If
    End Function

    'Initializare dropdown alegatii
    Public Shared Sub SetItemAlegati(ByVal dll As DropDownList)
        ' Inserts a placeholder at index 0 with value "0", which HasValue(…, True) treats as no
        ' selection. Calling it twice on the same list adds two placeholders.
        Dim firstItemAlegati As ListItem = New ListItem()
        firstItemAlegati.Text = "-- Alegeţi din listă --"
        firstItemAlegati.Value = "0"
        dll.Items.Insert(0, firstItemAlegati)
    End Sub


    ''' <summary>
    ''' FileMode.Create overwrites an existing file or creates a new one, and the Finally block
    ''' closes the stream even when Write fails. buffer is passed ByRef but not changed.
    ''' </summary>
    Public Shared Sub WriteToFile(ByVal strPath As String, ByRef buffer() As Byte)
        ' Create a file
        Dim newFile As FileStream = New FileStream(strPath, FileMode.Create)
        Try
            ' Write data to the file
            newFile.Write(buffer, 0, buffer.Length)
        Finally
            ' Close file
            newFile.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Replaces every "|" with "," and turns Nothing or "" into "": "|a|b|" gives ",a,b,". It is
    ''' not the reverse of AddSeparator, which splits on ", " with a space.
    ''' </summary>
    Public Shared Function RemoveSeparator(ByVal value As String) As String
        If (Utilities.HasValue(value)) Then
            value = Replace(value, "|", ",")
        Else
            value = String.Empty
        End If

        Return value
    End Function

    ''' <summary>
    ''' Wraps the list in pipes and turns each ", " into "|": "a, b" gives "|a|b|", "" gives "||". A
    ''' plain "," without a space is left inside an item.
    ''' </summary>
    Public Shared Function AddSeparator(ByVal value As String) As String
        value = "|" + Replace(value, ", ", "|") + "|"

        Return value
    End Function

    Public Shared Function IsAdminPage(ByRef currentPage As PageBase) As Boolean
        ' Case-insensitive substring test on the application-relative path, so any page under a
        ' folder named admin at any depth, such as "~/reports/admin/x.aspx", counts as an admin
        ' page.
        If (currentPage.Request.AppRelativeCurrentExecutionFilePath.ToLower().Contains("/Admin/".ToLower())) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Sub CheckUserLoginStatus(ByRef currentPage As PageBase)
        'daca se cere logout -> nu fac nimic in plus
        If (currentPage.Request.AppRelativeCurrentExecutionFilePath.ToLower().Contains("logout.aspx".ToLower())) Or _
        (currentPage.Request.AppRelativeCurrentExecutionFilePath.ToLower().Contains("index.aspx".ToLower())) Then Return

        ' SESSION_ID is checked with the zero rule, so a missing, empty or 0 session id all
        ' redirect to the matching logout page. Logout and index pages return early above, which
        ' keeps the redirect from looping back into this check on the logout page itself.
        ' Response.Redirect ends the current response.
        If (Not (Utilities.HasValue(currentPage.Session(SessionKeys.SESSION_ID), True))) Then
            If (IsAdminPage(currentPage)) Then
                currentPage.Response.Redirect(currentPage.ResolveUrl("~/admin/logout.aspx"))
            Else
                currentPage.Response.Redirect(currentPage.ResolveUrl("~/logout.aspx"))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Depth-first search of the control tree as it stands at call time; it returns True at the
    ''' first ScriptManager found and False when none exists.
    ''' </summary>
    Public Shared Function IsAjaxEnabled(ByRef parent As Control) As Boolean
        For Each c As Control In parent.Controls
            If TypeOf c Is ScriptManager Then
                Return True
            ElseIf c.Controls.Count > 0 Then
                If (IsAjaxEnabled(c)) Then
                    Return True
                End If
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Counts rows for one dossier and hearing; both ids are typed Int64, so their text written
    ''' into the query is always numeric. The COUNT result in the first row is converted to Int64.
    ''' </summary>
    Public Shared Function CountDocumentInSedinta(ByVal connectionString As String, ByVal dosarId As Int64, ByVal sedintaId As Int64) As Int64
        Dim sqlQuery As New StringBuilder()
        sqlQuery.Append("SELECT COUNT(*) AS DocumentCount ")
        sqlQuery.Append("FROM v_Sedinta_Dosar_Document ")
        sqlQuery.AppendFormat("WHERE id_dosar = {0} ", dosarId.ToString())
        sqlQuery.AppendFormat("AND id_sedinta = {0} ", sedintaId.ToString())

        Dim ds As New DataSet()
        SqlHelper.FillDataset(connectionString, System.Data.CommandType.Text, sqlQuery.ToString(), ds, New String() {"dsSedintaDocuments"})

        Return CType(ds.Tables(0).Rows(0)("DocumentCount"), Int64)
    End Function

    Public Shared Function GetPartyNotesFromPreviousCitativ(ByVal id_dosar As String, _
                                                            ByVal id_sedinta As String, _
                                                            ByVal id_parte As String, _
                                                            ByVal id_address As Int64, _
                                                            ByVal forCommunicare As Boolean) As String

        Dim connectionString As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        Dim id_sedinta_previous As String = String.Empty
        Dim id_citativ_previous As String = String.Empty

        Dim numberOfHearings As Integer
        Dim query As String = String.Empty
        Dim ds As DataSet
        Dim cmdParams() As SqlParameter
        Dim cmdAppParams() As SqlParameter
        Dim SQLconn As SqlConnection

        'gaseste cele doua sedinte din istoric in ordine descrescatore
        query = "SELECT TOP 2 id_dosar,data,id_sedinta "
        query += "FROM v_Sedinta_Dosar "
        query += "WHERE id_dosar = @id_dosar "
        query += "and data <= (SELECT data FROM v_Sedinta_Dosar WHERE id_dosar = @id_dosar AND id_sedinta = @id_sedinta) "
        query += "ORDER by data DESC "

        ds = New DataSet
        SqlHelper.FillDataset(connectionString, System.Data.CommandType.Text, query, ds, New String() {"dsTemp"}, _
                              New SqlParameter("@id_dosar", id_dosar), _
                              New SqlParameter("@id_sedinta", id_sedinta))
        ' Up to two hearings of the dossier dated on or before the given hearing, newest first, so
        ' the given hearing itself is normally row 0 and the hearing before it row 1.
        numberOfHearings = ds.Tables(0).Rows.Count

        'daca exista sedinta anterioara
        If (numberOfHearings >= 1) Then
            ' For communications the newest row is used, which is normally the given hearing;
            ' otherwise the previous one. Example: with three hearings and the last one passed in,
            ' row 1 (the middle hearing) is used; if the given hearing is the dossier's first,
            ' only row 0 exists and it is used.
            If forCommunicare Then
                id_sedinta_previous = ds.Tables(0).Rows(0).Item("id_sedinta").ToString()
            Else
                id_sedinta_previous = ds.Tables(0).Rows(IIf(numberOfHearings = 2, 1, 0)).Item("id_sedinta")
            End If

            'search for citativ for sedinta previous
            ds = New DataSet
            query = "SELECT id_citativ, data FROM v_Citativ WHERE id_dosar=@id_dosar AND id_sedinta=@id_sedinta"

            SqlHelper.FillDataset(connectionString, System.Data.CommandType.Text, query, ds, New String() {"dsTemp"}, _
                                  New SqlParameter("@id_dosar", id_dosar), _
                                  New SqlParameter("@id_sedinta", id_sedinta_previous))
            'get informatii from citativ if available
            If (ds.Tables(0).Rows.Count > 0) AndAlso (Not (ds.Tables(0).Rows(0).Item("id_citativ") Is DBNull.Value)) Then
                id_citativ_previous = ds.Tables(0).Rows(0).Item("id_citativ")
                cmdParams = New SqlParameter(1) {}
                cmdParams(0) = New SqlParameter("@id_dosar", SqlDbType.BigInt, 4)
                cmdParams(1) = New SqlParameter("@id_citativ", SqlDbType.BigInt)
                ' Int64.Parse throws a FormatException when id_dosar or the citativ id is not an
                ' integer string.
                cmdParams(0).Value = Int64.Parse(id_dosar)
                cmdParams(1).Value = Int64.Parse(id_citativ_previous)
                ds = New DataSet()

                SQLconn = New SqlConnection(connectionString)
                SqlHelper.FillDataset( _
                        SQLconn, _
                        CommandType.StoredProcedure, _
                        "Citativ_Lista_Parti_Modificare", _
                        ds, _
                        New String() {"dsTemp"}, _
                        cmdParams)

                If (ds.Tables(0).Rows.Count > 0) Then
                    For Each row As DataRow In ds.Tables(0).Rows
                        ' A party row matches only when both party and address agree and it holds
                        ' notes; the first match is returned.
                        If (row("id_parte") = id_parte) AndAlso _
                           (row("id_adresa") = id_address) AndAlso _
                           (Not row("informatii") Is DBNull.Value) Then

                            Return CStr(row("informatii"))
                        End If
                    Next
                End If

                'cauta in citativ
                cmdAppParams = New SqlParameter(1) {}
                cmdAppParams(0) = New SqlParameter("@id_dosar", SqlDbType.BigInt, 4)
                cmdAppParams(1) = New SqlParameter("@id_citativ", SqlDbType.BigInt)
                cmdParams(0).Value = Int64.Parse(id_dosar)
                cmdParams(1).Value = Int64.Parse(id_citativ_previous)
                ds = New DataSet()

                SQLconn = New SqlConnection(connectionString)
                SqlHelper.FillDataset( _
                        SQLconn, _
                        CommandType.StoredProcedure, _
                        "Citativ_Lista_Participanti_Modificare", _
                        ds, _
                        New String() {"dsTemp"}, _
                        cmdParams)

                If (ds.Tables(0).Rows.Count > 0) Then
                    For Each row As DataRow In ds.Tables(0).Rows
                        ' In the participant list only the party has to match, so the first row of
                        ' that party with notes wins whatever its address.
                        If (row("id_parte") = id_parte) AndAlso _
                           (Not row("informatii") Is DBNull.Value) Then

                            Return CStr(row("informatii"))
                        End If
                    Next
                End If
            End If
        End If

        ' Reached when there is no hearing, no citativ, or no row with notes for the party.
        Return Nothing
    End Function

    ''' <summary>
    ''' Looks only at the dossier's most recently registered hearing (TOP 1 by data_inregistrare).
    ''' If that hearing belongs to the given department and has no postponement reason (0 or NULL),
    ''' message lists its date as dd/mm/yyyy (SQL style 103) and False is returned; otherwise
    ''' message is "" and True is returned. A latest hearing of another department is filtered out
    ''' and gives True.
    ''' </summary>
    Public Shared Function AllPreviousHearingsHasSpecifiedReason(ByVal DossierID As String, ByVal DepartmentID As String, _
                                                                 ByRef message As String, ByVal id_sedinta As Int64) As Boolean

        Dim connectionString As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString

        Dim sqlQuery As New StringBuilder()
        sqlQuery.Append("SELECT     CONVERT(varchar(30), SD.data, 103) AS SedintaDate ")
        sqlQuery.Append("FROM         v_Sedinta_Dosar_Simplu  SD INNER JOIN ")
        sqlQuery.Append("(SELECT     TOP 1 id_sedinta ")
        sqlQuery.Append("FROM v_Sedinta_Dosar ")
        sqlQuery.Append("WHERE(id_dosar = @id_dosar) ")
        sqlQuery.Append("ORDER BY data_inregistrare DESC)  X ON X.id_sedinta = SD.id_sedinta ")
        sqlQuery.Append("WHERE     (SD.id_dosar = @id_dosar) AND (SD.reasonOfPostponementID = 0 OR ")
        sqlQuery.Append("SD.reasonOfPostponementID IS NULL) AND (SD.id_departament = @id_departament) ")
        Dim ds As New DataSet("dt")
        SqlHelper.FillDataset(connectionString, System.Data.CommandType.Text, sqlQuery.ToString(), ds, New String() {"dt"}, _
                              New SqlParameter("@id_dosar", DossierID), _
                              New SqlParameter("@id_departament", DepartmentID))
        ' message is reset before the rows are inspected, so the caller never keeps text from an
        ' earlier call.
        message = ""

        If (ds.Tables(0).Rows.Count > 0) Then
            Dim virgula As String = String.Empty
            For Each r As DataRow In ds.Tables(0).Rows
                ' Dates are joined with ", "; virgula is empty for the first row so no leading
                ' comma appears.
                message += virgula & r("SedintaDate")
                virgula = ", "
            Next
            message = "Vă rugăm specificaţi motivele de amânare pentru următorul termen: " + message + "."
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Each lookup wrapper below creates a fresh controller per call and returns whatever that
    ''' controller returns, with no caching.
    ''' </summary>
    Public Shared Function GetCitationById(ByVal citationID As Int64) As ECRIS.Court.Entities.Citatie
        Dim _citationController As New ECRIS.Court.BusinessLogic.CitationController()
        Return _citationController.GetCitatieObjectById(citationID)
    End Function

    Public Shared Function GetCitatieObjectByCitativIDnParteID(ByVal id_citativ As Int64, ByVal id_parte As Int64) As ECRIS.Court.Entities.Citatie
        Dim _citationController As New ECRIS.Court.BusinessLogic.CitationController()
        Return _citationController.GetCitatieObjectByCitativIDnParteID(id_citativ, id_parte)
    End Function

    Public Shared Function GetDossieById(ByVal DossieID As Int64) As ECRIS.Court.Entities.Dossier
        Dim _dossierController As New ECRIS.Court.BusinessLogic.DossierController()
        Return _dossierController.GetDossierObjectById(DossieID)
    End Function

    Public Shared Function GetDossieByNumarNational(ByVal NumarNational As String) As ECRIS.Court.Entities.Dossier
        Dim _dossierController As New ECRIS.Court.BusinessLogic.DossierController()
        Return _dossierController.GetDossierObjectByNumarNational(NumarNational)
    End Function

    ''' <summary>
    ''' Any exception, for example from a missing parameter, becomes Nothing, so a failed read and a
    ''' stored Nothing look the same to the caller.
    ''' </summary>
    Public Shared Function GetMasterConfigParameterSTR(ByVal numeParametry As String) As String
        Dim _masterConfigController As New ECRIS.Court.BusinessLogic.MasterConfigController()
        Try
            Return _masterConfigController.GetParameters(numeParametry).Valoare_str
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Any failure returns -1, so callers must treat -1 as "not available" and not store -1 as a
    ''' real setting.
    ''' </summary>
    Public Shared Function GetMasterConfigParameterINT(ByVal numeParametry As String) As Integer
        Dim parametru As ECRIS.Court.Entities.MasterConfig
        Dim _masterConfigController As New ECRIS.Court.BusinessLogic.MasterConfigController()
        Try
            parametru = _masterConfigController.GetParameters(numeParametry)
            Return parametru.Valoare_int
        Catch ex As Exception
            Return -1
        End Try
    End Function

    Public Shared Function GetMasterConfigParameterDATE(ByVal numeParametry As String) As DateTime
        Dim parametru As ECRIS.Court.Entities.MasterConfig
        Dim _masterConfigController As New ECRIS.Court.BusinessLogic.MasterConfigController()
        Try
            parametru = _masterConfigController.GetParameters(numeParametry)
            Return parametru.Valoare_data
        Catch ex As Exception
            ' Returning Nothing from a DateTime function yields DateTime.MinValue; FixDate can
            ' turn that back into an empty Nullable.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' An empty or Nothing query returns Nothing without touching the database. ExecuteScalar gives
    ''' Nothing when no row is found and DBNull for a NULL column; both come back as Nothing, so
    ''' callers cannot tell them apart.
    ''' </summary>
    Public Shared Function GetScalarValue(ByVal query As String, ByVal ParamArray commandParameters() As SqlParameter) As Object
        If (Utilities.IsNullValue(query)) Then
            Return Nothing
        End If

        Dim result As Object = Nothing
        Dim connectionString As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString

        result = SqlHelper.ExecuteScalar(connectionString, CommandType.Text, query, commandParameters)
        If (IsDBNull(result)) Then result = Nothing

        Return result
    End Function

    ''' <summary>
    ''' Same contract as GetScalarValue, but against the "ConnectionStringArchive" connection.
    ''' </summary>
    Public Shared Function GetScalarValueFromArchive(ByVal query As String, ByVal ParamArray commandParameters() As SqlParameter) As Object
        If (Utilities.IsNullValue(query)) Then
            Return Nothing
        End If

        Dim result As Object = Nothing
        Dim connectionString As String = ConfigurationManager.ConnectionStrings("ConnectionStringArchive").ConnectionString

        result = SqlHelper.ExecuteScalar(connectionString, CommandType.Text, query, commandParameters)
        If (IsDBNull(result)) Then result = Nothing

        Return result
    End Function


    Public Shared Function GetScalarValueAsInt(ByVal query As String, ByVal ParamArray commandParameters() As SqlParameter) As Integer
        ' No row, NULL or text that is not an Integer all give 0: "42" gives 42, "4.2" gives 0.
        Return Utilities.GetValueAsInt(Utilities.GetScalarValue(query, commandParameters))
    End Function

    Public Shared Function GetScalarValueAsLong(ByVal query As String, ByVal ParamArray commandParameters() As SqlParameter) As Long
        ' Zero counts as missing in GetValueAsLong, but the result is 0 either way.
        Return Utilities.GetValueAsLong(Utilities.GetScalarValue(query, commandParameters))
    End Function

    Public Shared Function GetScalarValueAsString(ByVal query As String, ByVal ParamArray commandParameters() As SqlParameter) As String
        ' Zero counts as missing in GetValueAsString, so a stored 0 or "0" comes back as "", not
        ' "0".
        Return Utilities.GetValueAsString(Utilities.GetScalarValue(query, commandParameters))
    End Function

    ''' <summary>
    ''' Field, Table and Filter are written into the SQL text exactly as passed, so the caller
    ''' supplies complete SQL fragments. Returns the first column of the first row, or DBNull.Value
    ''' when no row matches; GetScalarValue returns Nothing in that case instead.
    ''' </summary>
    Public Shared Function GetSomethingFromSomething(ByVal Field As String, ByVal Table As String, ByVal Filter As String) As Object
        Dim connectionString As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        Dim QueryString As StringBuilder = New StringBuilder()

        QueryString.Append("SELECT " + Field + " ")
        QueryString.Append("FROM " + Table + " ")
        QueryString.Append("WHERE " + Filter + " ")

        Dim ds As DataSet = New DataSet("dt")
        SqlHelper.FillDataset(connectionString, System.Data.CommandType.Text, QueryString.ToString(), ds, New String() {"dt"})

        If (ds.Tables(0).Rows.Count > 0) Then
            Return ds.Tables(0).Rows(0)(0)
        Else
            Return System.DBNull.Value
        End If
    End Function


    ''' <summary>
    ''' Builds a fixed three-column table of dossiers listed as identical to the given one. Only the
    ''' first distinct IdenticalDossiers value is read; entries are separated by "~#~" and fields by
    ''' "~!~", with field 0 the national number, 1 the person's name and 3 the hearing date, while
    ''' field 2 is skipped. Example: "N1~!~P1~!~X~!~D1~#~N2~!~P2~!~X~!~D2" yields rows (N1, P1, D1)
    ''' and (N2, P2, D2). The table keeps its columns even when empty.
    ''' </summary>
    Public Shared Function GetIdenticalDossiers(ByVal numar_national As String) As DataSet
        Dim connectionString As String = ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        Dim dc As DataColumn

        Dim ds As DataSet
        Dim dsIdentical As DataSet
        Dim dt As DataTable


        Dim QueryString As StringBuilder = New StringBuilder()

        'load identical dosare
        QueryString = New StringBuilder()
        QueryString.Append("SELECT DISTINCT IdenticalDossiers ")
        QueryString.Append("FROM v_Dosar ")
        ' LIKE is used with the number as the pattern, so "%" or "_" inside numar_national act as
        ' wildcards.
        QueryString.Append("WHERE numar_national like @numar_national ")
        QueryString.Append("AND IdenticalDossiers is not null ")

        ds = New DataSet("IdenticalDossier")
        SqlHelper.FillDataset(connectionString, System.Data.CommandType.Text, QueryString.ToString(), ds, New String() {"dtIdenticalDossier"}, _
                              New SqlParameter("@numar_national", numar_national))

        dsIdentical = New DataSet("dsIdentical")
        dt = New DataTable("dtIdentical")
        dsIdentical.Tables.Add(dt)

        dc = New DataColumn("numar_national", Type.GetType("System.String"))
        dsIdentical.Tables(0).Columns.Add(dc)

        dc = New DataColumn("NameOfPerson", Type.GetType("System.String"))
        dsIdentical.Tables(0).Columns.Add(dc)

        dc = New DataColumn("SedintaDate", Type.GetType("System.String"))
        dsIdentical.Tables(0).Columns.Add(dc)


        If ds.Tables(0).Rows.Count > 0 Then
            Dim vIdentical As String
            Dim sIdentical() As String
            Dim i As Integer

            Dim sSingleDosar() As String
            Dim dr As DataRow
            vIdentical = CType(ds.Tables(0).Rows(0)("IdenticalDossiers"), String)
            sIdentical = Split(vIdentical, "~#~")

            For i = 0 To sIdentical.Length - 1

                dr = dt.NewRow
                ' Each entry needs at least four fields; a shorter one raises
                ' IndexOutOfRangeException when sSingleDosar(3) is read.
                sSingleDosar = Split(sIdentical(i), "~!~")
                dr("numar_national") = sSingleDosar(0)
                dr("NameOfPerson") = sSingleDosar(1)
                dr("SedintaDate") = sSingleDosar(3)

                'Add the numar_national only if it is different than curent dossier.
                'In number of identical diss, the current dos. should not be numbered
                If (Not numar_national.Equals(sSingleDosar(0))) Then
                    dsIdentical.Tables(0).Rows.Add(dr)
                End If
            Next

        End If

        Return dsIdentical

    End Function
    ''' <summary>
    ''' Returns the last path segment without its query string: "~/admin/x.aspx?id=1" gives
    ''' "x.aspx". The last "/" in the whole text is used, so "a.aspx?r=b/c" gives "c".
    ''' </summary>
    Public Shared Function GetPage(ByVal page As String) As String
        Dim index As Integer = page.LastIndexOf("/") + 1
        Dim newpage As String = page.Substring(index, page.Length - index)
        If newpage.Contains("?") Then
            Return newpage.Remove(newpage.IndexOf("?"))
        End If
        Return newpage
    End Function


    ''' <summary>
    ''' Finds active redactors matching stage, department, document type and case category; the
    ''' integer ids are written into the SQL text. With no match, message lists the names of the
    ''' four criteria separated by "&lt;br /&gt;" and a DataSet with no tables is returned, so
    ''' callers must check message or Tables.Count before reading Tables(0).
    ''' </summary>
    Public Shared Function FindProperRedactorID(ByVal TipDocumentID As Integer, ByVal TipCategoriecazID As Integer, ByVal DepartamentID As Integer, ByVal TipStadiuProcesualID As Integer, ByRef message As String) As DataSet
        message = String.Empty

        Dim QueryString As StringBuilder = New StringBuilder()
        Dim ds As DataSet
        QueryString.Append("SELECT ")
        QueryString.Append(vbTab + "dbo.v_L_Redactors.Name, ")
        QueryString.Append(vbTab + "dbo.v_L_Redactors.ID, ")
        QueryString.Append(vbTab + "dbo.v_L_Redactors.DepartmentID, ")
        QueryString.Append(vbTab + "dbo.v_RedactorXSolutionDocument.TipDocumentID, ")
        QueryString.Append(vbTab + "dbo.v_RedactorsJuridicalMatters.id_tipcategoriecaz ")
        QueryString.Append("FROM dbo.v_L_Redactors ")
        QueryString.Append("RIGHT OUTER JOIN dbo.v_RedactorsJuridicalMatters ON dbo.v_RedactorsJuridicalMatters.ReactorID = dbo.v_L_Redactors.ID ")
        QueryString.Append("RIGHT OUTER JOIN dbo.v_RedactorXSolutionDocument ON dbo.v_RedactorXSolutionDocument.RedactorID = dbo.v_L_Redactors.ID ")
        QueryString.Append("RIGHT OUTER JOIN dbo.v_RedactorXStadiuProcesual ON dbo.v_RedactorXStadiuProcesual.RedactorID = dbo.v_L_Redactors.ID ")
        QueryString.Append("WHERE dbo.v_RedactorXStadiuProcesual.TipStadiuProcesualID = " + CStr(TipStadiuProcesualID) + " ")
        QueryString.Append("AND dbo.v_L_Redactors.DepartmentID = " + CStr(DepartamentID) + " ")
        QueryString.Append("AND dbo.v_RedactorXSolutionDocument.TipDocumentID = " + CStr(TipDocumentID) + " ")
        QueryString.Append("AND dbo.v_RedactorsJuridicalMatters.id_tipcategoriecaz = " + CStr(TipCategoriecazID) + " ")
        QueryString.Append(" AND activ=1 ")

        ds = New DataSet()
        ' ConnectionString here is the shared property typed Object, passed on through late
        ' binding.
        SqlHelper.FillDataset(ConnectionString, System.Data.CommandType.Text, QueryString.ToString(), ds, New String() {"dsRedactors"})

        Dim txt As String = String.Empty

        If (ds.Tables(0).Rows.Count = 0) Then
            ds = New DataSet()
            txt = "select nume from v_N_TipStadiuProcesual where id = " + CStr(TipStadiuProcesualID)
            SqlHelper.FillDataset(ConnectionString, System.Data.CommandType.Text, txt, ds, New String() {"dsNume"})
            ' Each name lookup reads row 0 directly, so an id missing from its table raises
            ' IndexOutOfRangeException instead of producing a message.
            Dim docTipStadiu As String = CStr(ds.Tables(0).Rows(0).Item("nume"))

            ds = New DataSet()
            txt = "select nume from v_N_TipCategorieCaz where id = " + CStr(TipCategoriecazID)
            SqlHelper.FillDataset(ConnectionString, System.Data.CommandType.Text, txt, ds, New String() {"dsNume"})
            Dim docMateria As String = ds.Tables(0).Rows(0).Item("nume")

            ds = New DataSet()
            txt = "select nume from v_Departament where id_departament = " + CStr(DepartamentID)
            SqlHelper.FillDataset(ConnectionString, System.Data.CommandType.Text, txt, ds, New String() {"dsNume"})
            Dim docDepartament As String = ds.Tables(0).Rows(0).Item("nume")

            ds = New DataSet()
            txt = "select nume from v_N_TipDocument where id = " + CStr(TipDocumentID)
            SqlHelper.FillDataset(ConnectionString, System.Data.CommandType.Text, txt, ds, New String() {"dsNume"})
            Dim docTipDocumentID As String = ds.Tables(0).Rows(0).Item("nume")

            message = "TipStadiuProcesual: " + docTipStadiu + "<br />"
            message = message + "TipDocument: " + docTipDocumentID + "<br />"
            message = message + "Departament: " + docDepartament + "<br />"
            message = message + "Juridical Matter: " + docMateria

            'Return vector empty
            Return New DataSet()
        Else
            Return ds
        End If

    End Function


    ''' <summary>
    ''' The value is converted to text before TryParse, so "12" gives 12 while a Double 12.7
    ''' ("12.7"), an overflowing number or Boolean True all give 0. Missing values give 0.
    ''' </summary>
    Public Shared Function GetValueAsInt(ByVal val As Object) As Integer
        Dim idConversion As Integer

        If Utilities.HasValue(val) AndAlso Integer.TryParse(val, idConversion) Then
            Return idConversion
        Else
            Return 0
        End If
    End Function

    Public Shared Function GetValueAsLong(ByVal obj As Object) As Long
        Dim _idConversion As Long = 0

        ' Zero counts as missing here, but the outcome for zero is still 0; text that is not a
        ' whole number gives 0.
        If (HasValue(obj, True) AndAlso Long.TryParse(obj, _idConversion)) Then
            Return _idConversion
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Only a boxed DateTime can produce a value; date strings and every other type give an empty
    ''' Nullable. The check against "0:00:00" leaves the result empty for that time-only value.
    ''' </summary>
    Public Shared Function GetValueAsNDate(ByVal obj As Object) As Nullable(Of DateTime)
        Dim _result As Nullable(Of DateTime) = Nothing

        If (HasValue(obj, True)) Then
            If (TypeOf (obj) Is DateTime) Then
                If (obj <> "0:00:00") Then
                    _result = obj
                End If
            End If
        End If

        Return _result
    End Function

    Public Shared Function GetValueAsString(ByVal obj As Object) As String
        ' Zero counts as missing, so 0, "0" and DBNull all give "", while 5 gives "5".
        If (HasValue(obj, True)) Then
            Return obj.ToString()
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Boolean.TryParse accepts "true" or "false" in any case, possibly with surrounding spaces; a
    ''' boxed True converts to "True" and passes, while "1", "yes" and missing values give False.
    ''' </summary>
    Public Shared Function GetValueAsBoolean(ByVal value As Object) As Boolean
        Dim tempVal As Boolean = False

        If (Utilities.HasValue(value)) Then
            Boolean.TryParse(value, tempVal)
        End If

        Return tempVal
    End Function

    ''' <summary>
    ''' DBNull gives sNullValue; strings come back unchanged; dates use dd/MM/yyyy, where "/"
    ''' becomes the current culture's date separator; Int64 and Int32 become digits. Nothing,
    ''' Decimal, Double and any other type give "".
    ''' </summary>
    Public Shared Function FormatHelper(ByVal mydata As Object, ByVal sNullValue As String) As String
        If mydata Is DBNull.Value Then
            Return sNullValue
        Else
            If TypeOf mydata Is String Then
                Return mydata
            Else
                If TypeOf mydata Is DateTime Then
                    Return CDate(mydata).ToString("dd/MM/yyyy")
                Else
                    If TypeOf mydata Is Int64 Then
                        Return CStr(CLng(mydata))
                    Else
                        If TypeOf mydata Is Int32 Then
                            Return CStr(CInt(mydata))
                        End If
                    End If
                End If
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Only a DateTime yields text, its four-digit year; DBNull and every other type give "".
    ''' </summary>
    Public Shared Function GetYear(ByVal mydata As Object) As String

        If mydata Is DBNull.Value Then
            Return String.Empty
        ElseIf TypeOf mydata Is DateTime Then
            Return CStr(CDate(mydata).Year)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Status codes match GetNotificationStatusFromTransferMechanism: 1 transferred, 3 failed, 2
    ''' replied; 0 is initiated, and any other code gives "" rather than an error.
    ''' </summary>
    Public Shared Function TransferStatusIDtoName(ByVal TransferStatus As Integer) As String
        Select Case TransferStatus
            Case 0
                Return Resources.GlobalResources.Initiated
            Case 1
                Return Resources.GlobalResources.Data_transfered_to_destination_institution
            Case 3
                Return Resources.GlobalResources.Data_failed_to_transfer_to_destination_institution
            Case 2
                Return Resources.GlobalResources.Replied
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Uses the current culture's short date form; any conversion failure is swallowed and
    ''' emptyValue is returned, so "abc" gives emptyValue just as Nothing does.
    ''' </summary>
    Public Shared Function FormatDate(ByVal pubDate As Object, ByVal emptyValue As String) As String
        Dim rezultat As String = emptyValue

        Try
            If (Utilities.HasValue(pubDate)) Then rezultat = CDate(pubDate).ToShortDateString()
        Catch ex As Exception
        End Try
        Return rezultat
    End Function

    ''' <summary>
    ''' CLng of a missing session entry (Nothing) gives 0, and a request without session state also
    ''' gives 0; a stored non-numeric value raises an InvalidCastException.
    ''' </summary>
    Public Shared ReadOnly Property User_ID() As Long
        Get
            If Not (IsNothing(HttpContext.Current.Session)) Then
                Return CLng(HttpContext.Current.Session(SessionKeys.USER_ID))
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Goes through GetValueAsInt, so a missing or non-numeric entry gives 0; it reads Session
    ''' directly and so needs a request with session state.
    ''' </summary>
    Public Shared ReadOnly Property Department_id() As Integer
        Get
            Dim dep_id As Integer = Utilities.GetValueAsInt(HttpContext.Current.Session(SessionKeys.DEPARTMENT_ID))
            Return dep_id
        End Get
    End Property


    ''' <summary>
    ''' Null values give ""; dates use the short date form and other values ToString, after which
    ''' double quotes, single quotes and angle brackets become HTML entities. Example: a"b&lt;c
    ''' gives a&amp;quot;b&amp;lt;c.
    ''' </summary>
    Public Shared Function InlocDate(ByVal parametru As Object) As String
        Dim readValue As String = String.Empty

        If (Utilities.IsNullValue(parametru)) Then
            readValue = ""
        Else
            If (TypeOf (parametru) Is DateTime) Then
                readValue = CDate(parametru).ToShortDateString()
            Else
                readValue = parametru.ToString()
            End If

            readValue = Replace(readValue, Chr(34), "&quot;")
            readValue = Replace(readValue, Chr(39), "&#39;")
            readValue = Replace(readValue, Chr(60), "&lt;")
            readValue = Replace(readValue, Chr(62), "&gt;")
        End If

        Return readValue
    End Function

    ''' <summary>
    ''' Any control with children is searched recursively, so only childless Labels are restyled,
    ''' and their whole inline style is replaced by black text.
    ''' </summary>
    Public Shared Sub ResetLabels(ByVal parent As Control)
        For Each c As Control In parent.Controls
            If c.HasControls() Then
                ResetLabels(c)
            ElseIf TypeOf c Is Label Then
                CType(c, Label).Attributes("Style") = "color:Black"
            End If
        Next
    End Sub


    Public Shared Function IsInteger(ByVal what As Object) As Boolean
        ' The object is converted to text first: Nothing fails, a Double 3.0 ("3") passes, "12.5"
        ' fails. An object with no conversion to String raises InvalidCastException.
        Dim check As String = what
        Dim result As Integer = 0

        Return (Int32.TryParse(check, result))
    End Function

    ''' <summary>
    ''' Returns the institution's ECRIS_appserver column, or Nothing when the id has no row or the
    ''' column is NULL.
    ''' </summary>
    Public Shared Function GetInstitutionIP(ByVal id As Integer) As String
        Dim sqlQuery As String = "SELECT ECRIS_appserver FROM v_Institutie WHERE id=@id"

        Dim cmdParams(0) As SqlParameter
        cmdParams(0) = New SqlParameter("id", id)

        Return CType(Utilities.GetScalarValue(sqlQuery, cmdParams), String)
    End Function

    ''' <summary>
    ''' Read from configuration through the shared controller on every call, with no caching.
    ''' </summary>
    Public Shared Function GetCurrentInstitutionID() As Integer
        Dim _idInstitutie As Integer
        _idInstitutie = _masterConfigController.GetParameters("id_institutie_curenta").Valoare_int

        Return _idInstitutie
    End Function

    ''' <summary>
    ''' A missing institution gives "" because of GetValueAsString.
    ''' </summary>
    Public Shared Function GetInstitutionName(ByVal id As Integer) As String
        Dim sqlQuery As String = "SELECT nume FROM v_N_Institutie WHERE id=@id"

        Dim cmdParams(0) As SqlParameter
        cmdParams(0) = New SqlParameter("id", id)

        Return Utilities.GetValueAsString(Utilities.GetScalarValue(sqlQuery, cmdParams))
    End Function

    ''' <summary>
    ''' Checks in order and stops at the first failure: destination id below 1, current institution
    ''' id below 1, no source address, no destination address. sourceIP may already be filled when
    ''' False is returned for a missing destination, so callers should rely only on the return
    ''' value.
    ''' </summary>
    Public Shared Function GetSourceDestinationIPs(ByRef sourceIP As String, ByVal destinationInstitutionID As Integer, ByRef destinationIP As String) As Boolean
        If (destinationInstitutionID < 1) Then
            Return False
        End If

        Dim sourceInstitutionId As Integer = _masterConfigController.GetParameters("id_institutie_curenta").Valoare_int

        If (sourceInstitutionId < 1) Then
            Return False
        End If

        sourceIP = Utilities.GetInstitutionIP(sourceInstitutionId)

        If (String.IsNullOrEmpty(sourceIP)) Then
            Return False
        End If

        destinationIP = Utilities.GetInstitutionIP(destinationInstitutionID)

        If (String.IsNullOrEmpty(destinationIP)) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds a package with the notification type, destination and source addresses, the current
    ''' time and a new Guid, wraps the dataset as its body, attaches the transporter's encryption
    ''' key and deposits it in the output log; nothing is sent directly here. Every path that
    ''' completes returns 0.
    ''' </summary>
    Public Shared Function SendNotification(ByVal notificationType As String, ByRef data As DataSet, ByVal destinationID As Integer) As Integer
        Dim bodata As clBodyData
        Dim encriptionKey As String
        Dim metadata As clMetaData
        Dim packageSource As String
        Dim pSet As clPackageSet
        Dim transporter As DataTransporter

        Dim myExec As New ExecutionsUtils()

        ' get my IP
        packageSource = Utilities.GetInstitutionIP(GetCurrentInstitutionID())

        'get target IP 
        Dim packageDestination As String = Utilities.GetInstitutionIP(destinationID)

        ' An unknown destination becomes "" rather than Nothing, and the package is still built
        ' and queued.
        If (IsNullValue(packageDestination)) Then packageDestination = ""

        metadata = New clMetaData(notificationType, packageDestination, packageSource, Now, System.Guid.NewGuid(), Nothing)

        ' describe the encripted package
        bodata = New clBodyData(data, Nothing)

        ' describe the package set
        pSet = New clPackageSet(bodata, metadata)

        ' get a transporter intance 
        transporter = New DataTransporter(ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString)

        ' get the encription key
        encriptionKey = transporter.GetEncryptionKey
        ' The key is attached before PutPackageToOutputLog, so the package is complete when it is
        ' deposited.
        pSet.AssignEncryptionKey(encriptionKey)

        ' deposit the package set in sender^s output
        transporter.PutPackageToOutputLog(pSet)

        Return 0
    End Function

    ''' <summary>
    ''' Code 2 maps to None, the same as unknown codes, while 1 and 3 have their own states.
    ''' </summary>
    Public Shared Function GetNotificationStatusFromTransferMechanism(ByVal status As Integer) As NotificationStatus
        Dim notificationStatus As NotificationStatus

        Select Case status
            Case 1
                notificationStatus = NotificationStatus.Transfered
            Case 2
                notificationStatus = NotificationStatus.None
            Case 3
                notificationStatus = NotificationStatus.FailedToTransfer
            Case Else

                notificationStatus = NotificationStatus.None
        End Select

        Return notificationStatus
    End Function

    'verify a dossier is an associated one
    Public Shared Function IsAssociatedDossier(ByVal nationalNumber As String) As Object
        ' Any "/a" in the number marks it as associated; for example "10/20/3/44/a1" gives True.
        ' The result is a boxed Boolean typed Object.
        If (Not String.IsNullOrEmpty(nationalNumber) AndAlso nationalNumber.Contains("/a")) Then
            Return True
        End If

        Return False
    End Function

    'compute institution id responsable with managing dossier
    Public Shared Function GetInstitutionIdFromDossierNationalNumber(ByVal nationalNumber As String) As Integer
        Dim tempResult As Integer = 0

        ' Needs at least four "/"-separated parts and returns the second: "10/20/3/44" gives 20,
        ' "10/20/3" gives 0. A non-numeric second part raises InvalidCastException.
        If (Not String.IsNullOrEmpty(nationalNumber) AndAlso nationalNumber.Split("/"c).Length > 3) Then
            Return CType(nationalNumber.Split("/"c)(1), Integer)
        End If

        Return tempResult
    End Function
    'compute root dossier national number / e.g. 4833/1306/1/2008
    Public Shared Function GetRootDossierNationalNumber(ByVal nationalNumber As String)
        Dim tempResult As String = String.Empty

        If (Not String.IsNullOrEmpty(nationalNumber) AndAlso nationalNumber.Contains("/a")) Then
            tempResult = nationalNumber.Substring(0, nationalNumber.IndexOf("/a"))
        End If

        Return tempResult
    End Function

    'compute creator dossier national number / e.g. 4833/1306/1/2008.s
    Public Shared Function GetCreatorDossierNationalNumber(ByVal nationalNumber As String)
        Dim tempResult As String = String.Empty

        If (Not String.IsNullOrEmpty(nationalNumber) AndAlso nationalNumber.Contains("/a")) Then
            If (nationalNumber.Contains(".")) Then
                tempResult = nationalNumber.Substring(0, nationalNumber.LastIndexOf("."))
            Else
                tempResult = nationalNumber.Substring(0, nationalNumber.IndexOf("/a"))
            End If
        End If

        Return tempResult
    End Function

    'verify history dossiers and institution from were was transfer
    Public Shared Function GetInstitutionsHistoryList(ByVal id_dosar As Long) As List(Of InstitutionDossierInfo)
        Dim tempList As New List(Of InstitutionDossierInfo)

        'get dossier national number
        Dim sqlQuery As String = "SELECT numar_national FROM v_Dosar WHERE id_dosar=@id"
        Dim cmdParams(0) As SqlParameter
        cmdParams(0) = New SqlParameter("id", id_dosar)

        Dim tempVal As Object = Utilities.GetScalarValue(sqlQuery, cmdParams)

        ' A dossier with no national number returns an empty list without reading the history
        ' view.
        If (Not (Utilities.IsNullValue(tempVal))) AndAlso (Not (String.IsNullOrEmpty(tempVal))) Then
            'get information from history db...
            Dim tempSQL As New CSQL_sql
            tempSQL.AddBigIntAsID("id", id_dosar)
            ' The NOLOCK hint reads the view without waiting for locks, so rows from uncommitted
            ' changes may appear.
            tempSQL.Open("select id_institutie_sursa, institutie_sursa  from v_Dosar_Circuit_Extern_Informatii_Complete with (nolock) where  id_dosar=@id")

            Dim count As Integer = 1

            While Not tempSQL.EOF
                Dim tempStruct As New InstitutionDossierInfo
                tempStruct.id = count
                count = count + 1
                tempStruct.Institution_ID = tempSQL.Da("id_institutie_sursa")
                tempStruct.Institution_name = tempSQL.Da("institutie_sursa")
                tempStruct.Dossier_National_Number = tempVal.ToString()
                tempList.Add(tempStruct)
                tempSQL.MoveNext()
            End While

            'daca e dosar asociat
            If (Utilities.IsAssociatedDossier(tempVal)) Then
                Dim _tempInfo As New InstitutionDossierInfo
                _tempInfo.Institution_ID = Utilities.GetInstitutionIdFromDossierNationalNumber(tempVal)
                sqlQuery = "select nume from v_Institutie where id=@id"
                'replace cmd parameters '
                ReDim cmdParams(0)
                cmdParams(0) = New SqlParameter("id", _tempInfo.Institution_ID)
                ' Institution_name is Nothing when the id taken from the number has no row in
                ' v_Institutie.
                _tempInfo.Institution_name = Utilities.GetScalarValue(sqlQuery, cmdParams)
                _tempInfo.Dossier_National_Number = Utilities.GetRootDossierNationalNumber(tempVal)
                tempList.Add(_tempInfo)
            Else
                'nu e dosar asociat
            End If
        End If

        Return tempList
    End Function

    ''' <summary>
    ''' Shared query prefixes for the stage lookups; each caller appends its own WHERE clause.
    ''' </summary>
    Private Shared StageSimpleQuery As String = "SELECT  id_tipstadiuprocesual FROM v_Dosar "
    Private Shared StageSimpleQueryVersions As String = "SELECT  id_tipstadiuprocesual FROM v_Version_Dosar "
    Private Shared StageSimpleQueryArchive As String = "SELECT  id_tipstadiuprocesual FROM v_Arhiva_Dosar "

    ''' <summary>
    ''' Returns the first non-zero stage found in the active, then archive, then version view, or 0
    ''' when none has one. Ids below 1 return 0 without querying. All three views are read through
    ''' the main connection string, not ConnectionStringArchive.
    ''' </summary>
    Public Shared Function GetDossierStage(ByVal dosar_id As Long) As Integer
        Dim result As Integer
        If (dosar_id < 1) Then Return 0

        ' get stage for active dossier
        Dim sqlQuery As String = StageSimpleQuery + " WHERE id_dosar=@id"

        Dim cmdParams(0) As SqlParameter
        cmdParams(0) = New SqlParameter("id", dosar_id)
        result = Utilities.GetValueAsInt(Utilities.GetScalarValue(sqlQuery, cmdParams))

        'daca nu s-a gasit -> cauta in archive
        If (result = 0) Then
            sqlQuery = StageSimpleQueryArchive + " WHERE id_dosar=@id"

            ' A new parameter object is built for each query rather than reusing the one already
            ' handed to the previous command.
            ReDim cmdParams(0)
            cmdParams(0) = New SqlParameter("id", dosar_id)
            result = Utilities.GetValueAsInt(Utilities.GetScalarValue(sqlQuery, cmdParams))
        End If

        'daca nu s-a gasit cauta in versions 
        If (result = 0) Then
            sqlQuery = StageSimpleQueryVersions + " WHERE id_dosar=@id"

            ReDim cmdParams(0)
            cmdParams(0) = New SqlParameter("id", dosar_id)
            result = Utilities.GetValueAsInt(Utilities.GetScalarValue(sqlQuery, cmdParams))
        End If

        Return result
    End Function

    ''' <summary>
    ''' Same active, archive, version fallback keyed by national number; there is no empty check, so
    ''' Nothing or "" still runs all three queries and normally ends with 0.
    ''' </summary>
    Public Shared Function GetDossierStage(ByVal dossier_national_number As String) As Integer
        ' get stage for active dossier
        Dim sqlQuery As String = StageSimpleQuery + " WHERE numar_national=@number"

        Dim cmdParams(0) As SqlParameter
        cmdParams(0) = New SqlParameter("number", dossier_national_number)
        Dim result As Integer = Utilities.GetValueAsInt(Utilities.GetScalarValue(sqlQuery, cmdParams))

        'daca nu s-a gasit -> cauta in archive
        If (result = 0) Then
            sqlQuery = StageSimpleQueryArchive + " WHERE numar_national=@number"

            ReDim cmdParams(0)
            cmdParams(0) = New SqlParameter("number", dossier_national_number)
            result = Utilities.GetValueAsInt(Utilities.GetScalarValue(sqlQuery, cmdParams))
        End If

        'daca nu s-a gasit cauta in versions 
        If (result = 0) Then
            sqlQuery = StageSimpleQueryVersions + " WHERE numar_national=@number"

            ReDim cmdParams(0)
            cmdParams(0) = New SqlParameter("number", dossier_national_number)
            result = Utilities.GetValueAsInt(Utilities.GetScalarValue(sqlQuery, cmdParams))
        End If

        Return result
    End Function

    ''' <summary>
    ''' Column lists for GetDossierInfo, sharing the active, archive and version view order used by
    ''' the stage lookups.
    ''' </summary>
    Private Shared DossierSimpleQuery As String = "SELECT  id_dosar, numar_national, id_departament, id_tipstadiuprocesual FROM v_Dosar "
    Private Shared DossierSimpleQueryVersions As String = "SELECT  id_dosar, numar_national, id_departament, id_tipstadiuprocesual FROM v_Version_Dosar "
    Private Shared DossierSimpleQueryArchive As String = "SELECT  id_dosar, numar_national, id_departament, id_tipstadiuprocesual FROM v_Arhiva_Dosar "

    ''' <summary>
    ''' Integer codes for the administration and client sections of the application.
    ''' </summary>
    Public Class ECRIS2007CourtsSection
        Public Const ADMINISTRATION As Integer = 0
        Public Const CLIENT As Integer = 1
    End Class

    ''' <summary>
    ''' Tries the active, archive and version views in turn with a fresh query object each time,
    ''' fills the result from the first row found, and returns Nothing when no view has the number.
    ''' </summary>
    Public Shared Function GetDossierInfo(ByVal dossier_national_number As String) As DossierInfo
        Dim query As New CSQL_sql
        query.AddVarChar("number", dossier_national_number, 25)
        query.Open(DossierSimpleQuery + " WHERE numar_national=@number")

        If (query.EOF) Then
            query = New CSQL_sql
            query.AddVarChar("number", dossier_national_number, 25)
            query.Open(DossierSimpleQueryArchive + " WHERE numar_national=@number")

            If (query.EOF) Then
                query = New CSQL_sql
                query.AddVarChar("number", dossier_national_number, 25)
                query.Open(DossierSimpleQueryVersions + " WHERE numar_national=@number")
            End If
        End If

        If Not query.EOF Then
            Dim info As New DossierInfo
            info.id_departament = query.Da("id_departament")
            info.id_dosar = query.Da("id_dosar")
            info.id_tipstadiuprocesual = query.Da("id_tipstadiuprocesual")
            info.numar_national = query.Da("numar_national")

            Return info
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Typed Object, so callers receive the string through late binding; the configuration is read
    ''' on every access.
    ''' </summary>
    Public Shared ReadOnly Property ConnectionString() As Object
        Get
            Return ConfigurationManager.ConnectionStrings("ConnectionString").ConnectionString
        End Get
    End Property

    Public Shared ReadOnly Property ConnectionStringArchive() As Object
        Get
            Return ConfigurationManager.ConnectionStrings("ConnectionStringArchive").ConnectionString
        End Get
    End Property

    ''' <summary>
    ''' Decodes entities through a StringWriter: "a&amp;lt;b" gives "a&lt;b".
    ''' </summary>
    Public Shared Function GetHtmlDecodeString(ByVal text As String) As String
        Dim writer As New StringWriter()
        HttpUtility.HtmlDecode(text, writer)
        Return writer.ToString()
    End Function

    ''' <summary>
    ''' Encodes through a StringWriter: "a&lt;b" gives "a&amp;lt;b".
    ''' </summary>
    Public Shared Function GetHtmlEncodeString(ByVal text As String) As String
        Dim writer As New StringWriter()
        HttpUtility.HtmlEncode(text, writer)
        Return writer.ToString()
    End Function

    Public Shared Function IsInsolvency() As Boolean
        ' True only when the session entry is a string that is not blank after trimming; a
        ' whitespace-only value gives False.
        Return HttpContext.Current.Session("url_app_insolventa") IsNot Nothing AndAlso Trim(CType(HttpContext.Current.Session("url_app_insolventa"), String)).Length > 0

    End Function

    ''' <summary>
    ''' Removes seven characters outright: quote, hyphen, space, ampersand, at sign, dollar sign and
    ''' semicolon. Example: "O'Neil-Smith; x" gives "ONeilSmithx". Nothing raises
    ''' NullReferenceException.
    ''' </summary>
    Public Shared Function GetSafeSqlText(ByVal text As String) As String
        text = text.Replace("'", "")
        text = text.Replace("-", "")
        text = text.Replace(" ", "")
        text = text.Replace("&", "")
        text = text.Replace("@", "")
        text = text.Replace("$", "")
        text = text.Replace(";", "")
        Return text
    End Function

    ''' <summary>
    ''' Same removals as GetSafeSqlText except the hyphen is kept: "a-b c" gives "a-bc".
    ''' </summary>
    Public Shared Function GetSafeSqlTextTrim(ByVal text As String) As String
        text = text.Replace("'", "")
        text = text.Replace(" ", "")
        text = text.Replace("&", "")
        text = text.Replace("@", "")
        text = text.Replace("$", "")
        text = text.Replace(";", "")
        Return text
    End Function

    ''' <summary>
    ''' -1 means the file has not been read yet; the value is shared by the whole application once
    ''' set.
    ''' </summary>
    Private Shared _wordMacroVersion As Integer = -1
    ''' <summary>
    ''' Only the first successful read counts: later calls return the cached number even for a
    ''' different file path. If the first line has no "version", or the file is empty, the value
    ''' stays -1 and the file is read again next time.
    ''' </summary>
    Public Shared Function WordMacroVersion(ByVal mainMacroFile As String) As Integer
        If (_wordMacroVersion = -1) Then
            Dim mainMacroFirstLine As String
            ' The Using block closes the reader even when ReadLine fails.
            Using reader As StreamReader = File.OpenText(mainMacroFile)
                mainMacroFirstLine = reader.ReadLine
            End Using
            ' InStr is 1-based, so Substring(position + 6) starts at the character right after
            ' "version": "(version 4)" leaves " 4)", which is trimmed to "4" and gives 4. Text
            ' that is not a number there gives 1.
            If (InStr(mainMacroFirstLine, "version") <> 0) Then
                Try
                    'e.g. Option Explicit ' Main macro file (version 4)

                    _wordMacroVersion = Convert.ToInt32(mainMacroFirstLine.Substring(InStr(mainMacroFirstLine, "version") + 6).Trim().TrimEnd(")"c))
                Catch ex As Exception
                    'wrong macro
                    _wordMacroVersion = 1
                End Try
            End If
        End If

        Return _wordMacroVersion
    End Function

End Class
