Imports System.ComponentModel
Imports System.Windows.Forms.Design
Imports AlreLor.Services.UI
Imports AlreLor.WinForms.PropertyGrid

Public Class PropertyEditorTests
    Public Sub New()
        EnsureServices()
    End Sub

    Private Class ChosenDialogs
        Inherits AlreLor.WinForms.Services.WinCommonDialogsService
        Public Answer As String
        Public Overrides Function ShowOpenFile(Optional Filter As String = Nothing, Optional FilerIndex As Integer = 0, Optional InitialDirectory As String = Nothing) As String
            Return Answer
        End Function
        Public Overrides Function ShowChooseFolder(Optional SelectedPath As String = Nothing, Optional Description As String = Nothing, Optional ShowNewFolderButton As Boolean = True) As String
            Return Answer
        End Function
    End Class

    Private Class EditorHost
        Implements IServiceProvider, IWindowsFormsEditorService
        Public Function GetService(t As Type) As Object Implements IServiceProvider.GetService
            Return If(t Is GetType(IWindowsFormsEditorService), Me, Nothing)
        End Function
        Public Sub CloseDropDown() Implements IWindowsFormsEditorService.CloseDropDown
        End Sub
        Public Sub DropDownControl(c As Control) Implements IWindowsFormsEditorService.DropDownControl
        End Sub
        Public OnDialog As Func(Of Form, DialogResult) = Function(f) DialogResult.Cancel
        Public Function ShowDialog(f As Form) As DialogResult Implements IWindowsFormsEditorService.ShowDialog
            Return OnDialog(f)
        End Function
    End Class

    Private Shared Function Edit(editor As Drawing.Design.UITypeEditor, answer As String, oldValue As String) As Object
        Dim saved = ServiceProviders.Instance.GetProvider(Of ICommonDialogsService)()
        ServiceProviders.Instance.SetProvider(Of ICommonDialogsService)(New ChosenDialogs With {.Answer = answer})
        Try
            Return editor.EditValue(Nothing, New EditorHost(), oldValue)
        Finally
            ServiceProviders.Instance.SetProvider(Of ICommonDialogsService)(saved)
        End Try
    End Function

    <Fact>
    Public Sub FileAndFolderEditorsGiveTheChosenValue()
        Assert.Equal("/var/log/app.log", Edit(New PropertyHelper_SelectFile(), "/var/log/app.log", "old.log"))
        Assert.Equal("/var/log", Edit(New PropertyHelper_SelectFolder(), "/var/log", "/tmp"))
    End Sub

    <Fact>
    Public Sub CancelledDialogKeepsTheOldValue()
        Assert.Equal("old.log", Edit(New PropertyHelper_SelectFile(), Nothing, "old.log"))
    End Sub

    <Fact>
    Public Sub RegexEditorGivesThePatternTypedInTheBuilder()
        Dim host As New EditorHost With {.OnDialog = Function(f)
                                                         CType(f, AlreLor.WinForms.RegExBuilder.frmRegexBuilder).Pattern = "(?<n>\d+)"
                                                         Return DialogResult.OK
                                                     End Function}
        Dim editor As New AlreLor.WinForms.RegExBuilder.PropertyGridEditor_RegularExpressionStringBuilder()
        Assert.Equal("(?<n>\d+)", editor.EditValue(Nothing, host, "old"))
        host.OnDialog = Function(f) DialogResult.Cancel
        Assert.Equal("old", editor.EditValue(Nothing, host, "old"))
    End Sub

    <Fact>
    Public Sub CommandLineConverterShowsEmptyForNothingAndReadsEmptyAsNothing()
        Dim conv As New PropertyHelper_CommandLineParamsStringType()
        Assert.Equal("", conv.ConvertTo(Nothing, Globalization.CultureInfo.InvariantCulture, Nothing, GetType(String)))
        Assert.Null(conv.ConvertFrom(Nothing, Globalization.CultureInfo.InvariantCulture, ""))
    End Sub
End Class
