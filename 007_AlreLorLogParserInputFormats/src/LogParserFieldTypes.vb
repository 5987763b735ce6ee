' Older spellings of FieldType that some readers still use; the values are FieldType's.
Namespace Global.AlreLor.LogParser
    Public Enum OutputFormatFieldType
        Int = 1
        Real = 2
        [String] = 3
        Timestamp = 4
    End Enum

    Public Enum INPUT_FORMAT_CONTEXT_FIELD_TYPES
        [INTEGER] = 1
        REAL = 2
        [STRING] = 3
        TIMESTAMP = 4
    End Enum

    Namespace LogQuery
        Public Enum FieldTypeEnum
            [INTEGER] = 1
            REAL = 2
            [STRING] = 3
            TIMESTAMP = 4
        End Enum
    End Namespace
End Namespace
