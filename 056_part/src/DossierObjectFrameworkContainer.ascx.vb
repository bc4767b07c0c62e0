' Hosts a repeater of legal framework rows (article, paragraph, point, thesis, letter and their
' indexes, plus a normative act, association type and object attribute) for one parent object, and
' writes the rows back to the database. SetDataSourceFromDB loads the rows for a parent ID into
' the repeater, and AddNewRow and RemoveLastRow rebuild the rows from what the user entered before
' rebinding. SaveData compares the posted rows from GetExistingData with the stored rows from
' GetDataSetFromDB. It then calls create, modify or delete procedures to match them. ControlMode
' picks the source view and whether edit-mode procedures or the dossier details controller carry
' out the writes.
Imports ECRIS.Court.Entities
Imports ECRIS.Court.BusinessLogic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Data
Partial Public Class _controls_Executions_DossierObjectFrameworkContainer
    Inherits System.Web.UI.UserControl


    ''' <summary>
    ''' Query template in which {0} is the parent key column (also aliased as ParentID) and {1} is
    ''' the view; GetSqlAttributes fills both from the pairs below, and rows come back in
    ''' RecordIndex order so the repeater shows them in their stored sequence.
    ''' </summary>
    Private Const SqlGetAttributes As String = "SELECT ID, {0} as ParentID, Articol, ArticolIndex, Alineat, AlineatIndex, Punct, PunctIndex, Teza, TezaIndex, Litera, LiteraIndex, N_ActNormativID, N_TypeOfObjectAssociation_ID, RecordIndex, N_ObjectAttribute_ID FROM {1} WHERE {0} = @parent_object_id ORDER BY RecordIndex"
    ''' <summary>
    ''' The view and parent column used in edit mode.
    ''' </summary>
    Private Const ExecutionsTable As String = "v_Executions_Penal_ObjectDetails"
    ''' <summary>
    ''' The view and parent column used in view mode, where the parent is a dossier object rather
    ''' than an execution object.
    ''' </summary>
    Private Const DossierTable As String = "v_Dosar_ObiectDetails"
    Private Const ExecutionsParentColumnName As String = "ExecutionObjectID"
    Private Const DossierParentColumnName As String = "id_dosar_obiect"

    ''' <summary>
    ''' Global ViewState function to specify Page operational Mode (VIEW or EDIT)
    ''' </summary>
    Public Property ControlMode() As AttributesControlEditMode
        Get
            ' With nothing stored in ViewState yet, the control behaves as if in edit mode.
            If String.IsNullOrEmpty(ViewState("ControlMode")) Then
                Return AttributesControlEditMode.eEditMode
            Else
                ' The enum is stored in ViewState and read back through its integer value.
                Return CType(CInt(ViewState("ControlMode")), AttributesControlEditMode)
            End If
        End Get
        Set(ByVal value As AttributesControlEditMode)
            ViewState("ControlMode") = value
        End Set
    End Property

    Public Property DossierObjectType_ID() As Integer
        Get
            ' The value is kept as text in the uxDossierObjectType_ID control, so an empty value
            ' reads as 0 rather than failing the conversion.
            If (String.IsNullOrEmpty(uxDossierObjectType_ID.Value)) Then
                Return 0
            Else
                Return CInt(uxDossierObjectType_ID.Value)
            End If
        End Get
        Set(ByVal value As Integer)
            uxDossierObjectType_ID.Value = value
        End Set
    End Property

    Public Property ExecutionParentObject_ID() As Long
        Get
            ' The parent ID is stored as text in uxExecutionParentObject_ID; it is empty until
            ' SetDataSourceFromDB sets it, and that empty value reads as 0, which IsValid and
            ' ObjectIsSelected treat as no object selected.
            If (String.IsNullOrEmpty(uxExecutionParentObject_ID.Value)) Then
                Return 0
            Else
                Return CLng(uxExecutionParentObject_ID.Value)
            End If
        End Get
        Set(ByVal value As Long)
            uxExecutionParentObject_ID.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Synchronises the stored rows with the posted ones in three passes. Rows with ID 0 are
    ''' created, and rows with a known ID are modified. Any stored ID that no posted row carries is
    ''' then deleted. Example: the database holds IDs 5 and 7 and the form posts ID 5 plus a new row
    ''' with ID 0, so the new row is created, 5 is modified and 7 is deleted.
    ''' </summary>
    Public Function SaveData() As Boolean
        Dim new_attributes As ExecutionAttributes
        Dim existing_attributes As ExecutionAttributes

        ' Validation writes its own messages to the page, so a failure here simply stops the save
        ' before any database call.
        If Not IsValid() Then
            Return False
        End If

        new_attributes = GetDataSetFromDB(Me.ExecutionParentObject_ID)
        existing_attributes = GetExistingData()
        ' The stored rows are indexed by ID through a view sorted on ID, so Find can locate each
        ' posted row's stored counterpart.
        Dim filterView As New DataView(CType(new_attributes.AttributesTable, DataTable))
        filterView.Sort = "ID"

        'Loop through existing ones
        'Add the ones which have ID = 0
        ' update the existing ones (ID<>0)
        Dim already_processed_ids As New List(Of Long)
        For Each row As ExecutionAttributes.AttributesTableRow In CType(existing_attributes.AttributesTable, DataTable).Rows

            ' GetExistingData copies each row's ID from the row control, and an ID of 0 marks a
            ' row that has no stored counterpart yet.
            If row.ID = 0 Then


                ' In view mode, new rows are not created.
                If ControlMode = AttributesControlEditMode.eEditMode Then
                    'ADD ROW

                    Dim proc As CStoredProcSQL
                    proc = New CStoredProcSQL(Page)

                    ' The procedure's return value is what Run reports, and any non-zero value is
                    ' treated as a failed save.
                    proc.AddRetVal()

                    proc.ProcedureName = "Executions_Penal_ObjectAttribute_Create"

                    ' New rows are attached to the current parent object; the other values are
                    ' copied from the posted row as entered.
                    proc.AddBigIntAsID(ExecutionsParentColumnName, ExecutionParentObject_ID)
                    proc.AddVarCharNotEmpty("Articol", row.Articol, 20)
                    proc.AddVarCharNotEmpty("ArticolIndex", row.ArticolIndex, 20)
                    proc.AddVarCharNotEmpty("Alineat", row.Alineat, 20)
                    proc.AddVarCharNotEmpty("AlineatIndex", row.AlineatIndex, 20)
                    proc.AddVarCharNotEmpty("Punct", row.Punct, 20)
                    proc.AddVarCharNotEmpty("PunctIndex", row.PunctIndex, 20)
                    proc.AddVarCharNotEmpty("Teza", row.Teza, 20)
                    proc.AddVarCharNotEmpty("TezaIndex", row.TezaIndex, 20)
                    proc.AddVarCharNotEmpty("Litera", row.Litera, 20)
                    proc.AddVarCharNotEmpty("LiteraIndex", row.LiteraIndex, 20)
                    proc.AddIntAsID("N_ActNormativID", row.N_ActNormativID)
                    proc.AddIntAsID("N_TypeOfObjectAssociation_ID", row.N_TypeOfObjectAssociation_ID)
                    proc.AddSmallInt("RecordIndex", row.RecordIndex)
                    proc.AddIntAsID("N_ObjectAttribute_ID", row.N_ObjectAttribute_ID)

                    Dim ReturnValue As Integer
                    ReturnValue = proc.Run()
                    If ReturnValue <> 0 Then
                        CType(Page, PageBase).WriteErrorMessage(Resources.GlobalResources.Error_saving_object_judicial_framework)
                        ' Returning here does not undo procedure calls already run earlier in this
                        ' loop.
                        Return False
                    End If
                End If
            Else
                ' Find returns -1 when no stored row has this ID, which falls to the exception
                ' below.
                If (filterView.Find(row.ID) <> -1) Then


                    ' ParentID is the alias set by SqlGetAttributes; a posted ID that belongs to
                    ' another parent stops the whole save with an exception.
                    If filterView(filterView.Find(row.ID))("ParentID") <> ExecutionParentObject_ID Then
                        Throw New ApplicationException("DATA INCOSISTENCE OCCURED")
                    End If

                    'Modify the existing row

                    If ControlMode = AttributesControlEditMode.eEditMode Then

                        Dim proc As CStoredProcSQL
                        proc = New CStoredProcSQL(Page)

                        proc.ProcedureName = "Executions_Penal_ObjectAttribute_Modify"
                        proc.AddRetVal()
                        proc.AddBigIntAsID("ID", row.ID)

                        proc.AddVarCharNotEmpty("Articol", row.Articol, 20)
                        proc.AddVarCharNotEmpty("ArticolIndex", row.ArticolIndex, 20)
                        proc.AddVarCharNotEmpty("Alineat", row.Alineat, 20)
                        proc.AddVarCharNotEmpty("AlineatIndex", row.AlineatIndex, 20)
                        proc.AddVarCharNotEmpty("Punct", row.Punct, 20)
                        proc.AddVarCharNotEmpty("PunctIndex", row.PunctIndex, 20)
                        proc.AddVarCharNotEmpty("Teza", row.Teza, 20)
                        proc.AddVarCharNotEmpty("TezaIndex", row.TezaIndex, 20)
                        proc.AddVarCharNotEmpty("Litera", row.Litera, 20)
                        proc.AddVarCharNotEmpty("LiteraIndex", row.LiteraIndex, 20)
                        proc.AddIntAsID("N_ActNormativID", row.N_ActNormativID)
                        proc.AddIntAsID("N_TypeOfObjectAssociation_ID", row.N_TypeOfObjectAssociation_ID)
                        proc.AddSmallInt("RecordIndex", row.RecordIndex)
                        proc.AddIntAsID("N_ObjectAttribute_ID", row.N_ObjectAttribute_ID)

                        Dim ReturnValue As Integer
                        ReturnValue = proc.Run()
                        If ReturnValue <> 0 Then
                            CType(Page, PageBase).WriteErrorMessage(Resources.GlobalResources.Error_saving_object_judicial_framework)
                            Return False
                        End If
                    End If
                    ' Only IDs recorded here survive the delete pass, so every posted row that
                    ' still exists in the database must reach this line.
                    already_processed_ids.Add(row.ID)
                Else
                    Throw New ApplicationException("CANNOT DETERMINE THE UPDATE TYPE OF THE OBJECT ATTRIBUTE")
                End If
            End If
        Next
        'Then if a row which existed it in DB was not in the resulted ID, it means 
        ' it has been deleted from the UI, so it should also be removed from the DB

        For Each row As ExecutionAttributes.AttributesTableRow In CType(new_attributes.AttributesTable, DataTable).Rows
            ' Rows created in the first pass are not among the stored rows loaded at the start, so
            ' only rows that existed before this save can be deleted here.
            If Not already_processed_ids.Contains(row.ID) Then

                'Delete the deleted row
                If ControlMode = AttributesControlEditMode.eEditMode Then

                    'Delete ROW

                    Dim proc As CStoredProcSQL
                    proc = New CStoredProcSQL(Page)

                    proc.ProcedureName = "Executions_Penal_ObjectAttribute_Delete"
                    proc.AddRetVal()
                    ' The delete procedure takes only the row's ID.
                    proc.AddBigIntAsID("objectAttribute_id", row.ID)

                    Dim ReturnValue As Integer
                    ReturnValue = proc.Run()
                    If ReturnValue <> 0 Then
                        CType(Page, PageBase).WriteErrorMessage(Resources.GlobalResources.Error_saving_object_judicial_framework)
                        Return False
                    End If
                Else
                    ' In view mode, the deletion goes through the dossier object details
                    ' controller instead of the execution procedure.
                    Dim attributesController As New DossierObjectDetailsController
                    Dim obj As New DossierObjectDetails
                    obj.ID = row.ID
                    attributesController.Delete(obj)
                End If
            End If
        Next

        Return True
    End Function

    Public Function HasRows() As Boolean
        ' Repeater data sources are not kept between requests, so this only reflects a source
        ' assigned earlier in the current request.
        Return (RepeaterAttributeRows.DataSource IsNot Nothing)
    End Function

    Public Function ObjectIsSelected()
        Return Me.ExecutionParentObject_ID > 0
    End Function

#Region "Validation"
    ''' <summary>
    ''' This method implement the specific validation logic for this container of the control
    ''' by adding rules on Page level indicating the missing attributes which are required for each row
    ''' It stops loooking for missing attributes and prepare error message as soon as the first missing required
    ''' attribute it is found
    ''' </summary>
    Public Function IsValid()
        ' Each of the three required-field messages is written at most once, however many rows
        ' lack that value, while result turns False for each problem found.
        Dim result As Boolean = True
        Dim attr As ExecutionAttributes
        Dim act_normativ_error_written As Boolean
        Dim alineat_error_written As Boolean
        Dim articol_error_written As Boolean

        ' If the object is selected, we will enforce presence of attributes, otherwise  not
        If Me.ExecutionParentObject_ID > 0 Then

            ' Validation runs on the posted values, not on the stored rows.
            attr = GetExistingData()
            'Check that at least one value has been entered
            If attr.Tables(0).Rows.Count = 0 Then
                ' An empty row list fails validation only when a parent object is set.
                CType(Page, PageBase).WriteErrorMessage(Resources.GlobalResources.At_least_one_attribute)
                result = False
            End If

            ' Loop through existing datasource
            articol_error_written = False
            alineat_error_written = False
            act_normativ_error_written = False

            For Each dta As ExecutionAttributes.AttributesTableRow In attr.Tables(0).Rows

                If Utilities.IsNullValue(dta.Articol) Then
                    If Not articol_error_written Then
                        CType(Page, PageBase).WriteErrorMessage(Resources.GlobalResources.Articol_attribute)
                        result = False
                        articol_error_written = True
                    End If
                End If

                If Utilities.IsNullValue(dta.Alineat) Then
                    If Not alineat_error_written Then
                        CType(Page, PageBase).WriteErrorMessage(Resources.GlobalResources.Alineat_attribute)
                        result = False
                        alineat_error_written = True
                    End If
                End If

                ' The act normativ check passes an extra flag to the null test, unlike the article
                ' and paragraph checks.
                If Utilities.IsNullValue(dta.N_ActNormativID, True) Then
                    If Not act_normativ_error_written Then
                        CType(Page, PageBase).WriteErrorMessage(Resources.GlobalResources.Act_normativ)
                        result = False
                        act_normativ_error_written = True
                    End If
                End If
            Next

        End If
        Return result
    End Function

#End Region

#Region "Data Binding and Retrieval"
    ''' <summary>
    ''' Unbinding with a null source leaves the repeater with no items.
    ''' </summary>
    Public Sub ClearDatasource()

        Me.RepeaterAttributeRows.DataSource = Nothing
        Me.RepeaterAttributeRows.DataBind()

    End Sub

    ''' <summary>
    ''' Adds a new row wthin the Attributes repeater control by getting the existing attributes and by adding a new row.
    ''' Important is to add the row in a state where it can be affected by the default values
    ''' </summary>
    Protected Sub AddNewRow()
        Dim dataset_from_db As ExecutionAttributes

        ' The current rows are rebuilt from the posted controls first, so anything the user typed
        ' survives the rebind.
        dataset_from_db = GetExistingData()
        Dim new_row As ExecutionAttributes.AttributesTableRow
        new_row = CType(dataset_from_db.AttributesTable.NewRow(), ExecutionAttributes.AttributesTableRow)
        'Populates the index for the column

        new_row.RecordIndex = CType(dataset_from_db.AttributesTable.Rows.Count + 1, Short)

        dataset_from_db.AttributesTable.Rows.Add(new_row)

        RepeaterAttributeRows.DataSource = dataset_from_db
        RepeaterAttributeRows.DataBind()
    End Sub

    ''' <summary>
    ''' Removes the last row from the attribute datasource 
    ''' </summary>
    Protected Sub RemoveLastRow()
        ' Rows are taken from the posted controls, so removing the last one keeps the user's edits
        ' to the others.
        Dim ds As DataSet = GetExistingData()

        ' With no rows, nothing is removed and the repeater is rebound empty.
        If (ds.Tables(0).Rows.Count > 0) Then
            ds.Tables(0).Rows.RemoveAt(ds.Tables(0).Rows.Count - 1)

            ' Commits the removal before the dataset is rebound.
            ds.AcceptChanges()
        End If

        RepeaterAttributeRows.DataSource = ds
        RepeaterAttributeRows.DataBind()

    End Sub

    Private Function GetSqlAttributes() As String
        Dim result As String

        result = SqlGetAttributes
        ' Example: in view mode the template becomes a query on v_Dosar_ObiectDetails filtered and
        ' aliased on id_dosar_obiect; otherwise it uses v_Executions_Penal_ObjectDetails with
        ' ExecutionObjectID.
        If Me.ControlMode = AttributesControlEditMode.eViewMode Then
            result = String.Format(result, DossierParentColumnName, DossierTable)
        Else
            result = String.Format(result, ExecutionsParentColumnName, ExecutionsTable)
        End If

        Return result
    End Function


    ''' <summary>
    ''' Reads the data from the repeater control and object into the dataset
    ''' </summary>
    Private Function GetExistingData() As ExecutionAttributes
        ' Builds a new dataset on each call from the row controls inside the repeater items, so it
        ' reflects the form as posted and holds no link to the database rows.
        Dim attr As New ExecutionAttributes
        With attr
            Dim row As ExecutionAttributes.AttributesTableRow

            For Each rowItem As RepeaterItem In RepeaterAttributeRows.Items
                Dim row_control As _controls_Executions_DossierObjectFrameworkRow
                ' Each repeater item is expected to contain the row control with ID "row".
                row_control = CType(rowItem.FindControl("row"), _controls_Executions_DossierObjectFrameworkRow)

                row = .AttributesTable.NewAttributesTableRow
                row.Alineat = row_control._Alineat
                row.AlineatIndex = row_control._AlineatIndex
                row.Articol = row_control._Articol
                row.ArticolIndex = row_control._ArticolIndex
                row.Litera = row_control._Litera
                row.LiteraIndex = row_control._LiteraIndex
                row.Punct = row_control._Punct
                row.PunctIndex = row_control._PunctIndex
                row.Teza = row_control._Teza
                row.TezaIndex = row_control._TezaIndex
                row.N_TypeOfObjectAssociation_ID = row_control._TipAsociere
                row.RecordIndex = CShort(row_control._RecordIndex)
                row.N_ActNormativID = row_control._ActNormativ
                row.N_ObjectAttribute_ID = row_control._NomeclatoreAttributeID
                row.N_ObjectAttribute_Name = row_control._NomeclatoreAttributeName
                ' This ID is what SaveData uses to decide between create and modify.
                row.ID = row_control._DBObjectID


                .AttributesTable.Rows.Add(row)
            Next
        End With
        Return attr
    End Function

    Public Sub SetDataSourceFromDB(ByVal parentID As Long)
        Dim dataset_from_db As ExecutionAttributes
        ' A parent ID of 0 is rejected because later saves and validation read 0 as no object
        ' selected.
        If parentID = 0 Then
            Throw New ApplicationException("YOU MUST PROVIDE A VALID EXECUTION OBJECT ID")
        End If

        ' The parent ID is stored before loading, so later postbacks and SaveData use the same
        ' parent.
        Me.ExecutionParentObject_ID = parentID
        dataset_from_db = GetDataSetFromDB(parentID)
        'afiseaza mereu macar o linie goala
        If dataset_from_db.AttributesTable.Rows.Count = 0 Then
            Dim row As ExecutionAttributes.AttributesTableRow
            row = dataset_from_db.AttributesTable.NewAttributesTableRow
            ' The placeholder row is numbered 1, as AddNewRow would number the first row.
            row.RecordIndex = CShort(1)
            dataset_from_db.AttributesTable.Rows.Add(row)
        End If

        ' Set Dossier Type
        Me.DossierObjectType_ID = CInt(CType(Page, PageBase).GetScalarValue("SELECT TipObject_ID FROM v_Executions_Penal_Objects_FlatData WHERE id=@ExecutionObjectID", New SqlParameter(ExecutionsParentColumnName, parentID)))
        RepeaterAttributeRows.DataSource = dataset_from_db
        RepeaterAttributeRows.DataBind()
        ' Once rows are bound, the empty-source message is hidden.
        uxEmptyDataSourceMessage.Visible = False

    End Sub

    ''' <summary>
    ''' Gets the dataset in the format required by the attributes container control (formData)
    ''' </summary>
    ''' <param name="parent_object_id">ID-ul obiectului din dosar in db</param>
    Protected Function GetDataSetFromDB(ByVal parent_object_id As Long) As ExecutionAttributes
        Dim attributes As New ExecutionAttributes
        Dim reader As SqlDataReader

        Dim cmdGet As CSQL_sql
        cmdGet = New CSQL_sql(Page)
        cmdGet.AddBigIntAsID("parent_object_id", parent_object_id)
        ' The query text depends on ControlMode, so the same parent ID is looked up in the dossier
        ' view in view mode and in the executions view otherwise.
        reader = cmdGet.OpenAndGetReader(GetSqlAttributes)
        ' The reader's rows fill the typed AttributesTable, and stored values replace any already
        ' in the dataset.
        attributes.Load(reader, LoadOption.OverwriteChanges, "AttributesTable")

        ' The reader is closed here once loading is done, if it is still open.
        If Not reader.IsClosed Then
            reader.Close()
        End If

        Return attributes
    End Function
