Imports DevExpress.XtraRichEdit

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucPreviewView
    Inherits ucOutputWindow

    ''' <summary>
    ''' Initializes the control
    ''' </summary>
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'ucPreviewView
        '

        With Me.RichEditCtl
            .ReadOnly = True
            .Options.Behavior.FontSource = RichEditBaseValueSource.Control
            .Options.CopyPaste.InsertOptions = CType(2, DevExpress.XtraRichEdit.API.Native.InsertOptions)
            .Views.SimpleView.AdjustColorsToSkins = True
            .Options.Export.Html.EmbedImages = True
            .Options.Layout.SimpleView.AllowTablesToExtendIntoMargins = False
            .Views.SimpleView.WordWrap = True
            .Views.SimpleView.AllowDisplayLineNumbers = False

            .Options.Export.Html.CssPropertiesExportType = Export.Html.CssPropertiesExportType.Style
            .Options.Export.Html.DefaultCharacterPropertiesExportToCss = True

            .Options.Hyperlinks.ModifierKeys = Keys.None
        End With

        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Name = "ucGridDataPreview"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
