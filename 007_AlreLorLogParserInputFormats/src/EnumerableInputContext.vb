' Base for input contexts that read records from an in-memory sequence. Items takes an IEnumerable
' or an IEnumerator and stores one enumerator. ReadRecordImplementation advances that enumerator
' and hands each item to CurrentObject and to the ValueExtractor. The field methods add one
' RecordIndex field after the base class's fields when ExtendedFields is on. Reset starts over by
' reopening the From source instead of rewinding the enumerator.
Option Strict On
Option Explicit On
Option Infer Off

Imports AlreLor.LogParser.Common

Public MustInherit Class EnumerableInputContext
  Inherits ObjectInputContextBase
  Implements IResetReader

  ''' <summary>
  ''' When True, GetFieldCountImplementation reports one extra field, RecordIndex, after the base
  ''' fields.
  ''' </summary>
  <System.ComponentModel.Category("2. Record fields")>
  <System.ComponentModel.Description("Include extended fields such as file path, line number, record number, etc.")>
  <System.ComponentModel.DefaultValue(True)>
  Property ExtendedFields As Boolean = True


  Protected Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' An IEnumerator over an enumerable or an enumerator.
  ''' </summary>
  Private m_Items As IEnumerator = Nothing
  <System.ComponentModel.Browsable(False)>
  Protected Property Items() As Object
    Set(value As Object)
      ' An enumerable gives a new enumerator here, but an enumerator is stored as it is, so items
      ' it has already passed are not seen again. The getter returns the stored enumerator, not
      ' the value that was set.
      If TypeOf value Is IEnumerable Then
        m_Items = CType(value, IEnumerable).GetEnumerator()
      ElseIf TypeOf value Is IEnumerator Then
        m_Items = TryCast(value, IEnumerator)
      Else
        Throw New Exception("Invalid Items type. Must be IEnumerable or IEnumerator.")
      End If
    End Set
    Get
      Return m_Items
    End Get
  End Property

  Public Function GetItems() As IEnumerator
    Return m_Items
  End Function

#Region "ReadRecord() and EnumerableLogEntryInputContextTemplate<> implementation"
  Protected Overrides Function ReadRecordImplementation() As Boolean

    ' With no items, the current object is cleared and passed to the extractor before the method
    ' reports the end of input.
    If m_Items Is Nothing Then
      CurrentObject = Nothing
      ValueExtractor?.SetObject(CurrentObject) ' This is required for the input plugins.
      Return False
    Else
      If m_Items.MoveNext() Then
        CurrentObject = m_Items.Current
        ValueExtractor?.SetObject(CurrentObject) ' This is required for the input plugins.
        Return True
      Else
        ' At the end of the sequence CurrentObject keeps the last item; only the Nothing branch
        ' clears it.
        Return False
      End If
    End If
  End Function

  Private Const additionalFields As Integer = 1
  Private m_FieldsCount As Object = -1
  Protected Overrides Function GetFieldCountImplementation() As Integer
    If ExtendedFields Then
      Return MyBase.GetFieldCountImplementation() + additionalFields
    Else
      Return MyBase.GetFieldCountImplementation()
    End If
  End Function

  Protected Overrides Function GetFieldNameImplementation(index As Integer) As String
    Dim fieldsCount As Integer = MyBase.GetFieldCountImplementation()
    ' Indexes past the base fields map to extended fields by offset: with 5 base fields, index 5
    ' gives RecordIndex and index 6 throws. This mapping does not check ExtendedFields, and the
    ' error message reports the base count.
    If (index < fieldsCount) Then
      Return MyBase.GetFieldNameImplementation(index)
    Else
      Select Case (index - fieldsCount)
        Case 0
          Return "RecordIndex"
        Case Else
          Throw New IndexOutOfRangeException(String.Format("Index {0} is out of range for a collection with {1} elements.", index, fieldsCount))
      End Select
    End If
  End Function
  Protected Overrides Function GetFieldTypeImplementation(index As Integer) As Integer
    Dim fieldsCount As Integer = MyBase.GetFieldCountImplementation()
    If (index < fieldsCount) Then
      Return MyBase.GetFieldTypeImplementation(index)
    Else

      Select Case (index - fieldsCount)
        Case 0
          Return FieldType.Integer
        Case Else
          Throw New IndexOutOfRangeException(String.Format("Index {0} is out of range for a collection with {1} elements.", index, fieldsCount))
      End Select

    End If
  End Function

  Protected Overrides Function GetValueImplementation(index As Integer) As Object
    Dim fieldsCount As Integer = MyBase.GetFieldCountImplementation()
    If (index < fieldsCount) Then
      Return MyBase.GetValueImplementation(index)
    Else
      Select Case (index - fieldsCount)
        Case 0
          Return RecordIndex
        Case Else
          Throw New IndexOutOfRangeException(String.Format("Index {0} is out of range for a collection with {1} elements.", index, fieldsCount))
      End Select

    End If
  End Function


#End Region

#Region "IResetReader implementation"
  ''' <summary>
  ''' Starts over by running OpenInputImplementation again with the same From value rather than
  ''' calling Reset on the enumerator.
  ''' </summary>
  Public Overridable Sub Reset() Implements IResetReader.Reset
    OpenInputImplementation(Me.From)
  End Sub
#End Region
End Class
