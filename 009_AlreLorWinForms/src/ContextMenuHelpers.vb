' Fills a caller-supplied DevExpress submenu with items built from three kinds of source: fields
' of an enum decorated with menu attributes, the visible pages, groups and button items of a
' ribbon, and a text string that may be a file path, a URL or plain text. Ribbon import nests
' control, page and group, and each outer level adds a separator before the first item the inner
' level added. The text path chains file actions, a URL item, a web search submenu and an export
' submenu, each in its own Try so one failing source does not stop the rest. Images come from
' GlobalProperties.GlobalImages by key or caption.
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors.Commands
Imports AlreLor.Extensions

''' <summary>
''' Holds only shared members; the private constructor keeps it from being instantiated.
''' </summary>
Public Class ContextMenuHelpers
	Private Sub New()
	End Sub
	''' <summary>
	''' Depth-first, pre-order search by exact caption: each item is compared before its children
	''' are searched, so a submenu whose own caption matches is returned rather than any descendant.
	''' The first match wins, and Nothing comes back when no item at any depth matches.
	''' </summary>
	Public Shared Function FindMenuItemRecursive(dxSubMenu As DXSubMenuItem, caption As String) As DXMenuItem
		For Each dxItem As DXMenuItem In dxSubMenu.Items
			If dxItem.Caption = caption Then Return dxItem
			If TypeOf dxItem Is DXSubMenuItem Then
				Dim dxSubItem = FindMenuItemRecursive(DirectCast(dxItem, DXSubMenuItem), caption)
				If dxSubItem IsNot Nothing Then Return dxSubItem
			End If
		Next

		Return Nothing
	End Function

	''' <summary>
	''' Adds one item per enum value, in the order Enum.GetValues returns them. Caption, image key
	''' and grouping come from the field's MenuItemAttribute, MenuGroupAttribute and
	''' MenuPageAttribute, with enum-description and field-name defaults when they are missing. With
	''' bCreateSubMenus, a page attribute opens a submenu.
	''' </summary>
	Public Shared Sub ImportMenuItemsFromEnum(dxMenu As DXSubMenuItem, enumType As Type, Optional bCreateSubMenus As Boolean = False)
		' parentMenu stays on the menu passed in, so every page submenu is added at top level.
		' dxMenu is redirected to the newest submenu, so later fields fall into it until the next
		' page field.
		Dim parentMenu As DXSubMenuItem = dxMenu
		Dim enumText As String = enumType.FullName
		' When two fields share a value, GetValues yields it twice and GetName returns the same
		' name both times, so that field's item appears twice.
		For Each fldValue In [Enum].GetValues(enumType)
			Dim fldName As String = [Enum].GetName(enumType, fldValue)
			Dim fldInfo As Reflection.FieldInfo = enumType.GetField(fldName)

			' All three lookups include inherited attributes, and any of them can be Nothing.
			Dim pageAttr As MenuPageAttribute = Attribute.GetCustomAttribute(fldInfo, GetType(MenuPageAttribute), True)
			Dim groupAttr As MenuGroupAttribute = Attribute.GetCustomAttribute(fldInfo, GetType(MenuGroupAttribute), True)
			Dim itemAttr As MenuItemAttribute = Attribute.GetCustomAttribute(fldInfo, GetType(MenuItemAttribute), True)

			' A field without MenuItemAttribute still gets an item, built from the field's
			' description and name.
			If itemAttr Is Nothing Then
				itemAttr = New MenuItemAttribute(Utilities.EnumDescriptionAttribute.GetEnumDescription(fldValue), fldInfo.Name)
			End If

			If String.IsNullOrEmpty(itemAttr.Caption) Then itemAttr.Caption = Utilities.EnumDescriptionAttribute.GetEnumDescription(fldValue)
			If String.IsNullOrEmpty(itemAttr.Tooltip) Then itemAttr.Tooltip = "Context menu command: " & itemAttr.Caption
			If String.IsNullOrEmpty(itemAttr.ImageKey) Then itemAttr.ImageKey = fldInfo.Name

			' Example with bCreateSubMenus: fields A, B[MenuPage], C, D[MenuPage], E give A at top
			' level, a submenu B holding B and C, and a submenu D holding D and E. The page field
			' itself is the first entry inside its own submenu.
			If bCreateSubMenus Then
				If pageAttr IsNot Nothing Then
					If String.IsNullOrEmpty(pageAttr.Caption) Then pageAttr.Caption = Utilities.EnumDescriptionAttribute.GetEnumDescription(fldValue)
					If String.IsNullOrEmpty(pageAttr.ImageKey) Then pageAttr.ImageKey = fldInfo.Name
					Dim subMemu As DXSubMenuItem = New DevExpress.Utils.Menu.DXSubMenuItem(pageAttr.Caption)
					parentMenu.Items.Add(subMemu)
					subMemu.BeginGroup = itemAttr.BeginGroup OrElse groupAttr IsNot Nothing
					dxMenu = subMemu
				End If
			End If
			Dim dxItem As DXMenuItem
			If itemAttr.IsCheckItem Then
				dxItem = New DXMenuCheckItem() With {.Checked = itemAttr.Checked}
			Else
				dxItem = New DXMenuItem
			End If

			' A page field starts a new group even when no submenu is created, so in a flat menu
			' it still gets a separator.
			dxItem.BeginGroup = itemAttr.BeginGroup OrElse groupAttr IsNot Nothing OrElse pageAttr IsNot Nothing
			dxItem.Caption = itemAttr.Caption
			dxItem.Enabled = itemAttr.Enabled

			' The tag joins the enum's full type name and field name, e.g. enum Commands in
			' namespace N, field Copy gives "N.Commands.Copy", so the clicked item can be traced
			' back to its field.
			dxItem.Tag = enumText & "." & fldInfo.Name

			If Not String.IsNullOrEmpty(itemAttr.ImageKey) Then
				' Both image sizes are looked up with the same key.
				dxItem.ImageOptions.Image = GlobalProperties.GlobalImages.GetImage16x16(itemAttr.ImageKey)
				dxItem.ImageOptions.LargeImage = GlobalProperties.GlobalImages.GetImage32x32(itemAttr.ImageKey)
			Else
				dxItem.ImageOptions.Image = GlobalProperties.GlobalImages.GetImage16x16(dxItem.Caption)
				dxItem.ImageOptions.LargeImage = GlobalProperties.GlobalImages.GetImage32x32(dxItem.Caption)
			End If
			dxMenu.Items.Add(dxItem)
		Next fldValue
	End Sub

	''' <summary>
	''' Copies the enabled, captioned check and button items of one ribbon group. Each copy's click
	''' runs the ribbon item's PerformClick through a closure over the link. Items of any other type
	''' are skipped.
	''' </summary>
	Public Shared Sub ImportMenuItmesFromRibonPageGroup(dxMenu As DXSubMenuItem, grp As RibbonPageGroup)
		' If the menu already holds items, the first copied item gets a separator. hasPrev is then
		' cleared, so later items separate only where the ribbon link itself begins a group.
		Dim hasPrev As Boolean = dxMenu.Items.Count > 0
		For Each link As BarItemLink In grp.ItemLinks
			If link.Item.Caption = "" OrElse link.Item.Enabled = False Then Continue For

			If TypeOf link.Item Is BarCheckItem Then
				' Carries over the ribbon item's current checked state.
				Dim itm As DXMenuCheckItem = New DXMenuCheckItem(link.Item.Caption, DirectCast(link.Item, BarCheckItem).Checked, link.Item.Glyph, Sub() link.Item.PerformClick())
				itm.BeginGroup = hasPrev Or link.BeginGroup
				itm.Tag = link.Item.Tag
				itm.ImageOptions.Image = link.Item.Glyph
				' The large image is set only on this caption-based fallback, when the ribbon item
				' has no glyph.
				If itm.ImageOptions.Image Is Nothing Then
					itm.ImageOptions.Image = GlobalProperties.GlobalImages.GetImage16x16(itm.Caption)
					itm.ImageOptions.LargeImage = GlobalProperties.GlobalImages.GetImage32x32(itm.Caption)
				End If
				dxMenu.Items.Add(itm)
				hasPrev = False
			ElseIf TypeOf link.Item Is BarButtonItem Then
				Dim itm As DXMenuItem = New DXMenuItem(link.Item.Caption, Sub() link.Item.PerformClick())
				itm.BeginGroup = hasPrev Or link.BeginGroup
				itm.Tag = link.Item.Tag
				itm.ImageOptions.Image = link.Item.Glyph
				If itm.ImageOptions.Image Is Nothing Then
					itm.ImageOptions.Image = GlobalProperties.GlobalImages.GetImage16x16(itm.Caption)
					itm.ImageOptions.LargeImage = GlobalProperties.GlobalImages.GetImage32x32(itm.Caption)
				End If
				dxMenu.Items.Add(itm)
				hasPrev = False
			End If
		Next link
	End Sub

	''' <summary>
	''' prevCnt + 1 is the index the group's first new item will take. Example: 3 existing items
	''' give prevCnt 2; if the group adds 2, the count 5 &gt; 3 and item 3 gets BeginGroup. For an
	''' empty menu, prevCnt is -1 and index 0 is marked.
	''' </summary>
	Public Shared Sub ImportMenuItemsFromRibbonPage(dxMenu As DXSubMenuItem, page As RibbonPage)
		For Each grp As RibbonPageGroup In page.Groups
			Dim prevCnt As Integer = dxMenu.Items.Count - 1
			ImportMenuItmesFromRibonPageGroup(dxMenu, grp)
			' Groups that add nothing leave the count unchanged and mark nothing.
			If dxMenu.Items.Count > prevCnt + 1 Then dxMenu.Items(prevCnt + 1).BeginGroup = True
		Next grp
	End Sub

	''' <summary>
	''' Applies the same first-new-item separator rule per page, skipping hidden pages. Each page's
	''' groups then repeat the rule inside it.
	''' </summary>
	Public Shared Sub ImportMenuItemsFromRibbonControl(dxMenu As DXSubMenuItem, ribon As RibbonControl)
		For Each page As RibbonPage In ribon.Pages
			If Not page.Visible Then Continue For
			Dim prevCnt As Integer = dxMenu.Items.Count - 1
			ImportMenuItemsFromRibbonPage(dxMenu, page)
			If dxMenu.Items.Count > prevCnt + 1 Then dxMenu.Items(prevCnt + 1).BeginGroup = True
		Next page
	End Sub

	''' <summary>
	''' Like the enum import above, but every item is a check item without an image, and page
	''' attributes always open submenus. fldValue -1, or any negative value, leaves each attribute's
	''' own Checked state. Otherwise a flag enum checks every field sharing a bit with fldValue, and
	''' a plain enum checks the field equal to it.
	''' </summary>
	Public Shared Sub ImportMenuCheckItemsFromEnum(dxMenu As DXSubMenuItem, enumType As Type, Optional fldValue As Long = -1, Optional bIsFlag As Boolean = False)
		Dim parentMenu As DXSubMenuItem = dxMenu
		Dim createSubMenus As Boolean = True
		Dim enumText As String = enumType.FullName
		For Each eVal In [Enum].GetValues(enumType)
			Dim fldName As String = [Enum].GetName(enumType, eVal)
			Dim fldInfo As Reflection.FieldInfo = enumType.GetField(fldName)

			Dim pageAttr As MenuPageAttribute = Attribute.GetCustomAttribute(fldInfo, GetType(MenuPageAttribute), True)
			Dim groupAttr As MenuGroupAttribute = Attribute.GetCustomAttribute(fldInfo, GetType(MenuGroupAttribute), True)
			Dim itemAttr As MenuItemAttribute = Attribute.GetCustomAttribute(fldInfo, GetType(MenuItemAttribute), True)

			If itemAttr Is Nothing Then itemAttr = New MenuItemAttribute(Utilities.EnumDescriptionAttribute.GetEnumDescription(eVal), fldInfo.Name)
			If fldValue >= 0 Then
				If bIsFlag Then
					' Example: Read=1, Write=2, Exec=4 and fldValue 3 check Read and Write. A
					' zero-valued field is never checked here, since 3 And 0 is 0.
					itemAttr.Checked = (fldValue And CLng(eVal)) <> 0
				Else
					' In non-flag mode, fldValue 0 checks the field whose value is 0.
					itemAttr.Checked = (fldValue = Convert.ToInt64(eVal))
				End If
			End If
			If String.IsNullOrEmpty(itemAttr.Caption) Then itemAttr.Caption = Utilities.EnumDescriptionAttribute.GetEnumDescription(eVal)
			If String.IsNullOrEmpty(itemAttr.Tooltip) Then itemAttr.Tooltip = "Context menu command: " & itemAttr.Caption
			If String.IsNullOrEmpty(itemAttr.ImageKey) Then itemAttr.ImageKey = fldInfo.Name

			If createSubMenus Then
				If pageAttr IsNot Nothing Then
					If String.IsNullOrEmpty(pageAttr.Caption) Then pageAttr.Caption = Utilities.EnumDescriptionAttribute.GetEnumDescription(eVal)
					If String.IsNullOrEmpty(pageAttr.ImageKey) Then pageAttr.ImageKey = fldInfo.Name
					Dim subMemu As DXSubMenuItem = New DXSubMenuItem(pageAttr.Caption)
					parentMenu.Items.Add(subMemu)
					subMemu.BeginGroup = itemAttr.BeginGroup OrElse groupAttr IsNot Nothing
					dxMenu = subMemu
				End If
			End If
			Dim dxItem As DXMenuItem = New DXMenuCheckItem() With {.Checked = itemAttr.Checked}
			dxItem.BeginGroup = itemAttr.BeginGroup OrElse groupAttr IsNot Nothing OrElse pageAttr IsNot Nothing
			dxItem.Caption = itemAttr.Caption
			dxItem.Enabled = itemAttr.Enabled
			dxItem.Tag = enumText & "." & fldInfo.Name
			dxMenu.Items.Add(dxItem)
		Next eVal
	End Sub

	''' <summary>
	''' Adds Explorer, open, edit, share, mail and system-menu actions for a rooted path that exists
	''' as a file, or whose parent folder exists. The trimmed copy fileName is used only by the
	''' built-in editor item; every other action uses filePath as it was reduced below.
	''' </summary>
	Public Shared Sub ImportMenuItemsForFilePath(dxMenu As DXSubMenuItem, filePath As String)
		Dim fileName As String = filePath.Trim(ControlChars.Cr, ControlChars.Lf, ControlChars.Tab, " "c, "'"c)
		Try
			' IsPathRooted may throw on malformed input, and that is treated like a relative path:
			' no items are added.
			If Not IO.Path.IsPathRooted(filePath) Then Exit Sub
		Catch ex As Exception
			Exit Sub
		End Try

		' A wildcard pattern is reduced to its directory, so the folder actions apply to it.
		If filePath.Contains("*") OrElse filePath.Contains("?") Then
			filePath = IO.Path.GetDirectoryName(filePath)
		End If

		' Strips a trailing ":suffix" from the last path segment, while the index test above 3
		' protects the drive colon. Example: "C:\logs\app.log:42" has its last colon at 15, so it
		' becomes "C:\logs\app.log".
		If filePath.Substring(filePath.LastIndexOf("\") + 1).Contains(":") And filePath.LastIndexOf(":") > 3 Then
			filePath = filePath.Substring(0, filePath.LastIndexOf(":"))
		End If

		If filePath Is Nothing OrElse Not TextUtils.StringValidators.IsValidPath(filePath, True) Then Exit Sub

		Dim isExistFile As Boolean = False
		Dim isExistFolder As Boolean = False
		If IO.File.Exists(filePath) Then isExistFile = True
		' An existing folder is not a file, so filePath is replaced by its parent: "C:\data"
		' becomes "C:\". For a root, GetDirectoryName returns Nothing, Directory.Exists is False,
		' and the method exits.
		Dim folderPath As String = IO.Path.GetDirectoryName(filePath)
		If IO.Directory.Exists(folderPath) Then isExistFolder = True
		If Not isExistFile AndAlso isExistFolder Then filePath = folderPath
		If Not (isExistFile Or isExistFolder) Then
			Exit Sub
		End If

		' Every action passes a scheme-prefixed path to HelpersUI.HandleHyperLink. The closure
		' reads filePath at click time, after the reductions above, and any exception is reported
		' rather than thrown.
		Dim dxItem As DXMenuItem = New DXMenuItem(String.Format("{0} in Windows Explorer", If(isExistFile, "Open file location", "Open folder")),
			Sub()
				Try
					HelpersUI.HandleHyperLink("showinfolder:" & filePath)
				Catch ex As Exception
					GlobalProperties.ExceptionHandler.HandleAppException(ex)
				End Try
			End Sub)
		dxItem.BeginGroup = True
		dxItem.Tag = Nothing
		dxItem.ImageOptions.Image = GlobalProperties.GlobalImages.GetImage16x16("OperatingSystem")
		dxItem.ImageOptions.LargeImage = GlobalProperties.GlobalImages.GetImage32x32("OperatingSystem")
		dxMenu.Items.Add(dxItem)

		' Open, edit, share and mail actions are offered only for an existing file, not a folder
		' fallback.
		If isExistFile Then
			dxItem = New DXMenuItem("Open with default application",
				Sub()
					Try
						HelpersUI.HandleHyperLink("start:" & filePath)
					Catch ex As Exception
						GlobalProperties.ExceptionHandler.HandleAppException(ex)
					End Try
				End Sub)
			dxItem.BeginGroup = False
			dxItem.Tag = Nothing
			dxItem.ImageOptions.Image = GlobalProperties.GlobalImages.GetImage16x16("open")
			dxItem.ImageOptions.LargeImage = GlobalProperties.GlobalImages.GetImage32x32("open")
			dxMenu.Items.Add(dxItem)

			dxItem = New DXMenuItem("Open with built in text editor",
				Sub()
					Try
						HelpersUI.HandleHyperLink("builtinedit:" & fileName)
					Catch ex As Exception
						GlobalProperties.ExceptionHandler.HandleAppException(ex)
					End Try
				End Sub)
			dxItem.BeginGroup = False
			dxItem.Tag = Nothing
			dxItem.ImageOptions.Image = GlobalProperties.GlobalImages.GetImage16x16("edit")
			dxItem.ImageOptions.LargeImage = GlobalProperties.GlobalImages.GetImage32x32("edit")
			dxMenu.Items.Add(dxItem)

			dxItem = New DXMenuItem("Share file",
				Sub()
					Try
						HelpersUI.HandleHyperLink("share:" & filePath)
					Catch ex As Exception
						GlobalProperties.ExceptionHandler.HandleAppException(ex)
					End Try
				End Sub)
			dxItem.BeginGroup = True
			dxItem.Tag = Nothing
			dxItem.ImageOptions.Image = GlobalProperties.GlobalImages.GetImage16x16("share")
			dxItem.ImageOptions.LargeImage = GlobalProperties.GlobalImages.GetImage32x32("share")
			dxMenu.Items.Add(dxItem)

			dxItem = New DXMenuItem("Send as e-mail attachment",
				Sub()
					Try
						HelpersUI.HandleHyperLink("sendattachment:" & filePath)
					Catch ex As Exception
						GlobalProperties.ExceptionHandler.HandleAppException(ex)
					End Try
				End Sub)
			dxItem.BeginGroup = False
			dxItem.Tag = Nothing
			dxItem.ImageOptions.Image = GlobalProperties.GlobalImages.GetImage16x16("mail")
			dxItem.ImageOptions.LargeImage = GlobalProperties.GlobalImages.GetImage32x32("mail")
			dxMenu.Items.Add(dxItem)
		End If

		' Added for both the file and the folder case, and it always starts a new group.
		dxItem = New DXMenuItem(String.Format("System context menu{0}", If(isExistFile, "", " for the folder")),
			Sub()
				Try
					HelpersUI.HandleHyperLink("wincontextmenu:" & filePath)
				Catch ex As Exception
					GlobalProperties.ExceptionHandler.HandleAppException(ex)
				End Try
			End Sub)
		dxItem.BeginGroup = True
		dxItem.Tag = Nothing
		dxItem.ImageOptions.Image = GlobalProperties.GlobalImages.GetImage16x16("properties")
		dxItem.ImageOptions.LargeImage = GlobalProperties.GlobalImages.GetImage32x32("properties")
		dxMenu.Items.Add(dxItem)
	End Sub

	''' <summary>
	''' Adds Google, Bing and Stack Exchange search items. Empty or whitespace text adds nothing,
	''' which leaves a caller's submenu empty.
	''' </summary>
	Public Shared Sub ImportMenuItemsForWebSearch(dxMenu As DXSubMenuItem, textToSearch As String)
		If String.IsNullOrWhiteSpace(textToSearch) Then Exit Sub
		textToSearch = textToSearch.ReplaceAll({vbCr(0), vbLf(0), vbTab(0)}, " ")

		' The caption uses a 25-character form, while the query uses up to 255 characters.
		Dim heading As String = Utilities.StringHelpers.TruncateForDisplay(textToSearch, 25, True).Replace(vbCrLf, " ")
		Dim shortText As String = Utilities.StringHelpers.TruncateForDisplay(textToSearch, 255, False).Replace(vbCrLf, " ")

		' One handler serves all three items. It reads the target URL from the clicked item's Tag
		' through a late-bound call on the sender.
		Dim clickHandler = Sub(s, e)
							   Try
								   HelpersUI.HandleHyperLink(s.Tag.ToString)
							   Catch ex As Exception
								   CommonServiceProviders.ExceptionHandler.HandleAppException(ex)
							   End Try

						   End Sub

		Dim dxItem As New DXMenuItem
		dxItem.BeginGroup = True
		dxItem.Caption = $"Search '{heading}' on Google"
		' EscapeDataString percent-encodes spaces, non-ASCII characters and reserved characters
		' such as '&' and '#'.
		dxItem.Tag = "https://www.google.com/search?q=" + Uri.EscapeDataString(shortText)
		AddHandler dxItem.Click, clickHandler
		dxMenu.Items.Add(dxItem)

		dxItem = New DXMenuItem With {
			.Caption = $"Search '{heading}' on Bing",
			.Tag = "https://www.bing.com/search?q=" + Uri.EscapeDataString(shortText)
		}
		AddHandler dxItem.Click, clickHandler
		dxMenu.Items.Add(dxItem)

		dxItem = New DXMenuItem With {
			.Caption = $"Search '{heading}' on Stack Exchange",
			.Tag = "https://stackexchange.com/search?q=" + Uri.EscapeDataString(shortText)
		}
		AddHandler dxItem.Click, clickHandler
		dxMenu.Items.Add(dxItem)
	End Sub

	''' <summary>
	''' Adds Notepad, AI-prompt, save and binary-conversion items for a text value. showAll is
	''' always True, so the save and conversion items appear whether or not a debugger is attached.
	''' </summary>
	Public Shared Sub ImportMenuItemsForGridVisualizes(dxMenu As DXSubMenuItem, cellText As String)
		Dim showAll As Boolean = True
		If String.IsNullOrWhiteSpace(cellText) Then Exit Sub

		Dim dxItem As DXMenuItem = New DXMenuItem
		dxItem.BeginGroup = True
		dxItem.Caption = "Show in 'Notepad'"
		AddHandler dxItem.Click, Sub(s, e)
									 Try
										 WinHelpers.ExternalWinPrograms.ShowInNotepad(cellText)
									 Catch ex As Exception
										 CommonServiceProviders.ExceptionHandler.HandleAppException(ex)
									 End Try

								 End Sub
		dxMenu.Items.Add(dxItem)

		dxItem = New DXMenuItem
		dxItem.BeginGroup = True
		dxItem.Caption = "Prepare AI Prompt"
		AddHandler dxItem.Click, Sub(s, e)
									 Try
										 WinHelpers.ExternalWinPrograms.PrepareAIPrompt(cellText)
									 Catch ex As Exception
										 CommonServiceProviders.ExceptionHandler.HandleAppException(ex)
									 End Try

								 End Sub
		dxMenu.Items.Add(dxItem)

		If showAll Or Debugger.IsAttached Then
			dxItem = New DXMenuItem
			dxItem.Caption = "Save as ASCII text file..."
			AddHandler dxItem.Click, Sub(s, e)
										 Try
											 ' ShowSaveFile returning Nothing means no file was
											 ' chosen, and nothing is written.
											 Dim filename As String = ServiceProviders.Instance.GetProvider(Of AlreLor.Services.UI.ICommonDialogsService)().ShowSaveFile("", Services.WinCommonDialogsService.GetAllKnownDialogFilter(), Nothing, 0)
											 If filename Is Nothing Then Exit Sub
											 ' Encoding.ASCII writes each non-ASCII character as
											 ' '?'.
											 IO.File.WriteAllText(filename, cellText, Text.Encoding.ASCII)
											 HelpersUI.ReportFileSaved(filename)
										 Catch ex As Exception
											 CommonServiceProviders.ExceptionHandler.HandleAppException(ex)
										 End Try

									 End Sub
			dxMenu.Items.Add(dxItem)

			dxItem = New DXMenuItem
			dxItem.Caption = "Save as UTF8-BOM text file..."
			AddHandler dxItem.Click, Sub(s, e)
										 Try
											 Dim filename As String = ServiceProviders.Instance.GetProvider(Of AlreLor.Services.UI.ICommonDialogsService)().ShowSaveFile("", Services.WinCommonDialogsService.GetAllKnownDialogFilter(), Nothing, 0)
											 If filename Is Nothing Then Exit Sub
											 ' WriteAllText with Encoding.UTF8 writes the
											 ' byte-order mark, as the caption says.
											 IO.File.WriteAllText(filename, cellText, Text.Encoding.UTF8)
											 HelpersUI.ReportFileSaved(filename)
										 Catch ex As Exception
											 CommonServiceProviders.ExceptionHandler.HandleAppException(ex)
										 End Try

									 End Sub
			dxMenu.Items.Add(dxItem)

			dxItem = New DXMenuItem
			dxItem.Caption = "Convert from Base64 string and save to binary file..."
			AddHandler dxItem.Click, Sub(s, e)
										 Try
											 ' The match supplies the MIME type for the
											 ' suggested file name and the data to decode. With no
											 ' match every group is empty.
											 Dim b64 As Text.RegularExpressions.Regex = New Text.RegularExpressions.Regex("data:(?<mime>[\w\/\-\.]+);\s*(?<encoding>\w+),\s*(?<data>.*?)[\'\""]", Text.RegularExpressions.RegexOptions.Singleline Or Text.RegularExpressions.RegexOptions.ExplicitCapture Or Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.CultureInvariant)
											 ' Example: for text containing
											 ' src="data:image/png;base64,AAAA", the match gives
											 ' mime image/png and data AAAA. A data URI with no
											 ' closing quote or apostrophe after it does not
											 ' match, so the whole cell text is decoded instead.
											 Dim mtc As Text.RegularExpressions.Match = b64.Match(cellText)
											 Dim strMime As String = mtc.Groups("mime").Value
											 Dim strEncoding As String = mtc.Groups("encoding").Value
											 Dim strData As String = mtc.Groups("data").Value

											 ' "dat" is the extension used when there is no MIME
											 ' type or it maps to no extension.
											 Dim primaryExt As String = "dat"
											 If Not String.IsNullOrEmpty(strMime) Then
												 primaryExt = Utilities.MimeTypes.GetExtension(strMime)
												 If String.IsNullOrWhiteSpace(primaryExt) Then primaryExt = "dat"
											 End If
											 Dim fileName As String = "file." & primaryExt

											 ' The matched data, or the whole cell text when
											 ' nothing matched, is decoded, and this runs
											 ' before the dialog, so a decode exception is
											 ' reported without showing it.
											 Dim bData As Byte() = Utilities.StringHelpers.Base64StringToByteArray(If(mtc.Success, strData, cellText))
											 Dim filename2 As String = ServiceProviders.Instance.GetProvider(Of AlreLor.Services.UI.ICommonDialogsService)().ShowSaveFile(fileName, Services.WinCommonDialogsService.GetAllKnownDialogFilter(), Nothing, 0)
											 If filename2 Is Nothing Then Exit Sub
											 IO.File.WriteAllBytes(filename2, bData)
											 HelpersUI.ReportFileSaved(filename2)
										 Catch ex As Exception
											 CommonServiceProviders.ExceptionHandler.HandleAppException(ex)
										 End Try

									 End Sub
			dxMenu.Items.Add(dxItem)

			dxItem = New DXMenuItem
			dxItem.Caption = "Convert from HEX string and save to binary file..."
			AddHandler dxItem.Click, Sub(s, e)
										 Try
											 ' Decoding runs before the dialog, so text that is
											 ' not valid hex is reported without a save dialog
											 ' appearing.
											 Dim bData As Byte() = Utilities.StringHelpers.FromHexString(cellText)
											 Dim filename As String = ServiceProviders.Instance.GetProvider(Of AlreLor.Services.UI.ICommonDialogsService)().ShowSaveFile("", Services.WinCommonDialogsService.GetAllKnownDialogFilter(), Nothing, 0)
											 If filename Is Nothing Then Exit Sub
											 IO.File.WriteAllBytes(filename, bData)
											 HelpersUI.ReportFileSaved(filename)
										 Catch ex As Exception
											 CommonServiceProviders.ExceptionHandler.HandleAppException(ex)
										 End Try

									 End Sub
			dxMenu.Items.Add(dxItem)
		End If

	End Sub

	''' <summary>
	''' Offers every menu that can apply to an arbitrary string: file or folder actions, a URL item,
	''' web search and text export. Each stage has its own Try, and a failure is reported only when
	''' a debugger is attached, otherwise ignored, so later stages still run.
	''' </summary>
	Public Shared Sub ImportMenuItemsForSomeTextString(dxMenu As DXSubMenuItem, textString As String)
		If String.IsNullOrWhiteSpace(textString) Then Exit Sub

		Try
			ImportMenuItemsForFilePath(dxMenu, textString)
		Catch ex As Exception
			If Debugger.IsAttached Then GlobalProperties.ExceptionHandler.HandleDebugException(ex)
		End Try

		' Only an absolute, well-formed URI gets the browser item. Its click hands the raw string
		' to Process.Start.
		If Uri.IsWellFormedUriString(textString, UriKind.Absolute) Then
			Dim dxItem As DXMenuItem = New DXMenuItem()
			dxItem.ImageOptions.Image = GlobalProperties.GlobalImages.GetImage16x16("ViewOnWeb")
			dxItem.Caption = "Open this URL in default browser or application"
			AddHandler dxItem.Click, Sub(s, e)
										 Try
											 Process.Start(textString)
										 Catch ex As Exception
											 CommonServiceProviders.ExceptionHandler.HandleAppException(ex)
										 End Try

									 End Sub
			dxMenu.Items.Add(dxItem)
		End If

		Try
			Dim dxWebSearch As DXSubMenuItem = New DXSubMenuItem("Web search")
			dxWebSearch.BeginGroup = True
			ImportMenuItemsForWebSearch(dxWebSearch, textString)
			' The submenu is attached only if the search import added items, so an empty "Web
			' search" entry never appears.
			If dxWebSearch.Items.Count > 0 Then dxMenu.Items.Add(dxWebSearch)
		Catch ex As Exception
			If Debugger.IsAttached Then GlobalProperties.ExceptionHandler.HandleDebugException(ex)
		End Try

		Try
			Dim dxGridVisualizes As DXSubMenuItem = New DXSubMenuItem("Export text value")
			ImportMenuItemsForGridVisualizes(dxGridVisualizes, textString)
			' The same rule applies here: an export submenu with no items is not added.
			If dxGridVisualizes.Items.Count > 0 Then dxMenu.Items.Add(dxGridVisualizes)
		Catch ex As Exception
			If Debugger.IsAttached Then GlobalProperties.ExceptionHandler.HandleDebugException(ex)
		End Try
	End Sub

End Class
