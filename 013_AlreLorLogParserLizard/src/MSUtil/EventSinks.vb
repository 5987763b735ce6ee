' Declares managed views of the MSUtil COM automation interfaces so the program can run queries
' through them. A query string goes to ILogQuery.Execute, which returns an ILogRecordset. The
' recordset is walked by testing atEnd, taking the current ILogRecord from getRecord and advancing
' with moveNext, then released with close. Column values come from ILogRecord by position or name.
' Column types come from getColumnType, compared with the recordset's type properties. Failures
' surface through lastError and errorMessages, an ILogStringCollection that .NET can enumerate.
Imports AlreLor.LogParserLizard
Namespace Global.MSUtil

''' <summary>
''' ComImport with this GUID binds the interface to the existing COM interface. No InterfaceType is
''' given, so it is treated as dual: member order must stay in step with the COM slot order, and the
''' DispIds must match for late-bound calls.
''' </summary>
<System.Runtime.InteropServices.ComImportAttribute(),
 System.Runtime.InteropServices.GuidAttribute("3BDE06BC-89E4-42FD-BE64-832A5F33D7D3")>
Public Interface ILogQuery
    ''' <summary>
    ''' The query travels as a BSTR and the optional input context as a raw IUnknown that may be
    ''' omitted; the result comes back as an interface pointer wrapped as ILogRecordset.
    ''' </summary>
    <System.Runtime.InteropServices.DispIdAttribute(1)>
    Function Execute ( _
     <System.Runtime.InteropServices.InAttribute(),
      System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)> ByVal szQuery As String,
     <System.Runtime.InteropServices.InAttribute(),
      System.Runtime.InteropServices.OptionalAttribute(),
      System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IUnknown)> ByVal pObjectInputContext As Object
    ) As <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)> ILogRecordset

    ''' <summary>
    ''' Unlike Execute, this also takes an output context and returns only a Boolean, so no
    ''' recordset reaches the caller.
    ''' </summary>
    <System.Runtime.InteropServices.DispIdAttribute(2)>
    Function ExecuteBatch ( _
     <System.Runtime.InteropServices.InAttribute(),
      System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)> ByVal szQuery As String,
     <System.Runtime.InteropServices.InAttribute(),
      System.Runtime.InteropServices.OptionalAttribute(),
      System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IUnknown)> ByVal pObjectInputContext As Object,
     <System.Runtime.InteropServices.InAttribute(),
      System.Runtime.InteropServices.OptionalAttribute(),
      System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.IUnknown)> ByVal pObjectOutputContext As Object
    ) As Boolean

    ''' <summary>
    ''' These read-only properties report state after a call: counts of units read and written,
    ''' version numbers and errors. Their DispIds must equal the ids the COM object exposes.
    ''' </summary>
    <System.Runtime.InteropServices.DispIdAttribute(1610743812)>
    ReadOnly Property lastError As Integer

    <System.Runtime.InteropServices.DispIdAttribute(1610743813)>
    ReadOnly Property inputUnitsProcessed As Integer

    <System.Runtime.InteropServices.DispIdAttribute(1610743814)>
    ReadOnly Property outputUnitsProcessed As Integer

    <System.Runtime.InteropServices.DispIdAttribute(1610743815)>
    ReadOnly Property errorMessages As <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)> ILogStringCollection

    <System.Runtime.InteropServices.DispIdAttribute(1610743816)>
    ReadOnly Property versionMin As Integer

    <System.Runtime.InteropServices.DispIdAttribute(1610743817)>
    ReadOnly Property versionMaj As Integer
End Interface

<System.Runtime.InteropServices.ComImportAttribute(),
 System.Runtime.InteropServices.GuidAttribute("185FFF88-E24A-4984-9621-AA41BEAE8513")>
Public Interface ILogRecord
    ''' <summary>
    ''' UnmanagedType.Struct marshals the argument and result as VARIANTs. A caller can therefore
    ''' pass either a column position (Integer) or a column name (String) and gets back a value of
    ''' whatever type the column holds.
    ''' </summary>
    <System.Runtime.InteropServices.DispIdAttribute(1)>
    Function getValue ( _
     <System.Runtime.InteropServices.InAttribute(),
      System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)> ByVal nIndexOrName As Object
    ) As <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)> Object

    ''' <summary>
    ''' Lets a caller test a field for null before reading it with getValue.
    ''' </summary>
    <System.Runtime.InteropServices.DispIdAttribute(2)>
    Function isNull ( _
     <System.Runtime.InteropServices.InAttribute(),
      System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)> ByVal nIndexOrName As Object
    ) As Boolean

    <System.Runtime.InteropServices.DispIdAttribute(4)>
    Function getValueEx ( _
     <System.Runtime.InteropServices.InAttribute(),
      System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)> ByVal nIndexOrName As Object
    ) As <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Struct)> Object

End Interface

<System.Runtime.InteropServices.ComImportAttribute(),
 System.Runtime.InteropServices.GuidAttribute("C9452B1B-093C-4842-ABD1-F81410926874")>
Public Interface ILogRecordset
    <System.Runtime.InteropServices.DispIdAttribute(1)>
    Sub moveNext()

    <System.Runtime.InteropServices.DispIdAttribute(2)>
    Function getRecord() As <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)> ILogRecord

    <System.Runtime.InteropServices.DispIdAttribute(3)>
    Function atEnd() As Boolean

    <System.Runtime.InteropServices.DispIdAttribute(4)>
    Sub close()

    <System.Runtime.InteropServices.DispIdAttribute(5)>
    Function getColumnCount() As Integer

    <System.Runtime.InteropServices.DispIdAttribute(6)>
    Function getColumnName ( _
     <System.Runtime.InteropServices.InAttribute()> ByVal index As Integer
    ) As <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)> String

    ''' <summary>
    ''' The returned code means something only when compared with REAL_TYPE, INTEGER_TYPE or
    ''' TIMESTAMP_TYPE below, which the COM object supplies at run time rather than as constants
    ''' here.
    ''' </summary>
    <System.Runtime.InteropServices.DispIdAttribute(7)>
    Function getColumnType( _
     <System.Runtime.InteropServices.InAttribute()> ByVal index As Integer
    ) As Integer

    <System.Runtime.InteropServices.DispIdAttribute(1610743815)>
    ReadOnly Property lastError As Integer

    <System.Runtime.InteropServices.DispIdAttribute(1610743816)>
    ReadOnly Property inputUnitsProcessed As Integer

    <System.Runtime.InteropServices.DispIdAttribute(1610743817)>
    ReadOnly Property errorMessages As <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)> ILogStringCollection

    <System.Runtime.InteropServices.DispIdAttribute(1610743819)>
    ReadOnly Property REAL_TYPE As Integer

    <System.Runtime.InteropServices.DispIdAttribute(1610743820)>
    ReadOnly Property INTEGER_TYPE As Integer

    <System.Runtime.InteropServices.DispIdAttribute(1610743821)>
    ReadOnly Property TIMESTAMP_TYPE As Integer
End Interface

<System.Runtime.InteropServices.ComImportAttribute(),
 System.Runtime.InteropServices.GuidAttribute("DA56E00E-E07C-4AB0-954E-0F901E9179A0")>
Public Interface ILogStringCollection
    Inherits System.Collections.IEnumerable

    ''' <summary>
    ''' DispId -4 is the standard new-enumerator id. The custom marshaler turns the COM IEnumVARIANT
    ''' into a .NET IEnumerator so For Each works. Shadows is needed because this redeclares
    ''' IEnumerable.GetEnumerator with marshalling information.
    ''' </summary>
    <System.Runtime.InteropServices.DispIdAttribute(-4)>
    Shadows Function GetEnumerator() As <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType:="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")> System.Collections.IEnumerator

End Interface

End Namespace
