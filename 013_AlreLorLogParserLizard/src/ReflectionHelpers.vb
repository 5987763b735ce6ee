Imports System.Reflection

Namespace Global.AlreLor.Utilities
    ''' <summary>
    ''' Reads shared (static) members named by their full path.
    ''' </summary>
    Public NotInheritable Class ReflectionHelpers
        Private Sub New()
        End Sub

        ''' <summary>
        ''' The value, as text, of the shared property or field that path names, e.g.
        ''' "System.DateTime.Now" or "System.Environment.MachineName". Throws when no such member exists.
        ''' </summary>
        Public Shared Function GetSharedPropertyValue(path As String) As String
            Dim i = path.LastIndexOf("."c)
            If i <= 0 Then Throw New ArgumentException("Not a member path: " & path)
            Dim typeName = path.Substring(0, i), memberName = path.Substring(i + 1)
            Dim t = Type.GetType(typeName)
            If t Is Nothing Then t = AppDomain.CurrentDomain.GetAssemblies().Select(Function(a) a.GetType(typeName)).FirstOrDefault(Function(x) x IsNot Nothing)
            If t Is Nothing Then Throw New ArgumentException("Unknown type: " & typeName)
            Const flags = BindingFlags.Public Or BindingFlags.Static Or BindingFlags.IgnoreCase
            Dim p = t.GetProperty(memberName, flags)
            If p IsNot Nothing Then Return Convert.ToString(p.GetValue(Nothing))
            Dim f = t.GetField(memberName, flags)
            If f IsNot Nothing Then Return Convert.ToString(f.GetValue(Nothing))
            Throw New ArgumentException("Unknown shared member: " & path)
        End Function
    End Class
End Namespace
