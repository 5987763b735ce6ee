' Extends the dashboard viewer so the host can push query results in as data sources, save and
' restore the layout as an encrypted string, edit the dashboard in a designer, and export it.
' SetDataSet registers tables under the component names LplQueryData1, LplQueryData2 and so on,
' and stores the raw object in m_DataSet. The DataLoading handler later hands that stored object
' back to sources whose name starts with LplQueryData. GetLayoutString and SeLayoutString are a
' round trip through XML, Base64 and Symmetric encryption. Most exports render through a separate
' viewer fixed at 1440 by 900; the clipboard copy and JPEG document export use this control as it
' is.
Imports DevExpress.DashboardWin
Imports DevExpress.DashboardCommon
Imports System.IO
Imports AlreLor.Cryptography
Imports AlreLor.WinForms
Imports DevExpress.XtraPrinting

Partial Public Class DashboardViewerEx

    ''' <summary>
    ''' Holds the object last given to SetDataSet. The DataLoading handler reads it back, so it
    ''' stays set between calls.
    ''' </summary>
    Private m_DataSet As Object

    Public Sub New()
        m_DataSet = Nothing
        ' This constructor loads object data sources safely, like the container overload, which
        ' also turns on the wait form.
        DataSourceOptions.ObjectDataSourceLoadingBehavior = DevExpress.DataAccess.DocumentLoadingBehavior.LoadSafely
    End Sub

    Public Sub New(container As System.ComponentModel.IContainer)
        MyBase.New(container)

        m_DataSet = Nothing

        DataSourceOptions.ObjectDataSourceLoadingBehavior = DevExpress.DataAccess.DocumentLoadingBehavior.LoadSafely

        EnableWaitForm = True

    End Sub

    ''' <summary>
    ''' Turns off DirectX painting on each chart item control as it is created, so charts are drawn
    ''' without DirectX.
    ''' </summary>
    Private Sub dashboardViewer1_DashboardItemControlCreated(sender As Object, e As DevExpress.DashboardWin.DashboardItemControlEventArgs) Handles Me.DashboardItemControlCreated

        If Not (e.ChartControl Is Nothing) Then
            e.ChartControl.UseDirectXPaint = False
        End If

    End Sub


    ''' <summary>
    ''' Shadows the base property so that reads never return Nothing: on first access a blank
    ''' dashboard with its title hidden is created. While IsTrialExpiredProSilent returns True,
    ''' every read replaces the dashboard through ResetDashboard, so callers always get a fresh one
    ''' carrying the notice title.
    ''' </summary>
    Public Shadows ReadOnly Property Dashboard As DevExpress.DashboardCommon.Dashboard
        Get
            If MyBase.Dashboard Is Nothing Then
                Dim newDashboard As New DevExpress.DashboardCommon.Dashboard()
                newDashboard.Title.Visible = False
                MyBase.Dashboard = newDashboard
            End If

            If MyAppSettings.IsTrialExpiredProSilent() Then
                Me.ResetDashboard()
            End If

            Return MyBase.Dashboard
        End Get
    End Property

    Private Sub DashboardViewer1_DataLoading(sender As Object, e As DataLoadingEventArgs) Handles Me.DataLoading

        ' Only sources whose name starts with LplQueryData are served here. A DataSet with at
        ' least one table supplies its first table. Anything else, including a DataSet with no
        ' tables, is passed as it is.
        If e.DataSourceName.StartsWith("LplQueryData") Then

            If (TypeOf m_DataSet Is DataSet) Then
                Dim ds As DataSet = CType(m_DataSet, DataSet)
                If ds?.Tables?.Count > 0 Then
                    e.Data = ds.Tables(0)
                Else
                    e.Data = m_DataSet
                End If
            Else
                e.Data = m_DataSet
            End If

        End If

    End Sub

    ''' <summary>
    ''' Binds datasource to the dashboard and reloads it. Keys are LplQueryData plus a 1-based
    ''' index, so a later call with the same shape updates existing sources in place instead of
    ''' adding duplicates. Sources with a higher index than the new table count are left as they
    ''' were.
    ''' </summary>
    Public Sub SetDataSet(datasource As Object)

        ' On expiry the dashboard is replaced and m_DataSet keeps its previous value.
        If MyAppSettings.IsTrialExpiredProSilent() Then
            Me.ResetDashboard()
            Exit Sub
        End If

        m_DataSet = datasource

        Dim sDataSetProperty As String = "LplQueryData1"

        If TypeOf (m_DataSet) Is DataSet Then
            Dim ds As DataSet = CType(m_DataSet, DataSet)
            Dim iCount As Integer = 1
            For Each dt As DataTable In ds.Tables
                ' Worked example: for tables Orders and an unnamed table, this gives LplQueryData1
                ' named Orders and LplQueryData2 named LplQueryData2.
                sDataSetProperty = $"LplQueryData{iCount}"
                'check first if the data source already exists
                If Dashboard.DataSources(sDataSetProperty) Is Nothing Then
                    Dim ds1 As DevExpress.DashboardCommon.DataSource = New DevExpress.DashboardCommon.DataSource(dt)
                    ds1.ComponentName = sDataSetProperty
                    If String.IsNullOrEmpty(dt.TableName) Then
                        ds1.Name = sDataSetProperty
                    Else
                        ds1.Name = dt.TableName
                    End If
                    Dashboard.DataSources.Add(ds1)
                Else
                    ' For an existing source, its data and display name are swapped, and the key
                    ' used for the lookup stays the same.
                    Dashboard.DataSources(sDataSetProperty).Data = dt
                    If String.IsNullOrEmpty(dt.TableName) Then
                        Dashboard.DataSources(sDataSetProperty).Name = sDataSetProperty
                    Else
                        Dashboard.DataSources(sDataSetProperty).Name = dt.TableName
                    End If
                End If

                iCount += 1
            Next
        ElseIf (TypeOf m_DataSet Is DataTable) Then
            ' A single DataTable is treated like a one-table DataSet, so it always maps to
            ' LplQueryData1.
            Dim iCount As Integer = 1
            Dim dt As DataTable = CType(m_DataSet, DataTable)
            sDataSetProperty = $"LplQueryData{iCount}"

            'check first if the data source already exists
            If Dashboard.DataSources(sDataSetProperty) Is Nothing Then
                Dim ds1 As DevExpress.DashboardCommon.DataSource = New DevExpress.DashboardCommon.DataSource(dt)
                ds1.ComponentName = sDataSetProperty
                If String.IsNullOrEmpty(dt.TableName) Then
                    ds1.Name = sDataSetProperty
                Else
                    ds1.Name = dt.TableName
                End If
                Dashboard.DataSources.Add(ds1)
            Else
                Dashboard.DataSources(sDataSetProperty).Data = dt
                If String.IsNullOrEmpty(dt.TableName) Then
                    Dashboard.DataSources(sDataSetProperty).Name = sDataSetProperty
                Else
                    Dashboard.DataSources(sDataSetProperty).Name = dt.TableName
                End If
            End If
            iCount += 1
        Else
            'this handles anything that is not a DataSet or DataTable
            If Dashboard.DataSources(sDataSetProperty) Is Nothing Then
                ' Any other object is keyed and named LplQueryData1, the default set above.
                Dim ds1 As New DevExpress.DashboardCommon.DataSource(m_DataSet)
                ds1.Name = sDataSetProperty
                ds1.ComponentName = sDataSetProperty
                Dashboard.DataSources.Add(ds1)
                ds1.Data = m_DataSet
            Else
                Dashboard.DataSources(sDataSetProperty).Data = m_DataSet
            End If
        End If


        'this is for all...
        If Dashboard?.DataSources IsNot Nothing Then
            Me.ReloadData()
        End If

    End Sub

    ''' <summary>
    ''' Saves the dashboard as XML into memory, Base64-encodes the bytes and encrypts that text with
    ''' Symmetric.QuickEncrypt. SeLayoutString undoes these steps in reverse order.
    ''' </summary>
    Public Function GetLayoutString() As String
        Dim sLayoutData As String = ""

        Using ms As System.IO.MemoryStream = New MemoryStream()
            Dashboard.SaveToXml(ms)
            sLayoutData = System.Convert.ToBase64String(ms.ToArray)
        End Using

        sLayoutData = Symmetric.QuickEncrypt(sLayoutData)

        Return sLayoutData
    End Function

    ''' <summary>
    ''' Restores a layout made by GetLayoutString. A decrypt failure is only shown when a debugger
    ''' is attached, and processing then continues with the input as given. An empty or Nothing
    ''' result ends the call quietly. Any later failure, such as bad Base64 or XML, goes to the
    ''' application exception handler.
    ''' </summary>
    Public Sub SeLayoutString(layoutData As String)
        Try

            Try
                layoutData = Symmetric.QuickDecrypt(layoutData)
            Catch ex As Exception
                If System.Diagnostics.Debugger.IsAttached() Then
                    GlobalAppProperties.MessageBoxes.ShowWarning("DEBUG MODE Error In SeLayoutString  " + ex.ToString(), "")
                End If
            End Try

            If layoutData Is Nothing OrElse layoutData = "" Then
                Exit Sub
            End If

            Using ms As MemoryStream = New MemoryStream(System.Convert.FromBase64String(layoutData))
                ' Loading goes through the shadowing Dashboard property, so a blank dashboard is
                ' created first if none exists.
                Me.Dashboard.LoadFromXml(ms)
                ms.Seek(0, SeekOrigin.Begin)
            End Using

            MyBase.Refresh()

        Catch ex As Exception
            GlobalAppProperties.ExceptionHandler.HandleAppException(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Edits a copy, so cancelling leaves the shown dashboard untouched. Returns True only when the
    ''' dialog ends with Yes and the form's SaveDashboard flag is set. The edited dashboard is
    ''' copied again because both MyDashboard and the form are disposed when the Using blocks end.
    ''' </summary>
    Public Function RunDesigner() As Boolean

        Using MyDashboard As DevExpress.DashboardCommon.Dashboard = Me.CreateCopy(Me.Dashboard)
            Using frm As New frmDashboardEdit(MyDashboard)
                frm.WindowState = FormWindowState.Maximized
                Dim dlgRes As System.Windows.Forms.DialogResult = HelpersUI.ShowDialog(frm)
                If dlgRes = DialogResult.Yes Then
                    If frm.SaveDashboard Then
                        'if we asked to save dashboard changes then we must see the effects of that save...
                        MyBase.Dashboard = Me.CreateCopy(frm?.Dashboard)
                        Me.Refresh()
                        Return True
                    End If
                End If
            End Using
        End Using

        Return False

    End Function

    ''' <summary>
    ''' Disposes the current base dashboard if there is one. The reference is not cleared.
    ''' </summary>
    Private Sub DisposeDashboard()

        Dim dash As DevExpress.DashboardCommon.Dashboard = MyBase.Dashboard

        If dash IsNot Nothing Then
            dash.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Does nothing after trial expiry or when the dashboard has no data sources. Otherwise it
    ''' renders this control at its current size as one PNG in memory.
    ''' </summary>
    Public Sub CopyDashboardToClipboard()

        If MyAppSettings.IsTrialExpired() Then
            Exit Sub
        End If

        If Me.Dashboard?.DataSources?.Count <= 0 Then
            Exit Sub
        End If

        Using ms As System.IO.MemoryStream = New MemoryStream()
            Dim ieo As DevExpress.XtraPrinting.ImageExportOptions = New ImageExportOptions(System.Drawing.Imaging.ImageFormat.Png)
            ieo.ExportMode = ImageExportMode.SingleFile
            MyBase.ExportToImage(ms, ieo)
            ' The stream is rewound after export so that the Bitmap reads from the first byte.
            ms.Seek(0, SeekOrigin.Begin)
            Using bmp As Bitmap = New Bitmap(ms)
                Clipboard.SetImage(bmp)
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Renders the dashboard through a hidden 1440 by 900 viewer into an EMF stream and returns it
    ''' as a Metafile. Returns Nothing when there are no data sources. The returned image is not
    ''' disposed here.
    ''' </summary>
    Public Function GetImage() As Image

        If Me.Dashboard?.DataSources?.Count <= 0 Then
            Return Nothing
        End If

        Using dv As New DevExpress.DashboardWin.DashboardViewer
            dv.Dashboard = Me.Dashboard
            dv.Size = New Size(1440, 900)
            Using ms As System.IO.MemoryStream = New MemoryStream()
                Dim ieo As DevExpress.XtraPrinting.ImageExportOptions = New ImageExportOptions(System.Drawing.Imaging.ImageFormat.Emf)
                ieo.ExportMode = ImageExportMode.SingleFile
                dv.ExportToImage(ms, ieo)
                ms.Seek(0, SeekOrigin.Begin)
                Dim img As New System.Drawing.Imaging.Metafile(ms)
                Return img
            End Using
        End Using

    End Function

    ''' <summary>
    ''' Exports to JPEG when fname ends with .jpg, ignoring case, and to PDF for any other name. The
    ''' save dialog appears only when bShowFileDialog is True and the session is interactive, and a
    ''' cancelled dialog ends the call. The Pro trial check runs only after the dialog.
    ''' </summary>
    Public Sub ExportDocument(Optional ByVal fname As String = "", Optional ByVal bShowFileDialog As Boolean = False)
        Dim bProvidedFname As Boolean = False
        If bShowFileDialog Then
            If UserInteractive Then

                Dim RetVal As String = ServiceProviders.Instance.GetProvider(Of Services.UI.ICommonDialogsService).ShowSaveFile(fname, "Portable Document Format (*.pdf)|*.pdf|Jpeg Image (*.jpg)|*.jpg|All files (*.*)|*.*", Nothing, 0)

                If RetVal Is Nothing Then
                    Exit Sub
                End If
                fname = RetVal
                bProvidedFname = True
            End If

        End If

        If MyAppSettings.IsTrialExpiredPro() Then
            Exit Sub
        End If

        GlobalProperties.AppForms.StatusBarText = "Saving results file " & fname

        If fname.ToLower.EndsWith(".jpg") Then
            Dim jpgOptions As DevExpress.XtraPrinting.ImageExportOptions = New ImageExportOptions(System.Drawing.Imaging.ImageFormat.Jpeg)
            MyBase.ExportToImage(fname, jpgOptions)
        Else
            Dim options As PdfExportOptions = New PdfExportOptions()
            ' The PDF title is the file name without its folder. Embedded images are not converted
            ' to JPEG, so they keep their own encoding.
            options.DocumentOptions.Title = System.IO.Path.GetFileName(fname)
            options.DocumentOptions.Author = "Log Parser Lizard - AlreLor (www.alrelor.example)"
            options.DocumentOptions.Application = "Log Parser Lizard"
            options.ConvertImagesToJpeg = False

            Using dv As New DevExpress.DashboardWin.DashboardViewer
                dv.Dashboard = Me.Dashboard
                dv.Size = New Size(1440, 900)
                dv.ExportToPdf(fname, options)
            End Using
        End If

        HelpersUI.ReportFileSaved(fname)

    End Sub

    ''' <summary>
    ''' Chooses the format by extension: .wmf and .emf give vector files, and anything else is
    ''' written as JPEG. Unlike ExportDocument, the dialog opens in the user's Pictures folder, and
    ''' the call checks IsTrialExpired rather than the Pro variant.
    ''' </summary>
    Public Sub ExportImage(Optional ByVal fname As String = "", Optional ByVal bShowFileDialog As Boolean = False)

        If bShowFileDialog Then
            If UserInteractive Then
                Dim RetVal As String = ServiceProviders.Instance.GetProvider(Of Services.UI.ICommonDialogsService).ShowSaveFile(fname, "JPEG pictures (*.jpg)|*.jpg|WMF vector image (*.wmf)|*.wmf|EMF vector image (*.emf)|*.emf", My.Computer.FileSystem.SpecialDirectories.MyPictures, 0)
                If Not (RetVal Is Nothing) Then
                    fname = RetVal
                Else
                    Exit Sub
                End If
            End If
        End If

        If MyAppSettings.IsTrialExpired() Then
            Exit Sub
        End If

        GlobalProperties.AppForms.StatusBarText = "Saving file..."

        Using dv As New DevExpress.DashboardWin.DashboardViewer
            dv.Dashboard = Me.Dashboard
            dv.Size = New Size(1440, 900)
            Dim ieo As DevExpress.XtraPrinting.ImageExportOptions = New ImageExportOptions()
            ieo.ExportMode = ImageExportMode.SingleFile
            If fname.ToLower.EndsWith(".wmf") Then
                ieo.Format = System.Drawing.Imaging.ImageFormat.Wmf
                dv.ExportToImage(fname, ieo)
            ElseIf fname.ToLower.EndsWith(".emf") Then
                ieo.Format = System.Drawing.Imaging.ImageFormat.Emf
                dv.ExportToImage(fname, ieo)
            Else
                ieo.Format = System.Drawing.Imaging.ImageFormat.Jpeg
                dv.ExportToImage(fname, ieo)
            End If

        End Using

        HelpersUI.ReportFileSaved(fname)

    End Sub

    ''' <summary>
    ''' Replaces the base dashboard with a new empty one whose title stays visible. After trial
    ''' expiry that title carries the notice text.
    ''' </summary>
    Public Sub ResetDashboard()

        Dim dash As New DevExpress.DashboardCommon.Dashboard
        MyBase.Dashboard = dash

        If MyAppSettings.IsTrialExpiredProSilent Then
            MyBase.Dashboard.Title.Text = "Your evaluation period Is over. Dashboard View Is available only in LPL PRO. Please go to www.alrelor.example to buy Or upgrade."
        End If

    End Sub

    ''' <summary>
    ''' Supplies SQL connection parameters by connection name from the shared storage service, and
    ''' leaves e unchanged when the name is not stored.
    ''' </summary>
    Private Sub DashboardViewerEx_ConfigureDataConnection(sender As Object, e As DashboardConfigureDataConnectionEventArgs) Handles MyBase.ConfigureDataConnection
        ' the code from here: https://docs.devexpress.com/Dashboard/116296/windows-forms-web-forms-and-mvc-extensions/windows-forms-dashboard/connection-strings-for-windows-forms-dashboard

        If XtraDataSources.XtraDataSourcesHelpers.DefaultConnectionStorageService.Contains(e.ConnectionName) Then
            For Each connection As DevExpress.DataAccess.Sql.SqlDataConnection In XtraDataSources.XtraDataSourcesHelpers.DefaultConnectionStorageService.GetConnections()
                ' Names are compared ignoring case; if several match, the last one wins.
                If String.Equals(connection.Name, e.ConnectionName, StringComparison.OrdinalIgnoreCase) Then
                    e.ConnectionParameters = connection.CreateDataConnectionParameters()
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Sends a failed connection to the application exception handler. It then marks the event
    ''' handled and cancelled, so the viewer's own error handling is skipped and the load stops.
    ''' </summary>
    Private Sub DashboardViewerEx_ConnectionError(sender As Object, e As DashboardConnectionErrorEventArgs) Handles MyBase.ConnectionError

        Dim msg As String = String.Format("Dashboard Error: failed to connect to the external data source '{0}'. Please edit the data sources connection in the Dashboard Designer.", e.ConnectionName)
        GlobalAppProperties.ExceptionHandler.HandleAppException(msg, e.Exception)
        e.Handled = True
        e.Cancel = True

    End Sub

End Class
