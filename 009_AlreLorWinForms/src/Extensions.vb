Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraBars

''' <summary>
''' Extension methods for the ribbon control
''' </summary>
Public Module Extensions

    ''' <summary>
    ''' Finds a ribbon item by name.
    ''' </summary>
    ''' <param name="ribbon">The ribbon.</param>
    ''' <param name="name">The caption.</param>
    ''' <returns>BarItem.</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function FindItemByName(ribbon As RibbonControl, name As String) As BarItem
        ' This is a linear scan over ribbon.Items; the first match in collection order wins, and
        ' Nothing is returned when none match.
        For Each item As BarItem In ribbon.Items

            ' With the default Option Compare Binary, names match case-sensitively.
            If item.Name = name Then
                Return item
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds a ribbon item by it's caption
    ''' </summary>
    ''' <param name="ribbon">The ribbon.</param>
    ''' <param name="caption">The caption.</param>
    ''' <returns>BarItem.</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function FindItemByCaption(ribbon As RibbonControl, caption As String) As BarItem
        For Each item As BarItem In ribbon.Items

            ' Captions can repeat, so only the first item with this caption is returned.
            If item.Caption = caption Then
                Return item
            End If
        Next
        Return Nothing
    End Function

End Module
