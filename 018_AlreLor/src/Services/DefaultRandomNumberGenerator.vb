Namespace Services
''' <summary>
''' Forwards every call to one Random instance.
''' </summary>
Public Class DefaultRandomNumberGenerator : Implements IRandomNumberGenerator
    ''' <summary>
    ''' The tick count is reduced modulo Integer.MaxValue so it fits the Integer seed; instances
    ''' made in the same tick share a sequence.
    ''' </summary>
    Private m_Rnd As Random = New Random(DateTime.Now.Ticks Mod Integer.MaxValue)
    Public Function [Next]() As Integer Implements IRandomNumberGenerator.Next
        Return m_Rnd.Next
    End Function
    Public Function [Next](maxValue) As Integer Implements IRandomNumberGenerator.Next
        Return m_Rnd.Next(maxValue)
    End Function
    ''' <summary>
    ''' As with Random, minValue is inclusive and maxValue is exclusive.
    ''' </summary>
    Public Function [Next](minValue As Integer, maxValue As Integer) As Integer Implements IRandomNumberGenerator.Next
        Return m_Rnd.Next(minValue, maxValue)
    End Function
    Public Function NextDouble() As Double Implements IRandomNumberGenerator.NextDouble
        Return m_Rnd.NextDouble
    End Function
End Class
End Namespace
