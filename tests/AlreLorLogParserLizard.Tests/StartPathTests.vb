Imports System.Reflection
Imports System.Threading
Imports AlreLor.LogParserLizard

''' <summary>
''' Runs the program's own Main on a fresh user folder and a fresh configuration, as a first start does,
''' up to the main window. Dialogs are answered as a new user would: Yes to copying the starting files,
''' Cancel to the others; then the main window is closed.
''' </summary>
<Collection("Jobs")>
Public Class StartPathTests

    Private Shared Function Member(target As Object, name As String) As Object
        Return target?.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)?.GetValue(target)
    End Function

    <Fact>
    Public Sub FreshUserFolderStartsTrialAndShowsSampleQueries()
        Dim root = Path.Combine(Path.GetTempPath(), "lpl_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(root)
        ' A fresh configuration (trial dates, options) and a fresh user-files folder.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(root, "data"))
        AlreLor.CommonServiceProviders.Configuration = New AlreLor.Services.RunningApplication.ConfigurationManagerService(New MyAppContext().ApplicationName)
        MyAppSettings.OtherOptions.DefaultUserFilesFolder = Path.Combine(root, "UserFiles")
        MyAppSettings.SaveApplicationOptions()

        Dim dialogs As New List(Of String)
        Dim groups As New List(Of String)
        Dim navigator As New List(Of String)
        Dim output As String = Nothing

        Dim ended As New ManualResetEventSlim()
        Dim failure As Exception = Nothing
        ' Main runs its own message loop on the tests' UI thread.
        JobsSetup.EndUi()
        JobsSetup.OnUiThread(Sub()
                                 Try
                                     GetType(frmMain).Assembly.EntryPoint.Invoke(Nothing, {New String() {}})
                                 Catch ex As Exception
                                     failure = ex
                                 End Try
                                 ended.Set()
                             End Sub)

        Dim deadline = Date.Now.AddMinutes(2)
        Do While Not ended.IsSet AndAlso Date.Now < deadline
            Thread.Sleep(500)
            For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                If TypeOf f Is frmMain Then
                    If output Is Nothing AndAlso dialogs.Contains("frmActivationWizard") Then
                        f.Invoke(Sub()
                                     Dim m = CType(f, frmMain)
                                     Dim g = m.QueriesSet.Groups
                                     g.Rewind()
                                     Do Until g.EOF
                                         groups.Add(g.fld_QueryGroupName)
                                         g.MoveNext()
                                     Loop
                                     Dim acc = CType(Member(Member(m, "UcQueriesNavBar1"), "nbarQueries"), DevExpress.XtraBars.Navigation.AccordionControl)
                                     For Each el In acc.Elements
                                         navigator.Add(el.Text)
                                         navigator.AddRange(el.Elements.Select(Function(x) x.Text))
                                     Next
                                     output = m.Output.HtmlText
                                 End Sub)
                        f.BeginInvoke(Sub() f.Close())
                    End If
                ElseIf f.Modal AndAlso f.IsHandleCreated Then
                    Dim name = f.GetType().Name
                    f.BeginInvoke(Sub()
                                      If Not dialogs.Contains(name) Then dialogs.Add(name)
                                      ' Yes only to the offer to copy the starting files.
                                      Dim offer = dialogs.Count = 1 AndAlso f.Controls.Cast(Of Control)().Any(Function(c) c.Text.Replace("&", "") = "Yes")
                                      f.DialogResult = If(offer, DialogResult.Yes, DialogResult.Cancel)
                                  End Sub)
                End If
            Next
        Loop

        Assert.True(ended.IsSet, "still running; dialogs seen: " & String.Join(", ", dialogs))
        Assert.Null(failure)
        Assert.True(File.Exists(Path.Combine(root, "UserFiles", "LogParserLizardQueries.xml")), "starting files not copied")
        Assert.Contains("SQLite Samples", groups)
        Assert.Contains("SQLite Samples", navigator)
        Assert.Contains("Numbers and squares", navigator)
        Assert.Contains("Free trial expires in 20 days.", output)
        ' The activation check of an unregistered copy stays in force: its wizard is shown.
        Assert.Contains("frmActivationWizard", dialogs)
    End Sub
End Class
