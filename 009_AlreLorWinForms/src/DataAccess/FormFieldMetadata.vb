Namespace DataAccess
    ''' <summary>Describes one field of a form view: its name and its position in the record.</summary>
    Public Class FormFieldMetadata
        Public Property Name As String
        Public Property Index As Integer
    End Class

    ''' <summary>One value of a record shown in a form view.</summary>
    Public Class FormRecordViewItem
    End Class
End Namespace
