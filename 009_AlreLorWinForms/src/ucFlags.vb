Imports System.ComponentModel
Imports System.Data
Imports System.Windows.Forms
Imports DevExpress.XtraEditors

Imports AlreLor.Utilities

''' <summary>
''' A checklist that edits a combined flag value, with one row per member of FlagsEnum.
''' </summary>
Public Class ucFlags

    ''' <summary>
    ''' Ctor
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'This call is required by the designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
    End Sub

    Private m_typeEnum As Type
    Private m_Value As Long

    ''' <summary>
    ''' The value that holds the flags
    ''' </summary>
    Public Property Value() As Long
        Get
            ' Once loaded, rebuilt from the checked rows on every read, overwriting the stored
            ' value. For example, checking 1 and 4 gives 5.
            If Not m_bLoaded Then
                Return m_Value
            End If
            Dim l As Long
            m_Value = 0
            For Each dv As DataRowView In CheckedListBox1.CheckedItems
                l = CType(dv("Value"), Long)
                m_Value = m_Value Or l
            Next
            Return m_Value
        End Get

        Set(value As Long)
            m_Value = value
            ' If FlagsEnum is not set yet, BindData returns at once and the value is only stored
            ' until Load binds it.
            BindData()
        End Set
    End Property

    ''' <summary>
    ''' The enum type that describes the flags
    ''' </summary>
    Public WriteOnly Property FlagsEnum() As Type
        Set(value As Type)
            ' Does not rebind, so set this before Value or before the control loads.
            m_typeEnum = value
        End Set
    End Property

    Dim m_Localize As Boolean = False

    Public Property Localize As Boolean
        Get
            Return m_Localize
        End Get
        Set(value As Boolean)
            m_Localize = value
        End Set
    End Property

    Dim m_bLoaded As Boolean = False

    Private Sub BindData()
        ' bind the data to the datagrid
        If m_typeEnum Is Nothing Then
            Return
        End If

        Dim dt As DataTable = New DataTable()
        dt.Columns.Add("Check", GetType(Boolean))
        dt.Columns.Add("Description", GetType(String))
        dt.Columns.Add("Value", GetType(Long))

        Dim o As Long
        Dim s As String
        Dim index As Integer = 0
        Dim UsedItems = New ArrayList()

        ' A member is checked when all its bits are set. For example, value 3 checks members 1, 2
        ' and 3, and a member equal to 0 is always checked.
        For Each o In [Enum].GetValues(m_typeEnum)
            ' With Localize set, the raw member name is shown. Otherwise the description attribute
            ' text is shown.
            If (m_Localize) Then
                s = [Enum].GetName(m_typeEnum, o)
            Else
                s = AlreLor.Utilities.EnumDescriptionAttribute.GetEnumDescription(m_typeEnum, o)
            End If
            Dim row As DataRow = dt.NewRow()
            row("Check") = ((m_Value And CLng(o)) = CLng(o))
            row("Description") = s
            row("Value") = CLng(o)
            dt.Rows.Add(row)

            If ((CLng(o) And m_Value) = CLng(o)) Then
                UsedItems.Add(index)
            End If

            index += 1
        Next

        CheckedListBox1.DataSource = dt
        CheckedListBox1.DisplayMember = "Description"
        CheckedListBox1.ValueMember = "Value"

        ' Checks are applied by index after binding. Rows were added in GetValues order, so the
        ' indices match the rows.
        For Each i As Integer In UsedItems
            CheckedListBox1.SetItemChecked(i, True)
        Next
    End Sub

    Private Sub ucFlags_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not DesignMode Then
            BindData()
            m_bLoaded = True
        End If
    End Sub
End Class
