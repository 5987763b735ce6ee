Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Runtime.Serialization.Formatters.Binary
Namespace Extensions
''' <summary>
''' Reflection helpers for reaching members that are not public.
''' </summary>
Public Module ObjectExtension

    ''' <summary>
    ''' Return the value of a hidden/private property. Returns the default of T if the property does not exists.
    ''' </summary>
    <Extension()>
    Public Function GetHiddenProperty(Of t)(obj As Object, name As String) As t

        ' Instance members only. GetField and GetProperty do not return private members declared
        ' in base classes of obj's runtime type.
        Dim bindingflags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim type As Type = obj.GetType()
        ' A field is tried first, so a field with the same name wins over a property.
        Dim field As FieldInfo = type.GetField(name, bindingflags)
        If field IsNot Nothing Then
            ' The Object is converted to t on return, and a value that cannot be converted throws.
            Return field.GetValue(obj)
        End If

        Dim prop As PropertyInfo = type.GetProperty(name, bindingflags)
        If prop IsNot Nothing Then
            Return prop.GetValue(obj, Nothing)
        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Set the value of a hidden/private property. Does nothing if the property does not exists.
    ''' </summary>
    <Extension()>
    Public Sub SetHiddenProperty(obj As Object, name As String, value As Object)
        Dim bindingflags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim type As Type = obj.GetType()
        Dim field As FieldInfo = type.GetField(name, bindingflags)
        ' There is no early exit, so when both a field and a property have this name, both are
        ' set.
        If field IsNot Nothing Then
            field.SetValue(obj, value)
        End If
        Dim prop As PropertyInfo = type.GetProperty(name, bindingflags)
        If prop IsNot Nothing Then
            prop.SetValue(obj, value, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Calls an hidden/private method.
    ''' </summary>
    <Extension()>
    Public Function CallHiddenMethod(Of t)(obj As Object, name As String, ParamArray param() As Object) As t
        Dim bindingflags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim type As Type = obj.GetType()
        ' The name must not be overloaded, or GetMethod throws AmbiguousMatchException.
        Dim method As MethodInfo = type.GetMethod(name, bindingflags)
        Return method.Invoke(obj, param)
    End Function

    ''' <summary>
    ''' Calls an hidden/private action.
    ''' </summary>
    <Extension()>
    Public Sub CallHiddenSub(obj As Object, name As String, ParamArray param() As Object)
        Dim bindingflags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim type As Type = obj.GetType()
        Dim method As MethodInfo = type.GetMethod(name, bindingflags)
        method.Invoke(obj, param)
    End Sub

    ''' <summary>
    ''' Clear an event.
    ''' </summary>
    <Extension()>
    Public Sub ClearEventInvocations(obj As Object, eventName As String)

        Dim fi = GetEventField(obj.[GetType](), eventName)
        If fi Is Nothing Then Return
        If fi.IsStatic Then
            ' A static field holds the key of the event in the component's handler list.
            Dim events = GetHiddenProperty(Of EventHandlerList)(obj, "Events")
            If events Is Nothing Then Return
            events(fi.GetValue(Nothing)) = Nothing
            Return
        End If
        ' Setting the backing delegate field to Nothing detaches every handler at once.
        fi.SetValue(obj, Nothing)
    End Sub

    <Extension()>
    Public Function GetEventField(type As Type, eventName As String) As FieldInfo

        Dim field As FieldInfo = Nothing
        ' Walks up the base types because private fields of a base class are not returned for a
        ' derived type. Static fields are included.
        While type IsNot Nothing
            field = type.GetField(eventName, BindingFlags.Static Or BindingFlags.Instance Or BindingFlags.NonPublic)
            If field IsNot Nothing Then
                Exit While
            End If
            ' Fallback name: "EVENT_" plus the upper-cased event name, e.g. "Click" gives
            ' "EVENT_CLICK".
            field = type.GetField(("EVENT_" + eventName.ToUpper()), BindingFlags.Static Or BindingFlags.Instance Or BindingFlags.NonPublic)
            If field IsNot Nothing Then
                Exit While
            End If
            type = type.BaseType
        End While
        Return field
    End Function

    ''' <summary>
    ''' Perform a deep Copy of the object, using binary serialization.
    ''' </summary>
    ''' <remarks>
    ''' The type of the object must be serializable
    ''' </remarks>
    ''' <typeparam name="T">The type of the object to be deep copied and returned</typeparam>
    ''' <param name="obj">The object to deep copy</param>
    ''' <returns>A new, unlinked copy of the original object</returns>
    <Extension()>
    Public Function DeepClone(Of T)(obj As T) As T
        Using s As New MemoryStream()
            Dim formatter As New BinaryFormatter()
            formatter.Serialize(s, obj)
            ' The stream must be rewound before deserializing. Every object reachable from obj
            ' must be serializable.
            s.Position = 0
            Return formatter.Deserialize(s)
        End Using
    End Function
End Module
End Namespace
