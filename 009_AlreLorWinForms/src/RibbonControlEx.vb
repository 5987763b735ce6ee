' Subclasses the DevExpress ribbon control so that it builds its bar manager as
' RibbonBarManagerEx, which only forwards the ribbon to the base constructor.
Imports DevExpress.XtraBars.Ribbon

Public Class RibbonBarManagerEx
    Inherits DevExpress.XtraBars.Ribbon.RibbonBarManager
    Public Sub New(ByVal ribbon As RibbonControl)
        MyBase.New(ribbon)
    End Sub
End Class
Public Class RibbonControlEx
    Inherits DevExpress.XtraBars.Ribbon.RibbonControl
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The base ribbon calls this to get its manager, and Me becomes the manager's owner.
    ''' </summary>
    Protected Overrides Function CreateBarManager() As DevExpress.XtraBars.Ribbon.RibbonBarManager
        Return New RibbonBarManagerEx(Me)
    End Function
End Class
