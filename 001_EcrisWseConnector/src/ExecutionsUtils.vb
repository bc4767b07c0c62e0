' Provides the helpers that pages handling penal executions use to read lookup lists and detail
' rows from database views, bind them to web list controls, build display captions and navigation
' links, validate form input, allocate execution numbers and save earlier-object records through
' stored procedures. Most list readers return a DataSet whose first table has "value" and "text"
' columns, because FillDropDownList binds by exactly those names and can put a placeholder item in
' front. The validation helpers share a ByRef success flag and, when the instance was built with a
' parent page, report each error through that page. Execution numbers depend on GetRegistryBookID
' followed by a scan of existing numbers in the same registry book, department and year. Money
' text is normalised to the current culture's decimal separator before parsing, and trailing zeros
' are trimmed for display.
Imports ECRIS.Court.BusinessLogic
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

''' <summary>
''' Holds a parent page and a user id but no query state; each method opens its own CSQL_sql or
''' CStoredProcSQL object, so the methods can be called in any order.
''' </summary>
Public Class ExecutionsUtils
    ''' <summary>
    ''' The parent page receives validation messages in AddGuiValidationError; it stays Nothing when
    ''' the parameterless constructor is used.
    ''' </summary>
    Private pg As PageBase

    ''' <summary>
    ''' With this constructor pg stays Nothing and user_id stays 0, so validation errors only clear
    ''' the flag and restyle labels, and no message reaches a page.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Keeps the page for error reporting and reads the current user's id from the "id_user"
    ''' session entry through GetValueAsLong.
    ''' </summary>
    Public Sub New(ByVal parentPage As PageBase)
        pg = parentPage
        user_id = GetValueAsLong(parentPage.Session("id_user"))
    End Sub

    ''' <summary>
    ''' Text of the placeholder that AddDefaultListItem inserts at index 0 with value "0";
    ''' ValidateGuiMandatorySelectionList treats that index as "nothing chosen".
    ''' </summary>
    Public ReadOnly SELECTION_FIRST_ITEM_TEXT As String = "-- Alegeţi din listă --"
    Public ReadOnly MANDATORY_FIELD_CSSCLASS As String = "Mandatory"
    ''' <summary>
    ''' CSS class put on a field's label when that field fails validation, replacing its normal
    ''' class.
    ''' </summary>
    Public ReadOnly MANDATORY_FIELD_CSSCLASS_ERROR As String = "MandatoryMissing"
    ''' <summary>
    ''' Neither constructor assigns this ReadOnly field, so it keeps its initial False.
    ''' </summary>
    Public ReadOnly IsFirstInstanceCourt As Boolean = False
    Public user_id As Long

    ''' <summary>
    ''' Returns the grid rows for one execution's objects; sorting IsMainDossierObject descending
    ''' lists the main-dossier objects (1) before the others (0), each group ordered by type name.
    ''' </summary>
    Public Function GetDataSourceForExecutionObjectsGrid(ByVal execution_id As Long)
        Dim sql As New CSQL_sql()
        sql.AddBigIntAsID("ParentID", execution_id)
        sql.Open("SELECT id as object_id, Execution_ID as ParentID, ObjectTypeName, ObjectExtraInfo, IsMainDossierObject, Art13CP, FamilyViolence, IsClosed FROM v_Executions_Penal_Objects_FlatData WHERE Execution_ID=@ParentID ORDER BY IsMainDossierObject DESC, ObjectTypeName ASC")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    ''' <summary>
    ''' Builds an HTML fragment with one line per address of the person, joined by "&lt;br/&gt;"; a
    ''' person with no addresses gives an empty string.
    ''' </summary>
    Public Function GetPersonAddresses(ByVal person_id As Long) As String
        Dim result As String = ""
        Dim sql As New CSQL_sql()
        sql.AddBigIntAsID("person_id", person_id)
        sql.Open("SELECT tip_adresa, este_domiciliu, adresa, se_emit_citatii, judet_name, tara_name FROM v_Executions_Penal_PersonAddresses WHERE id_parte=@person_id")
        While Not sql.EOF()
            ' The break goes only in front of the second and later addresses, so the fragment
            ' never starts with one.
            If Not String.IsNullOrEmpty(result) Then result = result & "<br/>"
            ' GetCaptionAddressType throws for an unrecognised type code, which stops the whole
            ' fragment rather than skipping that one address.
            result = result & GetCaptionAddressType(sql.DaAsInt("tip_adresa"))
            ' Type code 2 shows only its caption; any other code also shows the address text, and
            ' code 0 adds the county and country, e.g. "caption: street, county, country".
            If sql.DaAsInt("tip_adresa") <> 2 Then
                result = result & ": "
                result = result & sql.DaAsString("adresa")
                If sql.DaAsInt("tip_adresa") = 0 Then
                    result = result & ", "
                    result = result & sql.DaAsString("judet_name")
                    result = result & ", "
                    result = result & sql.DaAsString("tara_name")
                End If
            End If
            ' Flags are appended after the address, so an address that is both domicile and
            ' citation address ends "... (domiciliu) (citaţii)".
            If sql.DaBitAsBoolean("este_domiciliu") Then result = result & " (domiciliu)"
            If sql.DaBitAsBoolean("se_emit_citatii") Then result = result & " (citaţii)"
            sql.MoveNext()
        End While
        Return result
    End Function

    ''' <summary>
    ''' Lists the parties of one dossier, with the party id as value and the name as text, ready for
    ''' FillDropDownList.
    ''' </summary>
    Public Function GetListOfPersons(ByVal dossier_id As Long) As DataSet
        Dim sql As New CSQL_sql()
        sql.AddBigIntAsID("id_dosar", dossier_id)
        sql.Open("SELECT id_parte as value, nume as text FROM v_Parte WHERE id_dosar=@id_dosar")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    ''' <summary>
    ''' Builds the table by hand because each item's text combines three sources: the document name,
    ''' a number fetched separately, and the pronouncement date.
    ''' </summary>
    Public Function GetListOfSolutionDocuments(ByVal dossier_id As Long) As DataSet
        Dim result As DataSet = New DataSet()
        ' The columns exist even when the query returns nothing, so binding an empty result still
        ' finds "value" and "text".
        result.Tables.Add("Table1")
        result.Tables(0).Columns.Add("value", GetType(Long), Nothing)
        result.Tables(0).Columns.Add("text", GetType(String), Nothing)
        Dim sql As New CSQL_sql()
        sql.AddBigIntAsID("id_dosar", dossier_id)
        sql.Open("SELECT id_sedinta_dosar_document, nume, numar, data_pronuntare FROM v_Executions_Penal_Solution_Documents WHERE id_dosar=@id_dosar")
        If Not sql.EOF() Then
            While Not sql.EOF()
                Dim row As DataRow = result.Tables.Item(0).NewRow()
                row("value") = sql.Da("id_sedinta_dosar_document")
                Dim rez As String = ""
                ' Each missing part is shown as "-", so a row with no name, no number and no date
                ' reads "- nr. -/-".
                rez = IIf(String.IsNullOrEmpty(sql.DaAsString("nume")), "-", sql.DaAsString("nume"))
                rez = rez & " nr. "
                ' Runs one extra query per document row to get the number from the linked
                ' document.
                Dim document_number As String = GetCaptionForDocumentNumber(row("value"))
                rez = rez + IIf(String.IsNullOrEmpty(document_number), "-", document_number)
                rez = rez & "/"
                rez = rez + IIf(String.IsNullOrEmpty(sql.DaAsDateString("data_pronuntare")), "-", sql.DaAsDateString("data_pronuntare"))
                row("text") = rez
                result.Tables.Item(0).Rows.Add(row)
                sql.MoveNext()
            End While
        End If
        Return result
    End Function

    ''' <summary>
    ''' Lookup lists from here on return the active entries of one nomenclature view as value/text
    ''' pairs; the ORDER BY of each decides the order the user sees.
    ''' </summary>
    Public Function GetListOfStagesStages()
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, nume as text FROM v_N_TipStadiuProcesual WHERE activ=1 ORDER BY id ASC")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    Public Function GetListOfActionTypes()
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, nume as text FROM v_N_TipActiunePedeapsa WHERE activ=1 ORDER BY id ASC")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    Public Function GetListOfInstitutions()
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, nume as text FROM v_N_Institutie_Instanta WHERE activ=1 ORDER BY nume ASC")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    Public Function GetListOfCourtsPenitentiaries()
        Dim sql As New CSQL_sql()
        ' Mixes two kinds of institution (type codes 2 and 4); sorting by type first keeps each
        ' kind together, and within a kind entries are sorted by name.
        sql.Open("SELECT id as value, nume as text, activ FROM v_N_Institutie WHERE activ = 1 And (id_tipentitatejudiciara = 2 Or id_tipentitatejudiciara = 4) ORDER BY id_tipentitatejudiciara, nume")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    Public Function GetListOfPenitentiaries()
        Dim sql As New CSQL_sql()
        ' Uses the same type-4 filter as ValidateEvdetInstitutionID, so every entry here has an id
        ' that passes the id-only overload of that check.
        sql.Open("SELECT id as value, nume as text, activ FROM v_N_Institutie WHERE activ = 1 And id_tipentitatejudiciara = 4 ORDER BY nume")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    Public Function GetListOfObjectsActionsToPerform()
        Dim sql As New CSQL_sql()
        ' Besides value and text, these lists also carry the activ column, always 1 because of the
        ' filter.
        sql.Open("SELECT id as value, Name as text, activ FROM v_N_Executions_ObjectsPunishmentActions WHERE activ = 1 ORDER BY Name")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    Public Function GetListOfExecutionMode()
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, Name as text, activ FROM N_Executions_Mode WHERE activ = 1 ORDER BY Name")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    Public Function GetListOfPassPossessionToStateProperty()
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, Name as text, activ FROM N_Executions_PassPossessionToStateProperty WHERE activ = 1 ORDER BY Name")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    Public Function GetListOfJudicialExpenciesSituation()
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, Name as text, activ FROM N_Executions_JudicialExpenciesSituation WHERE activ = 1 ORDER BY Name")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    Public Function GetListOfObjectsMeasureDetailTypes()
        Dim sql As New CSQL_sql()
        ' This overload keeps filtru1 in the result so a caller can filter the rows itself; the
        ' overloads below filter by measure type in SQL instead.
        sql.Open("SELECT id as value, Name as text, activ, filtru1 FROM N_Executions_MeasureDetailTypes WHERE activ = 1 ORDER BY Name")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    ''' <summary>
    ''' The measure type id goes straight into the SQL text, so only integers reach the query
    ''' because of the parameter type.
    ''' </summary>
    Public Function GetListOfObjectsMeasureDetailTypes(ByVal MeasureTypeID As Integer)
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, Name as text, activ FROM N_Executions_MeasureDetailTypes WHERE activ = 1 and filtru1 = " & MeasureTypeID & " ORDER BY Name")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    Public Function GetListOfPunishmentMeasureTypes(ByVal MeasureTypeID As Integer)
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, Name as text, activ FROM N_Executions_PunishmentMeasureType WHERE activ = 1 and filtru1 = " & MeasureTypeID & " ORDER BY Name")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    ''' <summary>
    ''' The LEFT JOIN returns every active detail type for the measure type, with duration columns
    ''' filled from the given object's saved measure when one exists and NULL otherwise, so a form
    ''' can show all options with stored values prefilled.
    ''' </summary>
    Public Function GetListOfObjectsMeasureDetailTypes(ByVal MeasureTypeID As Integer, ByVal ObjectID As Long)
        Dim sql As New CSQL_sql()
        sql.Open("SELECT n.id as value, n.Name as text, n.activ, m.MeasureDays, m.MeasureWeeks, m.MeasureMonths, m.MeasureYears FROM N_Executions_MeasureDetailTypes n LEFT JOIN Executions_Penal_ObjectMeasures m on m.ExecutionObjectID = " & ObjectID & " and m.MeasureDetailTypeID = n.id WHERE n.activ = 1 and n.filtru1 = " & MeasureTypeID & " ORDER BY n.Name")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    Public Function GetListOfCurrencies()
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, nume as text FROM v_N_Currencies WHERE activ=1 ORDER BY id ASC")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    ''' <summary>
    ''' Builds a fixed two-row list without touching the database; the columns are untyped, so the
    ''' values are the strings "1" and "2".
    ''' </summary>
    Public Function GetMeasureTypes()
        Dim ds As DataSet = New DataSet()
        Dim table As DataTable = New DataTable()
        table.Columns.Add("value")
        table.Columns.Add("text")
        table.Rows.Add("1", "Măsuri educative neprivative")
        table.Rows.Add("2", "Măsuri educative privative")
        ds.Tables.Add(table)
        Return ds
    End Function

    Public Function GetListOfAttackPeriods()
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, name as text FROM v_N_Executions_AttackPeriods WHERE activ=1 ORDER BY id ASC")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    Public Function GetListOfJudgmentBecameFinalType()
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, name as text FROM v_N_Executions_JudgmentBecameFinalType WHERE activ=1 ORDER BY id ASC")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    Public Function GetListOfJudecators()
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, name as text FROM v_Personel_Judecatores ORDER BY name ASC")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    Public Function GetListOfActNormativ()
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, name as text FROM v_N_ObjectActNormativ ORDER BY id ASC")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    Public Function GetListOfObjectAssociationType()
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, name as text FROM v_N_Executions_TypeOfObjectAssociation ORDER BY name ASC")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    Public Function GetListOfWayOfExecution()
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, nume as text FROM v_N_TipExecutarePedeapsa WHERE activ=1 ORDER BY nume ASC")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    ''' <summary>
    ''' Complement of GetListOfWayOfExecution: returns only the entries marked inactive, ordered by
    ''' name.
    ''' </summary>
    Public Function GetListOfInactiveWayOfExecution()
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, nume as text FROM v_N_TipExecutarePedeapsa WHERE activ=0 ORDER BY nume ASC")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    Public Function GetListOfSupervisionAuthorities()
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, Name as text FROM v_N_Executions_SupervisionAuthority WHERE activ=1 ORDER BY Name ASC")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    ''' <summary>
    ''' Measures are filtered by filtru1 equal to the given way of execution; the id is put into the
    ''' SQL text.
    ''' </summary>
    Public Function GetListOfSupervisionMeasures(ByRef wayofexecution As Integer)
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, Name as text FROM v_N_Executions_SupervisionMeasures WHERE activ=1 AND filtru1 = " & wayofexecution & " ORDER BY Name ASC")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    Public Function GetListOfActionsForSafetyMeasures()
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, Name as text FROM v_N_Executions_ActionsForSafetyMeasures WHERE activ=1 ORDER BY Name ASC")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    Public Function GetListOfMeasuresAboutTheStateOfTheArest()
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, Name as text FROM v_N_Executions_MeasuresAboutTheStateOfTheArest WHERE activ=1 ORDER BY Name ASC")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    ''' <summary>
    ''' No ORDER BY here or in the two overloads below, so SQL Server gives no guaranteed row order.
    ''' </summary>
    Public Function GetListOfObligations()
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, Name as text FROM v_N_Executions_Obligations WHERE activ=1")
        Dim ds = sql.GetDataSet()
        Return ds
    End Function

    ''' <summary>
    ''' Filtered variant: only obligations whose filtru1 matches the given way of execution.
    ''' </summary>
    Public Function GetListOfObligations(ByRef wayofexecution As Integer)
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, Name as text FROM v_N_Executions_Obligations WHERE activ=1 AND filtru1 = " & wayofexecution)
        Dim ds = sql.GetDataSet()
        Return ds
    End Function

    ''' <summary>
    ''' Entries with no filtru1 at all, which the filtered overload above can never return.
    ''' </summary>
    Public Function GetListOfOldObligations()
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, Name as text FROM v_N_Executions_Obligations WHERE activ=1 AND filtru1 is null")
        Dim ds = sql.GetDataSet()
        Return ds
    End Function

    Public Function GetListOfReeducationCenters()
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, Name as text FROM v_N_Executions_ReeducationCenter WHERE activ=1 ORDER BY Name ASC")
        Dim ds = sql.GetDataSet()
        Return ds
    End Function

    Public Function GetListOfRelatedMeasuresAndObligations()
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, Name as text FROM v_N_Executions_RelatedMeasuresAndObligations WHERE activ=1")
        Dim ds = sql.GetDataSet()
        Return ds
    End Function

    Public Function GetListOfProbationOffices()
        Dim sql As New CSQL_sql()
        ' No activ filter here; the extra ECRIS_appserver column travels with each office for
        ' callers that need it.
        sql.Open("SELECT id as value, nume as text, ECRIS_appserver FROM v_N_Institutie_Probation ORDER BY nume ASC")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    Public Function GetListOfEducationalCenters()
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, nume as text FROM v_N_Institutie_CentruReeducare WHERE activ = 1 ORDER BY nume ASC")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    ''' <summary>
    ''' Counsellors are limited to one institution, whose id is put directly into the SQL text.
    ''' </summary>
    Public Function GetListOfProbationCouncellors(ByRef id_institutie As Integer)
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, nume as text FROM v_N_ConsilieriInstitutie WHERE activ=1 AND id_institutie = " & id_institutie & " ORDER BY nume ASC")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    Public Function GetListOfSecondaryPunishments()
        Dim sql As New CSQL_sql()
        ' Returns only entries with no filtru1; the overload below selects entries by filtru1
        ' values.
        sql.Open("SELECT id as value, nume as text FROM V_N_TipPedeapsaComplimentara WHERE activ=1 and filtru1 is null")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    ''' <summary>
    ''' The type argument is placed inside "in ( )" as given, so it must already be a
    ''' comma-separated list of filtru1 values such as "1,3".
    ''' </summary>
    Public Function GetListOfSecondaryPunishments(ByRef type As String)
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, nume as text FROM V_N_TipPedeapsaComplimentara WHERE activ=1 and filtru1 in (" & type & ")")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function


    Public Function GetListOfEducativeMeasures()
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, nume as text FROM V_N_TipMasuriEducative WHERE activ=1")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    Public Function GetListOfSafetyEducativeMeasures()
        Dim sql As New CSQL_sql()
        sql.Open("SELECT id as value, nume as text FROM V_N_TipMasuraSiguranta WHERE activ=1")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    Public Function GetListOfOldSafetyEducativeMeasures()
        Dim sql As New CSQL_sql()
        ' Selects by id range instead of the activ flag, so entries with id below 8 are returned
        ' whether active or not.
        sql.Open("SELECT id as value, nume as text FROM V_N_TipMasuraSiguranta WHERE id < 8")
        Dim ds = sql.GetDataSet()

        Return ds
    End Function

    ''' <summary>
    ''' Returns the number of executions for a given dossier
    ''' </summary>
    Public Function GetCountOfExecutionsByDossierID(ByVal dossier_id As Long) As Integer
        ' COUNT(*) always yields one row, so a dossier with no executions gives 0 rather than an
        ' empty result.
        Dim count As Integer
        Dim sql As New CSQL_sql()
        sql.Open(String.Format("SELECT Count(*) As ExecutionCounter FROM v_Executions_Penal_FlatData WHERE Dossier_ID = {0}", dossier_id))
        count = sql.Da("ExecutionCounter")
        Return count
    End Function

    ''' <summary>
    ''' Runs the registry-book stored procedure; a Run result of 0 counts as success and the output
    ''' parameter becomes the result, any other result gives Nothing so callers can stop early.
    ''' </summary>
    Public Function GetRegistryBookID(ByVal dossier_stage_id As Integer) As Integer?
        Dim cm As New CStoredProcSQL("Executions_Penal_GetRegistryBookID")
        cm.AddIntAsID("dossier_stage_id", dossier_stage_id)
        cm.AddIntOut("registry_book_id")

        Dim registry_book_id As Integer? = Nothing

        If cm.Run = 0 Then
            registry_book_id = cm.Param("registry_book_id")
            Return registry_book_id
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Matches only on execution number and national dossier number; returns 0 when no row matches
    ''' and the first row's id when several do.
    ''' </summary>
    Public Function GetExecutionID(ByVal DossierNumber As String, ByVal ExecutionNumber As Long, ByVal SolutionsDate As Date?, ByVal SolutionsNumber As String) As Long
        Dim sql As New CSQL_sql()

        sql.AddIntAsID("ExecutionNumber", ExecutionNumber)
        sql.AddVarChar("DossierNumarNational", DossierNumber, 25)

        sql.Open("SELECT id_execution FROM v_Executions_Penal_FlatData_Ext WHERE ExecutionNumber=@ExecutionNumber AND DossierNumarNational=@DossierNumarNational")

        If sql.EOF() Then
            Return 0
        Else
            Return sql.DaAsLong("id_execution")
        End If

    End Function

    ''' <summary>
    ''' Uses a SqlParameter array with GetScalarValue; GetValueAsInt turns the scalar, including a
    ''' missing one, into an Integer.
    ''' </summary>
    Public Function GetExecutionNumber(ByVal ExecutionID As Long) As Integer
        Dim sqlText As String = "SELECT ExecutionNumber FROM v_Executions_Penal_FlatData WHERE id_execution=@ExecutionID"
        Dim ps(0) As SqlParameter

        ps(0) = New SqlParameter("ExecutionID", ExecutionID)

        Return GetValueAsInt(GetScalarValue(sqlText, ps))
    End Function

    ''' <summary>
    ''' Returns the warrant documents of one execution that concern one person, limited to the
    ''' document types listed in three configuration parameters.
    ''' </summary>
    Public Function GetListOfWarrants(ByVal execution_id As Long, ByVal person_id As Long) As DataSet
        Dim objMasterConfigController As MasterConfigController = New MasterConfigController()
        ' Each parameter holds pipe-separated type ids; the three strings are joined end to end
        ' before cleanup.
        Dim strWarrantDocumentTypes As String = objMasterConfigController.GetParameters("id_warrant_document_types_for_executions_condamnari_definitive").Valoare_str
        strWarrantDocumentTypes = strWarrantDocumentTypes + objMasterConfigController.GetParameters("id_warrant_document_types_for_executions_arest_preventiv").Valoare_str
        strWarrantDocumentTypes = strWarrantDocumentTypes + objMasterConfigController.GetParameters("id_warrant_document_types_for_executions").Valoare_str
        ' Cleanup example: "|5|7|" & "|9|" & "" gives "|5|7||9|", collapsing gives "|5|7|9|",
        ' trimming gives "5|7|9", and the last step gives "5,7,9" for the IN list.
        strWarrantDocumentTypes = strWarrantDocumentTypes.Replace("||", "|")
        strWarrantDocumentTypes = strWarrantDocumentTypes.TrimStart("|")
        strWarrantDocumentTypes = strWarrantDocumentTypes.TrimEnd("|")
        strWarrantDocumentTypes = strWarrantDocumentTypes.Replace("|", ",")

        If Not String.IsNullOrEmpty(strWarrantDocumentTypes) Then
            ' id_parte holds pipe-delimited party ids, so LIKE '%|42|%' matches party 42 only when
            ' it sits between pipes and does not match 142 or 420.
            Dim sql = "SELECT ED.id_document as value, D.tipDocument as text FROM v_Document_Executions_Penal ED" &
                      " INNER JOIN v_Document_Informatii_Complete D ON ED.id_document = D.id_document" &
                      " WHERE id_execution=" & execution_id.ToString() &
                      " AND D.id_tipDocument in (" & strWarrantDocumentTypes & ")" &
                      " AND id_parte LIKE '%|" & person_id.ToString() & "|%' "
            Dim sqlObject = New CSQL_sql
            sqlObject.Open(sql)

            Return sqlObject.GetDataSet()
        Else
            ' With no configured types the query is skipped and an empty value/text table is
            ' returned, so binding still works and shows no warrants.
            Dim ds As DataSet = New DataSet()
            ds.Tables.Add()
            ds.Tables(0).Columns.Add("value", GetType(Long))
            ds.Tables(0).Columns.Add("text", GetType(String))
            Return ds
        End If

    End Function

    ''' <summary>
    ''' Currencies are bound without the placeholder item, so the first currency is selected by
    ''' default; the other Fill helpers add the placeholder.
    ''' </summary>
    Public Sub FillCurrenciesDropDownList(ByRef cntList As DropDownList)
        FillDropDownList(cntList, GetListOfCurrencies(), False)
    End Sub

    Public Sub FillActionTypesDropDownList(ByRef cntList As DropDownList)
        FillDropDownList(cntList, GetListOfActionTypes())
    End Sub

    Public Sub FillInstitutionsDropDownList(ByRef cntList As DropDownList)
        FillDropDownList(cntList, GetListOfInstitutions())
    End Sub


    Public Sub FillCourtsPenitentiariesDropDownList(ByRef cntList As DropDownList)
        FillDropDownList(cntList, GetListOfCourtsPenitentiaries())
    End Sub

    Public Sub FillObjectsActionsToPerform(ByRef cntList As DropDownList)
        FillDropDownList(cntList, GetListOfObjectsActionsToPerform())
    End Sub

    ''' <summary>
    ''' Default overload: binds and then inserts the placeholder item.
    ''' </summary>
    Public Sub FillDropDownList(ByRef cntList As ListControl, ByRef ds As DataSet)
        FillDropDownList(cntList, ds, True)
    End Sub

    ''' <summary>
    ''' Binds by the fixed "text" and "value" column names, so any DataSet passed in must have those
    ''' columns in its first table.
    ''' </summary>
    Public Sub FillDropDownList(ByRef cntList As ListControl, ByRef ds As DataSet, ByVal AddDefaultItem As Boolean)
        cntList.DataSource = ds
        cntList.DataTextField = "text"
        cntList.DataValueField = "value"
        cntList.DataBind()

        ' The placeholder is inserted after DataBind because binding replaces the item list and
        ' would drop an item added earlier.
        If AddDefaultItem Then
            AddDefaultListItem(cntList)
        End If
    End Sub

    Public Sub AddDefaultListItem(ByRef cnt As ListControl)
        ' The integer 0 is converted to the item value "0", the value callers see when nothing
        ' real is chosen.
        Dim file As New ListItem(SELECTION_FIRST_ITEM_TEXT, 0)
        cnt.Items.Insert(0, file)
    End Sub

    ''' <summary>
    ''' Copies each item's text into a Title attribute so long entries show in full on hover; call
    ''' it after binding and after adding the placeholder so every item gets one.
    ''' </summary>
    Public Sub AddToolTipsAtDropDownListItems(ByRef cntList As ListControl)
        Dim itm As ListItem
        For Each itm In cntList.Items
            itm.Attributes.Add("Title", itm.Text)
        Next
    End Sub

    ''' <summary>
    ''' SelectedIndex -1 means no selection and 0 means the placeholder, so both fail; this relies
    ''' on the list having the placeholder at index 0, otherwise the first real entry would be
    ''' rejected.
    ''' </summary>
    Public Sub ValidateGuiMandatorySelectionList(ByRef succeded As Boolean, ByRef cntList As DropDownList, ByRef cntLabel As Label, ByVal message As String)
        If cntList.SelectedIndex < 1 Then
            AddGuiValidationError(succeded, cntLabel, message)
        End If
    End Sub

    ''' <summary>
    ''' Only ever sets the flag to False, so a caller starts with True, runs several checks and
    ''' reads the flag at the end to get all errors reported at once.
    ''' </summary>
    Public Sub AddGuiValidationError(ByRef succeded As Boolean, ByRef cntLabel As Label, ByVal message As String)
        cntLabel.CssClass = MANDATORY_FIELD_CSSCLASS_ERROR
        ' Without a parent page the message is not shown anywhere; only the label style and the
        ' flag change.
        If pg IsNot Nothing Then
            pg.eroare_nr = 1
            pg.WriteErrorMessage(message)
        End If
        succeded = False
    End Sub

    ''' <summary>
    ''' Same as the overload above for errors that have no label to restyle.
    ''' </summary>
    Public Sub AddGuiValidationError(ByRef succeded As Boolean, ByVal message As String)
        If pg IsNot Nothing Then
            pg.eroare_nr = 1
            pg.WriteErrorMessage(message)
        End If
        succeded = False
    End Sub


    ''' <summary>
    ''' Relies on the date control's strict check; a failing date marks its label and clears the
    ''' flag.
    ''' </summary>
    Public Sub ValidateGuiDateTime(ByRef succeded As Boolean, ByRef cntDate As IwcDateInput, ByRef cntLabel As Label, ByVal message As String)
        If Not cntDate.isValidStrict() Then
            AddGuiValidationError(succeded, cntLabel, message)
        End If
    End Sub

    ''' <summary>
    ''' An empty value passes because the amount is optional; a non-empty value must parse through
    ''' TryParseDecimal with either "." or "," as separator.
    ''' </summary>
    Public Sub ValidateGuiCurrency(ByRef succeded As Boolean, ByRef value As String, ByRef cntLabel As Label, ByVal message As String)
        If Not String.IsNullOrEmpty(value) Then
            Dim decValue As Decimal = 0
            If Not TryParseDecimal(value, decValue) Then
                AddGuiValidationError(succeded, cntLabel, message)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns a JavaScript link that opens the dossier detail page in the parent frame, only after
    ''' confirming that the dossier exists; otherwise it returns an empty string so callers can hide
    ''' the link.
    ''' </summary>
    Public Function GetURLLinkOfDossier(ByVal dossier_id As Long) As String
        If IsNullValue(dossier_id) Then Return ""

        Dim sql As New CSQL_sql()
        sql.AddBigInt("dossier_id", dossier_id)
        sql.Open("SELECT id_dosar FROM v_Dosar WHERE id_dosar=@dossier_id")
        If Not sql.EOF() Then
            Return "javascript:parent.afisare_pagina('dosar_detalii.aspx?id_dosar=" & dossier_id & "');"
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' The parameter is untyped; the document row supplies the dossier, document and session ids
    ''' needed for the result-page link, and an unknown id gives an empty string.
    ''' </summary>
    Public Function GetURLLinkOfSolutionDocument(ByVal sedinta_dosar_document_id) As String
        If IsNullValue(sedinta_dosar_document_id) Then Return ""

        Dim sql As New CSQL_sql()
        sql.AddBigInt("sedinta_dosar_document_id", sedinta_dosar_document_id)
        sql.Open("SELECT id_document, id_dosar, id_sedinta FROM v_Sedinta_Dosar_Document WHERE id_sedinta_dosar_document=@sedinta_dosar_document_id")
        If Not sql.EOF() Then
            Return String.Format("javascript:parent.afisare_pagina('dosar_sedinta_rezultat.aspx?id_dosar={0}&id_document={1}&id_sedinta={2}');", sql.Da("id_dosar"), _
                                 sql.Da("id_document"), sql.Da("id_sedinta"))
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' The link needs an address id, so a person with no address row in that dossier gets an empty
    ''' string instead of a link.
    ''' </summary>
    Public Function GetURLLinkOfPerson(ByVal parte_id As Long, ByVal dosar_id As Long) As String
        If IsNullValue(dosar_id) Then Return ""
        If IsNullValue(parte_id) Then Return ""

        Dim sql As New CSQL_sql()
        sql.AddBigInt("id_dosar", dosar_id)
        sql.AddBigInt("id_parte", parte_id)
        ' TOP 1 takes whichever address the view returns first, and the NOLOCK hint reads without
        ' waiting on other transactions' locks.
        sql.Open("SELECT TOP 1 id_adresa FROM v_Parte_Adresa_Simplu WITH (NOLOCK) WHERE id_dosar=@id_dosar AND id_parte=@id_parte")
        If Not sql.EOF Then
            ' Unlike the other link builders this returns an application-relative page path rather
            ' than a JavaScript call.
            Return String.Format("~\dosar_parti.aspx?id_dosar={0}&id_parte={1}&id_adresa={2}", dosar_id, parte_id, sql.Da("id_adresa"))

        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Checks the upper-cased name in a fixed order, so the first match wins: "Apel recurs"
    ''' contains both words but becomes "Red" because APEL is tested before RECURS; no match gives
    ''' "".
    ''' </summary>
    Public Function GetExecutionStageColor(ByVal StageName As String) As String
        If StageName.ToUpper.Contains("FOND") Then
            Return "Blue"
        ElseIf StageName.ToUpper.Contains("APEL") Then
            Return "Red"
        ElseIf StageName.ToUpper.Contains("RECURS") Then
            Return "Green"
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Same matching rule as GetExecutionStageColor, returning a Color and falling back to Black
    ''' instead of an empty string.
    ''' </summary>
    Public Function GetExecutionStageColorAsCOLOR(ByVal StageName As String) As System.Drawing.Color
        If StageName.ToUpper.Contains("FOND") Then
            Return System.Drawing.Color.Blue
        ElseIf StageName.ToUpper.Contains("APEL") Then
            Return System.Drawing.Color.Red
        ElseIf StageName.ToUpper.Contains("RECURS") Then
            Return System.Drawing.Color.Green
        End If

        Return System.Drawing.Color.Black
    End Function

    ''' <summary>
    ''' Produces "Type&lt;br /&gt; nr.Number/Date", with "-" for a missing number and FormatDate
    ''' supplying "-" for a missing date.
    ''' </summary>
    Public Function GetCaptionForDocument(ByVal DocumentType As String, ByVal DocumentNumber As Object, ByVal SessionDate As Object) As String
        If IsNullValue(DocumentNumber) Then
            DocumentNumber = "-"
        End If
        Dim _SessionDate = FormatDate(SessionDate, "-")
        Return DocumentType + "<br /> nr." + DocumentNumber.ToString() + "/" & _SessionDate
    End Function

    ''' <summary>
    ''' Returns empty for a null id and for any value whose text does not parse as a Long, so only
    ''' numeric ids are placed into the query text.
    ''' </summary>
    Public Function GetCaptionForDocumentNumber(ByVal id_sedinta_dosar_document As Object) As String
        If IsNullValue(id_sedinta_dosar_document, True) Then Return String.Empty
        Dim id_sedinta_dosar_document_number As Long = 0
        If Long.TryParse(id_sedinta_dosar_document.ToString(), id_sedinta_dosar_document_number) Then
            Return GetValueAsString(GetScalarValue("SELECT numar AS numar_full " & _
                                         " FROM v_Sedinta_Dosar_Document LEFT OUTER JOIN dbo.v_Document ON" & _
                                         " v_Sedinta_Dosar_Document.id_document = dbo.v_Document.id_document" & _
                                         " WHERE v_Sedinta_Dosar_Document.id_sedinta_dosar_document=" & id_sedinta_dosar_document))
        Else
            Return String.Empty
        End If

    End Function


    ''' <summary>
    ''' Maps the stored address type code to its caption; an unknown code raises an
    ''' ApplicationException, which GetPersonAddresses does not catch.
    ''' </summary>
    Private Function GetCaptionAddressType(ByVal addressType As Integer)
        Select Case addressType
            Case ECRISUtils.ExecutionsObjects.PersonAddressType.PostalAddress : Return "Adresa poştală"
            Case ECRISUtils.ExecutionsObjects.PersonAddressType.Penitenciar : Return "Penitenciar"
            Case ECRISUtils.ExecutionsObjects.PersonAddressType.UnknownAddress : Return "Adresă necunoscută"
            Case Else
                Throw New ApplicationException("Address Type with value '{0}' is unknown for the system!!!")
        End Select
    End Function

    ''' <summary>
    ''' Joins the parts that have values with ", ", e.g. Years 2, Months empty, Days 10 gives "2
    ''' ani, 10 zile"; all three empty gives "".
    ''' </summary>
    Public Function GetCaptionForPeriod(ByVal Years As Object, ByVal Months As Object, ByVal Days As Object) As String
        Dim result As String = String.Empty

        If HasValue(Years, True) Then
            result += Years & " ani"
        End If
        If HasValue(Months, True) Then
            If Not String.IsNullOrEmpty(result) Then
                result += ", "
            End If
            result += Months & " luni"
        End If
        If HasValue(Days, True) Then
            If Not String.IsNullOrEmpty(result) Then
                result += ", "
            End If
            result += Days & " zile"
        End If

        Return result
    End Function

    ''' <summary>
    ''' Puts the period first and the fine after it, adding the comma only when both exist; e.g. 1
    ''' year and a 500 fine gives "1 ani, 500" followed by the currency name.
    ''' </summary>
    Public Function GetCaptionForPunishment(ByVal Years As Object, ByVal Months As Object, ByVal Days As Object, ByVal Money As Object, ByVal Currency As Object) As String

        Dim punishmentCaption As String = String.Empty
        punishmentCaption = GetCaptionForPeriod(Years, Months, Days)
        Dim Amenda As String = String.Empty
        Amenda = GetCaptionForMoneyFine(Money, Currency)
        If Not String.IsNullOrEmpty(Amenda) Then
            If Not String.IsNullOrEmpty(punishmentCaption) Then punishmentCaption = punishmentCaption + ", "
            punishmentCaption = punishmentCaption + Amenda
        End If
        Return punishmentCaption
    End Function

    ''' <summary>
    ''' The amount is formatted through GetMoneyValueAsString and followed by the currency name
    ''' looked up by id, one query per call; no amount gives "".
    ''' </summary>
    Public Function GetCaptionForMoneyFine(ByVal Money As Object, ByVal Currency As Object) As String
        Dim Amenda As String = String.Empty
        If HasValue(Money, True) Then
            If Not String.IsNullOrEmpty(Amenda) Then
                Amenda += ", "
            End If
            Amenda += GetMoneyValueAsString(Money) & " " & GetScalarValueAsString("SELECT nume FROM v_N_Currencies WHERE id=@id", New SqlParameter("id", Currency))
        End If
        Return Amenda
    End Function


    ''' <summary>
    ''' Looks up the dossier by national number within the current Department_id; on a match it
    ''' fills dossier_id and dossier_Stage_id and returns True, otherwise both ByRef arguments keep
    ''' their incoming values.
    ''' </summary>
    Public Function ValidateDossierNumber(ByVal dossier_number As String, ByRef dossier_id As Long, ByRef dossier_Stage_id As Integer) As Boolean
        If String.IsNullOrEmpty(dossier_number) Then Return False
        Dim returnValue = False
        Dim sql As New CSQL_sql()
        sql.AddVarChar("dossier_number", dossier_number, 25)
        sql.AddBigIntAsID("department_id", Department_id)
        sql.Open("SELECT id_dosar, numar_national, id_tipstadiuprocesual FROM v_Executions_Penal_Dosar_Info WHERE numar_national=@dossier_number AND id_departament=@department_id")
        If Not sql.EOF Then
            dossier_id = sql.DaAsLong("id_dosar")
            dossier_Stage_id = sql.DaAsInt("id_tipstadiuprocesual")
            returnValue = True
        End If
        sql.Close()
        Return returnValue
    End Function

    ''' <summary>
    ''' On success fills the dossier stage and a year taken from the session-dossier pronouncement
    ''' date, or from the session date when that is NULL.
    ''' </summary>
    Public Function GetDosarDocumentYear(ByVal id_sedinta_dosar_document As Long, ByRef dossier_Stage_id As Integer, ByRef dossier_year As Integer) As Boolean
        If String.IsNullOrEmpty(id_sedinta_dosar_document) Then Return False
        Dim returnValue = False
        Dim sql As New CSQL_sql()
        ' Joins from the document to its session-dossier link, the dossier, the session-dossier
        ' row and the session, so a document missing any of these links yields no row and the
        ' method returns False.
        sql.Open("SELECT year(isnull(SD.data_pronuntare,S.Data)) AS AnDataDosar " & _
                            ", id_tipstadiuprocesual " & _
                        "  FROM v_Document AS D" & _
                        " INNER JOIN  v_Sedinta_Dosar_Document AS SDD" & _
                        " ON D.id_document = SDD.id_document AND SDD.id_sedinta_dosar_document = " & id_sedinta_dosar_document & _
                        " INNER JOIN  v_Dosar" & _
                        " ON D.id_dosar = v_Dosar.id_dosar" & _
                        " INNER JOIN  v_Sedinta_Dosar AS SD" & _
                        " ON SDD.id_sedinta = SD.id_sedinta AND SDD.id_dosar = SD.id_dosar" & _
                             " AND v_Dosar.id_dosar = SD.id_dosar" & _
                        " INNER JOIN  v_Sedinta AS S" & _
                        " ON SD.id_sedinta = S.id_sedinta")
        If Not sql.EOF Then
            dossier_year = sql.DaAsInt("AnDataDosar")
            dossier_Stage_id = sql.DaAsInt("id_tipstadiuprocesual")
            returnValue = True
        End If
        sql.Close()
        Return returnValue
    End Function

    ''' <summary>
    ''' Returns False for empty or non-integer text, a dossier stage below 1 or no registry book;
    ''' otherwise True unless the number is already used in the same registry book, department and
    ''' year.
    ''' </summary>
    Public Function ValidateNewExecutionNumber(ByVal newNumber As String, ByVal dossier_id As Long, ByVal id_sedinta_dosar_document As Long)
        If String.IsNullOrEmpty(newNumber) Then Return False
        Dim _newNumber As Integer
        If Not Integer.TryParse(newNumber, _newNumber) Then
            Return False
        End If
        Dim dossierStage As Integer = GetDossierStage(dossier_id)
        If dossierStage < 1 Then
            Return False
        End If
        Dim registryID As Integer?
        ' GetRegistryBookID receives the dossier stage here, the same input
        ' GetNextAvaliableExecutionNumber passes.
        registryID = GetRegistryBookID(dossierStage)
        If Not registryID.HasValue Then
            Return False
        End If
        Dim sql As New CSQL_sql()
        sql.AddIntAsID("registryID", registryID)
        sql.AddIntAsID("departmentID", Department_id)
        sql.AddIntAsID("ExecutionNumber", newNumber)
        sql.AddIntAsID("id_sedinta_dosar_document", id_sedinta_dosar_document)
        Dim returnValue = True

        ' The year comes from the linked document's own date, not the pronouncement date
        ' GetDosarDocumentYear uses; when the document is not found the subquery is NULL, nothing
        ' matches, and the number is reported free.
        Dim exist = sql.OpenAndGetReader("SELECT ExecutionNumber FROM v_Executions_Penal_FlatData WHERE RegistryBook_ID=@registryID AND Department_ID=@departmentID " & _
                                        " AND ExecutionNumber=@ExecutionNumber AND ExecutionNumberYear=(SELECT YEAR(D.data)" & _
                                        " FROM [Document] AS D INNER JOIN Sedinta_Dosar_Document AS SDD" & _
                                        " ON D.id_document = SDD.id_document AND SDD.id_sedinta_dosar_document = @id_sedinta_dosar_document )")

        If exist.HasRows Then
            returnValue = False
        End If

        ' The answer is already in returnValue; the reader is closed so its connection is released
        ' before returning.
        If Not exist.IsClosed Then
            exist.Close()
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Uses the department in scope (Department_id); the overload below accepts any department.
    ''' </summary>
    Public Function GetNextAvaliableExecutionNumber(ByVal dossier_stage As Integer, ByVal dossier_year As Integer, ByRef value As String) As Boolean
        Return GetNextAvaliableExecutionNumber(dossier_stage, dossier_year, Department_id, value)
    End Function

    ''' <summary>
    ''' Returns the smallest positive number not yet used in the registry book for that department
    ''' and year, or False when no registry book exists for the stage.
    ''' </summary>
    Public Function GetNextAvaliableExecutionNumber(ByVal dossier_stage As Integer, ByVal dossier_year As Integer, _
                                                    ByVal departmentID As Integer, ByRef value As String) As Boolean
        Dim registryID As Integer? = GetRegistryBookID(dossier_stage)
        If Not registryID.HasValue Then
            Return False
        End If
        ' A year of 0 means "not known" and is replaced by the current year.
        If dossier_year = 0 Then
            dossier_year = Date.Now.Year
        End If

        Dim sql As New CSQL_sql()
        sql.AddIntAsID("registryID", registryID)
        sql.AddIntAsID("departmentID", departmentID)
        sql.AddIntAsID("ExecutionNumberYear", dossier_year)
        Dim exist = sql.OpenAndGetReader("SELECT ExecutionNumber FROM v_Executions_Penal_FlatData WHERE RegistryBook_ID=@registryID AND Department_ID=@departmentID " & _
                                         "AND ExecutionNumberYear=@ExecutionNumberYear ORDER BY ExecutionNumber ASC")
        ' Walks the numbers in ascending order with a candidate starting at 1; e.g. existing 1, 2,
        ' 4 gives 1 (candidate 2), 2 (candidate 3), then 4 is larger so the gap 3 is returned;
        ' existing 1, 2, 3 gives 4.
        Dim ExecutionNumber As Integer = 1

        While exist.Read()
            If exist.GetInt32(0) = ExecutionNumber Then
                ExecutionNumber = ExecutionNumber + 1
            ElseIf exist.GetInt32(0) >= ExecutionNumber Then
                Exit While
            Else
                Continue While
            End If
        End While

        If Not exist.IsClosed Then
            exist.Close()
        End If

        value = ExecutionNumber.ToString()
        Return True
    End Function

    ''' <summary>
    ''' Counts unread alerts for the current department, plus alerts with no execution (NULL or 0),
    ''' whose start date is today or earlier; the date test runs in code over all fetched rows.
    ''' </summary>
    Public Function GetCountOfUnreadedAlerts() As Integer
        Dim sql As New CSQL_sql
        sql.Open("SELECT AlertStartDate FROM v_Executions_Penal_Alerts_Grid WHERE IsReaded = 0 AND (Department_ID=" & Department_id & " OR ISNULL(ExecutionID,0)=0)")
        Dim result As Integer = 0
        For Each row As DataRow In sql.GetDataSet.Tables(0).Rows
            ' Rows without a start date are never counted.
            If Not row.Item(0) Is Nothing AndAlso Not IsDBNull(row.Item(0)) Then
                If Dt1IsLessOrEqualThanDt2(CType(row.Item(0), Date), Date.Now()) Then
                    result += 1
                End If
            End If
        Next

        Return result
    End Function


    ''' <summary>
    ''' Compares only year, month and day, so the time of day is ignored: an alert starting at 23:00
    ''' today still counts when checked at 08:00 today.
    ''' </summary>
    Private Function Dt1IsLessOrEqualThanDt2(ByVal dt1 As Date, ByVal dt2 As Date) As Boolean
        If dt1.Year > dt2.Year Then Return False
        If dt1.Year < dt2.Year Then Return True

        If dt1.Month > dt2.Month Then Return False
        If dt1.Month < dt2.Month Then Return True

        If dt1.Day > dt2.Day Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Empty input is valid because periods are optional; anything else must fit an Int16, so
    ''' "40000" is rejected because it exceeds 32767.
    ''' </summary>
    Public Function IsValidPeriodValue(ByVal value As Object) As Boolean
        If HasValue(value) AndAlso Not Int16.TryParse(value, 0) Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Shows the stored value as an integer, or blank when it is null or does not fit an Int16.
    ''' </summary>
    Public Sub SetPeriodValueFromDB(ByVal value As Object, ByRef txt As TextBox)
        If IsNullValue(value) Then
            txt.Text = ""
        Else
            Dim result As Int16 = 0
            If Int16.TryParse(value, result) Then
                txt.Text = CType(result, Integer)
            Else
                txt.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing both for blank and for unparsable input; use IsValidPeriodValue first when
    ''' those two cases must be told apart.
    ''' </summary>
    Public Function GetValidPeriodValue(ByVal value As Object) As Int16?
        Dim result As Int16? = Nothing
        Dim val As Int16 = 0
        If HasValue(value) AndAlso Int16.TryParse(value, val) Then
            result = val
        End If
        Return result
    End Function

    ''' <summary>
    ''' Empty input is valid; otherwise the value must parse and lie within ±922337203685477
    ''' inclusive, so 1000000000000000 is rejected.
    ''' </summary>
    Public Function IsValidMoneyValue(ByVal value As Object) As Boolean
        If HasValue(value) Then
            Dim val As Decimal = 0
            If Not TryParseDecimal(value, val) Then
                Return False
            End If

            If (val < -922337203685477D) OrElse (val > 922337203685477D) Then
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' The value is handed to a String parameter; blank or unparsable data clears the box instead
    ''' of raising an error.
    ''' </summary>
    Public Sub SetMoneyValueFromDB(ByVal value As Object, ByRef txt As TextBox)
        Dim rez As Decimal? = GetMoneyValueAsDecimal(value)
        If rez.HasValue Then
            txt.Text = GetMoneyValueAsString(rez.Value)
        Else
            txt.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Gives Nothing for blank or unparsable text, so a caller cannot tell the two apart from the
    ''' result alone.
    ''' </summary>
    Public Function GetMoneyValueAsDecimal(ByVal value As String) As Decimal?
        If HasValue(value) Then
            Dim result As Decimal = 0
            If Not TryParseDecimal(value, result) Then
                Return Nothing
            Else
                Return result
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Same parsing as the overload above, but the caller picks what blank or unparsable input
    ''' returns; the initial 0 is always overwritten.
    ''' </summary>
    Public Function GetMoneyValueAsDecimal(ByVal value As String, ByVal emptyValue As Object) As Object
        Dim result As Object = 0
        If HasValue(value) Then
            Dim val As Decimal = 0
            If TryParseDecimal(value, val) Then
                result = val
            Else
                result = emptyValue
            End If
        Else
            result = emptyValue
        End If
        Return result
    End Function

    ''' <summary>
    ''' Turns both "." and "," into the current culture's currency decimal separator before parsing,
    ''' so "12.5" and "12,5" both give twelve and a half; text with both a group and a decimal mark,
    ''' such as "1.234,5", ends up with two separators and fails.
    ''' </summary>
    Public Function TryParseDecimal(ByVal value As Object, ByRef returnVal As Decimal) As Boolean
        ' value is declared as Object, so Replace is a late-bound string call and the argument
        ' must be a String at run time.
        value = value.Replace(".", System.Globalization.NumberFormatInfo.CurrentInfo.CurrencyDecimalSeparator)
        value = value.Replace(",", System.Globalization.NumberFormatInfo.CurrentInfo.CurrencyDecimalSeparator)
        Return Decimal.TryParse(value, returnVal)
    End Function

    ''' <summary>
    ''' Formats with GetMoneyFormatInfo, whose decimal separator is ".", and then trims trailing
    ''' zeros: 12.50 gives "12.50" then "12.5", and 100.00 gives "100.0", "100." and finally "100".
    ''' </summary>
    Public Function GetMoneyValueAsString(ByVal val As Decimal) As String
        Dim rez As String = ""
        rez = val.ToString(GetMoneyFormatInfo())
        ''' Existing codition allow us to eliminate (if possible) last character from string
        While CheckMoneyDisplayCondition(rez)
            rez = rez.Substring(0, rez.Length - 1)
        End While
        Return rez
    End Function

    ''' <summary>
    ''' True only while the text still contains a decimal separator and ends in "0" or in the
    ''' separator itself, which limits trimming to the fractional part.
    ''' </summary>
    Protected Function CheckMoneyDisplayCondition(ByVal money As String) As Boolean
        If (money.Contains(".") OrElse money.Contains(",")) AndAlso (money.EndsWith("0") OrElse money.EndsWith(".") OrElse money.EndsWith(",")) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' A new NumberFormatInfo has culture-neutral defaults with "." as decimal separator; clearing
    ''' the symbol and group separators keeps formatted amounts as bare digits.
    ''' </summary>
    Public Function GetMoneyFormatInfo() As System.Globalization.NumberFormatInfo
        Dim formatInfo As System.Globalization.NumberFormatInfo = New System.Globalization.NumberFormatInfo()
        formatInfo.CurrencySymbol = ""
        formatInfo.CurrencyGroupSeparator = ""
        formatInfo.NumberGroupSeparator = ""

        Return formatInfo
    End Function

    ''' <summary>
    ''' Accepts an id only if it is an active type-4 institution whose ECRIS_appserver column has a
    ''' value; id 0 is rejected without a query.
    ''' </summary>
    Public Function ValidateEvdetInstitutionID(ByVal id As Integer) As Boolean
        If id = 0 Then
            Return False
        End If
        Dim val = GetScalarValue(String.Format("SELECT ECRIS_appserver FROM v_N_Institutie WHERE id={0} AND activ = 1 And id_tipentitatejudiciara = 4", id))
        If HasValue(val, True) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Same institution filter but selects the id itself, so calling this overload skips the
    ''' ECRIS_appserver requirement; the noipcheck value is not read.
    ''' </summary>
    Public Function ValidateEvdetInstitutionID(ByVal id As Integer, ByVal noipcheck As Boolean) As Boolean

        If id = 0 Then
            Return False
        End If
        Dim val = GetScalarValue(String.Format("SELECT id FROM v_N_Institutie WHERE id={0} AND activ = 1 And id_tipentitatejudiciara = 4", id))
        If HasValue(val, True) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Creates an earlier-object record for the given execution object; text arguments go in as
    ''' VarChar with lengths 255, 25 and 50, and the three dates as smalldatetime.
    ''' </summary>
    Public Function SaveExecutionsPreviousObjectsData(ByVal Fapte As String,
                                                      ByVal DossierNumber As String,
                                                      ByVal Court_ID As Integer?,
                                                      ByVal SolutionNumber As String,
                                                      ByVal SolutionDate As Date,
                                                      ByVal FapteDate As Date,
                                                      ByVal DateBecomeFinal As Date,
                                                      ByVal Imprisonment_Years As Short?,
                                                      ByVal Imprisonment_Months As Short?,
                                                      ByVal Imprisonment_Days As Short?,
                                                      ByVal FineAmount As Decimal?,
                                                      ByVal FineCurrency_ID As Int32?,
                                                      ByVal ActionToPerform_ID As Int32?,
                                                      ByVal ExecutionObjectID As Int64) As Boolean

        Dim cm As New CStoredProcSQL("Executions_Penal_PreviousObjects_Create")
        cm.AddVarChar("Fapte", Fapte, 255)
        cm.AddVarChar("Dossier_Number", DossierNumber, 25)
        cm.AddIntAsID("Court_ID", Court_ID)
        cm.AddVarChar("SolutionDocument_Number", SolutionNumber, 50)
        cm.AddSmallDateTime("SolutionDate", SolutionDate)
        cm.AddSmallDateTime("FapteDate", FapteDate)
        cm.AddSmallDateTime("DateBecomeFinal", DateBecomeFinal)
        cm.AddSmallInt("Imprisonment_Years", Imprisonment_Years)
        cm.AddSmallInt("Imprisonment_Months", Imprisonment_Months)
        cm.AddSmallInt("Imprisonment_Days", Imprisonment_Days)
        cm.AddMoney("FineAmount", FineAmount)
        cm.AddIntAsID("FineCurrency_ID", FineCurrency_ID)
        cm.AddIntAsID("ActionToPerform_ID", ActionToPerform_ID)
        cm.AddBigIntAsID("ExecutionObjectID", ExecutionObjectID)

        ' Inverts the Run result, in line with GetRegistryBookID, where a zero Run result counts
        ' as success.
        Return Not cm.Run
    End Function

    ''' <summary>
    ''' An empty strID selects the create procedure and any other value the modify procedure; all
    ''' other values arrive as strings and go to the typed parameter helpers.
    ''' </summary>
    Public Function SaveModifyExecutionsPreviousObjectsUnmergedData(ByVal strID As String,
                                                      ByVal strFapte As String,
                                                      ByVal strPreviousObjectID As String,
                                                      ByVal strPunishmentInchisoare_Years As String,
                                                      ByVal strPunishmentInchisoare_Months As String,
                                                      ByVal strPunishmentInchisoare_Days As String,
                                                      ByVal strPunishmentAmendaPenal_Value As String,
                                                      ByVal strPunishmentAmendaPenal_Currency As String,
                                                      ByVal strActiuneDeEfectuat As String,
                                                      ByVal strIsMerged As String) As Boolean
        Dim success As Boolean = True
        Dim commandName As String
        If String.IsNullOrEmpty(strID) Then
            commandName = "Executions_Penal_PreviousObjectsUnmerged_Create"
        Else
            commandName = "Executions_Penal_PreviousObjectsUnmerged_Modify"
        End If
        Dim cm As New CStoredProcSQL(commandName)
        cm.AddRetVal()
        ' If id modified
        If Not String.IsNullOrEmpty(strID) Then cm.AddBigIntAsID("prv_id", strID)
        cm.AddVarChar("fapte", strFapte, 255)
        cm.AddBigIntAsID("previous_object_id", strPreviousObjectID)
        cm.AddSmallInt("punishment_inchisoare_years", strPunishmentInchisoare_Years)
        cm.AddSmallInt("punishment_inchisoare_months", strPunishmentInchisoare_Months)
        cm.AddSmallInt("punishment_inchisoare_days", strPunishmentInchisoare_Days)
        cm.AddMoney("punishment_amendapenal_value", strPunishmentAmendaPenal_Value)
        cm.AddIntAsID("punishment_amendapenal_currency", strPunishmentAmendaPenal_Currency)
        cm.AddIntAsID("actiune_de_efectuat", strActiuneDeEfectuat)
        cm.AddIntAsID("is_merged", strIsMerged)
        ' A truthy Run result is treated as failure, so the method returns False only when the
        ' procedure reports an error.
        If cm.Run() Then
            success = False
        End If
        Return success
    End Function

    ''' <summary>
    ''' Deletes one record identified by both its own id and its earlier-object id, using the same
    ''' success rule as the save method above.
    ''' </summary>
    Public Function DeleteExecutionsPreviousObjectsUnmergedData(ByVal strPrvID As String, ByVal strPrvObjectID As String) As Boolean
        Dim success As Boolean = True
        Dim cm As New CStoredProcSQL("Executions_Penal_PreviousObjectsUnmerged_Delete")
        cm.AddRetVal()
        cm.AddBigIntAsID("prv_id", strPrvID)
        cm.AddBigIntAsID("previous_object_id", strPrvObjectID)
        If cm.Run() Then
            success = False
        End If
        Return success

    End Function

End Class
