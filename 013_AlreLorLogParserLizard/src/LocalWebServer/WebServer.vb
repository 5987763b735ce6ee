Imports System.ComponentModel
Imports System.Net
Imports System.Net.Sockets
Imports AlreLor.Serialization
Imports Microsoft.Win32.TaskScheduler
Imports uhttpsharp
Imports uhttpsharp.Handlers
Imports uhttpsharp.Handlers.Compression
Imports uhttpsharp.Handlers.Compression.ICompressor
Imports uhttpsharp.Listeners
Imports YAXLib

Namespace LocalWebServer
    Public Class WebServer
        Implements IDisposable

        ''' <summary>
        ''' Loads the shared instance lazily from the application state under the
        ''' "LplWebServerSettings" key, passing a fresh default instance as the fallback value; if
        ''' getting the provider or reading the value throws, the exception is discarded and a
        ''' default instance is returned instead.
        ''' </summary>
        Private Shared Property m_WebServer As New Lazy(Of WebServer)(Function()
                                                                          Try
                                                                              Dim appState = ServiceProviders.Instance.GetProvider(Of AlreLor.Services.RunningApplication.IApplicationState)()
                                                                              Return appState.GetValue("LplWebServerSettings", New WebServer)
                                                                          Catch ex As Exception
                                                                          End Try
                                                                          Return New WebServer

                                                                      End Function)
        ''' <summary>
        ''' Sets the same defaults that the DefaultValue attributes declare. Realm has no such
        ''' attribute because its default is the application name, which is read at runtime.
        ''' </summary>
        Public Sub New()
            ServerPortHTTP = WebServerPort_HTTP_DefaultValue
            ServerPortHTTPS = WebServerPort_HTTPS_DefaultValue
            UseHTTPS = False
            StartServerOnProgramStarts = False
            RootFolderPath = ""
            BasicAuthentication = False
            Realm = GlobalAppProperties.AppContext.ApplicationName
            UserName = "admin"
            UserPassword = "admin"
            AllowedGroups = ""
        End Sub

        ''' <summary>
        ''' Stores this whole object under the key that the lazy loader reads, so the next process
        ''' start gets these settings back. Members marked YAXDontSerialize, such as the runtime
        ''' server state, are left out. A failure is passed to the debug exception handler and is
        ''' not rethrown.
        ''' </summary>
        Public Sub SaveSettings()
            Try
                Dim appState = ServiceProviders.Instance.GetProvider(Of AlreLor.Services.RunningApplication.IApplicationState)()
                appState.SetValue("LplWebServerSettings", Me)
            Catch ex As Exception
                GlobalAppProperties.ExceptionHandler.HandleDebugException(ex)
            End Try
        End Sub

        ''' <summary>
        ''' The first access runs the lazy loader, and every later access returns that same object.
        ''' StartServer reads its settings from this object, so edits made here take effect only on
        ''' the next start.
        ''' </summary>
        <YAXDontSerialize()>
        Public Shared ReadOnly Property Instance() As WebServer
            Get
                Return m_WebServer.Value
            End Get
        End Property

        ''' <summary>
        ''' Only removes the stored value. The already created Instance keeps its current property
        ''' values, so defaults appear only after the next load, or after this object is saved
        ''' again.
        ''' </summary>
        Public Sub ResetDefaults()
            Dim appState = ServiceProviders.Instance.GetProvider(Of AlreLor.Services.RunningApplication.IApplicationState)()
            appState.RemoveValue("LplWebServerSettings")
        End Sub

#Region " Interface "
        ''' <summary>
        ''' True from the moment StartServer creates the server until StopServer or Dispose clears
        ''' it. A failed start calls StopServer, so it does not stay True after an error.
        ''' </summary>
        <Category("Server Info")>
        <Description("Indicates whether the server is active.")>
        <YAXDontSerialize()>
        Public ReadOnly Property IsActive() As Boolean
            Get
                Return m_httpServer IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Nothing until the first StartServer call. StopServer does not clear it, so after a stop
        ''' it still holds the last address that was found.
        ''' </summary>
        <Category("Server Info")>
        <Description("Your IP address, or 127.0.0.1.")>
        <YAXDontSerialize()>
        Public ReadOnly Property LocalIP As IPAddress
            Get
                Return m_IpAddr
            End Get
        End Property

        <Category("Server Info")>
        <Description("URL used to access the web application over HTTP.")>
        <YAXDontSerialize()>
        Public ReadOnly Property HttpURL() As String
            Get
                If m_IpAddr Is Nothing OrElse m_httpServer Is Nothing Then Return Nothing
                Return "http://" & (m_IpAddr?.ToString) & ":" & ServerPortHTTP & "/"
            End Get
        End Property

        <Category("Server Info")>
        <Description("URL used to access the web application over HTTPS (if enabled).")>
        <YAXDontSerialize()>
        Public ReadOnly Property HttpsURL() As String
            Get
                If m_IpAddr Is Nothing OrElse m_httpServer Is Nothing Then Return Nothing
                ' Ignores UseHTTPS, so it returns a URL even when no HTTPS listener was
                ' registered. StartServer checks UseHTTPS itself before logging it.
                Return "https://" & (m_IpAddr?.ToString) & ":" & ServerPortHTTPS & "/"
            End Get
        End Property
