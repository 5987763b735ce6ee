Namespace ConnectionDialog
    Public Class DataProvider
        Public Sub New(name As String, displayName As String)
            Me.Name = name
            Me.DisplayName = displayName
        End Sub
        Public ReadOnly Property Name As String
        Public ReadOnly Property DisplayName As String
        ''' <summary>
        ''' One shared instance for the whole process.
        ''' </summary>
        Public Shared ReadOnly Property OleDBDataProvider As New DataProvider("System.Data.OleDb", ".NET Framework Data Provider for OLE DB")
        Public Overrides Function ToString() As String
            Return DisplayName
        End Function
    End Class

    Public Class DataSource
        Public Sub New(name As String, displayName As String)
            Me.Name = name
            Me.DisplayName = displayName
        End Sub
        Public ReadOnly Property Name As String
        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property Providers As New List(Of DataProvider)
        ''' <summary>
        ''' Shared, like the other instances below, so Providers added to any of them stay for the
        ''' rest of the process.
        ''' </summary>
        Public Shared ReadOnly Property SqlDataSource As New DataSource("MicrosoftSqlServer", "Microsoft SQL Server")
        Public Shared ReadOnly Property SqlFileDataSource As New DataSource("MicrosoftSqlServerFile", "Microsoft SQL Server Database File")
        Public Shared ReadOnly Property OracleDataSource As New DataSource("Oracle", "Oracle Database")
        Public Shared ReadOnly Property AccessDataSource As New DataSource("MicrosoftAccess", "Microsoft Access Database File")
        Public Shared ReadOnly Property OdbcDataSource As New DataSource("OdbcDsn", "Microsoft ODBC Data Source")
        Public Overrides Function ToString() As String
            Return DisplayName
        End Function
    End Class

    ''' <summary>Asks for a connection string: the data source kind and the string itself.</summary>
    Public Class DataConnectionDialog
        Inherits Form
        ''' <summary>
        ''' Filled from DataSources only in Show. Its items are DataSource objects, displayed
        ''' through ToString as DisplayName.
        ''' </summary>
        Private ReadOnly cboSource As New ComboBox With {.Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList}
        Private ReadOnly txtConnection As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True}
        ''' <summary>
        ''' Fill this before calling Show; later additions do not reach the combo box.
        ''' </summary>
        Public ReadOnly Property DataSources As New List(Of DataSource)

        Public Sub New()
            Text = "Connection Properties"
            Size = New Size(480, 220)
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Right}
            Dim cancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}
            Dim buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 28}
            buttons.Controls.AddRange({ok, cancel})
            ' Added before the Top and Bottom controls. Docking handles the last-added control
            ' first, so the Fill box takes the space the other two leave.
            Controls.Add(txtConnection)
            Controls.Add(cboSource)
            Controls.Add(buttons)
            AcceptButton = ok
            CancelButton = cancel
        End Sub

        ''' <summary>
        ''' Reads and writes the box directly. Set it before Show to prefill, and read it after OK.
        ''' </summary>
        Public Property ConnectionString As String
            Get
                Return txtConnection.Text
            End Get
            Set(value As String)
                txtConnection.Text = value
            End Set
        End Property

        ''' <summary>
        ''' Shared and Overloads, so it sits beside Form's instance Show methods. Each call appends
        ''' DataSources to the combo's items, so calling it twice on one dialog lists them twice.
        ''' </summary>
        Public Overloads Shared Function Show(dialog As DataConnectionDialog, owner As IWin32Window) As DialogResult
            dialog.cboSource.Items.AddRange(dialog.DataSources.ToArray())
            ' The first source is preselected when there is any; with none, the combo stays empty.
            If dialog.cboSource.Items.Count > 0 Then dialog.cboSource.SelectedIndex = 0
            Return dialog.ShowDialog(owner)
        End Function
    End Class
End Namespace
