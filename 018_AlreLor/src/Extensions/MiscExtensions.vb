Imports System.Drawing
Imports System.Reflection
Imports System.Runtime.CompilerServices

Namespace Extensions
    ''' <summary>
    ''' Provides extensions functionalities
    ''' </summary>
    Public Module MiscExtensions
        ''' <summary> Limit a numeric value to a specified range. </summary>
        ''' <param name="x">  Value to limit. </param>
        ''' <param name="lo"> Lowest value in the range. </param>
        ''' <param name="hi"> Highest value in the range. </param>
        ''' <returns> The value, limited to fall within the range (inclusive). </returns>
        <Extension()>
        Public Function InRange(x As Int32, lo As Int32, hi As Int32) As Int32
            ' The assertion runs only in debug builds. Example: InRange(15, 0, 10) gives 10, and
            ' InRange(-3, 0, 10) gives 0.
            Debug.Assert(lo <= hi)
            Return If(x < lo, lo, If(x > hi, hi, x))
        End Function

        ''' <summary> Check if a numeric value lies in within a specified range. </summary>
        ''' <param name="x">  Value to check. </param>
        ''' <param name="lo"> Lowest value in the range. </param>
        ''' <param name="hi"> Highest value in the range. </param>
        ''' <returns> True if the value is in the range, False otherwise. </returns>
        <Extension()>
        Public Function IsInRange(x As Int32, lo As Int32, hi As Int32) As Boolean
            ' Both bounds are inclusive, so IsInRange(10, 0, 10) is True.
            Return (x >= lo) AndAlso (x <= hi)
        End Function

        ''' <summary> Check if a value is included in a list of values. </summary>
        <Extension()>
        Public Function IsIn(Of T)(source As T, ParamArray values As T()) As Boolean
            For Each value As T In values
                ' Equals is called on each listed value, so values must not contain Nothing for
                ' reference types. Structures compare by value, e.g. 5.IsIn(0, 5) is True.
                If value.Equals(source) Then
                    Return True
                End If
            Next value

            Return False
        End Function

        ''' <summary> Combine two colors by half, each channel goes halfway from color1 to color2 </summary>
        ''' <param name="one">First color</param>
        ''' <param name="two">Second color</param>
        ''' <returns>The mixed color</returns>
        ''' <remarks>Alpha channel is NOT ignored</remarks>
        <Extension()>
        Public Function HalfMix(one As Color, two As Color) As Color
            ' shift right by one to divide by two
            Return Color.FromArgb((CInt(one.A) + two.A) >> 1, (CInt(one.R) + two.R) >> 1, (CInt(one.G) + two.G) >> 1, (CInt(one.B) + two.B) >> 1)
        End Function
    End Module
End Namespace
