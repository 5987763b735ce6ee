''' <summary>
''' Edits a flags-enum value as a checked list. Set FlagsEnum before Value: setting Value, and Load
''' outside the designer, run BindData, which does nothing while no enum type is set. BindData adds
''' one row per member and checks it when all the member's bits are in the value. For example, a
''' value of 5 checks members 1 and 4 but not 2, and a zero member is always checked. Reading Value
''' ORs the checked rows' Value column back together, so 1 and 4 give 5. Localize True shows member
''' names; False shows EnumDescriptionAttribute text.
''' </summary>
Public Class ucFlags

    Dim m_typeEnum As Type
    Dim m_Value As Long
    Dim m_Localize As Boolean
    Dim m_bLoaded As Boolean

    Public Sub New()
        m_Localize = False
        m_bLoaded = False
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Property Value() As Long
        Get
            Dim enumMember As Long

            m_Value = 0

            For Each drv As DataRowView In CheckedListBox1.CheckedItems
                enumMember = CLng(drv.Item("Value"))
                m_Value = m_Value Or enumMember
            Next
            Return m_Value
        End Get
        Set(value As Long)
            m_Value = value
            Me.BindData()
        End Set
    End Property

    Public WriteOnly Property FlagsEnum As Type
        Set(value As Type)
            m_typeEnum = value
        End Set
    End Property

    Public Property Localize As Boolean
        Get
            Return m_Localize
        End Get
        Set(value As Boolean)
            m_Localize = value
        End Set
    End Property

    Private Sub BindData()
        If m_typeEnum Is Nothing Then Return

        Dim dt As New DataTable

        dt.Columns.Add("Check", GetType(Boolean))
        dt.Columns.Add("Description", GetType(String))
        dt.Columns.Add("Value", GetType(Long))

        Dim checkList As New ArrayList

        Dim index As Integer = 0
        For Each enumMember As Long In [Enum].GetValues(m_typeEnum)
            Dim desc As String

            If m_Localize Then
                desc = [Enum].GetName(m_typeEnum, enumMember)
            Else
                desc = AlreLor.Utilities.EnumDescriptionAttribute.GetEnumDescription(m_typeEnum, enumMember)
            End If

            Dim check As Boolean = ((m_Value And enumMember) = enumMember)

            Dim row As DataRow = dt.NewRow()
            row("Check") = check
            row("Description") = desc
            row("Value") = enumMember
            dt.Rows.Add(row)

            If (enumMember And m_Value) = enumMember Then
                checkList.Add(index)
            End If

            index += 1
        Next

        CheckedListBox1.DataSource = dt
        CheckedListBox1.DisplayMember = "Description"
        CheckedListBox1.ValueMember = "Value"

        For Each index In checkList
            CheckedListBox1.SetItemChecked(index, True)
        Next
    End Sub

    Private Sub ucFlags_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not Me.DesignMode Then
            Me.BindData()
            m_bLoaded = True
        End If

    End Sub
End Class
