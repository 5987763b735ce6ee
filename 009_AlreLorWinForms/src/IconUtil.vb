Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Drawing

''' <summary>Utility to retrieve the icon of a file based on the extension.</summary>
Public NotInheritable Class IconUtil
    Private Sub New()
    End Sub

    Public Shared Function ConvertToGreyScale(Icon As Drawing.Icon) As Drawing.Icon
        Using bm = Icon.ToBitmap()
            Using grey = ConvertToGreyScale(bm)
                Dim hIcon = grey.GetHicon
                Try
                    Return CType(Drawing.Icon.FromHandle(hIcon).Clone(), Drawing.Icon)
                Finally
                    DestroyIcon(hIcon)
                End Try
            End Using
        End Using
    End Function
    Private Shared Function ColorToGrey(sourceColor As Color) As Color
        Dim intLevel As Integer = CInt(Fix(sourceColor.R * 0.3 + sourceColor.G * 0.59 + sourceColor.B * 0.11))
        Return Color.FromArgb(sourceColor.A, intLevel, intLevel, intLevel)
    End Function
    ''' <summary>Convert Bitmap into greyed scale</summary>
    ''' <returns></returns>
    Public Shared Function ConvertToGreyScale(b As Bitmap) As Bitmap
        Dim bmp = CType(b.Clone, Bitmap)
        For X As Integer = 0 To bmp.Width - 1
            For Y As Integer = 0 To bmp.Height - 1
                Dim oldColor As Color = bmp.GetPixel(X, Y)
                Dim newColor As Color = ColorToGrey(oldColor)
                bmp.SetPixel(X, Y, newColor)
            Next
        Next
        bmp.MakeTransparent()
        Return bmp
    End Function

    ''' <summary>Get the small icon of the file based on the extension. "start.exe", ".txt",... Must include the "." in extension.</summary>
    ''' <param name="fileName">"start.exe",... Can include dummy filename with only extension like ".txt"</param>
    ''' <returns>A small icon 16*16 pixels</returns>
    Public Shared Function GetAssosiatedSmall(fileName As String) As System.Drawing.Icon
        Dim shfi As New SHFILEINFO()

        Try
            SHGetFileInfo(fileName, 0, shfi, Marshal.SizeOf(shfi), _
              SHGFI_ICON Or SHGFI_SMALLICON Or SHGFI_USEFILEATTRIBUTES)
            If shfi.hIcon = IntPtr.Zero Then Return Nothing
            Return CType(Icon.FromHandle(shfi.hIcon).Clone(), System.Drawing.Icon)
        Finally
            ' Release resources.
            DestroyIcon(shfi.hIcon)
        End Try
    End Function

#Region " Dll Imports "


    Private Declare Auto Function DestroyIcon Lib "user32.dll" (hIcon As IntPtr) As Boolean

    <DllImport("shell32.dll")> _
    Private Shared Function SHGetFileInfo(pszPath As String, _
        dwFileAttributes As UInt32, ByRef psfi As SHFILEINFO, _
        cbSizeFileInfo As UInt32, uFlags As UInt32) As IntPtr
    End Function

#End Region

#Region " Dll Constants "

    Private Const SHGFI_ICON As UInt32 = &H100
    Private Const SHGFI_LARGEICON As UInt32 = 0
    Private Const SHGFI_SMALLICON As UInt32 = 1
    Private Const SHGFI_USEFILEATTRIBUTES As UInt32 = 16

#End Region

#Region " Dll Structures "

    <StructLayout(LayoutKind.Sequential)> _
    Private Structure SHFILEINFO
        Public hIcon As IntPtr
        ' : icon 
        Public iIcon As Integer
        ' : icoIndex 
        Public dwAttributes As UInt32
        ' : SFGAO_ flags 
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> _
        Public szDisplayName As String
        ' : Display name (or path) 
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)> _
        Public szTypeName As String
        ' : File Type
    End Structure

#End Region

End Class
