' A single shared instance resolves colors, fonts and images from the active DevExpress skin and
' runs registered callbacks whenever the default look-and-feel style changes. Colors come from the
' skin's common colors or from DevExpress fill and icon colors. Some are mapped through the skin's
' SVG palette or base color, and AdjustSkinColor moves colors that would blend into the theme,
' judged by a luminance test. Images are looked up by name in GlobalProperties.GlobalImages, with
' fixed resource images used instead when running inside the Visual Studio process. The
' constructor subscribes to StyleChanged on first access to Instance, so callbacks fire on every
' style change after that.
Imports System.Drawing.Drawing2D
Imports DevExpress.Skins
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils.Svg

Public Class SkinHelpers

    ''' <summary>
    ''' Lazy defers construction until Instance is first read; its default mode is thread-safe, so
    ''' only one instance and one StyleChanged subscription are created.
    ''' </summary>
    Private Shared m_SkinHelpers As Lazy(Of SkinHelpers) = New Lazy(Of SkinHelpers)(Function() New SkinHelpers())

    Public Shared ReadOnly Property Instance As SkinHelpers
        Get
            Return m_SkinHelpers.Value
        End Get
    End Property

    Private Sub New()
        ' The handler is never removed, so every later style change runs all registered actions.
        AddHandler UserLookAndFeel.Default.StyleChanged, AddressOf RaiseSkinChange
    End Sub

    ''' <summary>
    ''' A HashSet keeps each delegate once; delegates with the same target and method count as
    ''' duplicates, and no invocation order is guaranteed.
    ''' </summary>
    Private m_OnSkinChange As New HashSet(Of Action)

