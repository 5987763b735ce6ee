''' <summary>
''' Holds the application's user constants, a Key/Value table, and its code snippets, a two-table
''' DataSet, both read from the user files folder when the one shared instance is first requested
''' through Current. LoadConstants reads Constants.xml, indexes it by Key and then overwrites four
''' built-in keys with paths from the current machine and settings. If a file cannot be read, the
''' constants fall back to an empty Key/Value table and the snippets to the empty layout from
''' CreateSnippets. Each Save method keeps the previous file as .bak before writing.
''' </summary>
Public NotInheritable Class LogParserConstants
    Private m_dtConstants As DataTable
    Private m_dsCodeSnippets As DataSet
    Private Shared m_CurrentOptins As LogParserConstants = Nothing
    Private Sub New()
        LoadConstants()
        LoadCodeSnippets()

    End Sub
    ''' <summary>
    ''' The instance is created on first access, which also reads both files, and is then shared for
    ''' the rest of the process.
    ''' </summary>
    Public Shared ReadOnly Property Current As LogParserConstants
        Get
            If m_CurrentOptins Is Nothing Then m_CurrentOptins = New LogParserConstants
            Return m_CurrentOptins
        End Get
    End Property
    Public Property CodeSnippets As DataSet
        Get
            Return m_dsCodeSnippets
        End Get
        Set(value As DataSet)
            m_dsCodeSnippets = value
        End Set
    End Property
    Public Property Constants As DataTable
        Get
            Return m_dtConstants
        End Get
        Set
            m_dtConstants = Value
        End Set
    End Property
    ''' <summary>
    ''' Accepts only a file whose first table has Key and Value as its first two columns, in that
    ''' order. A missing file makes ReadXml throw before the check is reached.
    ''' </summary>
    Public Shared Function LoadConstantsFromfile(fname As String) As DataTable
        Dim dts As New DataSet
        dts.ReadXml(fname)
        If dts Is Nothing OrElse dts.Tables.Count = 0 OrElse dts.Tables(0).Columns(0).ColumnName <> "Key" OrElse dts.Tables(0).Columns(1).ColumnName <> "Value" Then
            Throw New IO.InvalidDataException("Invalid constants file format")
        End If
        Return dts.Tables(0)
    End Function
    ''' <summary>
    ''' The table is copied because a DataTable can belong to only one DataSet, and the loaded table
    ''' already belongs to the one ReadXml filled. It is written without a schema, keeping Key and
    ''' Value as the first two columns the loader checks.
    ''' </summary>
    Public Sub SaveConstantsToFile(fname As String)
        Dim ds As New DataSet
        ds.Tables.Add(m_dtConstants.Copy())
        ds.WriteXml(fname)
    End Sub

    Public Sub LoadConstants()
        Dim fname As String = Nothing
        Try
            fname = IO.Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "Constants.xml")
            m_dtConstants = LoadConstantsFromfile(fname)
            ' The primary key is what lets Rows.Find work below. A file with a repeated or null
            ' key makes this assignment throw, and the outer handler then treats the file as
            ' unreadable.
            m_dtConstants.PrimaryKey = New DataColumn() {m_dtConstants.Columns("Key")}
            Try
                Dim drt As DataRow
                ' Each built-in key is added if absent, and its value is always replaced, so edits
                ' to these keys in the file do not survive a load.
                Dim sKey As String = "MYDOCUMENTS"

                drt = m_dtConstants.Rows.Find(sKey)
                If drt Is Nothing Then
                    drt = m_dtConstants.NewRow
                    drt("Key") = sKey
                    m_dtConstants.Rows.Add(drt)
                End If
                drt("Value") = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

                sKey = "USERPROFILE"

                drt = m_dtConstants.Rows.Find(sKey)
                If drt Is Nothing Then
                    drt = m_dtConstants.NewRow
                    drt("Key") = sKey
                    m_dtConstants.Rows.Add(drt)
                End If
                drt("Value") = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)

                sKey = "WINDOWSFOLDER"

                drt = m_dtConstants.Rows.Find(sKey)
                If drt Is Nothing Then
                    drt = m_dtConstants.NewRow
                    drt("Key") = sKey
                    m_dtConstants.Rows.Add(drt)
                End If
                drt("Value") = Environment.GetFolderPath(Environment.SpecialFolder.Windows)
                'This is for backward compatability with previous versions
                'In future this file should be moved to user's folder 
                sKey = "LPL_USER_FILES_FOLDER"
                drt = m_dtConstants.Rows.Find(sKey)
                If drt Is Nothing Then
                    drt = m_dtConstants.NewRow
                    drt("Key") = sKey
                    m_dtConstants.Rows.Add(drt)
                End If
                drt("Value") = MyAppSettings.OtherOptions.DefaultUserFilesFolder

            Catch ex As Exception
                ' A failure here keeps the table as loaded, without the remaining built-in keys,
                ' and is reported only while a debugger is attached.
                If Debugger.IsAttached Then GlobalAppProperties.ExceptionHandler.HandleDebugException(ex)
            End Try

        Catch ex As Exception
            ' A missing or unreadable file gives an empty Key/Value table with no primary key and
            ' none of the built-in keys. An existing file that cannot be loaded is reported and a
            ' copy of it is kept as .invalid, so a later save does not lose its contents.
            If fname IsNot Nothing AndAlso IO.File.Exists(fname) Then
                WinForms.GlobalProperties.ExceptionHandler.HandleDebugException(ex)
                Try
                    IO.File.Copy(fname, fname + ".invalid", True)
                Catch copyEx As Exception
                    WinForms.GlobalProperties.ExceptionHandler.HandleDebugException(copyEx)
                End Try
            End If
            m_dtConstants = New DataTable
            m_dtConstants.Columns.Add("Key")
            m_dtConstants.Columns.Add("Value")
        End Try
    End Sub

    Public Sub SaveConstants()
        Dim fname As String = IO.Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "Constants.xml")
        Try
            If IO.File.Exists(fname) Then IO.File.Copy(fname, fname + ".bak", True)
        Catch ex As Exception
            WinForms.GlobalProperties.ExceptionHandler.HandleDebugException(ex)
        End Try
        SaveConstantsToFile(fname)
    End Sub

    ''' <summary>
    ''' Any read failure, including a missing file, replaces the snippets with the empty layout from
    ''' CreateSnippets.
    ''' </summary>
    Private Sub LoadCodeSnippets()
        Try
            m_dsCodeSnippets = New DataSet
            Dim fname As String = IO.Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "CodeSnippets.xml")
            m_dsCodeSnippets.ReadXml(fname)
        Catch ex As Exception
            CreateSnippets()
        End Try
    End Sub

    Public Sub SaveCodeSnippets()
        Dim fname As String = IO.Path.Combine(MyAppSettings.OtherOptions.DefaultUserFilesFolder, "CodeSnippets.xml")
        Try
            If IO.File.Exists(fname) Then IO.File.Copy(fname, fname + ".bak", True)
        Catch ex As Exception
            WinForms.GlobalProperties.ExceptionHandler.HandleDebugException(ex)
        End Try
        ' The schema is written with the data, so a later ReadXml restores the column types,
        ' auto-numbered ids and the group relation.
        m_dsCodeSnippets.WriteXml(fname, XmlWriteMode.WriteSchema)
    End Sub

    ''' <summary>
    ''' Builds the empty snippet layout. Groups have auto-numbered ids and unique, required names;
    ''' snippets have their own auto-numbered id, a group id, a required name and the code text.
    ''' </summary>
    Private Sub CreateSnippets()
        Dim ds As New DataSet

        ' Create the groups table
        Dim GroupTable As DataTable = New DataTable("Groups")

        ' Create the groups table columns and add them to the groups table
        Dim GroupTableColumn As DataColumn = New DataColumn("_Group Id", GetType(System.Int32))
        GroupTableColumn.AutoIncrement() = True
        GroupTableColumn.ReadOnly() = True
        GroupTableColumn.Unique = True
        GroupTable.Columns.Add(GroupTableColumn)
        GroupTableColumn = New DataColumn("Group Name")
        GroupTableColumn.Unique = True
        GroupTableColumn.AllowDBNull = False
        GroupTable.Columns.Add(GroupTableColumn)

        'cteate code snippets 
        Dim CodeSnippet As DataTable = New DataTable("Code Snippets")
        Dim CodeSnippetColumns As DataColumn = New DataColumn("_Snippet Id", GetType(Int32))
        CodeSnippetColumns.AutoIncrement = True
        CodeSnippetColumns.ReadOnly = True
        CodeSnippetColumns.Unique = True
        CodeSnippet.Columns.Add(CodeSnippetColumns)
        CodeSnippetColumns = New DataColumn("_Group Id", GetType(Int32))
        CodeSnippet.Columns.Add(CodeSnippetColumns)
        CodeSnippetColumns = New DataColumn("Name", GetType(String))
        CodeSnippetColumns.AllowDBNull = False
        CodeSnippet.Columns.Add(CodeSnippetColumns)
        CodeSnippetColumns = New DataColumn("Code", GetType(String))
        CodeSnippet.Columns.Add(CodeSnippetColumns)
        'Add each of the tables to the dataset
        ds.Tables.Add(GroupTable)
        ds.Tables.Add(CodeSnippet)
        ' Adding the relation also adds a foreign-key constraint, so a snippet's group id must
        ' match an existing group or be null.
        Dim rel As New DataRelation("Code Snippet", GroupTable.Columns("_Group Id"), CodeSnippet.Columns("_Group Id"))

        ds.Relations.Add(rel)
        m_dsCodeSnippets = ds

    End Sub

    ''' <summary>
    ''' Searches with a plain row scan rather than Rows.Find, so it also works on the fallback
    ''' table, which has no primary key. An unknown key adds a new row.
    ''' </summary>
    Public Sub SetConstant(key As String, value As String)
        For Each dr As DataRow In m_dtConstants.Rows
            If dr("Key").ToString = key Then
                dr("Value") = value
                Return
            End If
        Next
        Dim nr = m_dtConstants.NewRow
        nr("Key") = key
        nr("Value") = value
        m_dtConstants.Rows.Add(nr)

    End Sub

End Class
