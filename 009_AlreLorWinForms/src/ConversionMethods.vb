' Extension method that turns each dictionary entry into a name/value pair, key as Name and value
' as Value, in enumeration order.
Imports System.Runtime.CompilerServices

Public Module ConversionMethods
    <Extension()>
    Public Function ToNameValuePairList(Of TKey, TValue)(dic As Dictionary(Of TKey, TValue)) As List(Of NameValuePair(Of TKey, TValue))
        Dim lst As New List(Of NameValuePair(Of TKey, TValue))
        ' A null dictionary yields an empty list rather than an error.
        If dic Is Nothing Then Return lst
        For Each kvp In dic
            lst.Add(New NameValuePair(Of TKey, TValue) With {.Name = kvp.Key, .Value = kvp.Value})
        Next
        Return lst

    End Function
End Module