#Region "Skin Helpers"

    'Window colors
    Public ReadOnly Property WindowBgColor As Color
        Get
            ' Each getter reads CurrentSkin anew, so the values follow skin changes without being
            ' cached.
            Return CurrentSkin.Colors.GetColor(CommonColors.Window)
        End Get
    End Property

    Public ReadOnly Property WindowTextColor As Color
        Get
            Return CurrentSkin.Colors.GetColor(CommonColors.WindowText)
        End Get
    End Property

    'Control colors
    Public ReadOnly Property ControlBgColor As Color
        Get
            Return CurrentSkin.Colors.GetColor(CommonColors.Control)
        End Get
    End Property

    Public ReadOnly Property ControlTextColor As Color
        Get
            Return CurrentSkin.Colors.GetColor(CommonColors.ControlText)
        End Get
    End Property

    'Control disabled colors
    Public ReadOnly Property DisabledControlBgColor As Color
        Get
            Return CurrentSkin.Colors.GetColor(CommonColors.DisabledControl)
        End Get
    End Property

    Public ReadOnly Property DisabledTextColor As Color
        Get
            Return CurrentSkin.Colors.GetColor(CommonColors.DisabledText)
        End Get
    End Property

    'Control highlight colors
    Public ReadOnly Property HighlightBgColor As Color
        Get
            Return CurrentSkin.Colors.GetColor(CommonColors.Highlight)
        End Get
    End Property

    Public ReadOnly Property HighlightTextColor As Color
        Get
            Return CurrentSkin.Colors.GetColor(CommonColors.HighlightText)
        End Get
    End Property

    'Fill colors

    Public ReadOnly Property ErrorColor As Color
        Get
            ' The fill colors are returned unchanged, without AdjustSkinColor or palette mapping.
            Return DXSkinColors.FillColors.Danger
        End Get
    End Property

    Public ReadOnly Property QuestionColor As Color
        Get
            Return DXSkinColors.FillColors.Question
        End Get
    End Property

    Public ReadOnly Property SuccessColor As Color
        Get
            Return DXSkinColors.FillColors.Success
        End Get
    End Property

    Public ReadOnly Property InformationTextColor As Color
        Get
            ' Follows GreenSkinColor, so changing that property changes this one too.
            Return GreenSkinColor
        End Get
    End Property

    Public ReadOnly Property WarningColor As Color
        Get
            Return DXSkinColors.FillColors.Warning
        End Get
    End Property

    'Info colors
    Public ReadOnly Property HyperlinkTextColor As Color
        Get
            ' Passed through AdjustSkinColor at the default 50 percent, so the color is only
            ' changed when it would be hard to read on the current theme.
            Return Instance.AdjustSkinColor(DXSkinColors.IconColors.Blue)
        End Get
    End Property

    Public ReadOnly Property FieldTitle As Color
        Get
            ' Example: (46,116,181) has luminance 0.402, so it counts as dark. It stays as is on a
            ' light theme. On a dark theme it is lightened halfway to white, giving (150,186,218)
            ' after CInt rounds half to even.
            Return Instance.AdjustSkinColor(Color.FromArgb(46, 116, 181))
        End Get
    End Property

    Public ReadOnly Property BlackSkinColor As Color
        Get
            Return DXSkinColors.IconColors.Black
        End Get
    End Property

    Public ReadOnly Property BlueSkinColor As Color
        Get
            Return DXSkinColors.IconColors.Blue
        End Get
    End Property

    Public ReadOnly Property GreenSkinColor As Color
        Get
            Return DXSkinColors.IconColors.Green
        End Get
    End Property

    Public ReadOnly Property RedSkinColor As Color
        Get
            Return DXSkinColors.IconColors.Red
        End Get
    End Property

    Public ReadOnly Property WhiteSkinColor As Color
        Get
            Return DXSkinColors.IconColors.White
        End Get
    End Property

    Public ReadOnly Property YellowSkinColor As Color
        Get
            Return DXSkinColors.IconColors.Yellow
        End Get
    End Property

    Public ReadOnly Property GraySkinColor As Color
        Get
            ' These four map a fixed .NET color through GetSkinColor, so the result depends on the
            ' skin's palette or base color.
            Return GetSkinColor(Color.Gray)
        End Get
    End Property

    Public ReadOnly Property OrangeSkinColor As Color
        Get
            Return GetSkinColor(Color.Orange)
        End Get
    End Property

    Public ReadOnly Property PinkSkinColor As Color
        Get
            Return GetSkinColor(Color.Pink)
        End Get
    End Property

    Public ReadOnly Property CyanSkinColor As Color
        Get
            Return GetSkinColor(Color.Cyan)
        End Get
    End Property

    'Skin properties
    Public ReadOnly Property IsDarkTheme As Boolean
        Get
            ' The theme is judged by the luminance of the window background, not by the skin's
            ' name.
            Return IsDarkColor(WindowBgColor)
        End Get
    End Property

    Public ReadOnly Property CurrentSkin As Skin
        Get
            Return CommonSkins.GetSkin(UserLookAndFeel.Default.ActiveLookAndFeel)
        End Get
    End Property

    Public ReadOnly Property DefaultFont As Font
        Get
            Return DevExpress.Utils.AppearanceObject.DefaultFont
        End Get
    End Property

    'Returns SvgPallete if skin supports it, otherwise nothing
    Public ReadOnly Property Pallette As DevExpress.Utils.Design.ISvgPaletteProvider
        Get
            ' This is evaluated on every access, so GetSkinColor queries the palette helper once
            ' for the test and again for the lookup.
            Return SvgPaletteHelper.GetSvgPalette(UserLookAndFeel.Default, DevExpress.Utils.Drawing.ObjectState.Normal)
        End Get
    End Property

