''' <summary>
''' Input-side contract every reader implements; the host opens the input, reads the field
''' list, then reads records and their values until ReadRecord returns False.
''' </summary>
Public Interface ILogParserInputContext
    Sub OpenInput(from As String)
    Function GetFieldCount() As Integer
    Function GetFieldName(index As Integer) As String
    ''' <summary>One of the FieldType values.</summary>
    Function GetFieldType(index As Integer) As Integer
    Function ReadRecord() As Boolean
    Function GetValue(index As Integer) As Object
    Sub CloseInput(abort As Boolean)
    Function GetInputTypeCode() As String
End Interface

''' <summary>A reader that can start over from its first record.</summary>
Public Interface IResetReader
    Sub Reset()
End Interface

''' <summary>Field types of ILogParserInputContext.GetFieldType; Double and DateTime name Real and Timestamp.</summary>
Public Enum FieldType
    [Integer] = 1
    Real = 2
    [Double] = 2
    [String] = 3
    Timestamp = 4
    DateTime = 4
    Null = 5
End Enum
