' Reads and writes row items by field: the Row property finds the field entry with a matching name
' and uses its Index as the position in the row list.
Imports System.ComponentModel.DataAnnotations
Imports DevExpress.XtraLayout.Utils
Imports AlreLor.ApplicationBuildingBlocks
Imports AlreLor.WinForms.DataAccess

Public Class BaseFormView
    Private _formFields As List(Of FormFieldMetadata)
    Private _rows As List(Of FormRecordViewItem)
    Private _xtraCheckEdit As Object

    Public Property Row(field As FormFieldMetadata) As Object
        Get
            Return _rows((From itm In _formFields Where itm.Name = field.Name).FirstOrDefault.Index)
        End Get
        Set(value As Object)
            _rows((From itm In _formFields Where itm.Name = field.Name).FirstOrDefault.Index) = value
        End Set
    End Property

End Class
