Imports System.Drawing

Namespace Services.UI
    Partial Public Interface IGlobalImagesCollectionService
        ''' <summary>Two named images drawn as one toolbar button image (the second over the first).</summary>
        Function CombineImagesForToolbarButtons16x16(name1 As String, name2 As String) As Image
        Function CombineImagesForToolbarButtons32x32(name1 As String, name2 As String) As Image
    End Interface
End Namespace
