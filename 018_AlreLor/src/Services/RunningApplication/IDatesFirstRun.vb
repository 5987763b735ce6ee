Namespace Services.RunningApplication
''' <summary>
''' Tracks three first-run scopes: installation, current major version and current version. Each
''' date has a matching IsFirstRun flag for the same scope.
''' </summary>
Public Interface IDatesFirstRun
	''' <summary>
	''' First installation run date
	''' </summary>
	''' <remarks></remarks>
	ReadOnly Property DateFirstRun As DateTime

	''' <summary>
	''' First Run Date for last major version
	''' </summary>
	ReadOnly Property DateFirstRunLastMajorVersion As DateTime

	''' <summary>
	''' First Run Date for last version
	''' </summary>
	ReadOnly Property DateFirstRunLastVersion As DateTime

	''' <summary>
	''' True if this is the first run
	''' </summary>
	ReadOnly Property IsFirstRun As Boolean

	''' <summary>
	''' True if this is a first run of latest version after installation
	''' </summary>
	ReadOnly Property IsFirstRunLatestVersion As Boolean

	''' <summary>
	''' True if this is a first run of latest major version after installation
	''' </summary>
	ReadOnly Property IsFirstRunMajorVersion As Boolean

End Interface
End Namespace
