' Generic mutable pair holding a Name of one type and a Value of another in private fields.
' ToNameValuePairList fills one per dictionary entry.
Imports DevExpress.Data
Imports DevExpress.XtraGrid.Columns

Public Class NameValuePair(Of TKey, TValue)

    Private _name As TKey
    Public Property Name As TKey
        Get
            Return _name
        End Get
        Set(value As TKey)
            _name = value
        End Set
    End Property


    Private _value As TValue
    Public Property Value As TValue
        Get
            Return _value
        End Get
        Set(value As TValue)
            _value = value
        End Set
    End Property

End Class
