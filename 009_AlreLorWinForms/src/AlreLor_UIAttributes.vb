''' <summary>
''' MenuItemAttribute allows fields to be used for menu system creation.
''' </summary>
<System.AttributeUsage(System.AttributeTargets.Field, AllowMultiple:=False, Inherited:=False)>
Public Class MenuItemAttribute
    Inherits System.Attribute

    ''' <summary>
    ''' With no arguments every property keeps its initializer value, but named arguments in the
    ''' attribute usage can still set any of them, such as Shortcut or Enabled.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(Caption As String)
        Me.Caption = Caption
    End Sub
    Public Sub New(Caption As String, ImageKey As String)
        Me.Caption = Caption
        Me.ImageKey = ImageKey
    End Sub
    ''' <summary>
    ''' Sets Caption, ImageKey, ToolTip and IsCheckItem from the arguments, and every other property
    ''' keeps its default.
    ''' </summary>
    Public Sub New(Caption As String, ImageKey As String, ToolTip As String, GroupSeparator As Boolean, IsCheckItem As Boolean)
        Me.Caption = Caption
        Me.ImageKey = ImageKey
        Me.ToolTip = ToolTip
        Me.IsCheckItem = IsCheckItem
    End Sub

    Public Property Caption As String = Nothing
    Public Property ToolTip As String = Nothing
    Public Property ImageKey As String = Nothing
    ''' <summary>
    ''' IsCheckItem and Checked are separate flags, and no constructor takes Checked, so only a
    ''' named argument can set it.
    ''' </summary>
    Public Property IsCheckItem As Boolean = False
    Public Property Checked As Boolean = False
    ''' <summary>
    ''' Shortcut.None gives the item no keyboard shortcut unless one is named.
    ''' </summary>
    Public Property Shortcut As System.Windows.Forms.Shortcut = System.Windows.Forms.Shortcut.None
    ''' <summary>
    ''' -1 is outside any zero-based index range, so it marks that no image index was given.
    ''' </summary>
    Public Property ImageIndex As Integer = -1
    Public Property BeginGroup As Boolean = False
    ''' <summary>
    ''' Enabled starts as True, unlike the other Boolean flags, which start as False.
    ''' </summary>
    Public Property Enabled As Boolean = True
    Public Property NoToolbar As Boolean = False

End Class

''' <summary>
''' MenuPageAttribute defines a Page for use with the Page Menu object.
''' </summary>
<System.AttributeUsage(System.AttributeTargets.Field, AllowMultiple:=False, Inherited:=False)>
Public Class MenuPageAttribute
    Inherits System.Attribute

    ''' <summary>
    ''' Each overload fills Caption, then ImageKey, then ToolTip, in that order, and leaves the rest
    ''' as Nothing.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(Caption As String)
        Me.Caption = Caption
    End Sub
    Public Sub New(Caption As String, ImageKey As String)
        Me.Caption = Caption
        Me.ImageKey = ImageKey
    End Sub
    Public Sub New(Caption As String, ImageKey As String, ToolTip As String)
        Me.Caption = Caption
        Me.ImageKey = ImageKey
        Me.ToolTip = ToolTip
    End Sub
    Public Property Caption As String = Nothing
    Public Property ToolTip As String = Nothing
    Public Property ImageKey As String = Nothing

End Class

''' <summary>
''' MenuGroupAttribute defines each Group to be used when creating Pages.
''' </summary>
<System.AttributeUsage(System.AttributeTargets.Field, AllowMultiple:=False, Inherited:=False)>
Public Class MenuGroupAttribute
    Inherits System.Attribute
    ''' <summary>
    ''' Same constructors and properties as MenuPageAttribute, but it is a separate type, so a
    ''' reflection lookup for one attribute never matches fields marked with the other.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(Caption As String)
        Me.Caption = Caption
    End Sub
    Public Sub New(Caption As String, ImageKey As String)
        Me.Caption = Caption
        Me.ImageKey = ImageKey
    End Sub
    Public Sub New(Caption As String, ImageKey As String, ToolTip As String)
        Me.Caption = Caption
        Me.ImageKey = ImageKey
        Me.ToolTip = ToolTip
    End Sub
    Public Property Caption As String = Nothing
    Public Property ToolTip As String = Nothing
    Public Property ImageKey As String = Nothing
End Class
