' Holds alarm log entries in memory as a DataSet with one table, dtAlarmLog, of six String
' columns: DateTime, AliasName, Activity, Type, Value and Acknowledgedby. The outer class builds
' that table in InitClass and keeps a cached reference to it, which InitVars refreshes after
' deserialization, cloning, XML reads and table removal. The nested table class creates the
' columns and caches references to them. It makes every row it creates a typed dtAlarmLogRow and
' re-raises the base row events with typed arguments. The row class wraps each column in a String
' property and an IsNull/SetNull pair, and two shared schema methods add this dataset's XSD to a
' schema set only if an identical schema is not already there.
Option Strict Off
Option Explicit On

'''<summary>
'''Represents a strongly typed in-memory cache of data.
'''</summary>
<Global.System.Serializable(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.ComponentModel.ToolboxItem(true),  _
 Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedDataSetSchema"),  _
 Global.System.Xml.Serialization.XmlRootAttribute("DataSetAlarmLog"),  _
 Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.DataSet"),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")>  _
Public Class DataSetAlarmLog
    Inherits Global.System.Data.DataSet
    
    ''' <summary>
    ''' Cached reference to the single typed table, read by the dtAlarmLog property. It must be
    ''' reassigned through InitVars whenever the Tables collection is rebuilt or replaced. Otherwise
    ''' the property would return a table that is no longer in the dataset, or Nothing.
    ''' </summary>
    Private tabledtAlarmLog As dtAlarmLogDataTable
    
    ''' <summary>
    ''' Backing store for the overridden SchemaSerializationMode. Because the value lives here and
    ''' not in the base, Clone has to copy it by hand.
    ''' </summary>
    Private _schemaSerializationMode As Global.System.Data.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.IncludeSchema
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub New()
        MyBase.New
        ' BeginInit/EndInit bracket InitClass so the dataset, namespace and table setup is applied
        ' as one initialization.
        Me.BeginInit
        Me.InitClass
        ' The handler is attached only after InitClass has added the table, so that initial Add
        ' never reaches SchemaChanged. SchemaChanged reacts only to removals in any case.
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler MyBase.Tables.CollectionChanged, schemaChangedHandler
        AddHandler MyBase.Relations.CollectionChanged, schemaChangedHandler
        Me.EndInit
    End Sub
    
    ''' <summary>
    ''' Deserialization constructor. The False passed to the base stops it from building the schema
    ''' itself, so this constructor chooses between the binary path and the XML schema path below.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context, false)
        ' Binary path: the base has already restored the tables, so only the cached table field is
        ' rebound. InitVars(False) skips refreshing the table's column fields, which the table's
        ' own serialization constructor does through its InitVars.
        If (Me.IsBinarySerialized(info, context) = true) Then
            Me.InitVars(false)
            Dim schemaChangedHandler1 As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
            AddHandler Me.Tables.CollectionChanged, schemaChangedHandler1
            AddHandler Me.Relations.CollectionChanged, schemaChangedHandler1
            Return
        End If
        ' XML path: the schema arrives as a string stored under the "XmlSchema" key of the
        ' serialization info.
        Dim strSchema As String = CType(info.GetValue("XmlSchema", GetType(String)),String)
        ' With IncludeSchema, the schema is first read into a plain DataSet. If it contains a
        ' table named dtAlarmLog, a typed table is created from it through the Friend constructor,
        ' which copies only table-level properties. The Merge with MissingSchemaAction.Add then
        ' brings in the columns, and InitVars caches the table and its columns. The dataset-level
        ' properties are copied before the merge.
        If (Me.DetermineSchemaSerializationMode(info, context) = Global.System.Data.SchemaSerializationMode.IncludeSchema) Then
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
            If (Not (ds.Tables("dtAlarmLog")) Is Nothing) Then
                MyBase.Tables.Add(New dtAlarmLogDataTable(ds.Tables("dtAlarmLog")))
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
            ' ExcludeSchema: the stream carries no usable table definition of its own, so the
            ' schema is read straight into this instance. InitClass never ran in this constructor,
            ' so nothing is duplicated.
            Me.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
        End If
        ' Rows are loaded only after the schema exists, because GetSerializationData fills the
        ' tables that were just defined.
        Me.GetSerializationData(info, context)
        ' Handlers are attached last so the table additions made while rebuilding the schema above
        ' do not trigger SchemaChanged.
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler MyBase.Tables.CollectionChanged, schemaChangedHandler
        AddHandler Me.Relations.CollectionChanged, schemaChangedHandler
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property dtAlarmLog() As dtAlarmLogDataTable
        Get
            ' Returns Nothing when the table is absent, for example after deserializing a schema
            ' that had no dtAlarmLog table.
            Return Me.tabledtAlarmLog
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
    
    ''' <summary>
    ''' Shadows the base property only to hide it from designer serialization. It returns the same
    ''' collection, so adding to or removing from it affects this dataset directly.
    ''' </summary>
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
    
    ''' <summary>
    ''' Rebuilds the default schema exactly as the public constructor does, but attaches no
    ''' SchemaChanged handlers.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Overrides Sub InitializeDerivedDataSet()
        Me.BeginInit
        Me.InitClass
        Me.EndInit
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Overrides Function Clone() As Global.System.Data.DataSet
        ' The base Clone creates a new instance of this type carrying the schema but no rows.
        ' InitVars then points the clone's cached table and column fields at its own copies,
        ' instead of leaving them unset.
        Dim cln As DataSetAlarmLog = CType(MyBase.Clone,DataSetAlarmLog)
        cln.InitVars
        cln.SchemaSerializationMode = Me.SchemaSerializationMode
        Return cln
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Overrides Function ShouldSerializeTables() As Boolean
        ' Returning False here and in ShouldSerializeRelations keeps the designer from persisting
        ' the table and relation collections separately from the typed property.
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Overrides Function ShouldSerializeRelations() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Overrides Sub ReadXmlSerializable(ByVal reader As Global.System.Xml.XmlReader)
        ' Called when this dataset is read as IXmlSerializable. With IncludeSchema, Reset first
        ' clears the current tables. That removal raises SchemaChanged, and the cached field
        ' becomes Nothing until InitVars runs at the end. The table is then rebuilt from the XML
        ' schema the same way the deserialization constructor does it.
        If (Me.DetermineSchemaSerializationMode(reader) = Global.System.Data.SchemaSerializationMode.IncludeSchema) Then
            Me.Reset
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXml(reader)
            If (Not (ds.Tables("dtAlarmLog")) Is Nothing) Then
                MyBase.Tables.Add(New dtAlarmLogDataTable(ds.Tables("dtAlarmLog")))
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
            ' Without an embedded schema, the XML is read into the existing typed schema, and the
            ' cached fields are then rebound.
            Me.ReadXml(reader)
            Me.InitVars
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Overrides Function GetSchemaSerializable() As Global.System.Xml.Schema.XmlSchema
        Dim stream As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
        Me.WriteXmlSchema(New Global.System.Xml.XmlTextWriter(stream, Nothing))
        ' The stream must be rewound after writing. Otherwise XmlSchema.Read would start at the
        ' end and find no content.
        stream.Position = 0
        Return Global.System.Xml.Schema.XmlSchema.Read(New Global.System.Xml.XmlTextReader(stream), Nothing)
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Overloads Sub InitVars()
        ' Refreshes both the cached table and its column fields.
        Me.InitVars(true)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Overloads Sub InitVars(ByVal initTable As Boolean)
        ' Looks the table up by name. The result is Nothing if no table has that name, and the
        ' CType throws InvalidCastException if a table with that name exists but is a plain
        ' DataTable.
        Me.tabledtAlarmLog = CType(MyBase.Tables("dtAlarmLog"),dtAlarmLogDataTable)
        ' Passing False skips the column refresh, for callers where the table has already bound
        ' its own columns.
        If (initTable = true) Then
            If (Not (Me.tabledtAlarmLog) Is Nothing) Then
                Me.tabledtAlarmLog.InitVars
            End If
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Sub InitClass()
        ' Sets the defaults for a freshly built dataset. Constraints are enforced, and the schema
        ' is embedded when the dataset is serialized.
        Me.DataSetName = "DataSetAlarmLog"
        Me.Prefix = ""
        Me.Namespace = "http://tempuri.org/DataSetAlarmLog.xsd"
        Me.EnforceConstraints = true
        Me.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.IncludeSchema
        ' Creates the table, whose own constructor adds the six columns, and registers it in the
        ' base collection under the name "dtAlarmLog".
        Me.tabledtAlarmLog = New dtAlarmLogDataTable()
        MyBase.Tables.Add(Me.tabledtAlarmLog)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Function ShouldSerializedtAlarmLog() As Boolean
        ' Keeps the designer from serializing the dtAlarmLog property.
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Sub SchemaChanged(ByVal sender As Object, ByVal e As Global.System.ComponentModel.CollectionChangeEventArgs)
        ' Only removals matter here. After a table is removed, InitVars rebinds the cached field,
        ' and the field becomes Nothing if dtAlarmLog itself was the table removed. Add and
        ' Refresh actions are ignored.
        If (e.Action = Global.System.ComponentModel.CollectionChangeAction.Remove) Then
            Me.InitVars
        End If
    End Sub
    
    ''' <summary>
    ''' Schema provider named in the XmlSchemaProvider attribute. It returns a complex type whose
    ''' content is a sequence of one xs:any in this dataset's namespace. A fresh instance is built
    ''' only to obtain the default namespace and schema.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Shared Function GetTypedDataSetSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
        Dim ds As DataSetAlarmLog = New DataSetAlarmLog()
        Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType()
        Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence()
        Dim any As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
        any.Namespace = ds.Namespace
        sequence.Items.Add(any)
        type.Particle = sequence
        Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
        ' When the set already holds schemas for the same target namespace, each one is serialized
        ' and compared byte for byte with this dataset's schema. A match returns the type without
        ' adding a duplicate.
        If xs.Contains(dsSchema.TargetNamespace) Then
            Dim s1 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
            Dim s2 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
            Try 
                Dim schema As Global.System.Xml.Schema.XmlSchema = Nothing
                dsSchema.Write(s1)
                Dim schemas As Global.System.Collections.IEnumerator = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator
                Do While schemas.MoveNext
                    schema = CType(schemas.Current,Global.System.Xml.Schema.XmlSchema)
                    ' s2 is truncated before each candidate is written into it, so bytes left over
                    ' from an earlier, longer schema cannot remain.
                    s2.SetLength(0)
                    schema.Write(s2)
                    ' The length check is a cheap first filter. For example, with two 500-byte
                    ' schemas that differ at the 120th byte, the loop stops with Position at 120,
                    ' which is not 500, so the search moves on to the next schema.
                    If (s1.Length = s2.Length) Then
                        s1.Position = 0
                        s2.Position = 0
                        
                        ' The loop exits at the first byte that differs or at the end of s1.
                        ' Reaching the end therefore means every byte matched.
                        Do While ((s1.Position <> s1.Length)  _
                                    AndAlso (s1.ReadByte = s2.ReadByte))
                            
                            
                        Loop
                        If (s1.Position = s1.Length) Then
                            Return type
                        End If
                    End If
                    
                Loop
            Finally
                ' The Finally block closes both streams on every exit, including the early Return
                ' on a match.
                If (Not (s1) Is Nothing) Then
                    s1.Close
                End If
                If (Not (s2) Is Nothing) Then
                    s2.Close
                End If
            End Try
        End If
        ' Reached when no schema exists for the namespace or none matched byte for byte. The
        ' dataset schema is then added to the set.
        xs.Add(dsSchema)
        Return type
    End Function
    
    ''' <summary>
    ''' Signature shared by the four typed row events of dtAlarmLogDataTable.
    ''' </summary>
    Public Delegate Sub dtAlarmLogRowChangeEventHandler(ByVal sender As Object, ByVal e As dtAlarmLogRowChangeEvent)
    
    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable(),  _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema"),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")>  _
    Public Class dtAlarmLogDataTable
        Inherits Global.System.Data.TypedTableBase(Of dtAlarmLogRow)
        
        ''' <summary>
        ''' Column references used by the row properties. They are set by InitClass for a new table,
        ''' or looked up by name in InitVars for cloned and deserialized tables. A column missing by
        ''' name leaves its field as Nothing.
        ''' </summary>
        Private columnDateTime As Global.System.Data.DataColumn
        
        Private columnAliasName As Global.System.Data.DataColumn
        
        Private columnActivity As Global.System.Data.DataColumn
        
        Private columnType As Global.System.Data.DataColumn
        
        Private columnValue As Global.System.Data.DataColumn
        
        Private columnAcknowledgedby As Global.System.Data.DataColumn
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New()
            MyBase.New
            ' The name is set before InitClass so the table carries its name from the start.
            ' InitVars in the dataset finds the table by this name.
            Me.TableName = "dtAlarmLog"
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
            ' Locales are compared by their names, through ToString, and not by object reference.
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
            ' The base restores the columns from the serialized data, and InitVars then binds the
            ' column fields to them by name.
            MyBase.New(info, context)
            Me.InitVars
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property DateTimeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDateTime
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property AliasNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAliasName
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property ActivityColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnActivity
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property TypeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnType
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property ValueColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnValue
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property AcknowledgedbyColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAcknowledgedby
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                ' Same value as Rows.Count. It includes rows marked Deleted that have not yet been
                ' accepted.
                Return Me.Rows.Count
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Default ReadOnly Property Item(ByVal index As Integer) As dtAlarmLogRow
            Get
                ' The cast succeeds because NewRowFromBuilder makes every row of this table a
                ' dtAlarmLogRow. An index out of range throws from the Rows collection.
                Return CType(Me.Rows(index),dtAlarmLogRow)
            End Get
        End Property
        
        ''' <summary>
        ''' The four typed events are raised by the OnRow overrides below, each after the base
        ''' handlers have run.
        ''' </summary>
        Public Event dtAlarmLogRowChanging As dtAlarmLogRowChangeEventHandler
        
        Public Event dtAlarmLogRowChanged As dtAlarmLogRowChangeEventHandler
        
        Public Event dtAlarmLogRowDeleting As dtAlarmLogRowChangeEventHandler
        
        Public Event dtAlarmLogRowDeleted As dtAlarmLogRowChangeEventHandler
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Sub AdddtAlarmLogRow(ByVal row As dtAlarmLogRow)
            ' The row should come from NewdtAlarmLogRow on this table. Adding a row that belongs
            ' to another table, or one already added, throws from Rows.Add.
            Me.Rows.Add(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Function AdddtAlarmLogRow(ByVal DateTime As String, ByVal AliasName As String, ByVal Activity As String, ByVal Type As String, ByVal Value As String, ByVal Acknowledgedby As String) As dtAlarmLogRow
            ' Values are assigned by position through ItemArray. The argument order must therefore
            ' match the column order set in InitClass: DateTime, AliasName, Activity, Type, Value,
            ' Acknowledgedby. A Nothing argument leaves that column at its default, DBNull, and
            ' the matching property getter then throws.
            Dim rowdtAlarmLogRow As dtAlarmLogRow = CType(Me.NewRow,dtAlarmLogRow)
            Dim columnValuesArray() As Object = New Object() {DateTime, AliasName, Activity, Type, Value, Acknowledgedby}
            rowdtAlarmLogRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowdtAlarmLogRow)
            Return rowdtAlarmLogRow
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            ' The base Clone calls CreateInstance to get a typed table with the same columns.
            ' InitVars binds the clone's column fields to its own columns, not to this table's.
            Dim cln As dtAlarmLogDataTable = CType(MyBase.Clone,dtAlarmLogDataTable)
            cln.InitVars
            Return cln
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            ' Lets base methods such as Clone and Copy produce the typed table rather than a plain
            ' DataTable.
            Return New dtAlarmLogDataTable()
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub InitVars()
            ' Looks up each column by its fixed name. A column missing by name leaves the field as
            ' Nothing, and every row property for it then fails.
            Me.columnDateTime = MyBase.Columns("DateTime")
            Me.columnAliasName = MyBase.Columns("AliasName")
            Me.columnActivity = MyBase.Columns("Activity")
            Me.columnType = MyBase.Columns("Type")
            Me.columnValue = MyBase.Columns("Value")
            Me.columnAcknowledgedby = MyBase.Columns("Acknowledgedby")
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Private Sub InitClass()
            ' All six columns are Strings with no expression, so values such as dates and numbers
            ' are stored as text. MappingType.Element writes each column as a child element in
            ' XML.
            Me.columnDateTime = New Global.System.Data.DataColumn("DateTime", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDateTime)
            Me.columnAliasName = New Global.System.Data.DataColumn("AliasName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAliasName)
            Me.columnActivity = New Global.System.Data.DataColumn("Activity", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnActivity)
            Me.columnType = New Global.System.Data.DataColumn("Type", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnType)
            Me.columnValue = New Global.System.Data.DataColumn("Value", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnValue)
            Me.columnAcknowledgedby = New Global.System.Data.DataColumn("Acknowledgedby", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAcknowledgedby)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function NewdtAlarmLogRow() As dtAlarmLogRow
            ' Returns a detached row with every column set to DBNull. It joins the table only
            ' through AdddtAlarmLogRow.
            Return CType(Me.NewRow,dtAlarmLogRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            ' Every row this table creates comes from here. The typed casts in Item,
            ' AdddtAlarmLogRow, NewdtAlarmLogRow and the event overrides rely on that.
            Return New dtAlarmLogRow(builder)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(dtAlarmLogRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            ' The base is called first, so handlers on the untyped RowChanged event run before the
            ' typed dtAlarmLogRowChanged event. The other three overrides follow the same order.
            MyBase.OnRowChanged(e)
            RaiseEvent dtAlarmLogRowChanged(Me, New dtAlarmLogRowChangeEvent(CType(e.Row,dtAlarmLogRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent dtAlarmLogRowChanging(Me, New dtAlarmLogRowChangeEvent(CType(e.Row,dtAlarmLogRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent dtAlarmLogRowDeleted(Me, New dtAlarmLogRowChangeEvent(CType(e.Row,dtAlarmLogRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent dtAlarmLogRowDeleting(Me, New dtAlarmLogRowChangeEvent(CType(e.Row,dtAlarmLogRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub RemovedtAlarmLogRow(ByVal row As dtAlarmLogRow)
            ' Rows.Remove takes the row out of the table entirely instead of marking it Deleted,
            ' so no deletion is left pending for later change tracking.
            Me.Rows.Remove(row)
        End Sub
        
        ''' <summary>
        ''' Schema provider for the table on its own. The sequence allows zero or more inline XML
        ''' Schema elements followed by one diffgram element. Two fixed attributes record this
        ''' dataset's namespace and the table type name. The schema set is then checked and updated
        ''' with the same byte-for-byte comparison as GetTypedDataSetSchema.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Shared Function GetTypedTableSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
            Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType()
            Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence()
            Dim ds As DataSetAlarmLog = New DataSetAlarmLog()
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
            attribute2.FixedValue = "dtAlarmLogDataTable"
            type.Attributes.Add(attribute2)
            type.Particle = sequence
            Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
            ' An identical schema already in the set means the type is returned without adding a
            ' duplicate. Otherwise the loop falls through and the schema is added at the end.
            If xs.Contains(dsSchema.TargetNamespace) Then
                Dim s1 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
                Dim s2 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
                Try 
                    Dim schema As Global.System.Xml.Schema.XmlSchema = Nothing
                    dsSchema.Write(s1)
                    Dim schemas As Global.System.Collections.IEnumerator = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator
                    Do While schemas.MoveNext
                        schema = CType(schemas.Current,Global.System.Xml.Schema.XmlSchema)
                        ' Each candidate schema is written into an emptied stream, so its length
                        ' can be compared directly with the length of this dataset's schema.
                        s2.SetLength(0)
                        schema.Write(s2)
                        If (s1.Length = s2.Length) Then
                            s1.Position = 0
                            s2.Position = 0
                            
                            ' The loop stops at the first differing byte. A full match leaves s1
                            ' positioned at its end.
                            Do While ((s1.Position <> s1.Length)  _
                                        AndAlso (s1.ReadByte = s2.ReadByte))
                                
                                
                            Loop
                            If (s1.Position = s1.Length) Then
                                Return type
                            End If
                        End If
                        
                    Loop
                Finally
                    ' The Finally block closes both streams, whether the method returns a match
                    ' early or falls through.
                    If (Not (s1) Is Nothing) Then
                        s1.Close
                    End If
                    If (Not (s2) Is Nothing) Then
                        s2.Close
                    End If
                End Try
            End If
            ' Reached when no schema for the namespace matches, so this dataset's schema is added.
            xs.Add(dsSchema)
            Return type
        End Function
        
        Private Sub dtAlarmLogDataTable_dtAlarmLogRowChanging(ByVal sender As System.Object, ByVal e As dtAlarmLogRowChangeEvent) Handles Me.dtAlarmLogRowChanging
            
        End Sub
        
        Private Sub dtAlarmLogDataTable_ColumnChanging(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs) Handles Me.ColumnChanging
            If (e.Column.ColumnName = Me.ActivityColumn.ColumnName) Then
                
            End If
            
        End Sub
        
    End Class
    
    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")>  _
    Public Class dtAlarmLogRow
        Inherits Global.System.Data.DataRow
        
        ''' <summary>
        ''' The owning table, cast once at construction, so each property can reach its column
        ''' objects directly.
        ''' </summary>
        Private tabledtAlarmLog As dtAlarmLogDataTable
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            ' Me.Table is always a dtAlarmLogDataTable here, because only NewRowFromBuilder
            ' constructs these rows.
            Me.tabledtAlarmLog = CType(Me.Table,dtAlarmLogDataTable)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property DateTime() As String
            Get
                ' A DBNull value cannot be cast to String. The InvalidCastException is rethrown as
                ' a StrongTypingException that names the column, so call IsDateTimeNull before
                ' reading. The other five properties behave the same way.
                Try 
                    Return CType(Me(Me.tabledtAlarmLog.DateTimeColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'DateTime' in table 'dtAlarmLog' is DBNull.", e)
                End Try
            End Get
            Set
                ' The assignment goes through the DataRow indexer, so the table's ColumnChanging
                ' and RowChanging events fire, and the edit is subject to any open BeginEdit.
                Me(Me.tabledtAlarmLog.DateTimeColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property AliasName() As String
            Get
                Try 
                    ' Throws a StrongTypingException for DBNull, so call IsAliasNameNull first.
                    Return CType(Me(Me.tabledtAlarmLog.AliasNameColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'AliasName' in table 'dtAlarmLog' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tabledtAlarmLog.AliasNameColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property Activity() As String
            Get
                Try 
                    ' Throws a StrongTypingException for DBNull, so call IsActivityNull first.
                    Return CType(Me(Me.tabledtAlarmLog.ActivityColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Activity' in table 'dtAlarmLog' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tabledtAlarmLog.ActivityColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property Type() As String
            Get
                Try 
                    ' Throws a StrongTypingException for DBNull, so call IsTypeNull first.
                    Return CType(Me(Me.tabledtAlarmLog.TypeColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Type' in table 'dtAlarmLog' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tabledtAlarmLog.TypeColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property Value() As String
            Get
                Try 
                    ' Throws a StrongTypingException for DBNull, so call IsValueNull first.
                    Return CType(Me(Me.tabledtAlarmLog.ValueColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Value' in table 'dtAlarmLog' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tabledtAlarmLog.ValueColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property Acknowledgedby() As String
            Get
                Try 
                    ' Throws a StrongTypingException for DBNull, so call IsAcknowledgedbyNull
                    ' first.
                    Return CType(Me(Me.tabledtAlarmLog.AcknowledgedbyColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Acknowledgedby' in table 'dtAlarmLog' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tabledtAlarmLog.AcknowledgedbyColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsDateTimeNull() As Boolean
            ' Checks for DBNull in the current version of the row. This is the safe test before
            ' reading the DateTime property.
            Return Me.IsNull(Me.tabledtAlarmLog.DateTimeColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetDateTimeNull()
            ' Stores DBNull, which makes the DateTime getter throw until a string is assigned
            ' again. The other SetNull methods work the same way for their columns.
            Me(Me.tabledtAlarmLog.DateTimeColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsAliasNameNull() As Boolean
            Return Me.IsNull(Me.tabledtAlarmLog.AliasNameColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetAliasNameNull()
            Me(Me.tabledtAlarmLog.AliasNameColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsActivityNull() As Boolean
            Return Me.IsNull(Me.tabledtAlarmLog.ActivityColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetActivityNull()
            Me(Me.tabledtAlarmLog.ActivityColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsTypeNull() As Boolean
            Return Me.IsNull(Me.tabledtAlarmLog.TypeColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetTypeNull()
            Me(Me.tabledtAlarmLog.TypeColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsValueNull() As Boolean
            Return Me.IsNull(Me.tabledtAlarmLog.ValueColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetValueNull()
            Me(Me.tabledtAlarmLog.ValueColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsAcknowledgedbyNull() As Boolean
            Return Me.IsNull(Me.tabledtAlarmLog.AcknowledgedbyColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetAcknowledgedbyNull()
            Me(Me.tabledtAlarmLog.AcknowledgedbyColumn) = Global.System.Convert.DBNull
        End Sub
    End Class
    
    '''<summary>
    '''Row event argument class
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")>  _
    Public Class dtAlarmLogRowChangeEvent
        Inherits Global.System.EventArgs
        
        ''' <summary>
        ''' The row and action are captured at construction and exposed read-only. Handlers see the
        ''' same row object that the table holds.
        ''' </summary>
        Private eventRow As dtAlarmLogRow
        
        ''' <summary>
        ''' The DataRowAction passed on from the underlying DataRowChangeEventArgs, such as Add,
        ''' Change or Delete.
        ''' </summary>
        Private eventAction As Global.System.Data.DataRowAction
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New(ByVal row As dtAlarmLogRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Row() As dtAlarmLogRow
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
