' Builds DevExpress ribbons for a host control and routes their clicks to callbacks supplied by
' the caller. The layout comes from one of two sources: an enum whose members carry MenuPage,
' MenuGroup and MenuItem attributes, or a string array in a small prefix syntax. Both
' CreateRibbonButtons overloads open a new page or group on a marker entry and fall back to
' default ones otherwise. Each CreateRibbon applies the shared SetUniversalRibbon style, adds the
' ribbon to the parent, builds the buttons, then adjusts header and minimize settings by page
' count. Clicks go through DefaultRibbonCommandHandler, which turns the item into a command string
' and calls either the executor or the check-state callback.
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports System.ComponentModel
Imports System.Reflection
Imports AlreLor.Extensions

Public Class RibbonMenuHelpers
    Private Sub New()

    End Sub

    ''' <summary>
    ''' The command string is the item's Tag when set, else its Caption. The enum builder stores the
    ''' member name in Tag, while the string builder leaves Tag empty, so the caption (without any
    ''' +/- prefix) becomes the command. Check items report their new Checked state through
    ''' checkstatechanged; button items go to executor; a missing callback drops the click. The
    ''' global exception stack is cleared first so each command starts with an empty list, and any
    ''' exception goes to the app exception handler instead of escaping the event.
    ''' </summary>
    Public Shared Sub DefaultRibbonCommandHandler(ByVal sender As Object, ByVal e As ItemClickEventArgs, ByVal executor As Action(Of String, ItemClickEventArgs), ByVal checkstatechanged As Action(Of String, Boolean, ItemClickEventArgs))
        Try
            AlreLor.Services.GlobalExcStackReportingException.GlobalExceptionStackService?.Exceptions.Clear()

            If TypeOf e.Item Is BarCheckItem Or TypeOf e.Item Is BarButtonItem Then
                Dim cmd As String = If(String.IsNullOrEmpty(e.Item.Tag?.ToString()), e.Item.Caption, e.Item.Tag.ToString())

                If TypeOf e.Item Is BarCheckItem Then
                    If checkstatechanged IsNot Nothing Then
                        checkstatechanged(cmd, (CType(e.Item, BarCheckItem)).Checked, e)
                    End If
                ElseIf TypeOf e.Item Is BarButtonItem Then
                    If executor IsNot Nothing Then
                        executor(cmd, e)
                    End If
                End If
            End If
        Catch ex As System.Reflection.TargetInvocationException
            GlobalProperties.ExceptionHandler.HandleAppException(ex.InnerException)
        Catch exp As Exception
            GlobalProperties.ExceptionHandler.HandleAppException(exp)
        End Try
    End Sub

    Public Shared Sub SetUniversalRibbon(ByVal RibbonControl1 As RibbonControl)
        '/////////////////////////////////////////////////////////////////////////////////
        '//   This is the portion common to the universal toolbar for both the MDI child
        '//   and MDI parent window toolbars.
        '/////////////////////////////////////////////////////////////////////////////////

        RibbonControl1.RibbonStyle = RibbonControlStyle.Office2019
        ' Always merge, so an MDI child's ribbon commands appear in the parent's ribbon.
        RibbonControl1.MdiMergeStyle = RibbonMdiMergeStyle.Always
        RibbonControl1.PopupShowMode = PopupShowMode.Classic
        RibbonControl1.ShowPageHeadersMode = ShowPageHeadersMode.Hide
        RibbonControl1.ShowApplicationButton = DevExpress.Utils.DefaultBoolean.False
        RibbonControl1.AllowMinimizeRibbon = True

        ' These header and minimize settings are only a baseline; CreateRibbon overwrites them
        ' once it knows how many pages were built.
        RibbonControl1.Minimized = False


    End Sub
    ''' <summary>
    ''' Enum-driven ribbon. enumType needs at least one member, because the first page is selected
    ''' afterwards. The ItemClick handler is wired only when executor is given, so checkstatechanged
    ''' on its own is never called.
    ''' </summary>
    Public Shared Function CreateRibbon(parentCtrl As Control, enumType As Type, Optional executor As Action(Of String, DevExpress.XtraBars.ItemClickEventArgs) = Nothing, Optional checkstatechanged As Action(Of String, Boolean, DevExpress.XtraBars.ItemClickEventArgs) = Nothing) As RibbonControl
        Dim r As RibbonControl = New RibbonControl()
        ' BeginInit and EndInit defer the ribbon's initialization until all pages and items have
        ' been added.
        r.BeginInit()

        r.Name = "RibbonControl1"
        r.Dock = DockStyle.Top

        RibbonMenuHelpers.SetUniversalRibbon(r)

        parentCtrl.Controls.Add(r)
        RibbonMenuHelpers.CreateRibbonButtons(r, enumType)
        ' Several pages: show the page tabs and start collapsed. A single page: no tabs, title in
        ' the form caption, and the ribbon is kept expanded.
        If r.Pages.Count > 1 Then
            r.ShowPageHeadersMode = ShowPageHeadersMode.Show
            r.ShowPageHeadersInFormCaption = DevExpress.Utils.DefaultBoolean.False
            r.AllowMinimizeRibbon = True

            r.Minimized = True

        Else
            r.ShowPageHeadersInFormCaption = DevExpress.Utils.DefaultBoolean.True
            r.AllowMinimizeRibbon = False

            r.Minimized = False
        End If


        r.SelectedPage = r.Pages.Item(0)

        r.EndInit()
        ' Add event handlers
        AddHandler r.Manager.ShortcutItemClick, Sub(s, e)

                                                    Dim layout = TryCast(DirectCast(s, RibbonBarManager).Ribbon?.Parent?.Parent, DevExpress.XtraLayout.LayoutControl)
                                                    If layout IsNot Nothing Then
                                                        If layout.ActiveControl IsNot DirectCast(s, RibbonBarManager).Ribbon.Parent Then
                                                            e.Cancel = True
                                                            Return
                                                        End If
                                                    End If
                                                    Dim layoutdock = TryCast(DirectCast(s, RibbonBarManager).Ribbon?.Parent?.Parent, DevExpress.XtraBars.Docking.ControlContainer)
                                                    If layoutdock IsNot Nothing Then
                                                        If layoutdock.Panel.ActiveControl IsNot DirectCast(s, RibbonBarManager).Ribbon.Parent Then
                                                            e.Cancel = True
                                                            Return
                                                        End If
                                                    End If
                                                    Dim layoutbase = TryCast(DirectCast(s, RibbonBarManager).Ribbon?.Parent?.Parent, ContainerControl)
                                                    If layoutbase IsNot Nothing Then
                                                        If (layoutbase.ActiveControl IsNot DirectCast(s, RibbonBarManager).Ribbon.Parent) Then
                                                            e.Cancel = True
                                                        End If
                                                    End If

                                                End Sub

        If executor IsNot Nothing Then
            AddHandler r.ItemClick, Sub(sender As Object, e As ItemClickEventArgs) RibbonMenuHelpers.DefaultRibbonCommandHandler(sender, e, Sub(cmd As String, item As ItemClickEventArgs)
                                                                                                                                                 executor(cmd, item)
                                                                                                                                             End Sub, checkstatechanged)

        End If

        Return r
    End Function
    ''' <summary>
    ''' Adds one item per enum member, in the order GetValues returns them. A member with MenuPage
    ''' opens a new page; the first member opens a default page named Menu if it has none. MenuGroup
    ''' likewise opens a group on the current page, with Actions as the default. Members without
    ''' these attributes join the latest page and group, so the attributes only need to sit on the
    ''' first member of each page or group.
    ''' </summary>
    Public Shared Sub CreateRibbonButtons(RibbonControl1 As RibbonControl, enumType As Type, Optional insertPosition As Integer = -1)
        Dim ribbonpage As RibbonPage = Nothing
        Dim ribbongroup As RibbonPageGroup = Nothing
        For Each val As Object In [Enum].GetValues(enumType)
            Dim EnumValue As FieldInfo = enumType.GetField([Enum].GetName(enumType, val))
            Dim MenuPg As MenuPageAttribute = Attribute.GetCustomAttribute(EnumValue, GetType(MenuPageAttribute), True)
            Dim MenuGroup As MenuGroupAttribute = Attribute.GetCustomAttribute(EnumValue, GetType(MenuGroupAttribute), True)
            Dim Menuitem As MenuItemAttribute = Attribute.GetCustomAttribute(EnumValue, GetType(MenuItemAttribute), True)
            Dim name As String
            Dim imagekey As String

            If MenuPg IsNot Nothing OrElse ribbonpage Is Nothing Then
                If MenuPg Is Nothing Then
                    name = "Menu"
                    imagekey = Nothing
                Else
                    ' Empty captions and image keys are filled in from the enum description and
                    ' the member name, and written back onto the attribute object.
                    If String.IsNullOrEmpty(MenuPg.Caption) Then
                        MenuPg.Caption = AlreLor.Utilities.EnumDescriptionAttribute.GetEnumDescription(val)
                    End If
                    If String.IsNullOrEmpty(MenuPg.ImageKey) Then
                        MenuPg.ImageKey = EnumValue.Name
                    End If
                    name = MenuPg.Caption
                    imagekey = MenuPg.ImageKey
                End If
                ribbonpage = New RibbonPage()
                ribbonpage.Name = name
                ribbonpage.Text = name
                ribbonpage.Visible = True
                If insertPosition < 0 Then
                    RibbonControl1.Pages.Add(ribbonpage)
                Else
                    RibbonControl1.Pages.Insert(insertPosition, ribbonpage)
                End If
                ' A new page always gets a new group, even when this member has no MenuGroup.
                ribbongroup = Nothing


            End If
            If MenuGroup IsNot Nothing OrElse ribbongroup Is Nothing Then
                If MenuGroup Is Nothing Then
                    name = "Actions"
                    imagekey = Nothing
                Else
                    If String.IsNullOrEmpty(MenuGroup.Caption) Then
                        MenuGroup.Caption = AlreLor.Utilities.EnumDescriptionAttribute.GetEnumDescription(val)
                    End If
                    If String.IsNullOrEmpty(MenuGroup.ImageKey) Then
                        MenuGroup.ImageKey = EnumValue.Name
                    End If
                    name = MenuGroup.Caption
                    imagekey = MenuGroup.ImageKey
                End If
                ribbongroup = New RibbonPageGroup()
                ribbongroup.Text = name
                ribbonpage.Groups.Add(ribbongroup)
            End If
            ' Members without MenuItem still get an item, captioned from the enum description,
            ' with the member name as image key.
            If Menuitem Is Nothing Then
                Menuitem = New MenuItemAttribute(AlreLor.Utilities.EnumDescriptionAttribute.GetEnumDescription(val), EnumValue.Name)
            End If
            If String.IsNullOrEmpty(Menuitem.Caption) Then
                Menuitem.Caption = AlreLor.Utilities.EnumDescriptionAttribute.GetEnumDescription(val)
            End If
            If String.IsNullOrEmpty(Menuitem.ToolTip) Then
                ' Default tooltip example: group Actions and caption Save give "Actions: Save".
                Menuitem.ToolTip = ribbongroup.Text & ": " & Menuitem.Caption
            End If
            If String.IsNullOrEmpty(Menuitem.ImageKey) Then
                Menuitem.ImageKey = EnumValue.Name
            End If
            Dim bt As BarItem
            If Menuitem.IsCheckItem Then
                bt = New BarCheckItem() With {
                .Checked = Menuitem.Checked
            }
            Else
                bt = New BarButtonItem()
            End If
            name = Menuitem.Caption
            imagekey = Menuitem.ImageKey
            ' The item Id is the enum value plus a fixed offset. GetRibonItemById adds the same
            ' offset, so callers look items up by enum value; for example, value 3 maps to Id
            ' 123456792.
            bt.Id = 123456789 + val
            bt.Caption = name
            bt.Description = name & ": " & Menuitem.ToolTip
            bt.RibbonStyle = RibbonItemStyles.All
            bt.ItemShortcut = New BarShortcut(Menuitem.Shortcut)
            bt.ShowItemShortcut = DevExpress.Utils.DefaultBoolean.True
            bt.Enabled = Menuitem.Enabled
            bt.Hint = Menuitem.ToolTip
            ' Tag holds the member name, which DefaultRibbonCommandHandler passes on as the
            ' command.
            bt.Tag = EnumValue.Name
            If Not String.IsNullOrEmpty(Menuitem.ImageKey) Then
                bt.Glyph = GlobalProperties.GlobalImages.GetImage16x16(imagekey)
                bt.LargeGlyph = GlobalProperties.GlobalImages.GetImage32x32(imagekey)
            End If

            RibbonControl1.Items.Add(bt)
            ' BeginGroup on the link draws a separator before this item inside its group.
            ribbongroup.ItemLinks.Add(bt).BeginGroup = Menuitem.BeginGroup

        Next
    End Sub

    ''' <summary>
    ''' String-driven ribbon. With commands Nothing, an empty ribbon is returned with no page
    ''' selected; a non-Nothing array must yield at least one page. Each click runs the handler
    ''' inside WorkingIndicator.Current.Execute for parentCtrl and is awaited in an Async Sub.
    ''' </summary>
    Public Shared Function CreateRibbon(parentCtrl As Control, Optional commands() As String = Nothing, Optional executor As Action(Of String, DevExpress.XtraBars.ItemClickEventArgs) = Nothing, Optional checkstatechanged As Action(Of String, Boolean, DevExpress.XtraBars.ItemClickEventArgs) = Nothing) As RibbonControl
        Dim r As RibbonControl = New RibbonControl()
        r.BeginInit()

        r.Name = "RibbonControl1"
        r.Dock = DockStyle.Top

        RibbonMenuHelpers.SetUniversalRibbon(r)

        parentCtrl.Controls.Add(r)
        If commands IsNot Nothing Then
            RibbonMenuHelpers.CreateRibbonButtons(r, commands)
            If r.Pages.Count > 1 Then
                r.ShowPageHeadersMode = ShowPageHeadersMode.Show
                r.ShowPageHeadersInFormCaption = DevExpress.Utils.DefaultBoolean.False
                r.AllowMinimizeRibbon = True

                r.Minimized = True

            Else
                r.ShowPageHeadersInFormCaption = DevExpress.Utils.DefaultBoolean.True
                r.AllowMinimizeRibbon = False

                r.Minimized = False
            End If

            r.SelectedPage = r.Pages.Item(0)
        End If


        r.EndInit()

        If executor IsNot Nothing Then
            AddHandler r.ItemClick, Async Sub(sender As Object, e As ItemClickEventArgs)
                                        Await WorkingIndicator.Current.Execute(parentCtrl, True, Sub() RibbonMenuHelpers.DefaultRibbonCommandHandler(sender, e, Sub(cmd As String, item As ItemClickEventArgs)
                                                                                                                                                                    executor(cmd, item)
                                                                                                                                                                End Sub, checkstatechanged), True)

                                    End Sub

        End If

        Return r
    End Function

    ''' <summary>
    ''' Command syntax, read in order: ||Name starts a page, |Name starts a group, an empty string
    ''' puts a separator before the next item, Text|key sets caption and image key, and a + or -
    ''' prefix makes a check item that starts checked or unchecked. Entries before any page or group
    ''' marker land in a default page named Menu and a default group named Commands.
    ''' </summary>
    Public Shared Sub CreateRibbonButtons(RibbonControl1 As RibbonControl, commands() As String, Optional insertPosition As Integer = -1)
        '0 Menu, Page
        '1 Commands, Group
        '2:N Commands


        Dim ribbonpage As RibbonPage = Nothing
        Dim ribbongroup As RibbonPageGroup = Nothing
        Dim SeparatorFlag As Boolean = False

        For Each cmd As String In commands
            Dim key, name As String
            ' ||Name also starts with |, so the Continue For below is what keeps it from opening a
            ' group as well.
            If cmd.StartsWith("||") OrElse ribbonpage Is Nothing Then
                name = If(cmd.StartsWith("||"), cmd.Substring(2), "Menu")
                key = name
                SeparatorFlag = False
                ribbonpage = New RibbonPage()
                ribbonpage.Name = name
                ribbonpage.Text = name
                ribbonpage.Visible = True
                If insertPosition < 0 Then
                    RibbonControl1.Pages.Add(ribbonpage)
                Else
                    RibbonControl1.Pages.Insert(insertPosition, ribbonpage)
                End If
                ' A new page drops the current group, so the next item or marker creates a group
                ' on this page.
                ribbongroup = Nothing

                If cmd.StartsWith("||") Then
                    Continue For
                End If

            End If
            If cmd.StartsWith("|") OrElse ribbongroup Is Nothing Then
                name = If(cmd.StartsWith("|"), cmd.Substring(1), "Commands")
                key = name
                SeparatorFlag = False

                ribbongroup = New RibbonPageGroup()
                ribbongroup.Text = name
                ribbongroup.Name = name
                ' The group image uses the group's name as its key; for example, |Edit looks up
                ' key Edit.
                ribbongroup.ImageOptions.Image = GlobalProperties.GlobalImages.GetImage16x16(key)
                ribbonpage.Groups.Add(ribbongroup)
                If cmd.StartsWith("|") Then
                    Continue For
                End If
            End If

            ' An empty entry adds no item and only flags the next item to start with a separator;
            ' the flag is also reset when a page or group starts.
            If (cmd = "") Then
                SeparatorFlag = True
                Continue For
            End If

            ' Example: "Save As|saveas" gives caption Save As and key saveas. Without a bar, the
            ' key is the whole entry passed through RemoveSpecialCharactersAndSpaces, with any +/-
            ' prefix still included.
            Dim idx = cmd.IndexOf("|")
            If idx >= 0 Then
                key = cmd.Substring(idx + 1)
                name = cmd.Substring(0, idx)
            Else
                key = cmd.RemoveSpecialCharactersAndSpaces()
                name = cmd

            End If

            Dim bt As BarItem
            ' "+Grid" gives a checked BarCheckItem captioned Grid; "-Grid" gives the same item
            ' unchecked.
            If name.StartsWith("+") OrElse name.StartsWith("-") Then
                If name.StartsWith("+") Then
                    bt = New BarCheckItem() With {
                    .Checked = True
                }
                Else
                    bt = New BarCheckItem() With {
                    .Checked = False
                }
                End If
                name = name.Substring(1)

            Else
                bt = New BarButtonItem()
            End If
            bt.Name = name
            bt.Caption = name
            bt.Description = ribbongroup.Name & ": " & name
            bt.RibbonStyle = RibbonItemStyles.All
            ' Images are set only for a non-empty key, so a "Text|" entry with nothing after the
            ' bar gets none.
            If key <> "" Then
                bt.Glyph = GlobalProperties.GlobalImages.GetImage16x16(key)
                bt.LargeGlyph = GlobalProperties.GlobalImages.GetImage32x32(key)
            End If
            bt.Hint = ribbongroup.Text & ": " & bt.Caption

            RibbonControl1.Items.Add(bt)
            ribbongroup.ItemLinks.Add(bt).BeginGroup = SeparatorFlag
            SeparatorFlag = False
        Next
    End Sub

    ''' <summary>
    ''' Only finds items built from an enum, whose Id is the enum value plus this same offset.
    ''' </summary>
    Public Shared Function GetRibonItemById(ByVal RibbonControl1 As RibbonControl, ByVal ItemId As Integer) As BarItem
        Return RibbonControl1.Items.FindById(123456789 + ItemId)
    End Function

    ''' <summary>
    ''' A missing or non-check item gives False, except that with a debugger attached it throws
    ''' instead.
    ''' </summary>
    Public Shared Function IsRibbonItemChecked(ByVal RibbonControl1 As RibbonControl, ByVal ItemId As Integer) As Boolean
        Dim item As BarCheckItem = TryCast(GetRibonItemById(RibbonControl1, ItemId), BarCheckItem)
        If item Is Nothing AndAlso Diagnostics.Debugger.IsAttached Then
            Throw New Exception("Error in IsRibbonItemChecked. ItemWithID is missing or not of type BarCheckItem")
        End If
        Return If(item Is Nothing, False, item.Checked)
    End Function
End Class
