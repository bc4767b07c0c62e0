Option Strict Off
Option Explicit On

'''<summary>
'''Represents a strongly typed in-memory cache of data.
'''</summary>
<Global.System.Serializable(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.ComponentModel.ToolboxItem(true),  _
 Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedDataSetSchema"),  _
 Global.System.Xml.Serialization.XmlRootAttribute("ExecutionAttributes"),  _
 Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.DataSet"),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")>  _
Partial Public Class ExecutionAttributes
    Inherits Global.System.Data.DataSet
    
    Private tableAttributesTable As AttributesTableDataTable
    
    Private _schemaSerializationMode As Global.System.Data.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.IncludeSchema
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub New()
        MyBase.New
        Me.BeginInit
        Me.InitClass
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler MyBase.Tables.CollectionChanged, schemaChangedHandler
        AddHandler MyBase.Relations.CollectionChanged, schemaChangedHandler
        Me.EndInit
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context, false)
        If (Me.IsBinarySerialized(info, context) = true) Then
            Me.InitVars(false)
            Dim schemaChangedHandler1 As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
            AddHandler Me.Tables.CollectionChanged, schemaChangedHandler1
            AddHandler Me.Relations.CollectionChanged, schemaChangedHandler1
            Return
        End If
        Dim strSchema As String = CType(info.GetValue("XmlSchema", GetType(String)),String)
        If (Me.DetermineSchemaSerializationMode(info, context) = Global.System.Data.SchemaSerializationMode.IncludeSchema) Then
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
            If (Not (ds.Tables("AttributesTable")) Is Nothing) Then
                MyBase.Tables.Add(New AttributesTableDataTable(ds.Tables("AttributesTable")))
            End If
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
            Me.InitVars
        Else
            Me.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
        End If
        Me.GetSerializationData(info, context)
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler MyBase.Tables.CollectionChanged, schemaChangedHandler
        AddHandler Me.Relations.CollectionChanged, schemaChangedHandler
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property AttributesTable() As AttributesTableDataTable
        Get
            Return Me.tableAttributesTable
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.BrowsableAttribute(true),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible)>  _
    Public Overrides Property SchemaSerializationMode() As Global.System.Data.SchemaSerializationMode
        Get
            Return Me._schemaSerializationMode
        End Get
        Set
            Me._schemaSerializationMode = value
        End Set
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Shadows ReadOnly Property Tables() As Global.System.Data.DataTableCollection
        Get
            Return MyBase.Tables
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Shadows ReadOnly Property Relations() As Global.System.Data.DataRelationCollection
        Get
            Return MyBase.Relations
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Overrides Sub InitializeDerivedDataSet()
        Me.BeginInit
        Me.InitClass
        Me.EndInit
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As ExecutionAttributes = CType(MyBase.Clone,ExecutionAttributes)
        cln.InitVars
        cln.SchemaSerializationMode = Me.SchemaSerializationMode
        Return cln
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Overrides Function ShouldSerializeTables() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Overrides Function ShouldSerializeRelations() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Overrides Sub ReadXmlSerializable(ByVal reader As Global.System.Xml.XmlReader)
        If (Me.DetermineSchemaSerializationMode(reader) = Global.System.Data.SchemaSerializationMode.IncludeSchema) Then
            Me.Reset
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXml(reader)
            If (Not (ds.Tables("AttributesTable")) Is Nothing) Then
                MyBase.Tables.Add(New AttributesTableDataTable(ds.Tables("AttributesTable")))
            End If
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
            Me.InitVars
        Else
            Me.ReadXml(reader)
            Me.InitVars
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Overrides Function GetSchemaSerializable() As Global.System.Xml.Schema.XmlSchema
        Dim stream As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
        Me.WriteXmlSchema(New Global.System.Xml.XmlTextWriter(stream, Nothing))
        stream.Position = 0
        Return Global.System.Xml.Schema.XmlSchema.Read(New Global.System.Xml.XmlTextReader(stream), Nothing)
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Overloads Sub InitVars()
        Me.InitVars(true)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Overloads Sub InitVars(ByVal initTable As Boolean)
        Me.tableAttributesTable = CType(MyBase.Tables("AttributesTable"),AttributesTableDataTable)
        If (initTable = true) Then
            If (Not (Me.tableAttributesTable) Is Nothing) Then
                Me.tableAttributesTable.InitVars
            End If
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Sub InitClass()
        Me.DataSetName = "ExecutionAttributes"
        Me.Prefix = ""
        Me.Namespace = "http://tempuri.org/ExecutionAttributes.xsd"
        Me.EnforceConstraints = true
        Me.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.IncludeSchema
        Me.tableAttributesTable = New AttributesTableDataTable()
        MyBase.Tables.Add(Me.tableAttributesTable)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Function ShouldSerializeAttributesTable() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Sub SchemaChanged(ByVal sender As Object, ByVal e As Global.System.ComponentModel.CollectionChangeEventArgs)
        If (e.Action = Global.System.ComponentModel.CollectionChangeAction.Remove) Then
            Me.InitVars
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Shared Function GetTypedDataSetSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
        Dim ds As ExecutionAttributes = New ExecutionAttributes()
        Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType()
        Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence()
        Dim any As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
        any.Namespace = ds.Namespace
        sequence.Items.Add(any)
        type.Particle = sequence
        Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
        If xs.Contains(dsSchema.TargetNamespace) Then
            Dim s1 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
            Dim s2 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
            Try 
                Dim schema As Global.System.Xml.Schema.XmlSchema = Nothing
                dsSchema.Write(s1)
                Dim schemas As Global.System.Collections.IEnumerator = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator
                Do While schemas.MoveNext
                    schema = CType(schemas.Current,Global.System.Xml.Schema.XmlSchema)
                    s2.SetLength(0)
                    schema.Write(s2)
                    If (s1.Length = s2.Length) Then
                        s1.Position = 0
                        s2.Position = 0
                        
                        Do While ((s1.Position <> s1.Length)  _
                                    AndAlso (s1.ReadByte = s2.ReadByte))
                            
                            
                        Loop
                        If (s1.Position = s1.Length) Then
                            Return type
                        End If
                    End If
                    
                Loop
            Finally
                If (Not (s1) Is Nothing) Then
                    s1.Close
                End If
                If (Not (s2) Is Nothing) Then
                    s2.Close
                End If
            End Try
        End If
        xs.Add(dsSchema)
        Return type
    End Function
    
    Public Delegate Sub AttributesTableRowChangeEventHandler(ByVal sender As Object, ByVal e As AttributesTableRowChangeEvent)
    
    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable(),  _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema"),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")>  _
    Partial Public Class AttributesTableDataTable
        Inherits Global.System.Data.DataTable
        Implements Global.System.Collections.IEnumerable
        
        Private columnID As Global.System.Data.DataColumn
        
        Private columnParentID As Global.System.Data.DataColumn
        
        Private columnArticol As Global.System.Data.DataColumn
        
        Private columnArticolIndex As Global.System.Data.DataColumn
        
        Private columnAlineat As Global.System.Data.DataColumn
        
        Private columnAlineatIndex As Global.System.Data.DataColumn
        
        Private columnPunct As Global.System.Data.DataColumn
        
        Private columnPunctIndex As Global.System.Data.DataColumn
        
        Private columnTeza As Global.System.Data.DataColumn
        
        Private columnTezaIndex As Global.System.Data.DataColumn
        
        Private columnLitera As Global.System.Data.DataColumn
        
        Private columnLiteraIndex As Global.System.Data.DataColumn
        
        Private columnN_ActNormativID As Global.System.Data.DataColumn
        
        Private columnN_TypeOfObjectAssociation_ID As Global.System.Data.DataColumn
        
        Private columnRecordIndex As Global.System.Data.DataColumn
        
        Private columnN_ObjectAttribute_Name As Global.System.Data.DataColumn
        
        Private columnN_ObjectAttribute_ID As Global.System.Data.DataColumn
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New()
            MyBase.New
            Me.TableName = "AttributesTable"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnID
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property ParentIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnParentID
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property ArticolColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnArticol
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property ArticolIndexColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnArticolIndex
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property AlineatColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAlineat
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property AlineatIndexColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAlineatIndex
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property PunctColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPunct
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property PunctIndexColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPunctIndex
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property TezaColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTeza
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property TezaIndexColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTezaIndex
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property LiteraColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLitera
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property LiteraIndexColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLiteraIndex
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property N_ActNormativIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnN_ActNormativID
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property N_TypeOfObjectAssociation_IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnN_TypeOfObjectAssociation_ID
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property RecordIndexColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnRecordIndex
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property N_ObjectAttribute_NameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnN_ObjectAttribute_Name
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property N_ObjectAttribute_IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnN_ObjectAttribute_ID
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Default ReadOnly Property Item(ByVal index As Integer) As AttributesTableRow
            Get
                Return CType(Me.Rows(index),AttributesTableRow)
            End Get
        End Property
        
        Public Event AttributesTableRowChanging As AttributesTableRowChangeEventHandler
        
        Public Event AttributesTableRowChanged As AttributesTableRowChangeEventHandler
        
        Public Event AttributesTableRowDeleting As AttributesTableRowChangeEventHandler
        
        Public Event AttributesTableRowDeleted As AttributesTableRowChangeEventHandler
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Sub AddAttributesTableRow(ByVal row As AttributesTableRow)
            Me.Rows.Add(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Function AddAttributesTableRow( _
                    ByVal ID As Long,  _
                    ByVal ParentID As Long,  _
                    ByVal Articol As String,  _
                    ByVal ArticolIndex As String,  _
                    ByVal Alineat As String,  _
                    ByVal AlineatIndex As String,  _
                    ByVal Punct As String,  _
                    ByVal PunctIndex As String,  _
                    ByVal Teza As String,  _
                    ByVal TezaIndex As String,  _
                    ByVal Litera As String,  _
                    ByVal LiteraIndex As String,  _
                    ByVal N_ActNormativID As Integer,  _
                    ByVal N_TypeOfObjectAssociation_ID As Integer,  _
                    ByVal RecordIndex As Short,  _
                    ByVal N_ObjectAttribute_Name As String,  _
                    ByVal N_ObjectAttribute_ID As Integer) As AttributesTableRow
            Dim rowAttributesTableRow As AttributesTableRow = CType(Me.NewRow,AttributesTableRow)
            Dim columnValuesArray() As Object = New Object() {ID, ParentID, Articol, ArticolIndex, Alineat, AlineatIndex, Punct, PunctIndex, Teza, TezaIndex, Litera, LiteraIndex, N_ActNormativID, N_TypeOfObjectAssociation_ID, RecordIndex, N_ObjectAttribute_Name, N_ObjectAttribute_ID}
            rowAttributesTableRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowAttributesTableRow)
            Return rowAttributesTableRow
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overridable Function GetEnumerator() As Global.System.Collections.IEnumerator Implements Global.System.Collections.IEnumerable.GetEnumerator
            Return Me.Rows.GetEnumerator
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As AttributesTableDataTable = CType(MyBase.Clone,AttributesTableDataTable)
            cln.InitVars
            Return cln
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New AttributesTableDataTable
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub InitVars()
            Me.columnID = MyBase.Columns("ID")
            Me.columnParentID = MyBase.Columns("ParentID")
            Me.columnArticol = MyBase.Columns("Articol")
            Me.columnArticolIndex = MyBase.Columns("ArticolIndex")
            Me.columnAlineat = MyBase.Columns("Alineat")
            Me.columnAlineatIndex = MyBase.Columns("AlineatIndex")
            Me.columnPunct = MyBase.Columns("Punct")
            Me.columnPunctIndex = MyBase.Columns("PunctIndex")
            Me.columnTeza = MyBase.Columns("Teza")
            Me.columnTezaIndex = MyBase.Columns("TezaIndex")
            Me.columnLitera = MyBase.Columns("Litera")
            Me.columnLiteraIndex = MyBase.Columns("LiteraIndex")
            Me.columnN_ActNormativID = MyBase.Columns("N_ActNormativID")
            Me.columnN_TypeOfObjectAssociation_ID = MyBase.Columns("N_TypeOfObjectAssociation_ID")
            Me.columnRecordIndex = MyBase.Columns("RecordIndex")
            Me.columnN_ObjectAttribute_Name = MyBase.Columns("N_ObjectAttribute_Name")
            Me.columnN_ObjectAttribute_ID = MyBase.Columns("N_ObjectAttribute_ID")
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Private Sub InitClass()
            Me.columnID = New Global.System.Data.DataColumn("ID", GetType(Long), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnID)
            Me.columnParentID = New Global.System.Data.DataColumn("ParentID", GetType(Long), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnParentID)
            Me.columnArticol = New Global.System.Data.DataColumn("Articol", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnArticol)
            Me.columnArticolIndex = New Global.System.Data.DataColumn("ArticolIndex", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnArticolIndex)
            Me.columnAlineat = New Global.System.Data.DataColumn("Alineat", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAlineat)
            Me.columnAlineatIndex = New Global.System.Data.DataColumn("AlineatIndex", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAlineatIndex)
            Me.columnPunct = New Global.System.Data.DataColumn("Punct", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPunct)
            Me.columnPunctIndex = New Global.System.Data.DataColumn("PunctIndex", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPunctIndex)
            Me.columnTeza = New Global.System.Data.DataColumn("Teza", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTeza)
            Me.columnTezaIndex = New Global.System.Data.DataColumn("TezaIndex", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTezaIndex)
            Me.columnLitera = New Global.System.Data.DataColumn("Litera", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLitera)
            Me.columnLiteraIndex = New Global.System.Data.DataColumn("LiteraIndex", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLiteraIndex)
            Me.columnN_ActNormativID = New Global.System.Data.DataColumn("N_ActNormativID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnN_ActNormativID)
            Me.columnN_TypeOfObjectAssociation_ID = New Global.System.Data.DataColumn("N_TypeOfObjectAssociation_ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnN_TypeOfObjectAssociation_ID)
            Me.columnRecordIndex = New Global.System.Data.DataColumn("RecordIndex", GetType(Short), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnRecordIndex)
            Me.columnN_ObjectAttribute_Name = New Global.System.Data.DataColumn("N_ObjectAttribute_Name", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnN_ObjectAttribute_Name)
            Me.columnN_ObjectAttribute_ID = New Global.System.Data.DataColumn("N_ObjectAttribute_ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnN_ObjectAttribute_ID)
            Me.columnID.DefaultValue = CType(0,Long)
            Me.columnParentID.DefaultValue = CType(0,Long)
            Me.columnN_ActNormativID.DefaultValue = CType(0,Integer)
            Me.columnN_TypeOfObjectAssociation_ID.DefaultValue = CType(0,Integer)
            Me.columnRecordIndex.DefaultValue = CType(0,Short)
            Me.columnN_ObjectAttribute_ID.DefaultValue = CType(0,Integer)
            Me.CaseSensitive = true
            Me.Locale = New Global.System.Globalization.CultureInfo("ro-RO")
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function NewAttributesTableRow() As AttributesTableRow
            Return CType(Me.NewRow,AttributesTableRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New AttributesTableRow(builder)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(AttributesTableRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            If (Not (Me.AttributesTableRowChangedEvent) Is Nothing) Then
                RaiseEvent AttributesTableRowChanged(Me, New AttributesTableRowChangeEvent(CType(e.Row,AttributesTableRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            If (Not (Me.AttributesTableRowChangingEvent) Is Nothing) Then
                RaiseEvent AttributesTableRowChanging(Me, New AttributesTableRowChangeEvent(CType(e.Row,AttributesTableRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            If (Not (Me.AttributesTableRowDeletedEvent) Is Nothing) Then
                RaiseEvent AttributesTableRowDeleted(Me, New AttributesTableRowChangeEvent(CType(e.Row,AttributesTableRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            If (Not (Me.AttributesTableRowDeletingEvent) Is Nothing) Then
                RaiseEvent AttributesTableRowDeleting(Me, New AttributesTableRowChangeEvent(CType(e.Row,AttributesTableRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub RemoveAttributesTableRow(ByVal row As AttributesTableRow)
            Me.Rows.Remove(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Shared Function GetTypedTableSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
            Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType()
            Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence()
            Dim ds As ExecutionAttributes = New ExecutionAttributes()
            Dim any1 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
            any1.Namespace = "http://www.w3.org/2001/XMLSchema"
            any1.MinOccurs = New Decimal(0)
            any1.MaxOccurs = Decimal.MaxValue
            any1.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any1)
            Dim any2 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
            any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1"
            any2.MinOccurs = New Decimal(1)
            any2.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any2)
            Dim attribute1 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute()
            attribute1.Name = "namespace"
            attribute1.FixedValue = ds.Namespace
            type.Attributes.Add(attribute1)
            Dim attribute2 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute()
            attribute2.Name = "tableTypeName"
            attribute2.FixedValue = "AttributesTableDataTable"
            type.Attributes.Add(attribute2)
            type.Particle = sequence
            Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
            If xs.Contains(dsSchema.TargetNamespace) Then
                Dim s1 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
                Dim s2 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
                Try 
                    Dim schema As Global.System.Xml.Schema.XmlSchema = Nothing
                    dsSchema.Write(s1)
                    Dim schemas As Global.System.Collections.IEnumerator = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator
                    Do While schemas.MoveNext
                        schema = CType(schemas.Current,Global.System.Xml.Schema.XmlSchema)
                        s2.SetLength(0)
                        schema.Write(s2)
                        If (s1.Length = s2.Length) Then
                            s1.Position = 0
                            s2.Position = 0
                            
                            Do While ((s1.Position <> s1.Length)  _
                                        AndAlso (s1.ReadByte = s2.ReadByte))
                                
                                
                            Loop
                            If (s1.Position = s1.Length) Then
                                Return type
                            End If
                        End If
                        
                    Loop
                Finally
                    If (Not (s1) Is Nothing) Then
                        s1.Close
                    End If
                    If (Not (s2) Is Nothing) Then
                        s2.Close
                    End If
                End Try
            End If
            xs.Add(dsSchema)
            Return type
        End Function
    End Class
    
    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")>  _
    Partial Public Class AttributesTableRow
        Inherits Global.System.Data.DataRow
        
        Private tableAttributesTable As AttributesTableDataTable
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableAttributesTable = CType(Me.Table,AttributesTableDataTable)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property ID() As Long
            Get
                Try 
                    Return CType(Me(Me.tableAttributesTable.IDColumn),Long)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ID' in table 'AttributesTable' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAttributesTable.IDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property ParentID() As Long
            Get
                Try 
                    Return CType(Me(Me.tableAttributesTable.ParentIDColumn),Long)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ParentID' in table 'AttributesTable' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAttributesTable.ParentIDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property Articol() As String
            Get
                If Me.IsArticolNull Then
                    Return String.Empty
                Else
                    Return CType(Me(Me.tableAttributesTable.ArticolColumn),String)
                End If
            End Get
            Set
                Me(Me.tableAttributesTable.ArticolColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property ArticolIndex() As String
            Get
                If Me.IsArticolIndexNull Then
                    Return String.Empty
                Else
                    Return CType(Me(Me.tableAttributesTable.ArticolIndexColumn),String)
                End If
            End Get
            Set
                Me(Me.tableAttributesTable.ArticolIndexColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property Alineat() As String
            Get
                If Me.IsAlineatNull Then
                    Return String.Empty
                Else
                    Return CType(Me(Me.tableAttributesTable.AlineatColumn),String)
                End If
            End Get
            Set
                Me(Me.tableAttributesTable.AlineatColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property AlineatIndex() As String
            Get
                If Me.IsAlineatIndexNull Then
                    Return String.Empty
                Else
                    Return CType(Me(Me.tableAttributesTable.AlineatIndexColumn),String)
                End If
            End Get
            Set
                Me(Me.tableAttributesTable.AlineatIndexColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property Punct() As String
            Get
                If Me.IsPunctNull Then
                    Return String.Empty
                Else
                    Return CType(Me(Me.tableAttributesTable.PunctColumn),String)
                End If
            End Get
            Set
                Me(Me.tableAttributesTable.PunctColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property PunctIndex() As String
            Get
                If Me.IsPunctIndexNull Then
                    Return String.Empty
                Else
                    Return CType(Me(Me.tableAttributesTable.PunctIndexColumn),String)
                End If
            End Get
            Set
                Me(Me.tableAttributesTable.PunctIndexColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property Teza() As String
            Get
                If Me.IsTezaNull Then
                    Return String.Empty
                Else
                    Return CType(Me(Me.tableAttributesTable.TezaColumn),String)
                End If
            End Get
            Set
                Me(Me.tableAttributesTable.TezaColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property TezaIndex() As String
            Get
                If Me.IsTezaIndexNull Then
                    Return String.Empty
                Else
                    Return CType(Me(Me.tableAttributesTable.TezaIndexColumn),String)
                End If
            End Get
            Set
                Me(Me.tableAttributesTable.TezaIndexColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property Litera() As String
            Get
                If Me.IsLiteraNull Then
                    Return String.Empty
                Else
                    Return CType(Me(Me.tableAttributesTable.LiteraColumn),String)
                End If
            End Get
            Set
                Me(Me.tableAttributesTable.LiteraColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property LiteraIndex() As String
            Get
                If Me.IsLiteraIndexNull Then
                    Return String.Empty
                Else
                    Return CType(Me(Me.tableAttributesTable.LiteraIndexColumn),String)
                End If
            End Get
            Set
                Me(Me.tableAttributesTable.LiteraIndexColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property N_ActNormativID() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableAttributesTable.N_ActNormativIDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'N_ActNormativID' in table 'AttributesTable' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAttributesTable.N_ActNormativIDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property N_TypeOfObjectAssociation_ID() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableAttributesTable.N_TypeOfObjectAssociation_IDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'N_TypeOfObjectAssociation_ID' in table 'AttributesTable' is D"& _ 
                            "BNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAttributesTable.N_TypeOfObjectAssociation_IDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property RecordIndex() As Short
            Get
                Try 
                    Return CType(Me(Me.tableAttributesTable.RecordIndexColumn),Short)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'RecordIndex' in table 'AttributesTable' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAttributesTable.RecordIndexColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property N_ObjectAttribute_Name() As String
            Get
                If Me.IsN_ObjectAttribute_NameNull Then
                    Return String.Empty
                Else
                    Return CType(Me(Me.tableAttributesTable.N_ObjectAttribute_NameColumn),String)
                End If
            End Get
            Set
                Me(Me.tableAttributesTable.N_ObjectAttribute_NameColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property N_ObjectAttribute_ID() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableAttributesTable.N_ObjectAttribute_IDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'N_ObjectAttribute_ID' in table 'AttributesTable' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAttributesTable.N_ObjectAttribute_IDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsIDNull() As Boolean
            Return Me.IsNull(Me.tableAttributesTable.IDColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetIDNull()
            Me(Me.tableAttributesTable.IDColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsParentIDNull() As Boolean
            Return Me.IsNull(Me.tableAttributesTable.ParentIDColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetParentIDNull()
            Me(Me.tableAttributesTable.ParentIDColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsArticolNull() As Boolean
            Return Me.IsNull(Me.tableAttributesTable.ArticolColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetArticolNull()
            Me(Me.tableAttributesTable.ArticolColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsArticolIndexNull() As Boolean
            Return Me.IsNull(Me.tableAttributesTable.ArticolIndexColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetArticolIndexNull()
            Me(Me.tableAttributesTable.ArticolIndexColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsAlineatNull() As Boolean
            Return Me.IsNull(Me.tableAttributesTable.AlineatColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetAlineatNull()
            Me(Me.tableAttributesTable.AlineatColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsAlineatIndexNull() As Boolean
            Return Me.IsNull(Me.tableAttributesTable.AlineatIndexColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetAlineatIndexNull()
            Me(Me.tableAttributesTable.AlineatIndexColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsPunctNull() As Boolean
            Return Me.IsNull(Me.tableAttributesTable.PunctColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetPunctNull()
            Me(Me.tableAttributesTable.PunctColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsPunctIndexNull() As Boolean
            Return Me.IsNull(Me.tableAttributesTable.PunctIndexColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetPunctIndexNull()
            Me(Me.tableAttributesTable.PunctIndexColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsTezaNull() As Boolean
            Return Me.IsNull(Me.tableAttributesTable.TezaColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetTezaNull()
            Me(Me.tableAttributesTable.TezaColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsTezaIndexNull() As Boolean
            Return Me.IsNull(Me.tableAttributesTable.TezaIndexColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetTezaIndexNull()
            Me(Me.tableAttributesTable.TezaIndexColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsLiteraNull() As Boolean
            Return Me.IsNull(Me.tableAttributesTable.LiteraColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetLiteraNull()
            Me(Me.tableAttributesTable.LiteraColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsLiteraIndexNull() As Boolean
            Return Me.IsNull(Me.tableAttributesTable.LiteraIndexColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetLiteraIndexNull()
            Me(Me.tableAttributesTable.LiteraIndexColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsN_ActNormativIDNull() As Boolean
            Return Me.IsNull(Me.tableAttributesTable.N_ActNormativIDColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetN_ActNormativIDNull()
            Me(Me.tableAttributesTable.N_ActNormativIDColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsN_TypeOfObjectAssociation_IDNull() As Boolean
            Return Me.IsNull(Me.tableAttributesTable.N_TypeOfObjectAssociation_IDColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetN_TypeOfObjectAssociation_IDNull()
            Me(Me.tableAttributesTable.N_TypeOfObjectAssociation_IDColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsRecordIndexNull() As Boolean
            Return Me.IsNull(Me.tableAttributesTable.RecordIndexColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetRecordIndexNull()
            Me(Me.tableAttributesTable.RecordIndexColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsN_ObjectAttribute_NameNull() As Boolean
            Return Me.IsNull(Me.tableAttributesTable.N_ObjectAttribute_NameColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetN_ObjectAttribute_NameNull()
            Me(Me.tableAttributesTable.N_ObjectAttribute_NameColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsN_ObjectAttribute_IDNull() As Boolean
            Return Me.IsNull(Me.tableAttributesTable.N_ObjectAttribute_IDColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetN_ObjectAttribute_IDNull()
            Me(Me.tableAttributesTable.N_ObjectAttribute_IDColumn) = Global.System.Convert.DBNull
        End Sub
    End Class
    
    '''<summary>
    '''Row event argument class
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")>  _
    Public Class AttributesTableRowChangeEvent
        Inherits Global.System.EventArgs
        
        Private eventRow As AttributesTableRow
        
        Private eventAction As Global.System.Data.DataRowAction
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New(ByVal row As AttributesTableRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Row() As AttributesTableRow
            Get
                Return Me.eventRow
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class
End Class
