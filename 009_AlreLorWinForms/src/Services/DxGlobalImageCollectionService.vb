' Serves icons by name at 16x16, at 32x32 or as SVG, and can merge two icons into one toolbar
' image. Every lookup passes through GetSafeImageName first, so aliases in CommonReplacements
' apply to all of them, including aliases added at runtime through MapName. Each size has its own
' mutex, so 16x16 and 32x32 lookups do not wait on each other, while concurrent lookups of the
' same size are serialized. A 16x16 or 32x32 lookup that cannot take its mutex within 100 ms
' returns Nothing. SVG images are colored with the current skin palette.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Threading
Imports DevExpress.Images
Imports DevExpress.Utils.Design
Imports AlreLor.Services.UI
Imports AlreLor.Extensions
Imports DevExpress.Utils.Svg
Imports AlreLor.Imageing
Imports AlreLor.Images

Namespace Services
    ''' <summary>
    ''' Resolves icon names. A name is cleaned and mapped through aliases, then looked up in the
    ''' AlreLor cache when enabled and then in the DevExpress cache, trying several image types.
    ''' </summary>
    Public Class DxGlobalImageCollectionService
        Implements AlreLor.Services.UI.IGlobalImagesCollectionService

        ' Prorties
        Public Property DefaultImageType As ImageType = ImageType.Colored

        Public Property DefaultImageSize As ImageSize = ImageSize.Size32x32

        ''' <summary>
        ''' When False, the AlreLor cache is skipped entirely and only DevExpress images are used.
        ''' </summary>
        Public Property UseAlreLorImages As Boolean = False

        ''' <summary>
        ''' Maps a requested name to the name actually looked up. The constructor builds it with a
        ''' case-insensitive comparer. Assigning a dictionary without that comparer makes lookups
        ''' case-sensitive, and assigning Nothing makes every lookup throw.
        ''' </summary>
        Public Property CommonReplacements As Dictionary(Of String, String) = Nothing

        Public Sub New()
            ' Add throws on a duplicate key, and keys are compared ignoring case, so each alias
            ' below must be unique in that sense. MapName uses the indexer and overwrites instead.
            CommonReplacements = New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)

            CommonReplacements.Add("PrintPreview", "print")
            ' Aliases are applied once, not chained: 'printpreviewcustom' becomes 'printpreview'
            ' and is not mapped further to 'print', even though 'PrintPreview' is itself a key.
            CommonReplacements.Add("printpreviewcustom", "printpreview")
            CommonReplacements.Add("SendMail", "Send")
            CommonReplacements.Add("folder", "open")
            CommonReplacements.Add("Share", "Publish")
            CommonReplacements.Add("ShareResults", "Publish")
            CommonReplacements.Add("Options", "PageSetup")
            CommonReplacements.Add("FindAndReplace", "Find")
            CommonReplacements.Add("Run", "Next")
            CommonReplacements.Add("IncreaseLineIndent", "IndentIncrease")
            CommonReplacements.Add("DecreaseLineIndent", "IndentDecrease")
            CommonReplacements.Add("Rename", "RenameDataSource")

            CommonReplacements.Add("success", "IconSetSymbolsCircled3")
            CommonReplacements.Add("grid", "table")
            CommonReplacements.Add("dashboard", "PreviewChart")
            CommonReplacements.Add("image", "picture")
            CommonReplacements.Add("OK", "Apply")
            CommonReplacements.Add("Help", "Question")
            CommonReplacements.Add("DashboardHelp", "Question")
            CommonReplacements.Add("Reload", "reset")
            CommonReplacements.Add("Exit", "close")
            CommonReplacements.Add("SaveAsHtml", "ExportToHtml")
            CommonReplacements.Add("SaveAsPlainText", "ExportToTXT")
            CommonReplacements.Add("SaveAsDoc", "ExportToDOC")
            CommonReplacements.Add("SaveAsXLSX", "ExportToXLSX")
            CommonReplacements.Add("SaveAsXLS", "ExportToXLS")
            CommonReplacements.Add("SaveAsPDF", "ExportToPDF")
            CommonReplacements.Add("SaveAsMHT", "ExportToMHT")
            CommonReplacements.Add("SaveAsCSV", "ExportToCSV")
            CommonReplacements.Add("SaveAsEPUB", "ExportToEPUB")
            CommonReplacements.Add("SaveAsIMG", "ExportToIMG")
            CommonReplacements.Add("SaveAsODT", "ExportToODT")
            CommonReplacements.Add("SaveAsXML", "ExportToXML")
            CommonReplacements.Add("SaveAsXPS", "ExportToXPS")

            CommonReplacements.Add("Bookmark", "Actions_Bookmark")
            ' Targets that contain a backslash are returned as they are, because the result of the
            ' alias lookup is not cleaned again.
            CommonReplacements.Add("ClearBookmarks", "Reports\None")
            CommonReplacements.Add("PreviousBookmark", "Navigation\Previous")
            CommonReplacements.Add("NextBookmark", "Navigation\Next")
        End Sub

        Protected Overridable Function GetSafeImageName(name As String) As String
            ' Backslashes are swapped for a placeholder before RemoveSpecialCharactersAndSpaces
            ' and restored afterwards, so a name like 'Navigation\Next' keeps its separator. The
            ' alias lookup runs on the cleaned name, so a key matches only a name that is already
            ' in cleaned form.
            Dim result As String = name.Replace("\", "__DASH__DASH__").RemoveSpecialCharactersAndSpaces.Replace("__DASH__DASH__", "\")

            If CommonReplacements.ContainsKey(result) Then
                result = CommonReplacements(result)
            End If

            Return result
        End Function

        ''' <summary>
        ''' Both icons are fetched at 16x16. A name that does not resolve raises
        ''' ArgumentNullException naming image1 or image2, and so does a mutex timeout.
        ''' </summary>
        Public Function CombineImagesForToolbarButtons16x16(name1 As String, name2 As String) As Image Implements IGlobalImagesCollectionService.CombineImagesForToolbarButtons16x16
            Dim image1 As Image = GetImage16x16(name1)
            If image1 Is Nothing Then Throw New ArgumentNullException("image1")
            Dim image2 As Image = GetImage16x16(name2)
            If image2 Is Nothing Then Throw New ArgumentNullException("image2")

            Return AlreLor.Imageing.ImageHelpers.CombineImagesForToolbarButtons(image1, image2)
        End Function

        Public Function CombineImagesForToolbarButtons32x32(name1 As String, name2 As String) As Image Implements IGlobalImagesCollectionService.CombineImagesForToolbarButtons32x32
            Dim image1 As Image = GetImage32x32(name1)
            If image1 Is Nothing Then Throw New ArgumentNullException("image1")
            ' The second icon is fetched at 16x16, while the first one is 32x32.
            Dim image2 As Image = GetImage16x16(name2)
            If image2 Is Nothing Then Throw New ArgumentNullException("image2")

            Return AlreLor.Imageing.ImageHelpers.CombineImagesForToolbarButtons(image1, image2)
        End Function

        Private Function GetAlreLorImage(name As String, size As ImageSize) As Image
            Dim myimage As Image = Nothing

            ' Tries the image types in this order and stops at the first hit: DefaultImageType,
            ' Static, PNG, Colored, Grayscale. With the default Colored, Colored is tried twice,
            ' so the sequence is Colored, Static, PNG, Colored, Grayscale.
            myimage = AlreLor.Images.ImageResourceCache.Default.GetImageById(name, size, Me.DefaultImageType)
            If myimage Is Nothing Then myimage = AlreLor.Images.ImageResourceCache.Default.GetImageById(name, size, ImageType.[Static])
            If myimage Is Nothing Then myimage = AlreLor.Images.ImageResourceCache.Default.GetImageById(name, size, ImageType.PNG)
            If myimage Is Nothing Then myimage = AlreLor.Images.ImageResourceCache.Default.GetImageById(name, size, ImageType.Colored)
            If myimage Is Nothing Then myimage = AlreLor.Images.ImageResourceCache.Default.GetImageById(name, size, ImageType.Grayscale)

            Return myimage
        End Function

        Private Function GetDevExpressImage(name As String, size As ImageSize) As Image
            Dim myimage As Image = Nothing

            ' Uses the same fallback order as GetAlreLorImage against the DevExpress cache. The
            ' namespace is written out because both imported namespaces contain an
            ' ImageResourceCache.
            myimage = DevExpress.Images.ImageResourceCache.Default.GetImageById(name, size, Me.DefaultImageType)
            If myimage Is Nothing Then myimage = DevExpress.Images.ImageResourceCache.Default.GetImageById(name, size, ImageType.[Static])
            If myimage Is Nothing Then myimage = DevExpress.Images.ImageResourceCache.Default.GetImageById(name, size, ImageType.PNG)
            If myimage Is Nothing Then myimage = DevExpress.Images.ImageResourceCache.Default.GetImageById(name, size, ImageType.Colored)
            If myimage Is Nothing Then myimage = DevExpress.Images.ImageResourceCache.Default.GetImageById(name, size, ImageType.Grayscale)

            Return myimage
        End Function

        Dim m_Mutex16x16 As New Mutex
        Public Overridable Function GetImage16x16(name As String) As Image Implements IGlobalImagesCollectionService.GetImage16x16
            If String.IsNullOrEmpty(name) Then Return Nothing
            name = GetSafeImageName(name)

            Dim result As Image = Nothing
            Dim acquired As Boolean = False
            Try
                ' Waits at most 100 ms; on a timeout, result stays Nothing and no cache is
                ' queried. Finally releases the mutex only when it was taken, because releasing a
                ' mutex the thread does not own throws.
                acquired = m_Mutex16x16.WaitOne(100)
                If acquired Then
                    ' AlreLor images take precedence only when UseAlreLorImages is set;
                    ' DevExpress is the fallback.
                    If Me.UseAlreLorImages Then result = Me.GetAlreLorImage(name, ImageSize.Size16x16)
                    If result Is Nothing Then result = Me.GetDevExpressImage(name, ImageSize.Size16x16)
                End If
            Finally
                If acquired Then m_Mutex16x16.ReleaseMutex()
            End Try
            Return result
        End Function

        Dim m_Mutex32x32 As New Mutex
        Public Overridable Function GetImage32x32(name As String) As Image Implements IGlobalImagesCollectionService.GetImage32x32
            If String.IsNullOrEmpty(name) Then Return Nothing
            name = GetSafeImageName(name)

            Dim result As Image = Nothing
            Dim acquired As Boolean = False
            Try
                acquired = m_Mutex32x32.WaitOne(100)
                If acquired Then
                    If Me.UseAlreLorImages Then result = Me.GetAlreLorImage(name, ImageSize.Size32x32)
                    If result Is Nothing Then result = Me.GetDevExpressImage(name, ImageSize.Size32x32)
                End If
            Finally
                If acquired Then m_Mutex32x32.ReleaseMutex()
            End Try

            Return result
        End Function

        Dim m_MutexSvg As New Mutex
        Public Function GetSvgImage(name As String, Optional width As Integer = 32, Optional height As Integer = 32) As Image Implements IGlobalImagesCollectionService.GetSvgImage
            If String.IsNullOrEmpty(name) Then Return Nothing
            name = GetSafeImageName(name)

            Dim result As Image = Nothing
            Dim acquired As Boolean = False
            Try
                ' Only the AlreLor lookup is guarded by the mutex.
                acquired = m_MutexSvg.WaitOne(100)
                If acquired Then
                    If Me.UseAlreLorImages Then
                        result = AlreLor.Images.ImageResourceCache.Default.GetSvgImageById(name, Me.GetPalette(), width, height)
                    End If
                End If
            Finally
                If acquired Then m_MutexSvg.ReleaseMutex()
            End Try
            ' The DevExpress fallback runs outside the mutex, so it is still tried after a timeout
            ' and when UseAlreLorImages is off.
            If result Is Nothing Then result = DevExpress.Images.ImageResourceCache.Default.GetSvgImageById(name, Me.GetPalette(), width, height)

            Return result
        End Function

        ''' <summary>
        ''' Maps newName to name and overwrites any existing alias. The key is stored as given,
        ''' while lookups use the cleaned name.
        ''' </summary>
        Public Sub MapName(newName As String, name As String) Implements IGlobalImagesCollectionService.MapName
            CommonReplacements(newName) = name
        End Sub

        ''' <summary>
        ''' Each entry is stored the same way as in the single-name overload.
        ''' </summary>
        Public Sub MapName(newNames() As String, name As String) Implements IGlobalImagesCollectionService.MapName
            For Each item In newNames
                CommonReplacements(item) = name
            Next
        End Sub

        ''' <summary>
        ''' Supplies the palette that colors SVG images, read from SkinHelpers on each call.
        ''' </summary>
        Private Function GetPalette() As DevExpress.Utils.Design.ISvgPaletteProvider
            Return SkinHelpers.Instance.Pallette
        End Function
    End Class
End Namespace
