Namespace Services 'In interface projects, the pattern is to have all services, structures, enums etc in the same Namespace 
Public Interface IGlobalExceptionStack
	''' <summary>
	''' A Stack, so Peek and Pop give the most recently pushed exception first.
	''' </summary>
	ReadOnly Property Exceptions As System.Collections.Generic.Stack(Of Exception)
End Interface
End Namespace
