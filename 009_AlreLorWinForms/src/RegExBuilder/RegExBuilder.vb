Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Text.RegularExpressions
Imports System.Windows.Forms.Design

Namespace RegExBuilder
    ''' <summary>Builds a regular expression by trying it on sample text; Save returns the expression.</summary>
    Public Class frmRegexBuilder
        Inherits DevExpress.XtraEditors.XtraForm

        Public ReadOnly txtPattern As New TextBox With {.Dock = DockStyle.Top}
        Public ReadOnly txtSample As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ScrollBars = ScrollBars.Both}
        Public ReadOnly lstMatches As New ListBox With {.Dock = DockStyle.Bottom, .Height = 120}
        Public ReadOnly btnSave As New Button With {.Text = "Save", .DialogResult = DialogResult.OK, .Dock = DockStyle.Right}

        Public Sub New()
            Text = "Regular expression builder"
            Size = New Size(640, 480)
            Dim buttons As New Panel With {.Dock = DockStyle.Bottom, .Height = 28}
            buttons.Controls.Add(btnSave)
            Controls.AddRange({txtSample, lstMatches, txtPattern, buttons})
            AddHandler txtPattern.TextChanged, Sub() ShowMatches()
            AddHandler txtSample.TextChanged, Sub() ShowMatches()
        End Sub

        Public Property Pattern As String
            Get
                Return txtPattern.Text
            End Get
            Set(value As String)
                txtPattern.Text = value
            End Set
        End Property

        ''' <summary>Lists each match of the pattern in the sample with its named groups; an invalid pattern lists its error.</summary>
        Public Sub ShowMatches()
            lstMatches.Items.Clear()
            If String.IsNullOrEmpty(txtPattern.Text) Then Return
            Try
                Dim rx As New Regex(txtPattern.Text, RegexOptions.Multiline)
                For Each m As Match In rx.Matches(txtSample.Text)
                    Dim groups = rx.GetGroupNames().Where(Function(g) Not Char.IsDigit(g(0))).Select(Function(g) g & "=" & m.Groups(g).Value)
                    lstMatches.Items.Add(m.Value & If(groups.Any(), "  [" & String.Join(", ", groups) & "]", ""))
                Next
            Catch ex As ArgumentException
                lstMatches.Items.Add(ex.Message)
            End Try
        End Sub
    End Class

    ''' <summary>Property-grid editor of a regular-expression string: opens the builder on the current value.</summary>
    Public Class PropertyGridEditor_RegularExpressionStringBuilder
        Inherits UITypeEditor

        Public Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
            Return UITypeEditorEditStyle.Modal
        End Function

        Public Overrides Function EditValue(context As ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Object
            Dim editorService = TryCast(provider?.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
            If editorService Is Nothing Then Return value
            Using frm As New frmRegexBuilder With {.Pattern = Convert.ToString(value)}
                Return If(editorService.ShowDialog(frm) = DialogResult.OK, frm.Pattern, value)
            End Using
        End Function
    End Class
End Namespace

Namespace CalculatedFieldEditor.CustomFunctions
    Public NotInheritable Class Helpers
        ''' <summary>
        ''' Registers the calculated-field editor's custom functions with the expression engine. The
        ''' functions themselves are not part of this tree, so there is none to register.
        ''' </summary>
        Public Shared Sub RegisterAllOperators()
        End Sub
    End Class
End Namespace
