' Holds query groups and the queries filed under them in memory as an ADO.NET DataSet with two
' typed tables, QueryGroups and Queries. The tables are linked on QueryGroupId by a cascading
' foreign key and the QueryGroupsQueries relation. dsQueries builds that schema in InitClass, and
' reading XML, cloning, binary deserialization and removal of a table or relation all call
' InitVars, so the cached table, column and relation fields point at live objects. Each typed
' table makes typed rows through NewRowFromBuilder and re-raises base row events as typed events,
' and the row classes reach their cells through their table's cached columns.
Option Strict Off
Option Explicit On

Namespace DataLayer
'''<summary>
'''Represents a strongly typed in-memory cache of data.
'''</summary>
<Global.System.Serializable(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.ComponentModel.ToolboxItem(true),  _
 Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedDataSetSchema"),  _
 Global.System.Xml.Serialization.XmlRootAttribute("dsQueries"),  _
 Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.DataSet")>  _
Public Class dsQueries
    Inherits Global.System.Data.DataSet
    
    ''' <summary>
    ''' Cached reference to the QueryGroups table. InitClass sets it when building the schema, and
    ''' InitVars resets it by name lookup whenever tables are swapped, so it is Nothing while no
    ''' table of that name is in the set.
    ''' </summary>
    Private tableQueryGroups As QueryGroupsDataTable
    
    ''' <summary>
    ''' Cached reference to the Queries table, kept in step with MyBase.Tables by InitVars in the
    ''' same way as tableQueryGroups.
    ''' </summary>
    Private tableQueries As QueriesDataTable
    
    ''' <summary>
    ''' Relation from QueryGroups.QueryGroupId to Queries.QueryGroupId. InitVars fetches it again by
    ''' the name "QueryGroupsQueries", so renaming the relation in InitClass without changing that
    ''' lookup would leave this field Nothing after the next rebind.
    ''' </summary>
    Private relationQueryGroupsQueries As Global.System.Data.DataRelation
    
    ''' <summary>
    ''' Backing field for the SchemaSerializationMode override. It starts as IncludeSchema, and
    ''' Clone copies it by hand because the base DataSet cannot see a private field of this class.
    ''' </summary>
    Private _schemaSerializationMode As Global.System.Data.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.IncludeSchema
    
    ''' <summary>
    ''' Builds a fresh, empty set. BeginInit and EndInit bracket InitClass so the tables, the
    ''' foreign key and the relation are added as one initialisation. The handler is attached only
    ''' after InitClass, so building the schema never runs SchemaChanged; from then on, removing any
    ''' table or relation rebinds the cached fields.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Public Sub New()
        MyBase.New
        Me.BeginInit
        Me.InitClass
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler MyBase.Tables.CollectionChanged, schemaChangedHandler
        AddHandler MyBase.Relations.CollectionChanged, schemaChangedHandler
        Me.EndInit
    End Sub
    
    ''' <summary>
    ''' Restores a set from serialization data. The base call passes False so the base does not
    ''' build the schema itself, and this constructor decides how. For binary payloads the tables
    ''' arrive already shaped, so InitVars(False) only rebinds the dataset-level fields and skips
    ''' the per-table column refresh. For other payloads the schema text stored under "XmlSchema" is
    ''' parsed first, and GetSerializationData then loads the rows into the tables that schema
    ''' produced.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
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
        ' When the payload carries its schema, a scratch DataSet reads it first. Typed tables are
        ' then made from its plain ones, so this instance owns QueryGroupsDataTable and
        ' QueriesDataTable objects rather than plain DataTables. Only after that does Merge with
        ' MissingSchemaAction.Add bring in the columns, constraints and relations those empty
        ' typed shells lack. Merging first would add plain tables under the same names, and the
        ' CType calls in InitVars would then throw.
        If (Me.DetermineSchemaSerializationMode(info, context) = Global.System.Data.SchemaSerializationMode.IncludeSchema) Then
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
            ' A table name absent from the scratch schema is skipped, so a payload holding only
            ' one of the tables yields a set in which InitVars leaves the other cached field
            ' Nothing.
            If (Not (ds.Tables("QueryGroups")) Is Nothing) Then
                MyBase.Tables.Add(New QueryGroupsDataTable(ds.Tables("QueryGroups")))
            End If
            If (Not (ds.Tables("Queries")) Is Nothing) Then
                MyBase.Tables.Add(New QueriesDataTable(ds.Tables("Queries")))
            End If
            ' Dataset-level settings come from the payload rather than from InitClass, so a set
            ' serialized with EnforceConstraints False keeps that value here.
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
        ' Rows are loaded only after the schema is in place, because GetSerializationData fills
        ' existing tables. The handlers are hooked last so the table additions above do not run
        ' SchemaChanged.
        Me.GetSerializationData(info, context)
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler MyBase.Tables.CollectionChanged, schemaChangedHandler
        AddHandler Me.Relations.CollectionChanged, schemaChangedHandler
    End Sub
    
    ''' <summary>
    ''' Returns the cached field rather than looking the table up. After the QueryGroups table is
    ''' removed it stays Nothing until a same-named typed table is added and InitVars runs again,
    ''' because SchemaChanged reacts only to removals.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property QueryGroups() As QueryGroupsDataTable
        Get
            Return Me.tableQueryGroups
        End Get
    End Property
    
    ''' <summary>
    ''' Same caching rule for Queries. A reference taken from this property before a Clone keeps
    ''' pointing at this instance's table, because Clone rebinds only the new object.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property Queries() As QueriesDataTable
        Get
            Return Me.tableQueries
        End Get
    End Property
    
    ''' <summary>
    ''' Overridden so the mode is stored in _schemaSerializationMode, where Clone can copy it.
    ''' Browsable and Visible let a designer show and persist the value.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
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
    ''' Shadows the base collection only to hide it from designer serialization. It returns the same
    ''' object, so additions and removals made through it still reach SchemaChanged.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Shadows ReadOnly Property Tables() As Global.System.Data.DataTableCollection
        Get
            Return MyBase.Tables
        End Get
    End Property
    
    ''' <summary>
    ''' Hidden for the same reason as Tables. Removing QueryGroupsQueries through it fires
    ''' SchemaChanged, and InitVars then sets relationQueryGroupsQueries to Nothing.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Shadows ReadOnly Property Relations() As Global.System.Data.DataRelationCollection
        Get
            Return MyBase.Relations
        End Get
    End Property
    
    ''' <summary>
    ''' Override through which the base DataSet asks this type to build its own schema. It runs the
    ''' same InitClass as the public constructor, so both routes give identical tables, constraint
    ''' and relation.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Protected Overrides Sub InitializeDerivedDataSet()
        Me.BeginInit
        Me.InitClass
        Me.EndInit
    End Sub
    
    ''' <summary>
    ''' The base Clone copies structure without rows into a new dsQueries. InitVars then binds the
    ''' clone's cached fields to its own tables and relation by name, so the clone's typed accessors
    ''' never reach this instance's tables. SchemaSerializationMode is set explicitly because it
    ''' lives in a private field.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As dsQueries = CType(MyBase.Clone,dsQueries)
        cln.InitVars
        cln.SchemaSerializationMode = Me.SchemaSerializationMode
        Return cln
    End Function
    
    ''' <summary>
    ''' Returning False keeps designers from writing Tables out, since InitClass recreates both
    ''' tables whenever an instance is constructed.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Protected Overrides Function ShouldSerializeTables() As Boolean
        Return false
    End Function
    
    ''' <summary>
    ''' Same reasoning for Relations: the QueryGroupsQueries relation and its foreign key come from
    ''' InitClass, not from persisted designer settings.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Protected Overrides Function ShouldSerializeRelations() As Boolean
        Return false
    End Function
    
    ''' <summary>
    ''' Reads this set from XML for the XML serializer. With the schema embedded, Reset first clears
    ''' every table, relation and constraint. The scratch-set routine used by the deserializing
    ''' constructor then rebuilds typed tables and merges in both schema and rows read from the
    ''' reader. Otherwise ReadXml fills the existing schema in place. Both branches end in InitVars,
    ''' because Reset and the re-added tables leave the cached fields pointing at discarded objects.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Protected Overrides Sub ReadXmlSerializable(ByVal reader As Global.System.Xml.XmlReader)
        If (Me.DetermineSchemaSerializationMode(reader) = Global.System.Data.SchemaSerializationMode.IncludeSchema) Then
            Me.Reset
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXml(reader)
            If (Not (ds.Tables("QueryGroups")) Is Nothing) Then
                MyBase.Tables.Add(New QueryGroupsDataTable(ds.Tables("QueryGroups")))
            End If
            If (Not (ds.Tables("Queries")) Is Nothing) Then
                MyBase.Tables.Add(New QueriesDataTable(ds.Tables("Queries")))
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
    
    ''' <summary>
    ''' Produces the current schema as an XmlSchema object by a round trip through memory.
    ''' WriteXmlSchema writes the schema, the stream is rewound, and XmlSchema.Read parses it back.
    ''' Without the Position reset the reader would start at the end of the stream and find nothing.
    ''' For a freshly constructed dsQueries the result is the InitClass shape.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Protected Overrides Function GetSchemaSerializable() As Global.System.Xml.Schema.XmlSchema
        Dim stream As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
        Me.WriteXmlSchema(New Global.System.Xml.XmlTextWriter(stream, Nothing))
        stream.Position = 0
        Return Global.System.Xml.Schema.XmlSchema.Read(New Global.System.Xml.XmlTextReader(stream), Nothing)
    End Function
    
    ''' <summary>
    ''' Shorthand that also refreshes every table's column fields. It is used after Clone,
    ''' ReadXmlSerializable and table or relation removal, where whole tables may have been
    ''' replaced.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Friend Overloads Sub InitVars()
        Me.InitVars(true)
    End Sub
    
    ''' <summary>
    ''' Rebinds the cached fields by name. Tables("QueryGroups") gives Nothing when no such table
    ''' exists, leaving the field Nothing. A table present under that name but not of the typed
    ''' class makes the CType throw InvalidCastException. Passing False for initTable skips the
    ''' column refresh, for callers whose tables already hold correct column fields.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Friend Overloads Sub InitVars(ByVal initTable As Boolean)
        Me.tableQueryGroups = CType(MyBase.Tables("QueryGroups"),QueryGroupsDataTable)
        If (initTable = true) Then
            If (Not (Me.tableQueryGroups) Is Nothing) Then
                Me.tableQueryGroups.InitVars
            End If
        End If
        Me.tableQueries = CType(MyBase.Tables("Queries"),QueriesDataTable)
        If (initTable = true) Then
            If (Not (Me.tableQueries) Is Nothing) Then
                Me.tableQueries.InitVars
            End If
        End If
        ' The relation is fetched on every call, whatever initTable says, because removing a
        ' relation is itself one of the events that runs InitVars.
        Me.relationQueryGroupsQueries = Me.Relations("QueryGroupsQueries")
    End Sub
    
    ''' <summary>
    ''' Defines the schema once: two tables, then a foreign key on Queries.QueryGroupId referencing
    ''' QueryGroups.QueryGroupId, then a relation over the same column pair. The constraint and
    ''' relation are created after both tables are added because they span the two tables. Locale is
    ''' fixed to en-US, so string comparisons and formatting inside the set do not follow the
    ''' machine's culture.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Sub InitClass()
        Me.DataSetName = "dsQueries"
        Me.Prefix = ""
        Me.Namespace = "http://tempuri.org/dsQueries.xsd"
        Me.Locale = New Global.System.Globalization.CultureInfo("en-US")
        Me.EnforceConstraints = true
        Me.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.IncludeSchema
        Me.tableQueryGroups = New QueryGroupsDataTable()
        MyBase.Tables.Add(Me.tableQueryGroups)
        Me.tableQueries = New QueriesDataTable()
        MyBase.Tables.Add(Me.tableQueries)
        ' Cascade rules apply to the queries of a group. Deleting a group deletes every Queries
        ' row with that QueryGroupId. Changing a group's id rewrites it in its queries, so
        ' renumbering group 3 to 7 moves its queries to 7. AcceptRejectRule None means
        ' AcceptChanges or RejectChanges on a group is not passed down to its queries.
        Dim fkc As Global.System.Data.ForeignKeyConstraint
        fkc = New Global.System.Data.ForeignKeyConstraint("QueryGroupsQueries", New Global.System.Data.DataColumn() {Me.tableQueryGroups.QueryGroupIdColumn}, New Global.System.Data.DataColumn() {Me.tableQueries.QueryGroupIdColumn})
        Me.tableQueries.Constraints.Add(fkc)
        fkc.AcceptRejectRule = Global.System.Data.AcceptRejectRule.None
        fkc.DeleteRule = Global.System.Data.Rule.Cascade
        fkc.UpdateRule = Global.System.Data.Rule.Cascade
        ' The final False tells DataRelation not to create constraints of its own, since the
        ' foreign key above already enforces the link. The relation supplies the navigation used
        ' by GetQueriesRows and QueriesRow.QueryGroupsRow.
        Me.relationQueryGroupsQueries = New Global.System.Data.DataRelation("QueryGroupsQueries", New Global.System.Data.DataColumn() {Me.tableQueryGroups.QueryGroupIdColumn}, New Global.System.Data.DataColumn() {Me.tableQueries.QueryGroupIdColumn}, false)
        Me.Relations.Add(Me.relationQueryGroupsQueries)
    End Sub
    
    ''' <summary>
    ''' Keeps designers from persisting the QueryGroups property, in line with
    ''' ShouldSerializeTables; ShouldSerializeQueries below does the same for Queries.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializeQueryGroups() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Function ShouldSerializeQueries() As Boolean
        Return false
    End Function
    
    ''' <summary>
    ''' Handles changes to both the Tables and the Relations collections, but acts only on Remove.
    ''' After a removal the cached fields become Nothing instead of pointing at a detached object.
    ''' Additions are ignored, so a table added under a known name is picked up only at the next
    ''' InitVars call.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Private Sub SchemaChanged(ByVal sender As Object, ByVal e As Global.System.ComponentModel.CollectionChangeEventArgs)
        If (e.Action = Global.System.ComponentModel.CollectionChangeAction.Remove) Then
            Me.InitVars
        End If
    End Sub
    
    ''' <summary>
    ''' Schema provider named in the class's XmlSchemaProviderAttribute. It describes the set as a
    ''' sequence holding any element from the dataset's namespace, and it makes sure the dataset
    ''' schema is registered in xs. To avoid adding a second copy, it writes the dataset schema and
    ''' each schema xs already holds for the same target namespace into memory streams and compares
    ''' them. A candidate whose bytes run to the end of the dataset's copy ends the search, and xs
    ''' is left untouched. Otherwise the schema is added.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Public Shared Function GetTypedDataSetSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
        ' A throwaway instance supplies the namespace and the schema, so the description always
        ' follows InitClass rather than any caller's modified set.
        Dim ds As dsQueries = New dsQueries()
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
                    ' SetLength(0) empties s2 before each candidate is written, so bytes from a
                    ' longer earlier schema cannot remain behind a shorter one.
                    s2.SetLength(0)
                    schema.Write(s2)
                    ' The length check skips the byte scan for schemas that cannot match; streams
                    ' of 1200 and 1180 bytes, for example, are never read.
                    If (s1.Length = s2.Length) Then
                        s1.Position = 0
                        s2.Position = 0
                        
                        ' Each ReadByte advances both streams by one byte. The loop stops at the
                        ' end of s1 or at the first pair of unequal bytes.
                        Do While ((s1.Position <> s1.Length)  _
                                    AndAlso (s1.ReadByte = s2.ReadByte))
                            
                            
                        Loop
                        If (s1.Position = s1.Length) Then
                            Return type
                        End If
                    End If
                    
                Loop
            Finally
                ' The Finally closes both streams whether the method returns early on a match,
                ' falls through to xs.Add, or throws.
                If (Not (s1) Is Nothing) Then
                    s1.Close
                End If
                If (Not (s2) Is Nothing) Then
                    s2.Close
                End If
            End Try
        End If
        ' Reached when xs holds no schema for the dataset's target namespace, or when no held
        ' schema passed the comparison above.
        xs.Add(dsSchema)
        Return type
    End Function
    
    ''' <summary>
    ''' Handler type for the typed QueryGroups row events. Handlers receive the table as sender and
    ''' a QueryGroupsRowChangeEvent carrying the row and its DataRowAction.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Public Delegate Sub QueryGroupsRowChangeEventHandler(ByVal sender As Object, ByVal e As QueryGroupsRowChangeEvent)
    
    ''' <summary>
    ''' Handler type for the typed Queries row events, with the same sender and argument pattern as
    ''' the QueryGroups delegate.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Public Delegate Sub QueriesRowChangeEventHandler(ByVal sender As Object, ByVal e As QueriesRowChangeEvent)
    
    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable(),  _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")>  _
    Public Class QueryGroupsDataTable
        Inherits Global.System.Data.TypedTableBase(Of QueryGroupsRow)
        
        ''' <summary>
        ''' Column fields of QueryGroups, set by InitClass and rebound by name in InitVars after
        ''' deserialization or cloning. QueryGroupsRow reads and writes its cells through them.
        ''' </summary>
        Private columnQueryGroupId As Global.System.Data.DataColumn
        
        Private columnQueryGroupName As Global.System.Data.DataColumn
        
        ''' <summary>
        ''' Sets TableName before InitClass, so the table already carries the name that
        ''' dsQueries.InitVars looks it up by when its columns and unique constraint are added.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub New()
            MyBase.New
            Me.TableName = "QueryGroups"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub
        
        ''' <summary>
        ''' Builds an empty typed table from a plain DataTable taken from a scratch schema, copying
        ''' only table-level settings. Columns arrive later through dsQueries' Merge, and InitVars
        ''' then fills the column fields. CaseSensitive, Locale and Namespace are copied only where
        ''' the source differs from its DataSet, so a table that merely inherited them keeps
        ''' inheriting from the dsQueries it joins. The source table must belong to a DataSet, since
        ''' table.DataSet is read without a check.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            ' Locales are compared by their ToString names, so two distinct CultureInfo objects
            ' for en-US count as equal and nothing is copied.
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub
        
        ''' <summary>
        ''' Deserializing constructor. The base restores the table's columns and rows, and InitVars
        ''' then binds the column fields to them by name.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub
        
        ''' <summary>
        ''' Exposed for callers such as dsQueries.InitClass, which builds the foreign key and the
        ''' relation from this column.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property QueryGroupIdColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnQueryGroupId
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property QueryGroupNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnQueryGroupName
            End Get
        End Property
        
        ''' <summary>
        ''' Equals Rows.Count, so it includes rows marked Deleted that have not yet been accepted;
        ''' Item does not skip such rows either.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property
        
        ''' <summary>
        ''' Casts Rows(index) to QueryGroupsRow. An index outside 0 to Count - 1 fails inside Rows,
        ''' before the cast is reached.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Default ReadOnly Property Item(ByVal index As Integer) As QueryGroupsRow
            Get
                Return CType(Me.Rows(index),QueryGroupsRow)
            End Get
        End Property
        
        ''' <summary>
        ''' Typed events raised by the On... overrides below after the base events. The Changing and
        ''' Deleting events fire before the change takes effect, and the Changed and Deleted events
        ''' fire after it.
        ''' </summary>
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event QueryGroupsRowChanging As QueryGroupsRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event QueryGroupsRowChanged As QueryGroupsRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event QueryGroupsRowDeleting As QueryGroupsRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event QueryGroupsRowDeleted As QueryGroupsRowChangeEventHandler
        
        ''' <summary>
        ''' Adds a row obtained from NewQueryGroupsRow. Rows.Add rejects a row that belongs to
        ''' another table or is already in this one.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overloads Sub AddQueryGroupsRow(ByVal row As QueryGroupsRow)
            Me.Rows.Add(row)
        End Sub
        
        ''' <summary>
        ''' Creates and adds a group in one call. Nothing in the first slot leaves QueryGroupId to
        ''' AutoIncrement: with seed 1 and the default step of 1, the first group added to an empty
        ''' table gets 1 and the next gets 2. The array must follow InitClass column order,
        ''' QueryGroupId then QueryGroupName. A Nothing name is stored as DBNull, which the
        ''' QueryGroupName getter reports as StrongTypingException.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overloads Function AddQueryGroupsRow(ByVal QueryGroupName As String) As QueryGroupsRow
            Dim rowQueryGroupsRow As QueryGroupsRow = CType(Me.NewRow,QueryGroupsRow)
            Dim columnValuesArray() As Object = New Object() {Nothing, QueryGroupName}
            rowQueryGroupsRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowQueryGroupsRow)
            Return rowQueryGroupsRow
        End Function
        
        ''' <summary>
        ''' The base Clone yields a QueryGroupsDataTable through CreateInstance. InitVars rebinds
        ''' the clone's column fields, so its rows read through its own columns and not the
        ''' original's.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As QueryGroupsDataTable = CType(MyBase.Clone,QueryGroupsDataTable)
            cln.InitVars
            Return cln
        End Function
        
        ''' <summary>
        ''' Lets base operations such as Clone produce this typed class instead of a plain
        ''' DataTable.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New QueryGroupsDataTable()
        End Function
        
        ''' <summary>
        ''' Looks the columns up by name. A column missing from the table leaves its field Nothing.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Friend Sub InitVars()
            Me.columnQueryGroupId = MyBase.Columns("QueryGroupId")
            Me.columnQueryGroupName = MyBase.Columns("QueryGroupName")
        End Sub
        
        ''' <summary>
        ''' Declares the columns in the order AddQueryGroupsRow's value array depends on. The unique
        ''' constraint dsQueriesKey1 on QueryGroupId is not marked as primary key, since its last
        ''' argument is False. It still gives the foreign key in dsQueries.InitClass a unique parent
        ''' column. AutoIncrement from 1 with AllowDBNull False means each added group has a
        ''' non-null id that no other row in the table shares.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Private Sub InitClass()
            Me.columnQueryGroupId = New Global.System.Data.DataColumn("QueryGroupId", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnQueryGroupId)
            Me.columnQueryGroupName = New Global.System.Data.DataColumn("QueryGroupName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnQueryGroupName)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("dsQueriesKey1", New Global.System.Data.DataColumn() {Me.columnQueryGroupId}, false))
            Me.columnQueryGroupId.AutoIncrement = true
            Me.columnQueryGroupId.AutoIncrementSeed = 1
            Me.columnQueryGroupId.AllowDBNull = false
            Me.columnQueryGroupId.Unique = true
        End Sub
        
        ''' <summary>
        ''' Returns a detached typed row. It joins the table only when passed to AddQueryGroupsRow.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Function NewQueryGroupsRow() As QueryGroupsRow
            Return CType(Me.NewRow,QueryGroupsRow)
        End Function
        
        ''' <summary>
        ''' NewRow calls this with a builder, which is how every row of this table becomes a
        ''' QueryGroupsRow. GetRowType below tells the base which type to use for the row arrays it
        ''' creates.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New QueryGroupsRow(builder)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(QueryGroupsRow)
        End Function
        
        ''' <summary>
        ''' Each of the four overrides calls the base first, so handlers of the plain RowChanged
        ''' event run before QueryGroupsRowChanged. The cast to QueryGroupsRow holds because
        ''' NewRowFromBuilder creates only that type.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent QueryGroupsRowChanged(Me, New QueryGroupsRowChangeEvent(CType(e.Row,QueryGroupsRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent QueryGroupsRowChanging(Me, New QueryGroupsRowChangeEvent(CType(e.Row,QueryGroupsRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent QueryGroupsRowDeleted(Me, New QueryGroupsRowChangeEvent(CType(e.Row,QueryGroupsRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent QueryGroupsRowDeleting(Me, New QueryGroupsRowChangeEvent(CType(e.Row,QueryGroupsRow), e.Action))
        End Sub
        
        ''' <summary>
        ''' Rows.Remove takes the row out at once rather than only marking it Deleted. Within a
        ''' dsQueries, the cascade delete rule set in dsQueries.InitClass then acts on the group's
        ''' Queries rows.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub RemoveQueryGroupsRow(ByVal row As QueryGroupsRow)
            Me.Rows.Remove(row)
        End Sub
        
        ''' <summary>
        ''' Schema provider for this table on its own. The type allows any number of XML Schema
        ''' elements, meaning an inline schema, followed by at least one DiffGram element, both
        ''' processed laxly. Fixed namespace and tableTypeName attributes name the dataset namespace
        ''' and QueryGroupsDataTable. It then registers the whole dataset schema in xs with the same
        ''' byte comparison used by dsQueries.GetTypedDataSetSchema.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Shared Function GetTypedTableSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
            Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType()
            Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence()
            Dim ds As dsQueries = New dsQueries()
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
            attribute2.FixedValue = "QueryGroupsDataTable"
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
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Serializable(),  _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")>  _
    Public Class QueriesDataTable
        Inherits Global.System.Data.TypedTableBase(Of QueriesRow)
        
        ''' <summary>
        ''' Column fields of Queries, one for each column InitClass declares, rebound by name in
        ''' InitVars. QueriesRow reads and writes its cells through them.
        ''' </summary>
        Private columnQueryId As Global.System.Data.DataColumn
        
        Private columnQueryGroupId As Global.System.Data.DataColumn
        
        Private columnQueryName As Global.System.Data.DataColumn
        
        Private columnQueryType As Global.System.Data.DataColumn
        
        Private columnQuery As Global.System.Data.DataColumn
        
        Private columnOptions As Global.System.Data.DataColumn
        
        Private columnFlags As Global.System.Data.DataColumn
        
        Private columnChartType As Global.System.Data.DataColumn
        
        Private columnOutputProperties As Global.System.Data.DataColumn
        
        Private columnOutputFormat As Global.System.Data.DataColumn
        
        ''' <summary>
        ''' As with QueryGroupsDataTable, TableName is set before InitClass so the columns and
        ''' dsQueriesKey2 are added to a table already named Queries.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub New()
            MyBase.New
            Me.TableName = "Queries"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub
        
        ''' <summary>
        ''' Copies table-level settings from a plain scratch table exactly as the
        ''' QueryGroupsDataTable constructor does. Prefix and MinimumCapacity are copied
        ''' unconditionally, while the three inheritable settings are copied only where they differ
        ''' from the source DataSet.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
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
        
        ''' <summary>
        ''' The base restores columns and rows, then InitVars binds all ten column fields to them by
        ''' name.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property QueryIdColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnQueryId
            End Get
        End Property
        
        ''' <summary>
        ''' Child side of the foreign key and the QueryGroupsQueries relation that
        ''' dsQueries.InitClass builds.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property QueryGroupIdColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnQueryGroupId
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property QueryNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnQueryName
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property QueryTypeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnQueryType
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property QueryColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnQuery
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property OptionsColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOptions
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property FlagsColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFlags
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property ChartTypeColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnChartType
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property OutputPropertiesColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOutputProperties
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property OutputFormatColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOutputFormat
            End Get
        End Property
        
        ''' <summary>
        ''' Equals Rows.Count, including rows marked Deleted but not yet accepted.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0"),  _
         Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Default ReadOnly Property Item(ByVal index As Integer) As QueriesRow
            Get
                Return CType(Me.Rows(index),QueriesRow)
            End Get
        End Property
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event QueriesRowChanging As QueriesRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event QueriesRowChanged As QueriesRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event QueriesRowDeleting As QueriesRowChangeEventHandler
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Event QueriesRowDeleted As QueriesRowChangeEventHandler
        
        ''' <summary>
        ''' Adds a prepared row. While EnforceConstraints is True, the foreign key rejects a row
        ''' whose QueryGroupId names no existing group; a DBNull QueryGroupId is allowed.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overloads Sub AddQueriesRow(ByVal row As QueriesRow)
            Me.Rows.Add(row)
        End Sub
        
        ''' <summary>
        ''' Builds the value array in InitClass order, leaving QueryId to AutoIncrement. parent(0)
        ''' is the parent's first column, QueryGroupId, so a parent with id 3 gives the new query
        ''' QueryGroupId 3. With a Nothing parent that slot stays Nothing and QueryGroupId is stored
        ''' as DBNull. The integer arguments always store values, while Nothing strings become
        ''' DBNull.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overloads Function AddQueriesRow(ByVal parentQueryGroupsRowByQueryGroupsQueries As QueryGroupsRow, ByVal QueryName As String, ByVal QueryType As Integer, ByVal Query As String, ByVal Options As String, ByVal Flags As Integer, ByVal ChartType As Integer, ByVal OutputProperties As String, ByVal OutputFormat As Integer) As QueriesRow
            Dim rowQueriesRow As QueriesRow = CType(Me.NewRow,QueriesRow)
            Dim columnValuesArray() As Object = New Object() {Nothing, Nothing, QueryName, QueryType, Query, Options, Flags, ChartType, OutputProperties, OutputFormat}
            If (Not (parentQueryGroupsRowByQueryGroupsQueries) Is Nothing) Then
                columnValuesArray(1) = parentQueryGroupsRowByQueryGroupsQueries(0)
            End If
            rowQueriesRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowQueriesRow)
            Return rowQueriesRow
        End Function
        
        ''' <summary>
        ''' The base Clone yields a QueriesDataTable through CreateInstance, and InitVars points the
        ''' clone's ten column fields at its own columns.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As QueriesDataTable = CType(MyBase.Clone,QueriesDataTable)
            cln.InitVars
            Return cln
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New QueriesDataTable()
        End Function
        
        ''' <summary>
        ''' Rebinds each column field by name. A column absent from the table leaves its field
        ''' Nothing.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Friend Sub InitVars()
            Me.columnQueryId = MyBase.Columns("QueryId")
            Me.columnQueryGroupId = MyBase.Columns("QueryGroupId")
            Me.columnQueryName = MyBase.Columns("QueryName")
            Me.columnQueryType = MyBase.Columns("QueryType")
            Me.columnQuery = MyBase.Columns("Query")
            Me.columnOptions = MyBase.Columns("Options")
            Me.columnFlags = MyBase.Columns("Flags")
            Me.columnChartType = MyBase.Columns("ChartType")
            Me.columnOutputProperties = MyBase.Columns("OutputProperties")
            Me.columnOutputFormat = MyBase.Columns("OutputFormat")
        End Sub
        
        ''' <summary>
        ''' Declares ten columns in the order AddQueriesRow's value array relies on. Only QueryId is
        ''' constrained here, through the unique constraint dsQueriesKey2 and AutoIncrement from 1.
        ''' The QueryGroupId link is added by dsQueries.InitClass. All other columns keep the
        ''' default that allows DBNull, which is why QueriesRow pairs each of them with Is...Null
        ''' and Set...Null methods.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Private Sub InitClass()
            Me.columnQueryId = New Global.System.Data.DataColumn("QueryId", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnQueryId)
            Me.columnQueryGroupId = New Global.System.Data.DataColumn("QueryGroupId", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnQueryGroupId)
            Me.columnQueryName = New Global.System.Data.DataColumn("QueryName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnQueryName)
            Me.columnQueryType = New Global.System.Data.DataColumn("QueryType", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnQueryType)
            Me.columnQuery = New Global.System.Data.DataColumn("Query", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnQuery)
            Me.columnOptions = New Global.System.Data.DataColumn("Options", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOptions)
            Me.columnFlags = New Global.System.Data.DataColumn("Flags", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFlags)
            Me.columnChartType = New Global.System.Data.DataColumn("ChartType", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnChartType)
            Me.columnOutputProperties = New Global.System.Data.DataColumn("OutputProperties", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOutputProperties)
            Me.columnOutputFormat = New Global.System.Data.DataColumn("OutputFormat", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOutputFormat)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("dsQueriesKey2", New Global.System.Data.DataColumn() {Me.columnQueryId}, false))
            Me.columnQueryId.AutoIncrement = true
            Me.columnQueryId.AutoIncrementSeed = 1
            Me.columnQueryId.AllowDBNull = false
            Me.columnQueryId.Unique = true
        End Sub
        
        ''' <summary>
        ''' Returns a detached QueriesRow that joins the table only when passed to AddQueriesRow.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Function NewQueriesRow() As QueriesRow
            Return CType(Me.NewRow,QueriesRow)
        End Function
        
        ''' <summary>
        ''' Makes NewRow build QueriesRow objects, which keeps the casts in Item and the event
        ''' overrides valid.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New QueriesRow(builder)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(QueriesRow)
        End Function
        
        ''' <summary>
        ''' As in QueryGroupsDataTable, the base handlers run first, then the typed Queries event
        ''' fires with the row cast to QueriesRow.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent QueriesRowChanged(Me, New QueriesRowChangeEvent(CType(e.Row,QueriesRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent QueriesRowChanging(Me, New QueriesRowChangeEvent(CType(e.Row,QueriesRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent QueriesRowDeleted(Me, New QueriesRowChangeEvent(CType(e.Row,QueriesRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent QueriesRowDeleting(Me, New QueriesRowChangeEvent(CType(e.Row,QueriesRow), e.Action))
        End Sub
        
        ''' <summary>
        ''' Removes the row outright rather than only marking it Deleted; the parent group is not
        ''' affected.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub RemoveQueriesRow(ByVal row As QueriesRow)
            Me.Rows.Remove(row)
        End Sub
        
        ''' <summary>
        ''' Schema provider for the Queries table, built like
        ''' QueryGroupsDataTable.GetTypedTableSchema but with tableTypeName fixed to
        ''' QueriesDataTable. It registers the same dataset schema in xs only when no byte-identical
        ''' copy is found.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Shared Function GetTypedTableSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
            Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType()
            Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence()
            Dim ds As dsQueries = New dsQueries()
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
            attribute2.FixedValue = "QueriesDataTable"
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
    Public Class QueryGroupsRow
        Inherits Global.System.Data.DataRow
        
        ''' <summary>
        ''' The row's own table, cast once in the constructor so each accessor reaches the cached
        ''' column fields without casting again.
        ''' </summary>
        Private tableQueryGroups As QueryGroupsDataTable
        
        ''' <summary>
        ''' Only NewRowFromBuilder creates these rows. The base constructor has already set
        ''' Me.Table, so the cast gives the QueryGroupsDataTable that made the row.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableQueryGroups = CType(Me.Table,QueryGroupsDataTable)
        End Sub
        
        ''' <summary>
        ''' No DBNull guard is needed here because the column disallows nulls. The getter unboxes
        ''' the stored Integer, and the setter goes through the column's unique constraint.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property QueryGroupId() As Integer
            Get
                Return CType(Me(Me.tableQueryGroups.QueryGroupIdColumn),Integer)
            End Get
            Set
                Me(Me.tableQueryGroups.QueryGroupIdColumn) = value
            End Set
        End Property
        
        ''' <summary>
        ''' Reading a DBNull name makes the CType throw InvalidCastException, which is rethrown as
        ''' StrongTypingException naming the column and table. Call IsQueryGroupNameNull first when
        ''' the name may be missing.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property QueryGroupName() As String
            Get
                Try 
                    Return CType(Me(Me.tableQueryGroups.QueryGroupNameColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'QueryGroupName' in table 'QueryGroups' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableQueryGroups.QueryGroupNameColumn) = value
            End Set
        End Property
        
        ''' <summary>
        ''' True when the name cell holds DBNull; SetQueryGroupNameNull below stores DBNull there.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Function IsQueryGroupNameNull() As Boolean
            Return Me.IsNull(Me.tableQueryGroups.QueryGroupNameColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub SetQueryGroupNameNull()
            Me(Me.tableQueryGroups.QueryGroupNameColumn) = Global.System.Convert.DBNull
        End Sub
        
        ''' <summary>
        ''' Returns the queries of this group through QueryGroupsQueries. When the row's table has
        ''' no child relation of that name, as for a QueryGroupsDataTable outside a dsQueries, an
        ''' empty array is returned, since New QueriesRow(-1) {} has zero elements. Otherwise
        ''' GetChildRows gives the Queries rows whose QueryGroupId equals this row's id.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Function GetQueriesRows() As QueriesRow()
            If (Me.Table.ChildRelations("QueryGroupsQueries") Is Nothing) Then
                Return New QueriesRow(-1) {}
            Else
                Return CType(MyBase.GetChildRows(Me.Table.ChildRelations("QueryGroupsQueries")),QueriesRow())
            End If
        End Function
    End Class
    
    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Public Class QueriesRow
        Inherits Global.System.Data.DataRow
        
        ''' <summary>
        ''' The row's own table, cast once in the constructor, so that all ten properties go through
        ''' its cached column fields.
        ''' </summary>
        Private tableQueries As QueriesDataTable
        
        ''' <summary>
        ''' Created only through QueriesDataTable.NewRowFromBuilder, so the cast of Me.Table always
        ''' finds a QueriesDataTable.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableQueries = CType(Me.Table,QueriesDataTable)
        End Sub
        
        ''' <summary>
        ''' Like QueryGroupId in QueryGroupsRow, no DBNull guard: the column disallows nulls and
        ''' AutoIncrement fills it.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property QueryId() As Integer
            Get
                Return CType(Me(Me.tableQueries.QueryIdColumn),Integer)
            End Get
            Set
                Me(Me.tableQueries.QueryIdColumn) = value
            End Set
        End Property
        
        ''' <summary>
        ''' Unlike QueryId, this column accepts DBNull, for example after AddQueriesRow with a
        ''' Nothing parent. The getter then throws StrongTypingException, so check
        ''' IsQueryGroupIdNull first. A value set here must name an existing group while constraints
        ''' are enforced.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property QueryGroupId() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableQueries.QueryGroupIdColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'QueryGroupId' in table 'Queries' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableQueries.QueryGroupIdColumn) = value
            End Set
        End Property
        
        ''' <summary>
        ''' The remaining column properties follow one pattern: the getter casts the stored value
        ''' and turns the InvalidCastException a DBNull cell causes into StrongTypingException, and
        ''' the setter writes the value straight into the cell.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property QueryName() As String
            Get
                Try 
                    Return CType(Me(Me.tableQueries.QueryNameColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'QueryName' in table 'Queries' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableQueries.QueryNameColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property QueryType() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableQueries.QueryTypeColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'QueryType' in table 'Queries' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableQueries.QueryTypeColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Query() As String
            Get
                Try 
                    Return CType(Me(Me.tableQueries.QueryColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Query' in table 'Queries' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableQueries.QueryColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Options() As String
            Get
                Try 
                    Return CType(Me(Me.tableQueries.OptionsColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Options' in table 'Queries' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableQueries.OptionsColumn) = value
            End Set
        End Property
        
        ''' <summary>
        ''' An Integer column like QueryType, ChartType and OutputFormat. DBNull cannot be read
        ''' through this property, so test IsFlagsNull before reading a row whose Flags may be
        ''' unset.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Flags() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableQueries.FlagsColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Flags' in table 'Queries' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableQueries.FlagsColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property ChartType() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableQueries.ChartTypeColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ChartType' in table 'Queries' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableQueries.ChartTypeColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property OutputProperties() As String
            Get
                Try 
                    Return CType(Me(Me.tableQueries.OutputPropertiesColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'OutputProperties' in table 'Queries' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableQueries.OutputPropertiesColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property OutputFormat() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableQueries.OutputFormatColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'OutputFormat' in table 'Queries' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableQueries.OutputFormatColumn) = value
            End Set
        End Property
        
        ''' <summary>
        ''' Navigates QueryGroupsQueries. GetParentRow finds the QueryGroups row whose QueryGroupId
        ''' matches this row's, and a DBNull QueryGroupId yields Nothing. The setter hands the
        ''' relation to SetParentRow, which copies the parent's id into this row, so assigning the
        ''' group with id 5 sets QueryGroupId to 5.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property QueryGroupsRow() As QueryGroupsRow
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("QueryGroupsQueries")),QueryGroupsRow)
            End Get
            Set
                Me.SetParentRow(value, Me.Table.ParentRelations("QueryGroupsQueries"))
            End Set
        End Property
        
        ''' <summary>
        ''' Tests whether the query belongs to no group; SetQueryGroupIdNull below stores DBNull
        ''' there, which the foreign key accepts.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Function IsQueryGroupIdNull() As Boolean
            Return Me.IsNull(Me.tableQueries.QueryGroupIdColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub SetQueryGroupIdNull()
            Me(Me.tableQueries.QueryGroupIdColumn) = Global.System.Convert.DBNull
        End Sub
        
        ''' <summary>
        ''' Each Is...Null and Set...Null pair from here on tests or stores DBNull in one column.
        ''' The typed getter for that column throws StrongTypingException for as long as DBNull is
        ''' stored.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Function IsQueryNameNull() As Boolean
            Return Me.IsNull(Me.tableQueries.QueryNameColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub SetQueryNameNull()
            Me(Me.tableQueries.QueryNameColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Function IsQueryTypeNull() As Boolean
            Return Me.IsNull(Me.tableQueries.QueryTypeColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub SetQueryTypeNull()
            Me(Me.tableQueries.QueryTypeColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Function IsQueryNull() As Boolean
            Return Me.IsNull(Me.tableQueries.QueryColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub SetQueryNull()
            Me(Me.tableQueries.QueryColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Function IsOptionsNull() As Boolean
            Return Me.IsNull(Me.tableQueries.OptionsColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub SetOptionsNull()
            Me(Me.tableQueries.OptionsColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Function IsFlagsNull() As Boolean
            Return Me.IsNull(Me.tableQueries.FlagsColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub SetFlagsNull()
            Me(Me.tableQueries.FlagsColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Function IsChartTypeNull() As Boolean
            Return Me.IsNull(Me.tableQueries.ChartTypeColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub SetChartTypeNull()
            Me(Me.tableQueries.ChartTypeColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Function IsOutputPropertiesNull() As Boolean
            Return Me.IsNull(Me.tableQueries.OutputPropertiesColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub SetOutputPropertiesNull()
            Me(Me.tableQueries.OutputPropertiesColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Function IsOutputFormatNull() As Boolean
            Return Me.IsNull(Me.tableQueries.OutputFormatColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub SetOutputFormatNull()
            Me(Me.tableQueries.OutputFormatColumn) = Global.System.Convert.DBNull
        End Sub
    End Class
    
    '''<summary>
    '''Row event argument class
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Public Class QueryGroupsRowChangeEvent
        Inherits Global.System.EventArgs
        
        ''' <summary>
        ''' The row and the action are stored once by the constructor and exposed only through
        ''' read-only properties, so handlers cannot swap them.
        ''' </summary>
        Private eventRow As QueryGroupsRow
        
        Private eventAction As Global.System.Data.DataRowAction
        
        ''' <summary>
        ''' Called by QueryGroupsDataTable's On... overrides with the row cast from the base event
        ''' and the base event's DataRowAction.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub New(ByVal row As QueryGroupsRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Row() As QueryGroupsRow
            Get
                Return Me.eventRow
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class
    
    '''<summary>
    '''Row event argument class
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
    Public Class QueriesRowChangeEvent
        Inherits Global.System.EventArgs
        
        ''' <summary>
        ''' Same read-only pairing of row and action as QueryGroupsRowChangeEvent, for Queries rows.
        ''' </summary>
        Private eventRow As QueriesRow
        
        Private eventAction As Global.System.Data.DataRowAction
        
        ''' <summary>
        ''' Called by QueriesDataTable's On... overrides with the typed row and the action taken
        ''' from the base DataRowChangeEventArgs.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub New(ByVal row As QueriesRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Row() As QueriesRow
            Get
                Return Me.eventRow
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class
End Class
End Namespace