#End Region

#Region "Initialization and Init"
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        If Not IsPostBack Then

        End If

    End Sub


#End Region

#Region "Event Handlers"

#Region "Custom Control Events"
    ''' <summary>
    ''' This method is called when the user clicks the button in the Attributes Control for ADDING or REMOVING a new row  
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Public Sub row_AssociationValueChanged(ByVal sender As Object, ByVal e As AssociationTypeChangedEventArgs)
        ' Change types other than these two are ignored.
        Select Case e.ChangeTypeRequired
            Case OFChangeType.AddRow
                AddNewRow()

            Case OFChangeType.RemoveLastRow
                RemoveLastRow()

        End Select

    End Sub

#End Region


#Region "Repeater events"

    Protected Sub RepeaterAttributeRows_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles RepeaterAttributeRows.ItemDataBound
        If (e.Item Is Nothing) Then
            Return
        End If

        ' Items without a data row, such as header or footer templates, are skipped.
        If (e.Item.DataItem Is Nothing) Then
            Return
        End If

        Dim row As _controls_Executions_DossierObjectFrameworkRow = CType(e.Item.FindControl("row"), _controls_Executions_DossierObjectFrameworkRow)

        Dim att As ExecutionAttributes.AttributesTableRow = CType(CType(e.Item.DataItem, DataRowView).Row, ExecutionAttributes.AttributesTableRow)

        ' Print Connector Only on the addded rows
        If att.Table.Rows.IndexOf(att) < att.Table.Rows.Count - 1 Then
            row.HasSiblingRow = True

        Else
            row.HasSiblingRow = False
        End If


        'Set Flag to indicate ExtButton
        If att.Table.Rows.IndexOf(att) = att.Table.Rows.Count - 2 Then
            row.IsPenult = True
        Else
            row.IsPenult = False
        End If


        row._Alineat = att.Alineat
        row._AlineatIndex = att.AlineatIndex
        row._Articol = att.Articol
        row._ArticolIndex = att.ArticolIndex
        row._Litera = att.Litera
        row._LiteraIndex = att.LiteraIndex
        row._Punct = att.Punct
        row._PunctIndex = att.PunctIndex
        row._Teza = att.Teza
        row._TezaIndex = att.TezaIndex

        ' foloseste proprietatea Nullable si statica, data direct de catre row
        row._RecordIndex = CType(att.RecordIndex, String)

        ' Null foreign keys are not copied, so the row control keeps its own value for them.
        If Not att.IsN_ActNormativIDNull Then row._ActNormativ = att.N_ActNormativID
        If Not att.IsN_TypeOfObjectAssociation_IDNull Then row._TipAsociere = att.N_TypeOfObjectAssociation_ID
        If Not att.IsN_ObjectAttribute_IDNull Then row._NomeclatoreAttributeID = att.N_ObjectAttribute_ID
        row._DBObjectID = att.ID


        ' set N_ObjectAttribute_Name
        ' that could be set in GetDataSetFromDB if the JOIN with v_N_objectAttributes was done
        If Not String.IsNullOrEmpty(att.N_ObjectAttribute_Name) Then
            row._NomeclatoreAttributeName = att.N_ObjectAttribute_Name
        Else
            ' When only the attribute ID is known, as with rows loaded from the database, the full
            ' name is looked up by the ID copied into the row control just above; an ID of 0 gets
            ' no lookup.
            If Not att.IsN_ObjectAttribute_IDNull AndAlso att.N_ObjectAttribute_ID <> 0 Then
                row._NomeclatoreAttributeName = Utilities.GetValueAsString(CType(Me.Page, PageBase).GetScalarValue("SELECT FullName FROM v_N_ObjectAttributes WHERE id=@id", New SqlParameter("id", row._NomeclatoreAttributeID)))
            End If
        End If

    End Sub

#End Region


#End Region

End Class
