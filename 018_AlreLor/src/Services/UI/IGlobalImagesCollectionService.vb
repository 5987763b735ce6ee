Imports System.Drawing

Namespace Services.UI 'In interface projects, the pattern is to have all services, structures, enums etc in the same Namespace
''' <summary>
''' Represents a service that provides global images collection for all application forms
''' </summary>
Public Interface IGlobalImagesCollectionService

	''' <summary>
	''' Get small 16x16 image by name
	''' </summary>
	Function GetImage16x16(name As String) As Image

	''' <summary>
	''' Get medium size  32x32 image by name
	''' </summary>
	Function GetImage32x32(name As String) As Image

	''' <summary>
	''' Get svg-based image scaled to target width and height
	''' </summary>
	Function GetSvgImage(name As String, Optional width As Integer = 32, Optional height As Integer = 32) As Image

	''' <summary>
	''' Maps an image name to an image name from the collection or SVG image
	''' </summary>
	Sub MapName(newName As String, name As String)

	''' <summary>
	''' Maps an array of image names to a an image name from the collection or SVG image
	''' </summary>
	Sub MapName(newNames() As String, name As String)

End Interface
End Namespace
