Imports AlreLor.RunningApplication

Namespace Services.RunningApplication
''' <summary>
''' Version is exposed both as integers and as strings, and implementations must keep them
''' consistent: Major 1, Minor 2, Patch 0 gives "1.2.0". Only DebugMode, UserDocsFolder and
''' CommandLine are writable here. Every other member is read-only to consumers of this contract.
''' </summary>
Public Interface IAppContext

    ''' <summary>
    ''' Major version of the application
    ''' </summary>
    ReadOnly Property ApplicationVersionMajor As Integer

    ''' <summary>
    ''' Minor version of the application
    ''' </summary>
    ReadOnly Property ApplicationVersionMinor As Integer

    ''' <summary>
    ''' Patch version of the application
    ''' </summary>
    ReadOnly Property ApplicationVersionPatch As Integer

    ''' <summary>
    ''' Application name and version number
    ''' </summary>
    ''' <returns></returns>
    ReadOnly Property ApplicationNameAndVersion As String

    ''' <summary>
    ''' If True application is in debug mode
    ''' </summary>
    Property DebugMode As Boolean

    ''' <summary>
    ''' Application version in format Major.Minor.Patch (ex: "1.2.0")
    ''' </summary>
    ''' <remarks></remarks>
    ReadOnly Property ApplicationVersion As String

    ''' <summary>
    ''' Application version in short form ( major/minor )
    ''' </summary>
    ''' <remarks></remarks>
    ReadOnly Property ApplicationVersionShort As String

    ''' <summary>
    ''' Application name
    ''' </summary>
    ''' <remarks></remarks>
    ReadOnly Property ApplicationName As String

    ''' <summary>
    ''' Application code name
    ''' </summary>
    ''' <remarks></remarks>
    ReadOnly Property ApplicationCodeName As String

    ''' <summary>
    ''' User docs folder (ex: "C:\Users\UserName\Documents\xAppX")
    ''' </summary>
    ''' <remarks></remarks>
    Property UserDocsFolder As String
    ''' <summary>
    ''' Command line arguments
    ''' </summary>
    ''' <remarks></remarks>
	Property CommandLine As CommandLineArguments
	Property Extensions As IAppContextEx
End Interface
End Namespace
