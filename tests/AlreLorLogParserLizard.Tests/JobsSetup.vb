Imports System.Reflection
Imports System.Threading
Imports AlreLor.LogParserLizard
Imports AlreLor.LogParserLizard.DataLayer

' The jobs share the program's global services and settings, so no two tests run at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Ends the jobs' UI thread once the collection has run and closes the SQLite connections that the data source
''' keeps for the process's life, so the test host unloads cleanly (finalized at the unload, they crash Mono).
''' </summary>
<CollectionDefinition("Jobs")>
Public Class JobsCollection
    Implements ICollectionFixture(Of JobsUiThread)
End Class

Public Class JobsUiThread
    Implements IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        JobsSetup.EndUi(True)
        For Each c As IDisposable In CType(GetType(SQLiteDataSource).GetField("m_DbConnections", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing), IDictionary).Values
            c.Dispose()
        Next
    End Sub
End Class

''' <summary>
''' Fresh folder and the program's own start-up set-up (Main.SetupOnStart), without the licence
''' check: the jobs begin behind it, with a form constructed directly on a UI thread.
''' </summary>
Friend Module JobsSetup
    Private ReadOnly Gate As New Object
    Private m_Root As String

    Public Function Root() As String
        SyncLock Gate
            If m_Root Is Nothing Then
                m_Root = Path.Combine(Path.GetTempPath(), "lplj_" & Guid.NewGuid().ToString("N"))
                Directory.CreateDirectory(m_Root)
                ' Mono's file dialogs open at the desktop folder unless they remember another; a fresh user has none.
                Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop, Environment.SpecialFolderOption.DoNotVerify))
                Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(m_Root, "data"))
                ' Mono's VBCodeProvider runs "vbnc" from PATH; the build writes one beside the tests.
                Environment.SetEnvironmentVariable("PATH", AppDomain.CurrentDomain.BaseDirectory & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
                AlreLor.CommonServiceProviders.Configuration = New AlreLor.Services.RunningApplication.ConfigurationManagerService(New MyAppContext().ApplicationName)
                Dim userFolder = Path.Combine(m_Root, "UserFiles")
                MyAppSettings.OtherOptions.DefaultUserFilesFolder = userFolder
                MyAppSettings.SaveApplicationOptions()
                ' The starting files, as the program offers to copy them on a first start.
                My.Computer.FileSystem.CopyDirectory(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "User's Personal Data Folder", "Log Parser Lizard"), userFolder)
                GetType(frmMain).Assembly.GetType("AlreLor.LogParserLizard.Main").GetMethod("SetupOnStart", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, Nothing)
                ' As Main does with the program's (here no) arguments.
                GlobalAppProperties.AppContext.CommandLine = New AlreLor.RunningApplication.CommandLineArguments(New String() {})
            End If
            Return m_Root
        End SyncLock
    End Function

    Private ReadOnly UiWork As New System.Collections.Concurrent.BlockingCollection(Of Action)
    Private m_UiThread As Thread
    Private m_Invoker As Form

    ''' <summary>
    ''' One STA thread runs every window of the tests, one message loop after another (the program's Main, the
    ''' jobs' loop): under Mono the WinForms synchronization context posts (a BackgroundWorker's completion) to
    ''' the thread that made it first, so that thread must outlive every loop.
    ''' </summary>
    Public Sub OnUiThread(a As Action)
        SyncLock Gate
            If m_UiThread Is Nothing Then
                m_UiThread = New Thread(Sub()
                                            For Each w In UiWork.GetConsumingEnumerable()
                                                w()
                                            Next
                                        End Sub)
                m_UiThread.SetApartmentState(ApartmentState.STA)
                m_UiThread.IsBackground = True
                m_UiThread.Start()
            End If
            UiWork.Add(a)
        End SyncLock
    End Sub

    Private Function UiInvoker() As Form
        SyncLock Gate
            If m_Invoker Is Nothing OrElse m_Invoker.IsDisposed Then
                Dim ready As New ManualResetEventSlim()
                OnUiThread(Sub()
                               m_Invoker = New Form()
                               Dim h = m_Invoker.Handle
                               ready.Set()
                               Application.Run()
                               ' A window that ends the loop (Application.Exit) leaves the next call to start another.
                               m_Invoker.Dispose()
                           End Sub)
                Assert.True(ready.Wait(TimeSpan.FromSeconds(30)), "no UI thread")
            End If
            Return m_Invoker
        End SyncLock
    End Function

    ''' <summary>Ends the jobs' message loop, so the UI thread takes its next work; the last time, the thread too.</summary>
    Public Sub EndUi(Optional last As Boolean = False)
        If m_Invoker IsNot Nothing AndAlso Not m_Invoker.IsDisposed Then
            m_Invoker.BeginInvoke(Sub()
                                      For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                          f.Dispose()
                                      Next
                                      Application.ExitThread()
                                  End Sub)
        End If
        If m_UiThread Is Nothing Then Return
        Dim idle As New ManualResetEventSlim()
        OnUiThread(AddressOf idle.Set)
        idle.Wait(TimeSpan.FromSeconds(20))
        If last Then UiWork.CompleteAdding() : m_UiThread.Join(TimeSpan.FromSeconds(20))
    End Sub

    ''' <summary>Shows a form on the UI thread; returns once it is shown.</summary>
    Public Function ShowOnUi(Of T As Form)(make As Func(Of T)) As T
        Dim f As T = Nothing
        Dim shown As New ManualResetEventSlim()
        UiInvoker().BeginInvoke(Sub()
                                    f = make()
                                    AddHandler f.Shown, Sub() shown.Set()
                                    f.Show()
                                End Sub)
        Assert.True(shown.Wait(TimeSpan.FromSeconds(40)), "form not shown; open: " & OpenFormsText())
        Return f
    End Function

    ''' <summary>Binds the form services to the window, as Main does for the window it runs.</summary>
    Public Function AsAppForm(Of T As Form)(f As T) As T
        AlreLor.ServiceProviders.Instance.SetProvider(Of AlreLor.WinForms.Services.IApplicationFormsService)(New MyAppFormsService(f))
        Return f
    End Function

    ''' <summary>The main window, constructed on the UI thread and not shown (showing it starts the licence check), with its query set loaded.</summary>
    Public Function MainWindow() As frmMain
        Root()
        Dim f = UiInvoker()
        Return CType(f.Invoke(Function()
                                  Dim m = AsAppForm(New frmMain())
                                  Dim h = m.Handle
                                  m.LoadQueries()
                                  Return m
                              End Function), frmMain)
    End Function

    Public Sub OnUi(f As Form, a As Action)
        f.Invoke(a)
    End Sub

    Public Function Field(target As Object, name As String) As Object
        Dim t = target.GetType()
        Do While t IsNot Nothing
            Dim fi = t.GetField(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
            If fi IsNot Nothing Then Return fi.GetValue(target)
            Dim pi = t.GetProperty(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If pi IsNot Nothing Then Return pi.GetValue(target)
            t = t.BaseType
        Loop
        Return Nothing
    End Function

    ''' <summary>
    ''' A fresh user's home for a program started in a process of its own: the starting files copied, as the program
    ''' offers on a first start, and this version's first run recorded now (the first-run About box seen, the trial on).
    ''' </summary>
    Public Sub FreshUser(home As String)
        My.Computer.FileSystem.CopyDirectory(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "User's Personal Data Folder", "Log Parser Lizard"), Path.Combine(home, "Log Parser Lizard"))
        Dim ctx As New MyAppContext()
        Call New AlreLor.Services.RunningApplication.ConfigurationManagerService(ctx.ApplicationName, Path.Combine(home, ".local", "share", "AlreLor", ctx.ApplicationName & ".config")).SetConfig("DFR_" & ctx.ApplicationVersionShort, Date.Now.ToString("yyyy-MM-dd HH:mm:ss"), True)
    End Sub

    ''' <summary>Clicks the window's ribbon item for a command (its Tag, or its Caption where the Tag is empty), as a user does.</summary>
    Public Sub ClickItem(f As Form, cmd As String)
        CType(Field(f, "RibbonControl1"), DevExpress.XtraBars.Ribbon.RibbonControl).Items.First(Function(i) If(String.IsNullOrEmpty(CStr(i.Tag)), i.Caption, CStr(i.Tag)) = cmd).PerformClick()
    End Sub

    ''' <summary>Texts of the modal dialogs answered (OK/Cancel) while waiting.</summary>
    Public ReadOnly Dialogs As New List(Of String)

    ''' <summary>A query set file of its own holding one SQLite query; returns the query's id.</summary>
    Public Function NewQuerySet(file As String, name As String, text As String) As Guid
        Root()
        Dim qs As New QueriesSet(file)
        qs.LoadSet()
        Dim groupId = qs.AddGroup("Jobs")
        Dim q As New LplQuries(qs)
        q.AddNew()
        q.fld_QueryGroupGUID = groupId
        q.fld_QueryName = name
        q.fld_QueryType = DataFactory.InputTypes.SQLite
        q.fld_Query = text
        Return qs.SaveQuery(q)
    End Function

    ''' <summary>Answers a file dialog with a path, as a user typing it and pressing Save or Open.</summary>
    Public Function FileAnswer(path As String) As Func(Of Form, DialogResult)
        Return Function(d)
                   If d.GetType().FullName <> "System.Windows.Forms.CommonDialog+DialogForm" Then Return DialogResult.Cancel
                   Dim all = AllControls(d).ToList()
                   all.OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso Not c.Text.Contains("(*.")).Text = path
                   all.OfType(Of Button)().First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
                   Return DialogResult.None
               End Function
    End Function

    ''' <summary>Runs a command on the UI thread and answers its dialogs until it returns.</summary>
    Public Sub RunAnswering(command As Action, Optional pick As Func(Of Form, DialogResult) = Nothing)
        Dim done As New ManualResetEventSlim()
        UiInvoker().BeginInvoke(Sub()
                                    Try
                                        command()
                                    Finally
                                        done.Set()
                                    End Try
                                End Sub)
        Assert.True(WaitFor(Function() done.IsSet, pick:=pick), "command did not return; " & OpenFormsText())
    End Sub

    ''' <summary>A port of 127.0.0.1 that nothing listens on now.</summary>
    Public Function FreePort() As Integer
        Dim free As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        free.Start()
        Dim port = CType(free.LocalEndpoint, Net.IPEndPoint).Port
        free.Stop()
        Return port
    End Function

    ''' <summary>The main window shown, as Main runs it, with the licence check that it starts left unanswered.</summary>
    Public Function MainWindowBehindLicenceCheck() As frmMain
        Root()
        Dim main = ShowOnUi(Function() AsAppForm(New frmMain()))
        Assert.True(WaitFor(Function() Application.OpenForms.Cast(Of Form)().Any(Function(o) o.Modal), answer:=False))
        Return main
    End Function

    ''' <summary>True once something accepts connections on the port of 127.0.0.1.</summary>
    Public Function Listening(port As Integer) As Boolean
        Using c As New Net.Sockets.TcpClient()
            Try
                c.Connect(Net.IPAddress.Loopback, port)
                Return True
            Catch ex As Net.Sockets.SocketException
                Return False
            End Try
        End Using
    End Function

    Public Function WaitFor(cond As Func(Of Boolean), Optional seconds As Integer = 60, Optional answer As Boolean = True, Optional reply As DialogResult = DialogResult.Cancel, Optional pick As Func(Of Form, DialogResult) = Nothing) As Boolean
        Dim deadline = Date.Now.AddSeconds(seconds)
        Do Until cond()
            If Date.Now > deadline Then Return False
            Thread.Sleep(200)
            If Not answer Then Continue Do
            For Each d As Form In Application.OpenForms.Cast(Of Form)().ToList()
                If d.Modal AndAlso d.IsHandleCreated Then
                    d.BeginInvoke(Sub()
                                      If Not d.Modal OrElse d.IsDisposed Then Return
                                      Dim text = d.Text & ": " & String.Join(" ", AllTexts(d))
                                      SyncLock Dialogs
                                          If Not Dialogs.Contains(text) Then Dialogs.Add(text)
                                      End SyncLock
                                      Dim r = If(pick Is Nothing, reply, pick(d))
                                      If r <> DialogResult.None Then d.DialogResult = r
                                  End Sub)
                End If
            Next
        Loop
        Return True
    End Function

    ''' <summary>Closes a window, answering No to the offer to save its changes.</summary>
    Public Sub CloseForm(f As Form)
        If f.IsDisposed OrElse Not f.IsHandleCreated Then Return
        f.BeginInvoke(Sub() f.Close())
        WaitFor(Function() f.IsDisposed OrElse Not f.IsHandleCreated, 30, reply:=DialogResult.No)
    End Sub

    ''' <summary>Waits (30 s) for a window that was not open before the command; fails naming the command.</summary>
    Public Function NewForm(before As List(Of Form), cmd As String) As Form
        Dim f As Form = Nothing
        Assert.True(WaitFor(Function()
                                f = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(o) Not before.Contains(o))
                                Return f IsNot Nothing
                            End Function, 30, answer:=False), cmd & " opened no window; " & OpenFormsText())
        Return f
    End Function

    Public Function OpenFormsText() As String
        Return String.Join(" || ", Application.OpenForms.Cast(Of Form)().Select(Function(o) o.GetType().Name & ":" & o.Text & ":" & String.Join("|", AllTexts(o).Where(Function(x) x <> ""))))
    End Function

    Private Function AllTexts(c As Control) As IEnumerable(Of String)
        Return AllControls(c).Select(Function(x) x.Text)
    End Function

    Public Function AllControls(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function
End Module