#End Region

#Region " Settings "
        ''' <summary>
        ''' These constants feed both the constructor and the DefaultValue attributes, so the
        ''' property grid's reset and the serializer agree on the defaults.
        ''' </summary>
        Const WebServerPort_HTTP_DefaultValue = 8088
        Const WebServerPort_HTTPS_DefaultValue = 4043

        <Category("Server")>
        <Description("HTTP listener port.")>
        <DefaultValue(WebServerPort_HTTP_DefaultValue)>
        Public Property ServerPortHTTP As Integer

        <Category("Server")>
        <Description("HTTPS listener port.")>
        <DefaultValue(WebServerPort_HTTPS_DefaultValue)>
        Public Property ServerPortHTTPS As Integer

        <Category("Server")>
        <Description("Uses a built-in certificate to enable HTTPS. Note that this certificate is not issued by a trusted CA.")>
        <DefaultValue(False)>
        Public Property UseHTTPS As Boolean

        <Category("Server")>
        <Description("Automatically starts the server when the program starts.")>
        <DefaultValue(False)>
        Public Property StartServerOnProgramStarts As Boolean

        <Category("Server")>
        <Description("Leave empty to use the default. Otherwise, this folder will be used as the root folder for web services.")>
        <DefaultValue("")>
        Public Property RootFolderPath As String

        <Category("Authentication")>
        <Description("Uses basic authentication to protect access with a username and password. Note that credentials are sent unencrypted over HTTP.")>
        <DefaultValue(False)>
        Public Property BasicAuthentication As Boolean

        <Category("Authentication")>
        <Description("Basic authentication realm.")>
        Public Property Realm As String

        ''' <summary>
        ''' Stored through the YAXLibEncrypted custom serializer instead of as plain text in the
        ''' settings.
        ''' </summary>
        <Category("Authentication")>
        <Description("Basic authentication username.")>
        <DefaultValue("admin")>
        <YAXCustomSerializer(GetType(YAXLibEncrypted))>
        Public Property UserName As String

        ''' <summary>
        ''' Passed to BasicAuthenticationHandler only when the server starts, so a changed password
        ''' needs a restart.
        ''' </summary>
        <Category("Authentication")>
        <PasswordPropertyText(True)>
        <Description("Basic authentication password. Default credentials: admin/admin.")>
        <DefaultValue("admin")>
        <YAXCustomSerializer(GetType(YAXLibEncrypted))>
        Public Property UserPassword As String

        ''' <summary>
        ''' Passed unparsed to QueryApiHandler, which is responsible for splitting the
        ''' comma-separated IDs.
        ''' </summary>
        <Description("Allows access only to groups with these IDs (see GroupIDs in the response). Multiple groups can be separated by commas.")>
        <DefaultValue("")>
        Public Property AllowedGroups As String

