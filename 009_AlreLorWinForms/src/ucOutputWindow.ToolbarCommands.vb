' Declares the toolbar commands of the output window as an enum whose members carry menu metadata
' in attributes: image keys, captions, tooltips, page and group captions, and check-item settings.
' Nothing here acts on the commands; the file only declares them and their descriptive data.
Imports AlreLor.ApplicationBuildingBlocks
Imports AlreLor.Utility
Imports AlreLor.CommonServiceProviders
Imports AlreLor.GlobalProperties
Imports AlreLor.Resources
Imports AlreLor.WinFormsApplicationBuildingBlocks.DevExpress.Extensions.Utility
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraLayout
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.Data
Imports DevExpress.XtraGrid.Columns
Imports Humanizer
Imports AlreLor.Utility.Entity
Imports AlreLor.Utility.File
Imports AlreLor.Utility.Translators
Imports AlreLor.WinForms.Windows

Partial Public Class ucOutputWindow
    Inherits DevExpress.XtraEditors.XtraUserControl

    ''' <summary>
    ''' Values follow declaration order, so SelectAll is 0 and SaveSelectionOnly is 11; inserting a
    ''' member shifts every value after it. Group attributes sit only on SelectAll, SaveAs and
    ''' WordWrap, and the members that follow each of them carry none.
    ''' </summary>
    Public Enum ToolbarCommands

        ''' <summary>
        ''' The only member with a MenuPageAttribute, so Document is the single page caption
        ''' declared in this enum.
        ''' </summary>
        <MenuItemAttribute(ImageKey:="Select All")>
        <MenuPageAttribute(Caption:="Document")>
        <MenuGroupAttribute(Caption:="Selection Actions")>
        SelectAll

        <MenuItemAttribute(ImageKey:="Copy", ToolTip:="Copy selection To clipboard.")>
        Copy

        ''' <summary>
        ''' Clear and Find use MenuItemAttribute with no arguments, so they declare no image key,
        ''' caption or tooltip of their own.
        ''' </summary>
        <MenuItemAttribute()>
        Clear

        <MenuItemAttribute()>
        Find

        <MenuGroupAttribute(Caption:="Export")>
        <MenuItemAttribute(ToolTip:="Open Save As dialog box. Allow you to export data to various file formats including MS Excel (xlsx), TSV, CSV, PDF, MS Word, HTML, etc.")>
        SaveAs

        <MenuItemAttribute(ImageKey:="Share", ToolTip:="Open file sharing wizard. Allow you to share exported document on various services.")>
        Share

        <MenuItemAttribute(ImageKey:="SendMail", Caption:="Send by email", ToolTip:="Open default email client and attach the document to the e-mail.")>
        SendMail

        <MenuItemAttribute(Caption:="PrintPreview", ToolTip:="Open Print Preview window. Allows you to view what a printed version of the document would look like on the screen before printing a hard copy or save as some document format such as PDF, MS Word, HTML, MHT, etc.")>
        PrintPreview

        <MenuItemAttribute(Caption:="Add to Notes", ImageKey:="Notes", ToolTip:="Copy selected text to Notes window")>
        AddToNotes

        ''' <summary>
        ''' The last three members are the only ones declared as check items, and each declares
        ''' Checked as False.
        ''' </summary>
        <MenuGroupAttribute(Caption:="Options")>
        <MenuItemAttribute(IsCheckItem:=True, Checked:=False, ImageKey:="AlignLeft")>
        WordWrap

        <MenuItemAttribute(IsCheckItem:=True, Checked:=False, ImageKey:="edit")>
        EditMode

        <MenuItemAttribute(Caption:="Save selection only", IsCheckItem:=True, Checked:=False, ImageKey:="SelectAll2", ToolTip:="Check this To export only selected text. If Not checked all text Is exported.")>
        SaveSelectionOnly

    End Enum

End Class
