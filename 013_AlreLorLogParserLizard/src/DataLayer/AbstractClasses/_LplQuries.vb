' Maps the saved-query table "tbLplQuries" to an abstract data entity built on the dOOdads
' SqlClientEntity base, which holds the loaded rows in a DataTable and moves a cursor over them.
' The Where and Aggregate clause objects build filter and aggregate parameters and register them
' on the entity's Query object; the clauses are created lazily and discarded by FlushData. Rows
' are loaded by stored procedures through LoadFromSql. Inserts, updates and deletes go through
' stored procedures whose parameters are bound to DataTable columns by SourceColumn. Typed fld_
' and string sfld_ properties read and write the current row, FindBy_ methods scan the loaded
' rows, and nested name classes map between property names, column names and SQL parameters.
Imports System.Data.SqlClient
Imports System.Collections.Specialized

Imports MyGeneration.dOOdads

Namespace DataLayer.AbstractClasses
''' <summary>
''' Base for the concrete entity. The constructor fixes the table, the mapping name and the
''' connection-string key. All column access goes through the current DataRow that the base class
''' positions.
''' </summary>
Public MustInherit Class _LplQuries
	Inherits SqlClientEntity

	#Region "Where Clause"
		''' <summary>
		''' Keeps one cached WhereParameter per column. On first read, a property creates the
		''' parameter through TearOff, which also registers it on the entity's Query. Later reads
		''' return that same object, so reading Where.QueryName twice edits one condition instead of
		''' adding two.
		''' </summary>
		Public Class WhereClause

			#Region "TearOff's"
			''' <summary>
			''' Every property read here creates and registers a brand-new parameter. Use it
			''' directly when one column needs several conditions, such as both bounds of a range,
			''' because the cached properties on WhereClause give only one parameter per column.
			''' </summary>
			Public class TearOffWhereParameter
			
				''' <summary>
				''' The clause reference is the only route to the entity, so a tear-off cannot exist
				''' without its owning WhereClause.
				''' </summary>
				Public Sub New(ByVal clause As WhereClause)

					Me._clause = clause
				
				End Sub
			
	
				Public ReadOnly Property QueryGUID() As WhereParameter
					Get
						' Parameters.QueryGUID returns a new SqlParameter on each call, so no two
						' WhereParameters share a parameter object.
						Dim where As WhereParameter = New WhereParameter(ColumnNames.QueryGUID, Parameters.QueryGUID)
						' Registration happens inside the getter, so merely reading this property
						' adds a condition to the next query. AddWhereParemeter is spelled as the
						' base library names it.
						Me._clause._entity.Query.AddWhereParemeter(where)
						Return where
					End Get
				End Property

				Public ReadOnly Property QueryGroupGUID() As WhereParameter
					Get
						' The remaining tear-off properties follow the same pattern: pair the
						' column name with a fresh typed SqlParameter, register it, and return it
						' for the caller to set a value and operator.
						Dim where As WhereParameter = New WhereParameter(ColumnNames.QueryGroupGUID, Parameters.QueryGroupGUID)
						Me._clause._entity.Query.AddWhereParemeter(where)
						Return where
					End Get
				End Property

				Public ReadOnly Property QueryName() As WhereParameter
					Get
						Dim where As WhereParameter = New WhereParameter(ColumnNames.QueryName, Parameters.QueryName)
						Me._clause._entity.Query.AddWhereParemeter(where)
						Return where
					End Get
				End Property

				Public ReadOnly Property QueryType() As WhereParameter
					Get
						Dim where As WhereParameter = New WhereParameter(ColumnNames.QueryType, Parameters.QueryType)
						Me._clause._entity.Query.AddWhereParemeter(where)
						Return where
					End Get
				End Property

				Public ReadOnly Property Query() As WhereParameter
					Get
						Dim where As WhereParameter = New WhereParameter(ColumnNames.Query, Parameters.Query)
						Me._clause._entity.Query.AddWhereParemeter(where)
						Return where
					End Get
				End Property

				Public ReadOnly Property Description() As WhereParameter
					Get
						Dim where As WhereParameter = New WhereParameter(ColumnNames.Description, Parameters.Description)
						Me._clause._entity.Query.AddWhereParemeter(where)
						Return where
					End Get
				End Property

				Public ReadOnly Property Options() As WhereParameter
					Get
						Dim where As WhereParameter = New WhereParameter(ColumnNames.Options, Parameters.Options)
						Me._clause._entity.Query.AddWhereParemeter(where)
						Return where
					End Get
				End Property

				Public ReadOnly Property Flags() As WhereParameter
					Get
						Dim where As WhereParameter = New WhereParameter(ColumnNames.Flags, Parameters.Flags)
						Me._clause._entity.Query.AddWhereParemeter(where)
						Return where
					End Get
				End Property

				Public ReadOnly Property ChartType() As WhereParameter
					Get
						Dim where As WhereParameter = New WhereParameter(ColumnNames.ChartType, Parameters.ChartType)
						Me._clause._entity.Query.AddWhereParemeter(where)
						Return where
					End Get
				End Property

				Public ReadOnly Property OutputProperties() As WhereParameter
					Get
						Dim where As WhereParameter = New WhereParameter(ColumnNames.OutputProperties, Parameters.OutputProperties)
						Me._clause._entity.Query.AddWhereParemeter(where)
						Return where
					End Get
				End Property

				Public ReadOnly Property OutputFormat() As WhereParameter
					Get
						Dim where As WhereParameter = New WhereParameter(ColumnNames.OutputFormat, Parameters.OutputFormat)
						Me._clause._entity.Query.AddWhereParemeter(where)
						Return where
					End Get
				End Property

				Public ReadOnly Property MetaData() As WhereParameter
					Get
						Dim where As WhereParameter = New WhereParameter(ColumnNames.MetaData, Parameters.MetaData)
						Me._clause._entity.Query.AddWhereParemeter(where)
						Return where
					End Get
				End Property


				''' <summary>
				''' Back-reference to the owning clause, set once in the constructor and used to
				''' reach _entity.Query.
				''' </summary>
				Private _clause as WhereClause
			End Class
			#End Region	

			''' <summary>
			''' The lazy accessor hands out the cached parameter. Only the first read after
			''' construction or after WhereClauseReset registers anything on the query.
			''' </summary>
			Public ReadOnly Property QueryGUID() As WhereParameter 
				Get
					' A Nothing field means the column has no registered condition since the last
					' reset. This test is what keeps repeated reads from stacking duplicate
					' conditions.
					If _QueryGUID_W Is Nothing Then
						_QueryGUID_W = TearOff.QueryGUID
					End If
					Return _QueryGUID_W
				End Get
			End Property

			Public ReadOnly Property QueryGroupGUID() As WhereParameter 
				Get
					If _QueryGroupGUID_W Is Nothing Then
						_QueryGroupGUID_W = TearOff.QueryGroupGUID
					End If
					Return _QueryGroupGUID_W
				End Get
			End Property

			Public ReadOnly Property QueryName() As WhereParameter 
				Get
					If _QueryName_W Is Nothing Then
						_QueryName_W = TearOff.QueryName
					End If
					Return _QueryName_W
				End Get
			End Property

			Public ReadOnly Property QueryType() As WhereParameter 
				Get
					If _QueryType_W Is Nothing Then
						_QueryType_W = TearOff.QueryType
					End If
					Return _QueryType_W
				End Get
			End Property

			Public ReadOnly Property Query() As WhereParameter 
				Get
					If _Query_W Is Nothing Then
						_Query_W = TearOff.Query
					End If
					Return _Query_W
				End Get
			End Property

			Public ReadOnly Property Description() As WhereParameter 
				Get
					If _Description_W Is Nothing Then
						_Description_W = TearOff.Description
					End If
					Return _Description_W
				End Get
			End Property

			Public ReadOnly Property Options() As WhereParameter 
				Get
					If _Options_W Is Nothing Then
						_Options_W = TearOff.Options
					End If
					Return _Options_W
				End Get
			End Property

			Public ReadOnly Property Flags() As WhereParameter 
				Get
					If _Flags_W Is Nothing Then
						_Flags_W = TearOff.Flags
					End If
					Return _Flags_W
				End Get
			End Property

			Public ReadOnly Property ChartType() As WhereParameter 
				Get
					If _ChartType_W Is Nothing Then
						_ChartType_W = TearOff.ChartType
					End If
					Return _ChartType_W
				End Get
			End Property

			Public ReadOnly Property OutputProperties() As WhereParameter 
				Get
					If _OutputProperties_W Is Nothing Then
						_OutputProperties_W = TearOff.OutputProperties
					End If
					Return _OutputProperties_W
				End Get
			End Property

			Public ReadOnly Property OutputFormat() As WhereParameter 
				Get
					If _OutputFormat_W Is Nothing Then
						_OutputFormat_W = TearOff.OutputFormat
					End If
					Return _OutputFormat_W
				End Get
			End Property

			Public ReadOnly Property MetaData() As WhereParameter 
				Get
					If _MetaData_W Is Nothing Then
						_MetaData_W = TearOff.MetaData
					End If
					Return _MetaData_W
				End Get
			End Property

			''' <summary>
			''' Per-column cache of the parameters already registered through the lazy properties.
			''' The cache and the Query's parameter list must stay in step, which WhereClauseReset
			''' ensures.
			''' </summary>
			Private _QueryGUID_W As WhereParameter = Nothing
			Private _QueryGroupGUID_W As WhereParameter = Nothing
			Private _QueryName_W As WhereParameter = Nothing
			Private _QueryType_W As WhereParameter = Nothing
			Private _Query_W As WhereParameter = Nothing
			Private _Description_W As WhereParameter = Nothing
			Private _Options_W As WhereParameter = Nothing
			Private _Flags_W As WhereParameter = Nothing
			Private _ChartType_W As WhereParameter = Nothing
			Private _OutputProperties_W As WhereParameter = Nothing
			Private _OutputFormat_W As WhereParameter = Nothing
			Private _MetaData_W As WhereParameter = Nothing

			''' <summary>
			''' Clears both the local cache and the Query's where parameters. Flushing only the
			''' query would leave cached objects that later reads return without re-registering
			''' them, so they would silently not filter. Clearing only the cache would leave old
			''' conditions in the query.
			''' </summary>
			Public Sub WhereClauseReset()

			_QueryGUID_W = Nothing
			_QueryGroupGUID_W = Nothing
			_QueryName_W = Nothing
			_QueryType_W = Nothing
			_Query_W = Nothing
			_Description_W = Nothing
			_Options_W = Nothing
			_Flags_W = Nothing
			_ChartType_W = Nothing
			_OutputProperties_W = Nothing
			_OutputFormat_W = Nothing
			_MetaData_W = Nothing
				' Runs after the fields are cleared, so the clause and its query are both empty
				' when the method returns.
				Me._entity.Query.FlushWhereParameters()

			End Sub
		
			''' <summary>
			''' The entity whose Query receives every parameter this clause creates. It is fixed at
			''' construction by the Where property.
			''' </summary>
			Private _entity As BusinessEntity
			Public Sub New(ByVal entity As BusinessEntity)
				Me._entity = entity
			End Sub
						
			''' <summary>
			''' A single tear-off per clause, created on first use. Its properties never cache, so
			''' sharing one instance costs nothing.
			''' </summary>
			Private _tearOff As TearOffWhereParameter
			Public ReadOnly Property TearOff As TearOffWhereParameter
				Get
					If _tearOff Is Nothing Then
						_tearOff = new TearOffWhereParameter(Me)
					End If

					Return _tearOff
				End Get
			End Property

		End Class


		''' <summary>
		''' Created on first access to Where and set back to Nothing by FlushData. The next access
		''' then starts with empty caches.
		''' </summary>
		Private _whereClause As WhereClause = Nothing
		
		''' <summary>
		''' Entry point for building filters, for example Where.QueryName. It passes Me so the
		''' clause registers on this entity's own Query.
		''' </summary>
		Public ReadOnly Property Where() As WhereClause
			Get
				If _whereClause Is Nothing Then
					_whereClause = New WhereClause(Me)
				End If

				Return _whereClause
			End Get
		End Property
		
	#End Region	

	#Region "Aggregate Clause"
		''' <summary>
		''' Mirrors WhereClause, but produces AggregateParameter objects and registers them with
		''' AddAggregateParameter, so the entity's query gathers aggregate columns instead of
		''' filters.
		''' </summary>
		Public Class AggregateClause

			#Region "AggregateParameter TearOff's"
			''' <summary>
			''' Like the where tear-off, each read creates and registers a new aggregate parameter.
			''' This allows, for example, two different aggregates over the same column.
			''' </summary>
			Public class TearOffAggregateParameter

				Public Sub New(ByVal clause As AggregateClause)
					Me._clause = clause
				End Sub
			
		
				Public ReadOnly Property QueryGUID() As AggregateParameter
					Get
						' The local is named where although it holds an aggregate parameter. Its
						' construction still uses a fresh SqlParameter from Parameters.
						Dim where As AggregateParameter = New AggregateParameter(ColumnNames.QueryGUID, Parameters.QueryGUID)
						' As with filters, the read itself adds the aggregate to the query, so a
						' property read only for inspection still changes the query.
						Me._clause._entity.Query.AddAggregateParameter(where)
						Return where
					End Get
				End Property

				Public ReadOnly Property QueryGroupGUID() As AggregateParameter
					Get
						Dim where As AggregateParameter = New AggregateParameter(ColumnNames.QueryGroupGUID, Parameters.QueryGroupGUID)
						Me._clause._entity.Query.AddAggregateParameter(where)
						Return where
					End Get
				End Property

				Public ReadOnly Property QueryName() As AggregateParameter
					Get
						Dim where As AggregateParameter = New AggregateParameter(ColumnNames.QueryName, Parameters.QueryName)
						Me._clause._entity.Query.AddAggregateParameter(where)
						Return where
					End Get
				End Property

				Public ReadOnly Property QueryType() As AggregateParameter
					Get
						Dim where As AggregateParameter = New AggregateParameter(ColumnNames.QueryType, Parameters.QueryType)
						Me._clause._entity.Query.AddAggregateParameter(where)
						Return where
					End Get
				End Property

				Public ReadOnly Property Query() As AggregateParameter
					Get
						Dim where As AggregateParameter = New AggregateParameter(ColumnNames.Query, Parameters.Query)
						Me._clause._entity.Query.AddAggregateParameter(where)
						Return where
					End Get
				End Property

				Public ReadOnly Property Description() As AggregateParameter
					Get
						Dim where As AggregateParameter = New AggregateParameter(ColumnNames.Description, Parameters.Description)
						Me._clause._entity.Query.AddAggregateParameter(where)
						Return where
					End Get
				End Property

				Public ReadOnly Property Options() As AggregateParameter
					Get
						Dim where As AggregateParameter = New AggregateParameter(ColumnNames.Options, Parameters.Options)
						Me._clause._entity.Query.AddAggregateParameter(where)
						Return where
					End Get
				End Property

				Public ReadOnly Property Flags() As AggregateParameter
					Get
						Dim where As AggregateParameter = New AggregateParameter(ColumnNames.Flags, Parameters.Flags)
						Me._clause._entity.Query.AddAggregateParameter(where)
						Return where
					End Get
				End Property

				Public ReadOnly Property ChartType() As AggregateParameter
					Get
						Dim where As AggregateParameter = New AggregateParameter(ColumnNames.ChartType, Parameters.ChartType)
						Me._clause._entity.Query.AddAggregateParameter(where)
						Return where
					End Get
				End Property

				Public ReadOnly Property OutputProperties() As AggregateParameter
					Get
						Dim where As AggregateParameter = New AggregateParameter(ColumnNames.OutputProperties, Parameters.OutputProperties)
						Me._clause._entity.Query.AddAggregateParameter(where)
						Return where
					End Get
				End Property

				Public ReadOnly Property OutputFormat() As AggregateParameter
					Get
						Dim where As AggregateParameter = New AggregateParameter(ColumnNames.OutputFormat, Parameters.OutputFormat)
						Me._clause._entity.Query.AddAggregateParameter(where)
						Return where
					End Get
				End Property

				Public ReadOnly Property MetaData() As AggregateParameter
					Get
						Dim where As AggregateParameter = New AggregateParameter(ColumnNames.MetaData, Parameters.MetaData)
						Me._clause._entity.Query.AddAggregateParameter(where)
						Return where
					End Get
				End Property


				Private _clause as AggregateClause
			End Class
			#End Region	

			''' <summary>
			''' Lazy cached aggregate for this column. Repeated reads return one object and add one
			''' aggregate.
			''' </summary>
			Public ReadOnly Property QueryGUID() As AggregateParameter 
				Get
					If _QueryGUID_W Is Nothing Then
						_QueryGUID_W = TearOff.QueryGUID
					End If
					Return _QueryGUID_W
				End Get
			End Property

			Public ReadOnly Property QueryGroupGUID() As AggregateParameter 
				Get
					If _QueryGroupGUID_W Is Nothing Then
						_QueryGroupGUID_W = TearOff.QueryGroupGUID
					End If
					Return _QueryGroupGUID_W
				End Get
			End Property

			Public ReadOnly Property QueryName() As AggregateParameter 
				Get
					If _QueryName_W Is Nothing Then
						_QueryName_W = TearOff.QueryName
					End If
					Return _QueryName_W
				End Get
			End Property

			Public ReadOnly Property QueryType() As AggregateParameter 
				Get
					If _QueryType_W Is Nothing Then
						_QueryType_W = TearOff.QueryType
					End If
					Return _QueryType_W
				End Get
			End Property

			Public ReadOnly Property Query() As AggregateParameter 
				Get
					If _Query_W Is Nothing Then
						_Query_W = TearOff.Query
					End If
					Return _Query_W
				End Get
			End Property

			Public ReadOnly Property Description() As AggregateParameter 
				Get
					If _Description_W Is Nothing Then
						_Description_W = TearOff.Description
					End If
					Return _Description_W
				End Get
			End Property

			Public ReadOnly Property Options() As AggregateParameter 
				Get
					If _Options_W Is Nothing Then
						_Options_W = TearOff.Options
					End If
					Return _Options_W
				End Get
			End Property

			Public ReadOnly Property Flags() As AggregateParameter 
				Get
					If _Flags_W Is Nothing Then
						_Flags_W = TearOff.Flags
					End If
					Return _Flags_W
				End Get
			End Property

			Public ReadOnly Property ChartType() As AggregateParameter 
				Get
					If _ChartType_W Is Nothing Then
						_ChartType_W = TearOff.ChartType
					End If
					Return _ChartType_W
				End Get
			End Property

			Public ReadOnly Property OutputProperties() As AggregateParameter 
				Get
					If _OutputProperties_W Is Nothing Then
						_OutputProperties_W = TearOff.OutputProperties
					End If
					Return _OutputProperties_W
				End Get
			End Property

			Public ReadOnly Property OutputFormat() As AggregateParameter 
				Get
					If _OutputFormat_W Is Nothing Then
						_OutputFormat_W = TearOff.OutputFormat
					End If
					Return _OutputFormat_W
				End Get
			End Property

			Public ReadOnly Property MetaData() As AggregateParameter 
				Get
					If _MetaData_W Is Nothing Then
						_MetaData_W = TearOff.MetaData
					End If
					Return _MetaData_W
				End Get
			End Property

			''' <summary>
			''' Nothing means no aggregate for that column since the last AggregateClauseReset.
			''' </summary>
			Private _QueryGUID_W As AggregateParameter = Nothing
			Private _QueryGroupGUID_W As AggregateParameter = Nothing
			Private _QueryName_W As AggregateParameter = Nothing
			Private _QueryType_W As AggregateParameter = Nothing
			Private _Query_W As AggregateParameter = Nothing
			Private _Description_W As AggregateParameter = Nothing
			Private _Options_W As AggregateParameter = Nothing
			Private _Flags_W As AggregateParameter = Nothing
			Private _ChartType_W As AggregateParameter = Nothing
			Private _OutputProperties_W As AggregateParameter = Nothing
			Private _OutputFormat_W As AggregateParameter = Nothing
			Private _MetaData_W As AggregateParameter = Nothing

			''' <summary>
			''' Empties the per-column cache and the query's aggregate list together, for the same
			''' reason as WhereClauseReset.
			''' </summary>
			Public Sub AggregateClauseReset()

			_QueryGUID_W = Nothing
			_QueryGroupGUID_W = Nothing
			_QueryName_W = Nothing
			_QueryType_W = Nothing
			_Query_W = Nothing
			_Description_W = Nothing
			_Options_W = Nothing
			_Flags_W = Nothing
			_ChartType_W = Nothing
			_OutputProperties_W = Nothing
			_OutputFormat_W = Nothing
			_MetaData_W = Nothing
				Me._entity.Query.FlushAggregateParameters()

			End Sub
		
			''' <summary>
			''' The entity whose Query collects the aggregates, supplied by the Aggregate property.
			''' </summary>
			Private _entity As BusinessEntity
			Public Sub New(ByVal entity As BusinessEntity)
				Me._entity = entity
			End Sub
			
			''' <summary>
			''' One tear-off per aggregate clause, created on first use.
			''' </summary>
			Private _tearOff As TearOffAggregateParameter
			Public ReadOnly Property TearOff As TearOffAggregateParameter
				Get
					If _tearOff Is Nothing Then
						_tearOff = new TearOffAggregateParameter(Me)
					End If

					Return _tearOff
				End Get
			End Property

		End Class


		''' <summary>
		''' Lazily created and dropped by FlushData, like _whereClause.
		''' </summary>
		Private _aggregateClause as AggregateClause = Nothing

		''' <summary>
		''' Passes Me so aggregates register on this entity's Query.
		''' </summary>
		Public ReadOnly Property Aggregate() As AggregateClause
			Get
				If _aggregateClause Is Nothing Then
					_aggregateClause = New AggregateClause(Me)
				End If

				Return _aggregateClause
			End Get
		End Property

	#End Region	
	
	''' <summary>
	''' QuerySource and MappingName both name "tbLplQuries". ConnectionStringConfig names the
	''' configuration key from which the base class obtains its connection.
	''' </summary>
	Public Sub New() 
	
		Me.QuerySource = "tbLplQuries"
		Me.MappingName = "tbLplQuries"

		Me.ConnectionStringConfig = "DbConnectionString_LogParserLizard"

	End Sub

	''' <summary>
	''' Appends a blank row and makes it current. The DataTable schema is built here only when
	''' nothing has been loaded yet.
	''' </summary>
	Public Overrides Sub AddNew()
		Dim newRow As DataRow
		' When a load already created the table, its schema is used as-is, so this column list
		' matters only for an entity that starts empty. Its types must match the fld_ accessors:
		' Guid for the two keys, Integer for QueryType, Flags, ChartType and OutputFormat, and
		' String for the rest.
		If Me.DataTable Is Nothing Then
			Me.DataTable = New DataTable()
			With Me.DataTable.Columns
				.Add(New DataColumn(ColumnNames.QueryGUID, GetType(System.Guid)))
				.Add(New DataColumn(ColumnNames.QueryGroupGUID, GetType(System.Guid)))
				.Add(New DataColumn(ColumnNames.QueryName, GetType(String)))
				.Add(New DataColumn(ColumnNames.QueryType, GetType(Integer)))
				.Add(New DataColumn(ColumnNames.Query, GetType(String)))
				.Add(New DataColumn(ColumnNames.Description, GetType(String)))
				.Add(New DataColumn(ColumnNames.Options, GetType(String)))
				.Add(New DataColumn(ColumnNames.Flags, GetType(Integer)))
				.Add(New DataColumn(ColumnNames.ChartType, GetType(Integer)))
				.Add(New DataColumn(ColumnNames.OutputProperties, GetType(String)))
				.Add(New DataColumn(ColumnNames.OutputFormat, GetType(Integer)))
				.Add(New DataColumn(ColumnNames.MetaData, GetType(String)))
			End With
		End If
		' The row is added to Rows before becoming the current DataRow, so the typed setters below
		' write into a row the table already tracks as added.
		newRow = Me.DataTable.NewRow()
		Me.DataTable.Rows.Add(newRow)
		Me.DataRow = newRow
		' Each new row gets a freshly generated key and Flags 0. The other columns stay DBNull
		' until set. These setters depend on DataRow already pointing at newRow.
		Me.fld_QueryGUID = System.Guid.NewGuid
		Me.fld_Flags = 0
	End Sub

	''' <summary>
	''' Drops both clause objects before the base flush. After the data is flushed, the next Where
	''' or Aggregate access builds clauses with empty caches instead of handing back parameters left
	''' over from an earlier query.
	''' </summary>
	Public Overrides Sub FlushData()
		Me._whereClause = nothing
		Me._aggregateClause = nothing
		MyBase.FlushData()
	End Sub
		
		''' <summary>
		''' The command text is the SchemaStoredProcedure prefix plus the procedure name, wrapped in
		''' brackets. Values come from the row at update time through the SourceColumn bindings
		''' added by CreateParameters.
		''' </summary>
		Protected Overrides Function GetInsertCommand() As System.Data.IDbCommand

			Dim cmd As SqlCommand = New SqlCommand
			cmd.CommandType = CommandType.StoredProcedure
			cmd.CommandText = "[" + Me.SchemaStoredProcedure + "proc_tbLplQuries_Insert]" 
			
			' Create the parameters
			Me.CreateParameters(cmd) 

			Return cmd

		End Function	
		
		''' <summary>
		''' Shares CreateParameters with the insert command, so the insert and update procedures
		''' must both accept the same twelve parameters.
		''' </summary>
		Protected Overrides Function GetUpdateCommand() As System.Data.IDbCommand

			Dim cmd As SqlCommand = New SqlCommand
			cmd.CommandType = CommandType.StoredProcedure
			cmd.CommandText = "[" + Me.SchemaStoredProcedure + "proc_tbLplQuries_Update]" 
			
			' Create the parameters
			Me.CreateParameters(cmd) 

			Return cmd

		End Function	
	
		''' <summary>
		''' Delete binds only the key. Each deleted row is identified by its QueryGUID value through
		''' the SourceColumn binding.
		''' </summary>
		Protected Overrides Function GetDeleteCommand() As System.Data.IDbCommand

			Dim cmd As SqlCommand = New SqlCommand
			cmd.CommandType = CommandType.StoredProcedure
			cmd.CommandText = "[" + Me.SchemaStoredProcedure + "proc_tbLplQuries_Delete]" 

			Dim p As SqlParameter
			p = cmd.Parameters.Add(Parameters.QueryGUID)
			p.SourceColumn = ColumnNames.QueryGUID
			' Current is the version used for the key here.
			p.SourceVersion = DataRowVersion.Current

			Return cmd
		
		End Function	

		''' <summary>
		''' Adds one parameter per column, each a fresh instance from Parameters. A SqlParameter can
		''' belong to only one command's collection, so sharing one would throw. SourceColumn makes
		''' the adapter fill each value from the matching DataTable column row by row, and Current
		''' sends the edited values.
		''' </summary>
		Private Sub CreateParameters(ByVal cmd As SqlCommand)
		
			Dim p As SqlParameter
			p = cmd.Parameters.Add(Parameters.QueryGUID)
			p.SourceColumn = ColumnNames.QueryGUID
			p.SourceVersion = DataRowVersion.Current

			p = cmd.Parameters.Add(Parameters.QueryGroupGUID)
			p.SourceColumn = ColumnNames.QueryGroupGUID
			p.SourceVersion = DataRowVersion.Current

			p = cmd.Parameters.Add(Parameters.QueryName)
			p.SourceColumn = ColumnNames.QueryName
			p.SourceVersion = DataRowVersion.Current

			p = cmd.Parameters.Add(Parameters.QueryType)
			p.SourceColumn = ColumnNames.QueryType
			p.SourceVersion = DataRowVersion.Current

			p = cmd.Parameters.Add(Parameters.Query)
			p.SourceColumn = ColumnNames.Query
			p.SourceVersion = DataRowVersion.Current

			p = cmd.Parameters.Add(Parameters.Description)
			p.SourceColumn = ColumnNames.Description
			p.SourceVersion = DataRowVersion.Current

			p = cmd.Parameters.Add(Parameters.Options)
			p.SourceColumn = ColumnNames.Options
			p.SourceVersion = DataRowVersion.Current

			p = cmd.Parameters.Add(Parameters.Flags)
			p.SourceColumn = ColumnNames.Flags
			p.SourceVersion = DataRowVersion.Current

			p = cmd.Parameters.Add(Parameters.ChartType)
			p.SourceColumn = ColumnNames.ChartType
			p.SourceVersion = DataRowVersion.Current

			p = cmd.Parameters.Add(Parameters.OutputProperties)
			p.SourceColumn = ColumnNames.OutputProperties
			p.SourceVersion = DataRowVersion.Current

			p = cmd.Parameters.Add(Parameters.OutputFormat)
			p.SourceColumn = ColumnNames.OutputFormat
			p.SourceVersion = DataRowVersion.Current

			p = cmd.Parameters.Add(Parameters.MetaData)
			p.SourceColumn = ColumnNames.MetaData
			p.SourceVersion = DataRowVersion.Current


		End Sub	
	
	''' <summary>
	''' Copies values from another entity's current row into this entity's current row, through the
	''' typed properties. A column missing from the source table is skipped and keeps this row's
	''' value, so partial result sets can be merged.
	''' </summary>
	Public Sub CopyRowValues(ByVal source As _LplQuries)
		' IndexOf returns -1 for an absent column, so Not ... < 0 reads as "the column exists in
		' the source".
		If Not source.DataRow.Table.Columns.IndexOf(ColumnNames.QueryGUID) < 0 Then fld_QueryGUID = source.fld_QueryGUID
		If Not source.DataRow.Table.Columns.IndexOf(ColumnNames.QueryGroupGUID) < 0 Then fld_QueryGroupGUID = source.fld_QueryGroupGUID
		If Not source.DataRow.Table.Columns.IndexOf(ColumnNames.QueryName) < 0 Then fld_QueryName = source.fld_QueryName
		If Not source.DataRow.Table.Columns.IndexOf(ColumnNames.QueryType) < 0 Then fld_QueryType = source.fld_QueryType
		If Not source.DataRow.Table.Columns.IndexOf(ColumnNames.Query) < 0 Then fld_Query = source.fld_Query
		If Not source.DataRow.Table.Columns.IndexOf(ColumnNames.Description) < 0 Then fld_Description = source.fld_Description
		If Not source.DataRow.Table.Columns.IndexOf(ColumnNames.Options) < 0 Then fld_Options = source.fld_Options
		If Not source.DataRow.Table.Columns.IndexOf(ColumnNames.Flags) < 0 Then fld_Flags = source.fld_Flags
		If Not source.DataRow.Table.Columns.IndexOf(ColumnNames.ChartType) < 0 Then fld_ChartType = source.fld_ChartType
		If Not source.DataRow.Table.Columns.IndexOf(ColumnNames.OutputProperties) < 0 Then fld_OutputProperties = source.fld_OutputProperties
		If Not source.DataRow.Table.Columns.IndexOf(ColumnNames.OutputFormat) < 0 Then fld_OutputFormat = source.fld_OutputFormat
		If Not source.DataRow.Table.Columns.IndexOf(ColumnNames.MetaData) < 0 Then fld_MetaData = source.fld_MetaData
	End Sub
		
	''' <summary>
	''' Same column filter, but writes raw values with SetColumn. A DBNull in the source is copied
	''' unchanged instead of passing through a typed getter.
	''' </summary>
	Public Sub CopyRowValues(ByVal source As DataRow)

		If Not source.Table.Columns.IndexOf(ColumnNames.QueryGUID) < 0 Then Me.SetColumn(ColumnNames.QueryGUID, source(ColumnNames.QueryGUID))
		If Not source.Table.Columns.IndexOf(ColumnNames.QueryGroupGUID) < 0 Then Me.SetColumn(ColumnNames.QueryGroupGUID, source(ColumnNames.QueryGroupGUID))
		If Not source.Table.Columns.IndexOf(ColumnNames.QueryName) < 0 Then Me.SetColumn(ColumnNames.QueryName, source(ColumnNames.QueryName))
		If Not source.Table.Columns.IndexOf(ColumnNames.QueryType) < 0 Then Me.SetColumn(ColumnNames.QueryType, source(ColumnNames.QueryType))
		If Not source.Table.Columns.IndexOf(ColumnNames.Query) < 0 Then Me.SetColumn(ColumnNames.Query, source(ColumnNames.Query))
		If Not source.Table.Columns.IndexOf(ColumnNames.Description) < 0 Then Me.SetColumn(ColumnNames.Description, source(ColumnNames.Description))
		If Not source.Table.Columns.IndexOf(ColumnNames.Options) < 0 Then Me.SetColumn(ColumnNames.Options, source(ColumnNames.Options))
		If Not source.Table.Columns.IndexOf(ColumnNames.Flags) < 0 Then Me.SetColumn(ColumnNames.Flags, source(ColumnNames.Flags))
		If Not source.Table.Columns.IndexOf(ColumnNames.ChartType) < 0 Then Me.SetColumn(ColumnNames.ChartType, source(ColumnNames.ChartType))
		If Not source.Table.Columns.IndexOf(ColumnNames.OutputProperties) < 0 Then Me.SetColumn(ColumnNames.OutputProperties, source(ColumnNames.OutputProperties))
		If Not source.Table.Columns.IndexOf(ColumnNames.OutputFormat) < 0 Then Me.SetColumn(ColumnNames.OutputFormat, source(ColumnNames.OutputFormat))
		If Not source.Table.Columns.IndexOf(ColumnNames.MetaData) < 0 Then Me.SetColumn(ColumnNames.MetaData, source(ColumnNames.MetaData))
	End Sub
		
		''' <summary>
		''' Passes a Nothing parameter list because the load-all procedure takes no arguments. It
		''' returns whatever LoadFromSql reports.
		''' </summary>
		Public Function LoadAll() As Boolean

			Dim paramList As ListDictionary = Nothing
			
	
			Return MyBase.LoadFromSql("[" + Me.SchemaStoredProcedure + "proc_tbLplQuries_LoadAll]" , paramList)

		End Function

		''' <summary>
		''' Loads by key through the LoadByPrimaryKey procedure. Overridable so a derived entity can
		''' change the lookup.
		''' </summary>
		Public Overridable Function LoadBy_PrimaryKey(ByVal QueryGUID As System.Guid) As Boolean

			Dim paramList As ListDictionary = New ListDictionary()
			paramList.Add(_LplQuries.Parameters.QueryGUID, QueryGUID)
	
			Return MyBase.LoadFromSql("[" + Me.SchemaStoredProcedure + "proc_tbLplQuries_LoadByPrimaryKey]", paramList)

		End Function

		''' <summary>
		''' Takes the same argument as LoadBy_PrimaryKey but calls a different procedure,
		''' proc_tbLplQuries_LoadByQueryGUID.
		''' </summary>
		Public Overridable Function LoadBy_QueryGUID(ByVal QueryGUID As System.Guid) As Boolean

			Dim paramList As ListDictionary = New ListDictionary()
			paramList.Add(_LplQuries.Parameters.QueryGUID, QueryGUID)
	
			Return MyBase.LoadFromSql("[" + Me.SchemaStoredProcedure + "proc_tbLplQuries_LoadByQueryGUID]", paramList)

		End Function

		''' <summary>
		''' Loads every query row in one group. The parameter reuses the group column's
		''' uniqueidentifier definition.
		''' </summary>
		Public Overridable Function LoadBy_QueryGroupGUID(ByVal QueryGroupGUID As System.Guid) As Boolean

			Dim paramList As ListDictionary = New ListDictionary()
			paramList.Add(_LplQuries.Parameters.QueryGroupGUID, QueryGroupGUID)
	
			Return MyBase.LoadFromSql("[" + Me.SchemaStoredProcedure + "proc_tbLplQuries_LoadByQueryGroupGUID]", paramList)

		End Function

	''' <summary>
	''' Cached related group entity for the current row, reused across property reads.
	''' </summary>
	Private m_LplQueryGroups As LplQueryGroups = Nothing
	''' <summary>
	''' Returns Nothing when this row has no group. On first use it creates the group entity and
	''' loads it by key. Later calls reload only if the cached group's key differs from this row's,
	''' for example after the cursor moves to a row in another group.
	''' </summary>
	Public Overridable ReadOnly Property theLplQueryGroup() As LplQueryGroups
		Get
			If Me.IsColumnNull(ColumnNames.QueryGroupGUID) Then Return Nothing

			If m_LplQueryGroups Is Nothing Then
				m_LplQueryGroups = New LplQueryGroups()
					m_LplQueryGroups.LoadBy_PrimaryKey(Me.fld_QueryGroupGUID)
			
			Else
				' Comparing keys avoids a database round trip when consecutive rows share a group.
				If Not m_LplQueryGroups.fld_QueryGroupGUID.Equals(Me.fld_QueryGroupGUID) Then
					' When the reload for a new key reports failure, the cache is cleared and
					' Nothing is returned instead of a group for a different key.
					If Not m_LplQueryGroups.LoadBy_PrimaryKey(Me.fld_QueryGroupGUID) Then
						m_LplQueryGroups = Nothing
					End If
				End If
			End If

			Return m_LplQueryGroups
		End Get
	End Property


		''' <summary>
		''' Linear search over the loaded rows from the first. A match returns True with the cursor
		''' left on that row, so the fld_ properties then read it. With no match the cursor ends at
		''' EOF. With no rows it returns False without moving.
		''' </summary>
		Public Function FindBy_QueryGUID(ByVal QueryGUID As System.Guid) As Boolean

			' The RowCount guard keeps Rewind from running on an empty or unloaded entity.
			If (Me.RowCount > 0) Then
				Me.Rewind()

				Do While Not Me.EOF						
					' Only the first row whose value equals the argument is found. To reach later
					' duplicates, call MoveNext and keep scanning.
					If Me.fld_QueryGUID = QueryGUID Then
						Return True
					End If
					Me.MoveNext()
				Loop 
			End If
					
			Return False

		End Function

		Public Function FindBy_QueryGroupGUID(ByVal QueryGroupGUID As System.Guid) As Boolean

			If (Me.RowCount > 0) Then
				Me.Rewind()

				Do While Not Me.EOF						
					If Me.fld_QueryGroupGUID = QueryGroupGUID Then
						Return True
					End If
					Me.MoveNext()
				Loop 
			End If
					
			Return False

		End Function

		''' <summary>
		''' String variant of the same scan, comparing with VB's = on the current value of each row.
		''' </summary>
		Public Function FindBy_QueryName(ByVal QueryName As String) As Boolean

			If (Me.RowCount > 0) Then
				Me.Rewind()

				Do While Not Me.EOF						
					If Me.fld_QueryName = QueryName Then
						Return True
					End If
					Me.MoveNext()
				Loop 
			End If
					
			Return False

		End Function

		''' <summary>
		''' Integer columns are compared by value through the typed getter. For example,
		''' FindBy_QueryType(2) stops on the first row whose QueryType is 2.
		''' </summary>
		Public Function FindBy_QueryType(ByVal QueryType As Integer) As Boolean

			If (Me.RowCount > 0) Then
				Me.Rewind()

				Do While Not Me.EOF						
					If Me.fld_QueryType = QueryType Then
						Return True
					End If
					Me.MoveNext()
				Loop 
			End If
					
			Return False

		End Function

		Public Function FindBy_Query(ByVal Query As String) As Boolean

			If (Me.RowCount > 0) Then
				Me.Rewind()

				Do While Not Me.EOF						
					If Me.fld_Query = Query Then
						Return True
					End If
					Me.MoveNext()
				Loop 
			End If
					
			Return False

		End Function

		Public Function FindBy_Description(ByVal Description As String) As Boolean

			If (Me.RowCount > 0) Then
				Me.Rewind()

				Do While Not Me.EOF						
					If Me.fld_Description = Description Then
						Return True
					End If
					Me.MoveNext()
				Loop 
			End If
					
			Return False

		End Function

		Public Function FindBy_Options(ByVal Options As String) As Boolean

			If (Me.RowCount > 0) Then
				Me.Rewind()

				Do While Not Me.EOF						
					If Me.fld_Options = Options Then
						Return True
					End If
					Me.MoveNext()
				Loop 
			End If
					
			Return False

		End Function

		''' <summary>
		''' Like every FindBy method, this one moves the entity's shared cursor, so callers that
		''' rely on the current row must search first or reposition afterwards.
		''' </summary>
		Public Function FindBy_Flags(ByVal Flags As Integer) As Boolean

			If (Me.RowCount > 0) Then
				Me.Rewind()

				Do While Not Me.EOF						
					If Me.fld_Flags = Flags Then
						Return True
					End If
					Me.MoveNext()
				Loop 
			End If
					
			Return False

		End Function

		Public Function FindBy_ChartType(ByVal ChartType As Integer) As Boolean

			If (Me.RowCount > 0) Then
				Me.Rewind()

				Do While Not Me.EOF						
					If Me.fld_ChartType = ChartType Then
						Return True
					End If
					Me.MoveNext()
				Loop 
			End If
					
			Return False

		End Function

		Public Function FindBy_OutputProperties(ByVal OutputProperties As String) As Boolean

			If (Me.RowCount > 0) Then
				Me.Rewind()

				Do While Not Me.EOF						
					If Me.fld_OutputProperties = OutputProperties Then
						Return True
					End If
					Me.MoveNext()
				Loop 
			End If
					
			Return False

		End Function

		Public Function FindBy_OutputFormat(ByVal OutputFormat As Integer) As Boolean

			If (Me.RowCount > 0) Then
				Me.Rewind()

				Do While Not Me.EOF						
					If Me.fld_OutputFormat = OutputFormat Then
						Return True
					End If
					Me.MoveNext()
				Loop 
			End If
					
			Return False

		End Function

		Public Function FindBy_MetaData(ByVal MetaData As String) As Boolean

			If (Me.RowCount > 0) Then
				Me.Rewind()

				Do While Not Me.EOF						
					If Me.fld_MetaData = MetaData Then
						Return True
					End If
					Me.MoveNext()
				Loop 
			End If
					
			Return False

		End Function


	''' <summary>
	''' The typed accessors read and write the current DataRow through the base class's typed
	''' getters and setters. They are Overridable so a derived entity can intercept individual
	''' columns.
	''' </summary>
	Public Overridable Property fld_QueryGUID As System.Guid
		Get
			Return MyBase.GetGuid(ColumnNames.QueryGUID)
		End Get
		Set(ByVal Value As System.Guid)
			MyBase.SetGuid(ColumnNames.QueryGUID, Value)
		End Set
	End Property

	''' <summary>
	''' The group key. theLplQueryGroup and FindBy_QueryGroupGUID compare against this value.
	''' </summary>
	Public Overridable Property fld_QueryGroupGUID As System.Guid
		Get
			Return MyBase.GetGuid(ColumnNames.QueryGroupGUID)
		End Get
		Set(ByVal Value As System.Guid)
			MyBase.SetGuid(ColumnNames.QueryGroupGUID, Value)
		End Set
	End Property

	Public Overridable Property fld_QueryName As String
		Get
			Return MyBase.GetString(ColumnNames.QueryName)
		End Get
		Set(ByVal Value As String)
			MyBase.SetString(ColumnNames.QueryName, Value)
		End Set
	End Property

	Public Overridable Property fld_QueryType As Int32
		Get
			Return MyBase.GetInteger(ColumnNames.QueryType)
		End Get
		Set(ByVal Value As Int32)
			MyBase.SetInteger(ColumnNames.QueryType, Value)
		End Set
	End Property

	Public Overridable Property fld_Query As String
		Get
			Return MyBase.GetString(ColumnNames.Query)
		End Get
		Set(ByVal Value As String)
			MyBase.SetString(ColumnNames.Query, Value)
		End Set
	End Property

	Public Overridable Property fld_Description As String
		Get
			Return MyBase.GetString(ColumnNames.Description)
		End Get
		Set(ByVal Value As String)
			MyBase.SetString(ColumnNames.Description, Value)
		End Set
	End Property

	Public Overridable Property fld_Options As String
		Get
			Return MyBase.GetString(ColumnNames.Options)
		End Get
		Set(ByVal Value As String)
			MyBase.SetString(ColumnNames.Options, Value)
		End Set
	End Property

	''' <summary>
	''' Bit-flag column, initialised to 0 by AddNew.
	''' </summary>
	Public Overridable Property fld_Flags As Int32
		Get
			Return MyBase.GetInteger(ColumnNames.Flags)
		End Get
		Set(ByVal Value As Int32)
			MyBase.SetInteger(ColumnNames.Flags, Value)
		End Set
	End Property

	Public Overridable Property fld_ChartType As Int32
		Get
			Return MyBase.GetInteger(ColumnNames.ChartType)
		End Get
		Set(ByVal Value As Int32)
			MyBase.SetInteger(ColumnNames.ChartType, Value)
		End Set
	End Property

	Public Overridable Property fld_OutputProperties As String
		Get
			Return MyBase.GetString(ColumnNames.OutputProperties)
		End Get
		Set(ByVal Value As String)
			MyBase.SetString(ColumnNames.OutputProperties, Value)
		End Set
	End Property

	Public Overridable Property fld_OutputFormat As Int32
		Get
			Return MyBase.GetInteger(ColumnNames.OutputFormat)
		End Get
		Set(ByVal Value As Int32)
			MyBase.SetInteger(ColumnNames.OutputFormat, Value)
		End Set
	End Property

	Public Overridable Property fld_MetaData As String
		Get
			Return MyBase.GetString(ColumnNames.MetaData)
		End Get
		Set(ByVal Value As String)
			MyBase.SetString(ColumnNames.MetaData, Value)
		End Set
	End Property

	''' <summary>
	''' The string accessors exist for UI binding: a null column reads as an empty string, and
	''' setting an empty string writes DBNull, so a cleared text box clears the column.
	''' </summary>
	Public Overridable Property sfld_QueryGUID As String
		Get
			If Me.IsColumnNull(ColumnNames.QueryGUID) Then
				Return String.Empty
			Else
				Return MyBase.GetGuidAsString(ColumnNames.QueryGUID)
			End If
		End Get
		Set(ByVal Value As String)
			' VB string equality treats Nothing as equal to String.Empty, so assigning Nothing
			' also sets the column to null.
			If String.Empty = Value Then
				Me.SetColumnNull(ColumnNames.QueryGUID)
			Else
				' Non-empty text is handed to the base's string conversion, and the result is
				' assigned through the typed property, so it takes the same path as a direct typed
				' write.
				fld_QueryGUID = MyBase.SetGuidAsString(ColumnNames.QueryGUID, Value)
			End If
		End Set
	End Property

	Public Overridable Property sfld_QueryGroupGUID As String
		Get
			If Me.IsColumnNull(ColumnNames.QueryGroupGUID) Then
				Return String.Empty
			Else
				Return MyBase.GetGuidAsString(ColumnNames.QueryGroupGUID)
			End If
		End Get
		Set(ByVal Value As String)
			If String.Empty = Value Then
				Me.SetColumnNull(ColumnNames.QueryGroupGUID)
			Else
				fld_QueryGroupGUID = MyBase.SetGuidAsString(ColumnNames.QueryGroupGUID, Value)
			End If
		End Set
	End Property

	''' <summary>
	''' For string columns the sfld_ form differs from fld_ mainly in mapping an empty string to and
	''' from DBNull.
	''' </summary>
	Public Overridable Property sfld_QueryName As String
		Get
			If Me.IsColumnNull(ColumnNames.QueryName) Then
				Return String.Empty
			Else
				Return MyBase.GetStringAsString(ColumnNames.QueryName)
			End If
		End Get
		Set(ByVal Value As String)
			If String.Empty = Value Then
				Me.SetColumnNull(ColumnNames.QueryName)
			Else
				fld_QueryName = MyBase.SetStringAsString(ColumnNames.QueryName, Value)
			End If
		End Set
	End Property

	''' <summary>
	''' Integer columns exposed as text go through the base's integer-as-string conversion in both
	''' directions.
	''' </summary>
	Public Overridable Property sfld_QueryType As String
		Get
			If Me.IsColumnNull(ColumnNames.QueryType) Then
				Return String.Empty
			Else
				Return MyBase.GetIntegerAsString(ColumnNames.QueryType)
			End If
		End Get
		Set(ByVal Value As String)
			If String.Empty = Value Then
				Me.SetColumnNull(ColumnNames.QueryType)
			Else
				fld_QueryType = MyBase.SetIntegerAsString(ColumnNames.QueryType, Value)
			End If
		End Set
	End Property

	Public Overridable Property sfld_Query As String
		Get
			If Me.IsColumnNull(ColumnNames.Query) Then
				Return String.Empty
			Else
				Return MyBase.GetStringAsString(ColumnNames.Query)
			End If
		End Get
		Set(ByVal Value As String)
			If String.Empty = Value Then
				Me.SetColumnNull(ColumnNames.Query)
			Else
				fld_Query = MyBase.SetStringAsString(ColumnNames.Query, Value)
			End If
		End Set
	End Property

	Public Overridable Property sfld_Description As String
		Get
			If Me.IsColumnNull(ColumnNames.Description) Then
				Return String.Empty
			Else
				Return MyBase.GetStringAsString(ColumnNames.Description)
			End If
		End Get
		Set(ByVal Value As String)
			If String.Empty = Value Then
				Me.SetColumnNull(ColumnNames.Description)
			Else
				fld_Description = MyBase.SetStringAsString(ColumnNames.Description, Value)
			End If
		End Set
	End Property

	Public Overridable Property sfld_Options As String
		Get
			If Me.IsColumnNull(ColumnNames.Options) Then
				Return String.Empty
			Else
				Return MyBase.GetStringAsString(ColumnNames.Options)
			End If
		End Get
		Set(ByVal Value As String)
			If String.Empty = Value Then
				Me.SetColumnNull(ColumnNames.Options)
			Else
				fld_Options = MyBase.SetStringAsString(ColumnNames.Options, Value)
			End If
		End Set
	End Property

	Public Overridable Property sfld_Flags As String
		Get
			If Me.IsColumnNull(ColumnNames.Flags) Then
				Return String.Empty
			Else
				Return MyBase.GetIntegerAsString(ColumnNames.Flags)
			End If
		End Get
		Set(ByVal Value As String)
			If String.Empty = Value Then
				Me.SetColumnNull(ColumnNames.Flags)
			Else
				fld_Flags = MyBase.SetIntegerAsString(ColumnNames.Flags, Value)
			End If
		End Set
	End Property

	Public Overridable Property sfld_ChartType As String
		Get
			If Me.IsColumnNull(ColumnNames.ChartType) Then
				Return String.Empty
			Else
				Return MyBase.GetIntegerAsString(ColumnNames.ChartType)
			End If
		End Get
		Set(ByVal Value As String)
			If String.Empty = Value Then
				Me.SetColumnNull(ColumnNames.ChartType)
			Else
				fld_ChartType = MyBase.SetIntegerAsString(ColumnNames.ChartType, Value)
			End If
		End Set
	End Property

	Public Overridable Property sfld_OutputProperties As String
		Get
			If Me.IsColumnNull(ColumnNames.OutputProperties) Then
				Return String.Empty
			Else
				Return MyBase.GetStringAsString(ColumnNames.OutputProperties)
			End If
		End Get
		Set(ByVal Value As String)
			If String.Empty = Value Then
				Me.SetColumnNull(ColumnNames.OutputProperties)
			Else
				fld_OutputProperties = MyBase.SetStringAsString(ColumnNames.OutputProperties, Value)
			End If
		End Set
	End Property

	Public Overridable Property sfld_OutputFormat As String
		Get
			If Me.IsColumnNull(ColumnNames.OutputFormat) Then
				Return String.Empty
			Else
				Return MyBase.GetIntegerAsString(ColumnNames.OutputFormat)
			End If
		End Get
		Set(ByVal Value As String)
			If String.Empty = Value Then
				Me.SetColumnNull(ColumnNames.OutputFormat)
			Else
				fld_OutputFormat = MyBase.SetIntegerAsString(ColumnNames.OutputFormat, Value)
			End If
		End Set
	End Property

	Public Overridable Property sfld_MetaData As String
		Get
			If Me.IsColumnNull(ColumnNames.MetaData) Then
				Return String.Empty
			Else
				Return MyBase.GetStringAsString(ColumnNames.MetaData)
			End If
		End Get
		Set(ByVal Value As String)
			If String.Empty = Value Then
				Me.SetColumnNull(ColumnNames.MetaData)
			Else
				fld_MetaData = MyBase.SetStringAsString(ColumnNames.MetaData, Value)
			End If
		End Set
	End Property


	'==================PUBLIC Property Names For LINQ Support==================
	Public Class PropertyNames
		''' <summary>
		''' Names of the typed fld_ properties, usable for reflection or LINQ-style binding.
		''' PropertyNames.ToColumnName maps each one to its table column.
		''' </summary>
		Public Const QueryGUID As String = "fld_QueryGUID"
		Public Const QueryGroupGUID As String = "fld_QueryGroupGUID"
		Public Const QueryName As String = "fld_QueryName"
		Public Const QueryType As String = "fld_QueryType"
		Public Const Query As String = "fld_Query"
		Public Const Description As String = "fld_Description"
		Public Const Options As String = "fld_Options"
		Public Const Flags As String = "fld_Flags"
		Public Const ChartType As String = "fld_ChartType"
		Public Const OutputProperties As String = "fld_OutputProperties"
		Public Const OutputFormat As String = "fld_OutputFormat"
		Public Const MetaData As String = "fld_MetaData"

		''' <summary>
		''' Shared lookup, built on the first ToColumnName call and reused by all instances
		''' afterwards.
		''' </summary>
		Private Shared ht As Hashtable = Nothing

		''' <summary>
		''' Example: ToColumnName("fld_QueryName") returns "QueryName". A name not in the table
		''' returns Nothing, because the Hashtable indexer yields Nothing for a missing key.
		''' </summary>
		Public Shared Function ToColumnName(ByVal propertyName As String) As String
			If ht Is Nothing Then
					ht = New Hashtable
						ht(QueryGUID) = ColumnNames.QueryGUID
						ht(QueryGroupGUID) = ColumnNames.QueryGroupGUID
						ht(QueryName) = ColumnNames.QueryName
						ht(QueryType) = ColumnNames.QueryType
						ht(Query) = ColumnNames.Query
						ht(Description) = ColumnNames.Description
						ht(Options) = ColumnNames.Options
						ht(Flags) = ColumnNames.Flags
						ht(ChartType) = ColumnNames.ChartType
						ht(OutputProperties) = ColumnNames.OutputProperties
						ht(OutputFormat) = ColumnNames.OutputFormat
						ht(MetaData) = ColumnNames.MetaData
					End If 
			Return CType(ht(propertyName), String)
		End Function

	End Class
	'==================PUBLIC String Property Names For Easy UI Databinding Support==================
	Public Class StringPropertyNames
		''' <summary>
		''' Names of the sfld_ string properties, for data-binding controls that need a string-typed
		''' member.
		''' </summary>
		Public Const QueryGUID As String = "sfld_QueryGUID"
		Public Const QueryGroupGUID As String = "sfld_QueryGroupGUID"
		Public Const QueryName As String = "sfld_QueryName"
		Public Const QueryType As String = "sfld_QueryType"
		Public Const Query As String = "sfld_Query"
		Public Const Description As String = "sfld_Description"
		Public Const Options As String = "sfld_Options"
		Public Const Flags As String = "sfld_Flags"
		Public Const ChartType As String = "sfld_ChartType"
		Public Const OutputProperties As String = "sfld_OutputProperties"
		Public Const OutputFormat As String = "sfld_OutputFormat"
		Public Const MetaData As String = "sfld_MetaData"
	End Class
	''' <summary>
	''' Each property builds a new SqlParameter on every read, so the where, aggregate, load and
	''' command code can each add one without sharing instances. Size is 0 for fixed-size types, 50
	''' for QueryName and 500 for Description.
	''' </summary>
	Protected Class Parameters

		Public Shared ReadOnly Property QueryGUID As SqlParameter
			Get
				Return New SqlParameter("@QueryGUID", SqlDbType.UniqueIdentifier, 0)
			End Get
		End Property

		Public Shared ReadOnly Property QueryGroupGUID As SqlParameter
			Get
				Return New SqlParameter("@QueryGroupGUID", SqlDbType.UniqueIdentifier, 0)
			End Get
		End Property

		Public Shared ReadOnly Property QueryName As SqlParameter
			Get
				Return New SqlParameter("@QueryName", SqlDbType.NVarChar, 50)
			End Get
		End Property

		Public Shared ReadOnly Property QueryType As SqlParameter
			Get
				Return New SqlParameter("@QueryType", SqlDbType.Int, 0)
			End Get
		End Property

		Public Shared ReadOnly Property Query As SqlParameter
			Get
				' Query, Options, OutputProperties and MetaData are all sent as NText with the
				' same declared size.
				Return New SqlParameter("@Query", SqlDbType.NText, 1073741823)
			End Get
		End Property

		Public Shared ReadOnly Property Description As SqlParameter
			Get
				Return New SqlParameter("@Description", SqlDbType.NVarChar, 500)
			End Get
		End Property

		Public Shared ReadOnly Property Options As SqlParameter
			Get
				Return New SqlParameter("@Options", SqlDbType.NText, 1073741823)
			End Get
		End Property

		Public Shared ReadOnly Property Flags As SqlParameter
			Get
				Return New SqlParameter("@Flags", SqlDbType.Int, 0)
			End Get
		End Property

		Public Shared ReadOnly Property ChartType As SqlParameter
			Get
				Return New SqlParameter("@ChartType", SqlDbType.Int, 0)
			End Get
		End Property

		Public Shared ReadOnly Property OutputProperties As SqlParameter
			Get
				Return New SqlParameter("@OutputProperties", SqlDbType.NText, 1073741823)
			End Get
		End Property

		Public Shared ReadOnly Property OutputFormat As SqlParameter
			Get
				Return New SqlParameter("@OutputFormat", SqlDbType.Int, 0)
			End Get
		End Property

		Public Shared ReadOnly Property MetaData As SqlParameter
			Get
				Return New SqlParameter("@MetaData", SqlDbType.NText, 1073741823)
			End Get
		End Property

	End Class

	'==================PUBLIC Column Names==================
	Public Class ColumnNames
		''' <summary>
		''' Column names in the table and in the DataTable built by AddNew. All binding and lookup
		''' code refers to columns through these constants.
		''' </summary>
		Public Const QueryGUID As String = "QueryGUID"
		Public Const QueryGroupGUID As String = "QueryGroupGUID"
		Public Const QueryName As String = "QueryName"
		Public Const QueryType As String = "QueryType"
		Public Const Query As String = "Query"
		Public Const Description As String = "Description"
		Public Const Options As String = "Options"
		Public Const Flags As String = "Flags"
		Public Const ChartType As String = "ChartType"
		Public Const OutputProperties As String = "OutputProperties"
		Public Const OutputFormat As String = "OutputFormat"
		Public Const MetaData As String = "MetaData"

		''' <summary>
		''' Shared reverse map, independent of the one in PropertyNames, built on the first
		''' ToPropertyName call.
		''' </summary>
		Shared Private ht As Hashtable = Nothing

		''' <summary>
		''' Inverse of PropertyNames.ToColumnName. For example, ToPropertyName("Flags") returns
		''' "fld_Flags", and an unknown column name returns Nothing.
		''' </summary>
		Public Shared Function ToPropertyName(ByVal columnName As String) As String
			If ht Is Nothing Then
					ht = New Hashtable
						ht(QueryGUID) = PropertyNames.QueryGUID
						ht(QueryGroupGUID) = PropertyNames.QueryGroupGUID
						ht(QueryName) = PropertyNames.QueryName
						ht(QueryType) = PropertyNames.QueryType
						ht(Query) = PropertyNames.Query
						ht(Description) = PropertyNames.Description
						ht(Options) = PropertyNames.Options
						ht(Flags) = PropertyNames.Flags
						ht(ChartType) = PropertyNames.ChartType
						ht(OutputProperties) = PropertyNames.OutputProperties
						ht(OutputFormat) = PropertyNames.OutputFormat
						ht(MetaData) = PropertyNames.MetaData
					End If 
			Return CType(ht(columnName), String)
		End Function

	End Class

End Class
End Namespace