#End Region


        ''' <summary>
        ''' All three fields are set together in StartServer and cleared together in StopServer. A
        ''' null server is what marks the server as stopped.
        ''' </summary>
        Private m_httpServer As HttpServer = Nothing
        Private m_httpListener As TcpListener = Nothing
        Private m_httpsListener As TcpListener = Nothing

        ''' <summary>
        ''' Each step is null-conditional, so this also works when nothing is running, for example
        ''' from StartServer's error path. The listeners are stopped before the server is disposed.
        ''' The "stopped" message is logged either way.
        ''' </summary>
        Public Sub StopServer()
            m_httpListener?.Stop()
            m_httpsListener?.Stop()
            m_httpServer?.Dispose()
            m_httpServer = Nothing
            m_httpListener = Nothing
            m_httpsListener = Nothing
            GlobalAppProperties.Logger.Info("WebServer is stopped", Nothing)
        End Sub

        Private m_IpAddr As System.Net.IPAddress = Nothing

        ''' <summary>
        ''' Picks the IPv4 address that the OS would use for outbound traffic. Connecting a UDP
        ''' socket sends no packet, but it makes the OS choose a route and a local endpoint. If no
        ''' IPEndPoint comes back, the result stays loopback. An exception from Connect propagates
        ''' to StartServer.
        ''' </summary>
        Private Shared Function LocalMachineIpAddress() As IPAddress
            LocalMachineIpAddress = IPAddress.Loopback
            Dim ipEnd As System.Net.IPEndPoint = Nothing
            Using socket = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.IP)
                socket.Connect(MyAppSettings.WebServerProbeAddress, 65530)

                If TypeOf socket.LocalEndPoint Is System.Net.IPEndPoint Then
                    ipEnd = CType(socket.LocalEndPoint, System.Net.IPEndPoint)
                    LocalMachineIpAddress = ipEnd.Address
                End If
            End Using
        End Function

        ''' <summary>
        ''' Returns True only when this call creates and starts a new server. If a server is already
        ''' running, it does nothing and returns False. Any exception tears down the partial setup,
        ''' reports the error and returns False.
        ''' </summary>
        Public Function StartServer() As Boolean
            Try
                GlobalAppProperties.Logger.Info("Web server starting.", Nothing)
                If m_httpServer Is Nothing Then
                    ' The server field is assigned before anything else can fail, so StopServer in
                    ' the catch block can dispose a partly built server.
                    m_httpServer = New HttpServer(New uhttpsharp.RequestProviders.HttpRequestProvider(), Nothing)
                    m_IpAddr = LocalMachineIpAddress()
                    ' Both listeners bind to the detected address, not to all interfaces. The
                    ' HTTPS listener is created even when UseHTTPS is off, but it is only
                    ' registered below.
                    m_httpListener = New TcpListener(m_IpAddr, ServerPortHTTP)
                    m_httpsListener = New TcpListener(m_IpAddr, ServerPortHTTPS)

                    m_httpServer.Use(New TcpListenerAdapter(m_httpListener))

                    If UseHTTPS Then
                        ' The certificate is read from a resource embedded in the entry assembly.
                        Dim fileBytes = Helpers.ReadAllBytes(Helpers.GetEntryAssemblyResourceStream("SslCert_localhost.alrelor.com.pfx"))
                        ' Exported certificate from IIS with password used to export to create the certificate object
                        Dim certificat = New System.Security.Cryptography.X509Certificates.X509Certificate2(fileBytes, "<CERTIFICATE_PASSWORD>")
                        m_httpServer.Use(New ListenerSslDecorator(New TcpListenerAdapter(m_httpsListener), certificat))
                    End If

                    ' Handlers are registered in chain order, so authentication comes ahead of
                    ' compression, file serving and the query API. ErrorHandler goes last and
                    ' catches requests that no earlier handler served.
                    If BasicAuthentication Then
                        m_httpServer.Use(New BasicAuthenticationHandler(Realm, UserName, UserPassword))
                    End If
                    m_httpServer.Use(New CompressionHandler(DeflateCompressor.Default, GZipCompressor.Default))
                    m_httpServer.Use(New WebExceptionHandler())
                    ' A blank or whitespace-only setting means the default web root is used.
                    ' HttpRootDirectory is shared by FileHandler, so it applies to every
                    ' FileHandler, not just the one created here.
                    If String.IsNullOrWhiteSpace(RootFolderPath) Then
                        If Diagnostics.Debugger.IsAttached Then
                            ' When a debugger is attached, a fixed development folder is served
                            ' instead of the installed one.
                            FileHandler.HttpRootDirectory = "C:\Visual Studio Projects\lpl6\IIS Log Parser\ProgramData\WebApp\"
                        Else
                            ' The default web root is ProgramData\WebApp under the folder that
                            ' holds the executable.
                            FileHandler.HttpRootDirectory = IO.Path.Combine(IO.Path.GetDirectoryName(Windows.Forms.Application.ExecutablePath), "ProgramData\WebApp\")
                        End If
                    Else
                        FileHandler.HttpRootDirectory = RootFolderPath
                    End If
                    m_httpServer.Use(New FileHandler())

                    m_httpServer.Use(New QueryApiHandler(AllowedGroups))
                    m_httpServer.Use(New ErrorHandler())

                    m_httpServer.Start()
                    ' Logged after Start, when both the server and the address are set, so HttpURL
                    ' is not Nothing here.
                    GlobalAppProperties.Logger.Info($"Web server started successfully: HTTP: {HttpURL}  HTTPS: {If(UseHTTPS, HttpsURL, "none")}. {If(BasicAuthentication, "Basic authentication is used", "")}", Nothing)
                    Return True
                End If

            Catch ex As Exception
                ' Clears all three fields so IsActive reads False and a later StartServer can try
                ' again from scratch.
                StopServer()
                GlobalAppProperties.ExceptionHandler.HandleAppException("Error starting the web server: " & ex.Message, ex)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Makes Dispose run its cleanup only once.
        ''' </summary>
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Unlike StopServer, this disposes only the server: it does not stop the listeners
            ' directly, clear their fields or write a log entry.
            If Not Me.disposedValue Then
                If disposing Then
                    m_httpServer?.Dispose()
                    m_httpServer = Nothing
                End If
                Me.disposedValue = True
            End If
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
    End Class

End Namespace
