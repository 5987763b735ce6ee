' Keeps a per-application key/value store that survives restarts. In memory it is a
' ConcurrentDictionary; on disk it is serialized and then QuickEncrypt-ed text under
' LocalApplicationData\AlreLor. The dictionary is loaded lazily: each accessor first checks
' whether StateObjects is Nothing and, if so, reads, decrypts and deserializes the file itself.
' SetValue writes the whole dictionary back at once through SaveApplicationState, while
' RemoveValue changes only memory. Read failures mostly fall back to an empty dictionary, but
' several paths rethrow when a debugger is attached.
Namespace Services.RunningApplication
''' <summary>
''' Last resort state object. Use for like application file marketing. Eg. ask if the user wants to buy a product only about 1 every time application runs.
''' </summary>
Public Class SimpleApplicationPersistentState
    Implements IApplicationState
    ''' <summary>
    ''' Supplied by the constructor and used only as the first part of the state file name.
    ''' </summary>
    Dim m_ApplicatioName As String = Nothing
    Sub New(ApplicationName As String)
        m_ApplicatioName = ApplicationName
        ' The path is fixed here, so one instance always reads and writes the same file.
        AppStatePath = GetStateFilePath()
    End Sub
    Private Property AppStatePath As String

    ''' <summary>
    ''' Nothing means the file has not been loaded yet, not that the store is empty; the accessors
    ''' rely on this to decide when to read the disk.
    ''' </summary>
    Private Property StateObjects As Concurrent.ConcurrentDictionary(Of String, Object)

    Private Function GetStateFilePath() As String
        ' E.g. ApplicationName "Badges" with entry assembly "Badges" gives
        ' LocalApplicationData\AlreLor\Badges.Badges.persistentstate. The entry assembly can be
        ' Nothing when managed code is hosted from unmanaged code, hence the fallbacks.
        Dim appDataFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & System.IO.Path.DirectorySeparatorChar & "AlreLor"
        Dim fileName As [String] = m_ApplicatioName
        fileName = fileName + "." + (If(Reflection.Assembly.GetEntryAssembly(), If(Reflection.Assembly.GetExecutingAssembly(), Reflection.Assembly.GetCallingAssembly()))).GetName().Name

        Return System.IO.Path.Combine(appDataFolder, fileName + ".persistentstate")
    End Function


    Public Sub SaveApplicationState() Implements IApplicationState.SaveApplicationState
        Try
            ' With nothing loaded there is nothing to write, so an existing file stays untouched.
            If StateObjects Is Nothing Then
                Return
            End If

            '1. Serialize it to string 
            Dim stateObjectsBytes = Utilities.SerializationHelpers.DumpObject(StateObjects)
            '2. Encrypt it:
            stateObjectsBytes = Cryptography.Symmetric.QuickEncrypt(stateObjectsBytes)
            '3. Save it: 
            System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(AppStatePath))
            ' WriteAllText replaces the file, so each save stores the full dictionary, not just
            ' the changed key.
            System.IO.File.WriteAllText(AppStatePath, stateObjectsBytes)
        Catch ex As Exception
            ' Outside a debugger, save errors are dropped and callers get no sign that the file
            ' was not written.
            If Debugger.IsAttached Then
                Throw
            End If
        End Try
    End Sub
    Public Sub SetValue(key As String, value As Object) Implements IApplicationState.SetValue
        Try
            If StateObjects Is Nothing Then
                '1. Load, decrypt, deserialize
                Dim stateFilePath As String = Me.AppStatePath
                If (IO.File.Exists(stateFilePath)) Then
                    Try
                        Dim stateObjectsBytes = IO.File.ReadAllText(stateFilePath)
                        stateObjectsBytes = Cryptography.Symmetric.QuickDecrypt(stateObjectsBytes)
                        StateObjects = Utilities.SerializationHelpers.CreateObject(GetType(Concurrent.ConcurrentDictionary(Of String, Object)), stateObjectsBytes)
                    Catch
                        If (Debugger.IsAttached) Then
                            Throw
                        End If
                    End Try
                End If
            End If

            If StateObjects Is Nothing Then
                StateObjects = New Concurrent.ConcurrentDictionary(Of String, Object)
            End If
            StateObjects(key) = value
            SaveApplicationState()
        Catch ex As Exception
            ' Any failure ends here and is only logged at debug level, including a rethrow from
            ' the load or the save under a debugger.
            LogHelper.Log.Debug("Unexpected error while saving persistent object.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Never returns Nothing for a missing or Nothing-valued key: a fresh T is created, stored
    ''' through SetValue and so written to disk. For example, the first GetValue(Of List(Of
    ''' String))("recent") on a new machine returns an empty list and creates the state file.
    ''' </summary>
    Public Function GetValue(Of T As New)(key As String) As T Implements IApplicationState.GetValue
        If StateObjects Is Nothing Then
            '1. Load, decrypt, deserialize
            Dim stateFilePath As String = Me.AppStatePath
            If Not (IO.File.Exists(stateFilePath)) Then
                StateObjects = New Concurrent.ConcurrentDictionary(Of String, Object)
            Else
                Try
                    Dim stateObjectsBytes = IO.File.ReadAllText(stateFilePath)
                    stateObjectsBytes = Cryptography.Symmetric.QuickDecrypt(stateObjectsBytes)
                    StateObjects = Utilities.SerializationHelpers.CreateObject(GetType(Concurrent.ConcurrentDictionary(Of String, Object)), stateObjectsBytes)
                Catch
                    If (Debugger.IsAttached) Then
                    End If
                    ' This loader never rethrows; an unreadable file is replaced in memory by an
                    ' empty dictionary, and the next SetValue overwrites it on disk.
                    StateObjects = New Concurrent.ConcurrentDictionary(Of String, Object)
                End Try
            End If
        End If

        Try
            Dim val As T = Nothing
            ' The Object found is converted to T when copied back into val. A value that cannot be
            ' converted throws, is caught below, and a new T is returned without being stored.
            If StateObjects.TryGetValue(key, val) Then
                If val Is Nothing Then
                    val = New T
                    'Save it at once 
                    SetValue(key, val)
                End If
                Return val
            Else
                'not found
                val = New T
                SetValue(key, val)
                Return val
            End If
        Catch
            If (Debugger.IsAttached) Then
            End If
        End Try
        Return New T
    End Function

    ''' <summary>
    ''' This overload never creates or saves anything. When the file is missing or unreadable it
    ''' returns the default and leaves StateObjects Nothing, so the next call reads the disk again.
    ''' </summary>
    Public Function GetValue(Of T)(key As String, defaultValue As T) As T Implements IApplicationState.GetValue
        If StateObjects Is Nothing Then
            '1. Load, decrypt, deserialize
            Dim stateFilePath As String = Me.AppStatePath
            If Not (IO.File.Exists(stateFilePath)) Then
                Return defaultValue
            Else
                Try
                    Dim stateObjectsBytes = IO.File.ReadAllText(stateFilePath)
                    stateObjectsBytes = Cryptography.Symmetric.QuickDecrypt(stateObjectsBytes)
                    StateObjects = Utilities.SerializationHelpers.CreateObject(GetType(Concurrent.ConcurrentDictionary(Of String, Object)), stateObjectsBytes)
                Catch
                    Return defaultValue
                End Try
            End If
        End If

        Try
            Dim val As T = Nothing
            ' A stored value of another type fails the conversion into val and also ends in the
            ' default.
            If StateObjects.TryGetValue(key, val) Then
                Return val
            Else
                Return defaultValue
            End If
        Catch
            If (Debugger.IsAttached) Then
            End If
        End Try
        Return defaultValue
    End Function

    ''' <summary>
    ''' A key stored with the value Nothing returns Nothing, not the default.
    ''' </summary>
    Public Function GetValue(key As String, defaultValue As Object) As Object Implements IApplicationState.GetValue
        Dim ret As Object = Nothing
        If Not TryGetValue(key, ret) Then
            Return defaultValue
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Returns Nothing both for a missing key and for a key stored as Nothing.
    ''' </summary>
    Public Function GetValue(key As String) As Object Implements IApplicationState.GetValue
        Dim ret As Object = Nothing
        If Not TryGetValue(key, ret) Then
            Return Nothing
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Shared loader for the two non-generic GetValue overloads. Under a debugger, load and lookup
    ''' errors rethrow; otherwise a bad file becomes an empty dictionary and a failed lookup returns
    ''' False.
    ''' </summary>
    Private Function TryGetValue(key As String, ByRef val As Object) As Boolean
        If StateObjects Is Nothing Then
            '1. Load, decrypt, deserialize
            Dim stateFilePath As String = Me.AppStatePath
            If Not (IO.File.Exists(stateFilePath)) Then
                StateObjects = New Concurrent.ConcurrentDictionary(Of String, Object)
            Else
                Try
                    Dim stateObjectsBytes = IO.File.ReadAllText(stateFilePath)
                    stateObjectsBytes = Cryptography.Symmetric.QuickDecrypt(stateObjectsBytes)
                    StateObjects = Utilities.SerializationHelpers.CreateObject(GetType(Concurrent.ConcurrentDictionary(Of String, Object)), stateObjectsBytes)
                Catch
                    If (Debugger.IsAttached) Then
                        Throw
                    End If
                    StateObjects = New Concurrent.ConcurrentDictionary(Of String, Object)
                End Try
            End If
        End If

        Try
            Dim v As Object = Nothing
            If StateObjects.TryGetValue(key, v) Then
                val = v
                Return True
            Else
                Return False
            End If
        Catch
            If (Debugger.IsAttached) Then
                Throw
            End If
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Removes the key in memory only; the file keeps it until the next SetValue or
    ''' SaveApplicationState writes the dictionary. A missing key is not an error.
    ''' </summary>
    Public Sub RemoveValue(key As String) Implements IApplicationState.RemoveValue
        If StateObjects Is Nothing Then
            '1. Load, decrypt, deserialize
            Dim stateFilePath As String = Me.AppStatePath
            If Not (IO.File.Exists(stateFilePath)) Then
                StateObjects = New Concurrent.ConcurrentDictionary(Of String, Object)
            Else
                Try
                    Dim stateObjectsBytes = IO.File.ReadAllText(stateFilePath)
                    stateObjectsBytes = Cryptography.Symmetric.QuickDecrypt(stateObjectsBytes)
                    StateObjects = Utilities.SerializationHelpers.CreateObject(GetType(Concurrent.ConcurrentDictionary(Of String, Object)), stateObjectsBytes)
                Catch
                    If (Debugger.IsAttached) Then
                        Throw
                    End If
                    StateObjects = New Concurrent.ConcurrentDictionary(Of String, Object)
                End Try
            End If
        End If

        Try
            Dim v As Object = Nothing
            If StateObjects.TryRemove(key, v) Then
            Else
            End If
        Catch
            If (Debugger.IsAttached) Then
                Throw
            End If
        End Try
    End Sub
End Class
End Namespace
