Imports AlreLor.Services.UI

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Wires the WinForms services once; message boxes are recorded instead of shown.</summary>
Public Module TestServices
    Public ReadOnly Messages As New List(Of String)

    Private ReadOnly Init As New Lazy(Of Boolean)(
        Function()
            AlreLor.WinForms.ServiceHelpers.RegisterCommonWinFormsServices("AlreLorWinFormsTests" & Guid.NewGuid().ToString("N"))
            CommonServiceProviders.MessageBox = New RecordingMessageBoxes()
            Return True
        End Function)

    Public Sub EnsureServices()
        Dim unused = Init.Value
    End Sub

    ''' <summary>Shows a control on a form, runs the check, and closes the form.</summary>
    Public Sub OnShownForm(control As Control, check As Action)
        Using f As New Form With {.Width = 800, .Height = 600}
            control.Dock = DockStyle.Fill
            f.Controls.Add(control)
            f.Show()
            Application.DoEvents()
            check()
            f.Close()
        End Using
    End Sub

    ''' <summary>A designer field of a form (they are Friend).</summary>
    Public Function Member(Of T)(owner As Object, name As String) As T
        Return CType(owner.GetType().GetProperty(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public).GetValue(owner), T)
    End Function

    Public Function TempFile(ext As String) As String
        Return Path.Combine(Path.GetTempPath(), "alrelor-winforms-" & Guid.NewGuid().ToString("N") & ext)
    End Function

    Private Class RecordingMessageBoxes
        Implements IMessageBoxes
        Public Sub ShowError(m As String, Optional h As String = "") Implements IMessageBoxes.ShowError
            Messages.Add(m)
        End Sub
        Public Sub ShowInfo(m As String, Optional h As String = "") Implements IMessageBoxes.ShowInfo
            Messages.Add(m)
        End Sub
        Public Sub ShowWarning(m As String, Optional h As String = "") Implements IMessageBoxes.ShowWarning
            Messages.Add(m)
        End Sub
        Public Function ShowConfirm(m As String, Optional h As String = "") As Boolean Implements IMessageBoxes.ShowConfirm
            Messages.Add(m)
            Return False
        End Function
        Public Function ShowConfirmYesNoCancel(m As String, Optional h As String = "") As DialogResultEx Implements IMessageBoxes.ShowConfirmYesNoCancel
            Messages.Add(m)
            Return DialogResultEx.Cancel
        End Function
        Public Property SuppressMessageBoxes As Boolean Implements IMessageBoxes.SuppressMessageBoxes
        Public Property LogMessages As Boolean Implements IMessageBoxes.LogMessages
        Public Property BeforeMessageBoxShow As Func(Of Boolean) Implements IMessageBoxes.BeforeMessageBoxShow
    End Class
End Module
