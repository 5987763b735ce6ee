Imports System.Drawing

Namespace My.Resources
    ''' <summary>
    ''' The program's images. They are blank placeholders of the size their names give.
    ''' </summary>
    Friend Module Resources
        ''' <summary>
        ''' Cache keyed by image name, so each property returns the same Bitmap object on every
        ''' call. All callers share that instance.
        ''' </summary>
        Private ReadOnly m_Images As New Dictionary(Of String, Image)

        ''' <summary>
        ''' The first request for a name creates a square bitmap of size×size pixels. Later requests
        ''' return the cached bitmap and ignore size. The lock keeps concurrent first requests from
        ''' creating two bitmaps for one name.
        ''' </summary>
        Private Function Blank(name As String, size As Integer) As Bitmap
            SyncLock m_Images
                If Not m_Images.ContainsKey(name) Then m_Images(name) = New Bitmap(size, size)
                Return CType(m_Images(name), Bitmap)
            End SyncLock
        End Function

        ''' <summary>
        ''' Cached Icon, so its native handle is made only once.
        ''' </summary>
        Private m_Expander_1 As Icon = Nothing
        Friend ReadOnly Property Expander_1 As Icon
            Get
                ' GetHicon turns the cached 32×32 bitmap into a native icon handle, and
                ' Icon.FromHandle wraps that handle. After the first read the stored Icon is
                ' returned.
                If m_Expander_1 Is Nothing Then m_Expander_1 = Icon.FromHandle(Blank("Expander_1", 32).GetHicon())
                Return m_Expander_1
            End Get
        End Property

        ''' <summary>
        ''' Each property below passes its own name as the cache key, with the size its name
        ''' suggests. For example, design_16x16 is 16×16, and AboutBoxRewards is 64×64.
        ''' </summary>
        Friend ReadOnly Property LogoIcon As Bitmap
            Get
                Return Blank("LogoIcon", 32)
            End Get
        End Property
        Friend ReadOnly Property AboutBoxRewards As Bitmap
            Get
                Return Blank("AboutBoxRewards", 64)
            End Get
        End Property
        Friend ReadOnly Property DashboardViewer As Bitmap
            Get
                Return Blank("DashboardViewer", 32)
            End Get
        End Property
        Friend ReadOnly Property design_16x16 As Bitmap
            Get
                Return Blank("design_16x16", 16)
            End Get
        End Property
        Friend ReadOnly Property design_32x32 As Bitmap
            Get
                Return Blank("design_32x32", 32)
            End Get
        End Property
        Friend ReadOnly Property loadfrom_16x16 As Bitmap
            Get
                Return Blank("loadfrom_16x16", 16)
            End Get
        End Property
        Friend ReadOnly Property loadfrom_32x32 As Bitmap
            Get
                Return Blank("loadfrom_32x32", 32)
            End Get
        End Property
        Friend ReadOnly Property next_16x16 As Bitmap
            Get
                Return Blank("next_16x16", 16)
            End Get
        End Property
        Friend ReadOnly Property refresh2_16x16 As Bitmap
            Get
                Return Blank("refresh2_16x16", 16)
            End Get
        End Property
        Friend ReadOnly Property refresh2_32x32 As Bitmap
            Get
                Return Blank("refresh2_32x32", 32)
            End Get
        End Property
        Friend ReadOnly Property save_16x16 As Bitmap
            Get
                Return Blank("save_16x16", 16)
            End Get
        End Property
        Friend ReadOnly Property save_32x32 As Bitmap
            Get
                Return Blank("save_32x32", 32)
            End Get
        End Property
        Friend ReadOnly Property stop_16x16 As Bitmap
            Get
                Return Blank("stop_16x16", 16)
            End Get
        End Property
        Friend ReadOnly Property viewonweb_16x16 As Bitmap
            Get
                Return Blank("viewonweb_16x16", 16)
            End Get
        End Property
        Friend ReadOnly Property viewonweb_32x32 As Bitmap
            Get
                Return Blank("viewonweb_32x32", 32)
            End Get
        End Property
    End Module
End Namespace
