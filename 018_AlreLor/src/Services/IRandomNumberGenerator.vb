Namespace Services 'In interface projects, the pattern is to have all services, structures, enums etc in the same Namespace 
''' <summary>
''' Callers depend on this contract rather than a concrete generator, so tests can supply a
''' predictable one.
''' </summary>
Public Interface IRandomNumberGenerator
	Function [Next]() As Integer
	Function [Next](ByVal minValue As Integer, ByVal maxValue As Integer) As Integer
	Function [Next](ByVal maxValue As Object) As Integer
	Function NextDouble() As Double
End Interface

End Namespace