#End Region

    Public Function IsDarkColor(c As Color) As Boolean
        Dim darkColor As Boolean = True

        ' Standard luma weights scaled to 0..1, and alpha is ignored. White gives 1.0 (light),
        ' pure red gives 0.299 (dark), and exactly 0.5 still counts as dark.
        Dim luminance As Double = (0.299 * c.R + 0.587 * c.G + 0.114 * c.B) / 255

        If luminance > 0.5 Then
            darkColor = False
        End If

        Return darkColor

    End Function

    Public Sub RegisterOnSkinChangeAction(action As Action)
        ' Adding a delegate that is already registered is silently ignored.
        m_OnSkinChange.Add(action)
    End Sub

    Private Sub RaiseSkinChange()
        ' Each action has its own Try, so one failing action is reported and the remaining actions
        ' still run. An action must not register another one during this loop, since changing the
        ' set while enumerating it throws outside the Try.
        For Each item As Action In m_OnSkinChange
            Try
                item.Invoke()
            Catch ex As Exception
                GlobalProperties.ExceptionHandler.HandleDebugException(ex)
            End Try
        Next
    End Sub

    Public Function GetCleanRgbColor(c As Color) As Color
        ' Keeps RGB and forces full opacity; for example (128,10,20,30) becomes (255,10,20,30).
        Return Color.FromArgb(255, c)
    End Function

    Public Function GetCleanRgbSkinColor(c As Color) As Color
        Return GetCleanRgbColor(GetSkinColor(c))
    End Function

    ''' <summary>
    ''' Lightens a dark color on a dark theme or darkens a light color on a light theme. Any other
    ''' color is returned untouched.
    ''' </summary>
    Public Function AdjustSkinColor(c As Color, Optional percent As Integer = 50) As Color
        If IsDarkTheme Then
            If IsDarkColor(c) Then
                Return LightenBy(c, percent)
            End If
        Else
            If Not IsDarkColor(c) Then
                Return DarkenBy(c, percent)
            End If
        End If
        Return c
    End Function

    Public Function GetSkinColor(c As Color) As Color
        ' Skins with an SVG palette map the color through it; otherwise the skin converts it
        ' relative to its base color.
        If Pallette Is Nothing Then
            c = CurrentSkin.ConvertColorByBaseColor(c)
        Else
            c = Pallette.GetColor(c)
        End If

        Return c
    End Function

    Public Function GetHtmlColorString(c As Color) As String
        ' Gives lowercase hex with alpha dropped; for example (46,116,181) becomes "#2e74b5".
        Return String.Format("#{0:x2}{1:x2}{2:x2}", c.R, c.G, c.B)
    End Function

    Public Function GetSkinHtmlColor(c As Color) As String
        Return GetHtmlColorString(GetSkinColor(c))
    End Function

    ''' <summary>
    ''' correctionFactor should be in -1..1. Negative values scale each channel toward black, and
    ''' positive values blend it toward white. Beyond that range a channel can leave 0..255 and
    ''' Color.FromArgb throws; for example 1.5 on 100 gives 332.5. Alpha is kept.
    ''' </summary>
    Public Function ChangeColorBrightness(ByVal color As Color, ByVal correctionFactor As Double) As Color
        Dim red As Double = CSng(color.R)
        Dim green As Double = CSng(color.G)
        Dim blue As Double = CSng(color.B)

        If correctionFactor < 0 Then
            ' Example: -0.5 becomes a multiplier of 0.5, so a channel of 200 becomes 100.
            correctionFactor = 1 + correctionFactor
            red *= correctionFactor
            green *= correctionFactor
            blue *= correctionFactor
        Else
            ' Example: 0.5 on a channel of 100 gives 155*0.5+100 = 177.5, which CInt rounds to
            ' 178.
            red = (255 - red) * correctionFactor + red
            green = (255 - green) * correctionFactor + green
            blue = (255 - blue) * correctionFactor + blue
        End If

        Return Color.FromArgb(color.A, CInt(red), CInt(green), CInt(blue))
    End Function

    Public Function LightenBy(ByVal color As Color, ByVal percent As Integer) As Color
        ' VB's / is floating division, so 50 becomes 0.5 rather than 0. A value of 100 gives
        ' white.
        Return ChangeColorBrightness(color, percent / 100)
    End Function

    Public Function DarkenBy(ByVal color As Color, ByVal percent As Integer) As Color
        ' The negated factor darkens; a value of 100 gives black.
        Return ChangeColorBrightness(color, -1 * percent / 100)
    End Function

    Public Shared ReadOnly Property IsInDesignMode As Boolean
        Get
            ' The designer is detected by the name of the host process, and the process is queried
            ' on every call.
            Return System.Diagnostics.Process.GetCurrentProcess().ProcessName = "devenv"
        End Get
    End Property

#Region "Images"

    Public Function GetImage32x32(imagename As String) As Image
        ' In the designer, a fixed resource is returned whatever the name, so GlobalProperties is
        ' not touched.
        If IsInDesignMode Then
            Return Resources.apply_32x32
        End If

        Dim img As Image = GlobalProperties.GlobalImages.GetImage32x32(imagename)

        ' A missing image is returned as Nothing; it is traced only while a debugger is attached.
        If img Is Nothing AndAlso Debugger.IsAttached Then
            Trace.WriteLine("NO IMAGE FOUND GetImage32x32: " & imagename, "MISSING SKIN IMAGES")
        End If

        Return img
    End Function

    Public Function GetImage16x16(imagename As String) As Image
        If IsInDesignMode Then
            Return Resources.Apply_16x16
        End If

        Dim img As Image = GlobalProperties.GlobalImages.GetImage16x16(imagename)

        If img Is Nothing AndAlso Debugger.IsAttached Then
            Trace.WriteLine("NO IMAGE FOUND GetImage16x16: " & imagename, "MISSING SKIN IMAGES")
        End If

        Return img
    End Function

    ''' <summary>
    ''' Aliases share values, so a Case on Ok also matches OkImage, BtnAccept and AcceptChanges, and
    ''' likewise for Cancel and Help.
    ''' </summary>
    Public Enum CommonImages
        Ok
        Cancel
        Yes
        No
        Help
        Close
        Delete
        Save
        OkImage = Ok
        BtnAccept = Ok
        AcceptChanges = Ok
        CancelImage = Cancel
        BtnCancel = Cancel
        HelpImage = Help
    End Enum

    Public Function GetCommonImage32x32(cim As CommonImages) As Image
        If IsInDesignMode Then
            ' Close, Delete and Save fall to Case Else and get the cancel image in the designer.
            Select Case cim
                Case CommonImages.Ok
                    Return Resources.apply_32x32
                Case CommonImages.Cancel
                    Return Resources.cancel_32x32
                Case CommonImages.Yes
                    Return Resources.apply_32x32
                Case CommonImages.No
                    Return Resources.cancel_32x32
                Case CommonImages.Help
                    Return Resources.Info_32x32
                Case Else
                    Return Resources.cancel_32x32
            End Select
        End If

        ' Cancel uses the "Close" image and No uses "Cancel". Save has no case here, so it returns
        ' Nothing.
        Select Case cim
            Case CommonImages.Ok
                Return GlobalProperties.GlobalImages.GetImage32x32("Apply")
            Case CommonImages.Close
                Return GlobalProperties.GlobalImages.GetImage32x32("Close")
            Case CommonImages.Cancel
                Return GlobalProperties.GlobalImages.GetImage32x32("Close")
            Case CommonImages.Yes
                Return GlobalProperties.GlobalImages.GetImage32x32("Apply")
            Case CommonImages.No
                Return GlobalProperties.GlobalImages.GetImage32x32("Cancel")
            Case CommonImages.Help
                Return GlobalProperties.GlobalImages.GetImage32x32("Help")
            Case CommonImages.Delete
                Return GlobalProperties.GlobalImages.GetImage32x32("remove")
        End Select

        Return Nothing
    End Function

    Public Function GetCommonImage16x16(cim As CommonImages) As Image
        If IsInDesignMode Then
            Select Case cim
                Case CommonImages.Ok
                    Return Resources.Apply_16x16
                Case CommonImages.Cancel
                    Return Resources.Cancel_16x16
                Case CommonImages.Yes
                    Return Resources.Apply_16x16
                Case CommonImages.No
                    Return Resources.Cancel_16x16
                Case CommonImages.Help
                    Return Resources.Info_16x16
                Case Else
                    Return Resources.Cancel_16x16
            End Select
        End If

        ' This is the same mapping as the 32x32 version, plus a Save case.
        Select Case cim
            Case CommonImages.Ok
                Return GlobalProperties.GlobalImages.GetImage16x16("Apply")
            Case CommonImages.Close
                Return GlobalProperties.GlobalImages.GetImage16x16("Close")
            Case CommonImages.Cancel
                Return GlobalProperties.GlobalImages.GetImage16x16("Close")
            Case CommonImages.Yes
                Return GlobalProperties.GlobalImages.GetImage16x16("Apply")
            Case CommonImages.No
                Return GlobalProperties.GlobalImages.GetImage16x16("Cancel")
            Case CommonImages.Help
                Return GlobalProperties.GlobalImages.GetImage16x16("Help")
            Case CommonImages.Delete
                Return GlobalProperties.GlobalImages.GetImage16x16("remove")
            Case CommonImages.Save
                Return GlobalProperties.GlobalImages.GetImage16x16("Save")
        End Select

        Return Nothing
    End Function

#End Region

End Class
