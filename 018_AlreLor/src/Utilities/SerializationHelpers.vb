Imports System
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Text
Imports System.Reflection
Imports System.CodeDom.Compiler
Imports Microsoft.CSharp
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports YAXLib
Imports AlreLor.CommonServiceProviders
Imports AlreLor.RunningApplication

Namespace Utilities
Public Class SerializationHelpers

    ''' <summary>
    ''' The private constructor keeps the class from being instantiated, so every member is reached
    ''' through the class name as a shared call.
    ''' </summary>
    Private Sub New()

    End Sub
    Private Const m_ThrowSerializationExceptionsInDebugMode As Boolean = True
    ''' <summary>
    ''' Serializes obj to XML with YAXLib, using the runtime type rather than the declared type.
    ''' With a debugger attached, errors are thrown; otherwise they are not thrown and are reported
    ''' as warnings. A Nothing argument fails at obj.GetType() before any serializing starts.
    ''' </summary>
    Public Shared Function DumpObject(obj As Object) As String
        Dim ya As YAXSerializer
        If System.Diagnostics.Debugger.IsAttached Then
            ya = New YAXSerializer(obj.GetType(), YAXExceptionHandlingPolicies.ThrowErrorsOnly)
        Else
            ya = New YAXSerializer(obj.GetType(), YAXExceptionHandlingPolicies.DoNotThrow, YAXExceptionTypes.Warning)
        End If

        Return ya.Serialize(obj)

    End Function
    ''' <summary>
    ''' Loads the values in obdump into the instance obj already holds, rather than building a new
    ''' one. SetDeserializationBaseObject must be called before Deserialize for the values to land
    ''' on that instance. In VB, a Nothing string also compares equal to "", so both leave obj
    ''' untouched.
    ''' </summary>
    Public Shared Sub SetObject(ByRef obj As Object, obdump As String)
        If obdump = "" Then Return
        Dim ya As YAXSerializer
        If System.Diagnostics.Debugger.IsAttached Then
            ya = New YAXSerializer(obj.GetType(), YAXExceptionHandlingPolicies.ThrowErrorsOnly)
        Else
            ya = New YAXSerializer(obj.GetType(), YAXExceptionHandlingPolicies.DoNotThrow)
        End If

        ya.SetDeserializationBaseObject(obj)
        ya.Deserialize(obdump)
    End Sub
    ''' <summary>
    ''' Works like SetObject, but YAXLib builds and returns a new instance of tp. An empty or
    ''' Nothing dump returns Nothing.
    ''' </summary>
    Public Shared Function CreateObject(tp As Type, obdump As String) As Object
        If obdump = "" Then Return Nothing
        Dim ya As YAXSerializer
        If System.Diagnostics.Debugger.IsAttached Then
            ya = New YAXSerializer(tp, YAXExceptionHandlingPolicies.ThrowErrorsOnly)
        Else
            ya = New YAXSerializer(tp, YAXExceptionHandlingPolicies.DoNotThrow)
        End If

        Return ya.Deserialize(obdump)
    End Function

    ''' <summary>
    ''' Binary-formats obj into memory and returns the bytes as Base64, which Base64Deserializer
    ''' reverses. Nothing maps to "", and Base64Deserializer maps "" back to Nothing, so a null
    ''' round trip stays null.
    ''' </summary>
    Public Shared Function Base64Serializer(obj As Object) As String
        If obj Is Nothing Then Return ""
        Dim bf As New BinaryFormatter()
        Dim ms As New MemoryStream()
        bf.Serialize(ms, obj)
        Dim str As String = Convert.ToBase64String(ms.ToArray())
        ms.Close()
        Return str
    End Function
    ''' <summary>
    ''' A string that is not valid Base64 makes Convert.FromBase64String throw before any object is
    ''' built.
    ''' </summary>
    Public Shared Function Base64Deserializer(str As String) As Object
        If str Is Nothing OrElse str = "" Then Return Nothing

        Dim bf As New BinaryFormatter()
        Dim byt As Byte() = Convert.FromBase64String(str)
        Dim ms As New MemoryStream(byt)
        Dim obj As Object = bf.Deserialize(ms)
        ms.Close()
        Return obj
    End Function

    ''' <summary>
    ''' Builds a command-line fragment from obj's public properties, such as " -Width:5
    ''' -Size.Height:3 -Visible:ON". When bReturnDefaultValues is False, values equal to their
    ''' defaults are left out. Nested objects recurse with a dotted prefix.
    ''' SetObjectFromCmdLineString reads this format back.
    ''' </summary>
    Public Shared Function GetCommandLineParametersFromObject(obj As Object, Optional objWithDefaultValues As Object = Nothing, Optional bReturnDefaultValues As Boolean = False, Optional prefixObject As String = "") As String
        If obj Is Nothing Then Return ""
        Try
            Dim sbRes As New StringBuilder()


            Dim format As New System.Globalization.NumberFormatInfo()
            format.NumberDecimalSeparator = "."
            Dim first As Boolean = True
            For Each prp As PropertyInfo In obj.GetType().GetProperties()
                ' Indexed properties have getter parameters and cannot be read without arguments,
                ' so they are skipped.
                If prp.GetGetMethod() Is Nothing OrElse prp.GetGetMethod().GetParameters().Length <> 0 Then Continue For
                Try
                    If prp.Name = "FormatType" Then Continue For
                    If prp.Name = "LpDirection" Then Continue For
                    ' Read-only properties could never be set from the command line again, so they
                    ' are not written out.
                    If prp.CanWrite = False Then Continue For
                    ' There is probably a better way to do this, but this should work
                    If prp.GetCustomAttributes(GetType(BrowsableAttribute), True).Length > 0 Then
                        Dim ba As BrowsableAttribute = Nothing
                        ba = DirectCast(prp.GetCustomAttributes(GetType(BrowsableAttribute), True)(0), BrowsableAttribute)
                        If ba.Browsable = False Then Continue For
                    End If

                    ' Dont save the following
                    If prp.GetCustomAttributes(GetType(YAXLib.YAXDontSerializeAttribute), True).Length > 0 Then
                        Continue For
                    End If


                    Dim ov As Object = prp.GetValue(obj, Nothing)
                    If ov Is Nothing Then Continue For
                    ' Arrays, primitives, enums, String, DateTime, Decimal and Guid fall through
                    ' to the value-writing code below. Any other type is treated as a nested
                    ' object. String passes this test before the enumerable check, so it is never
                    ' skipped as a collection.
                    If prp.PropertyType.IsArray OrElse prp.PropertyType.IsPrimitive OrElse prp.PropertyType.IsEnum OrElse prp.PropertyType Is GetType(String) OrElse prp.PropertyType Is GetType(DateTime) OrElse prp.PropertyType Is GetType(Decimal) OrElse prp.PropertyType Is GetType(Guid) Then
                    Else
                        ' lets check if this property is a class
                        ' first we want to see if it implements a enumerable interface... If so skip it
                        If prp.PropertyType.GetInterface(GetType(System.Collections.Generic.IEnumerable(Of )).FullName) IsNot Nothing Then
                            Continue For
                        End If
                        Dim sName As String
                        ' For example, with prefix "Outer", property "Size" gives the prefix
                        ' "Outer.Size" for the nested call.
                        sName = If(prefixObject = "", prp.Name, prefixObject + "." + prp.Name)
                        Dim ovdo As Object = Nothing
                        If objWithDefaultValues IsNot Nothing Then
                            ' The default for the nested object comes from the same property on
                            ' the defaults object, so the recursive call compares matching pairs.
                            ovdo = prp.GetValue(objWithDefaultValues, Nothing)
                        End If
                        sbRes.Append(GetCommandLineParametersFromObject(ov, ovdo, bReturnDefaultValues, sName))
                        Continue For
                    End If

                    ' A default comes from objWithDefaultValues when it is given; only otherwise
                    ' is the property's DefaultValueAttribute used. Without either, the value is
                    ' always written.
                    If Not bReturnDefaultValues Then
                        Dim defaultValueO As Object = Nothing
                        Dim gotDefaultValue As Boolean = False
                        If objWithDefaultValues IsNot Nothing Then
                            defaultValueO = prp.GetValue(objWithDefaultValues, Nothing)
                            gotDefaultValue = True
                        Else
                            Dim arr As DefaultValueAttribute() = DirectCast(prp.GetCustomAttributes(GetType(DefaultValueAttribute), True), DefaultValueAttribute())
                            If arr.Length > 0 Then
                                defaultValueO = arr(0).Value
                                gotDefaultValue = True
                            End If
                        End If


                        If gotDefaultValue Then
                            Try
                                ' Three equality tests are tried in turn, and any that throws is
                                ' ignored. The first is late-bound =. The second is Equals. The
                                ' third converts the default to the property type and then calls
                                ' Equals, which covers an attribute default stored as a different
                                ' type than the property.
                                If defaultValueO = ov Then
                                    Continue For
                                End If
                            Catch ex As Exception
                            End Try
                            Try
                                If If(defaultValueO Is Nothing, False, defaultValueO.Equals(ov)) Then
                                    Continue For
                                End If
                            Catch ex As Exception
                            End Try
                            Try
                                If Convert.ChangeType(defaultValueO, prp.PropertyType).Equals(prp.GetValue(obj, Nothing)) Then
                                    Continue For
                                End If
                            Catch ex As Exception

                            End Try
                        End If
                    End If
                    ' Arrays pass the simple-type test, so they reach the default comparison, but
                    ' they are never written.
                    If prp.PropertyType.IsArray Then
                        Continue For
                    End If

                    sbRes.Append(" -")

                    If Not String.IsNullOrEmpty(prefixObject) Then
                        sbRes.Append(prefixObject)
                        sbRes.Append(".")
                    End If
                    sbRes.Append(prp.Name)
                    sbRes.Append(":")
                    Dim value As String = prp.GetValue(obj, Nothing).ToString()

                    ' After escaping, the sequence \" becomes "" so it can sit inside the double
                    ' quotes added below. StringFromCSharpLiteral in SetObjectFromCmdLineString
                    ' reverses the escaping.
                    value = StringFromCSharp.ToEscapedCSharpLiteral(value, False)
                    value = value.Replace("\""", """""")
                    ' A value containing a space is wrapped in quotes. Booleans are written as ON
                    ' or OFF, two of the spellings the reader accepts.
                    If value.IndexOf(" ") >= 0 Then
                        sbRes.Append("""")
                        sbRes.Append(value)
                        sbRes.Append("""")
                    ElseIf prp.PropertyType Is GetType(Boolean) AndAlso value.ToUpper() = "TRUE" Then
                        sbRes.Append("ON")
                    ElseIf prp.PropertyType Is GetType(Boolean) AndAlso value.ToUpper() = "FALSE" Then
                        sbRes.Append("OFF")
                    Else
                        sbRes.Append(value)
                    End If
                    first = False
                Catch ex As Exception
                    ' A failure on any property is rethrown to the outer handler. That makes the
                    ' whole call return "", and a failing nested object then adds nothing to its
                    ' parent's output.
                    Throw
                End Try
            Next
            Return sbRes.ToString()
        Catch ex As Exception
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Reverses GetCommandLineParametersFromObject. Each property is looked up by its dotted name,
    ''' such as "Size.Height", and the text is converted to the property's type. A failure on one
    ''' property is logged and the loop moves on to the next.
    ''' </summary>
    Public Shared Sub SetObjectFromCmdLineString(ByRef obj As Object, cmlp As CommandLineArguments, Optional prefixObject As String = "")

        ' If cmlp or its Arguments is Nothing, the nullable comparison yields Nothing and If picks
        ' True. So a missing argument list returns early, exactly as a count of zero does.
        If If(cmlp?.Arguments?.Count = 0, True) Then Return
        For Each prp As PropertyInfo In obj.GetType().GetProperties()
            Try
                If prp.GetCustomAttributes(GetType(BrowsableAttribute), True).Length > 0 Then
                    Dim ba As BrowsableAttribute = Nothing
                    ba = DirectCast(prp.GetCustomAttributes(GetType(BrowsableAttribute), True)(0), BrowsableAttribute)
                    If ba.Browsable = False Then Continue For
                End If


                ' Arrays are not in this list. They go to the nested branch and are skipped there,
                ' because they implement IEnumerable(Of T).
                If prp.PropertyType.IsPrimitive OrElse prp.PropertyType.IsEnum OrElse prp.PropertyType Is GetType(String) OrElse prp.PropertyType Is GetType(DateTime) OrElse prp.PropertyType Is GetType(Decimal) OrElse prp.PropertyType Is GetType(Guid) Then
                Else
                    If prp.PropertyType.GetInterface(GetType(System.Collections.Generic.IEnumerable(Of )).FullName) IsNot Nothing Then
                        Continue For
                    End If
                    Dim prpO As Object
                    prpO = prp.GetValue(obj, Nothing)
                    If prpO Is Nothing Then
                        ' A missing nested object is created with its parameterless constructor
                        ' and filled. It is then assigned back, which is also needed for
                        ' structures, because GetValue returns a boxed copy.
                        prpO = Activator.CreateInstance(prp.PropertyType)
                    End If
                    Dim sName As String = If(prefixObject = "", prp.Name, prefixObject + "." + prp.Name)
                    SetObjectFromCmdLineString(prpO, cmlp, sName)
                    prp.SetValue(obj, prpO)
                    Continue For
                    ' it is class of its own
                End If
                If prp.CanWrite Then
                    ' Looks up the value under the same dotted name
                    ' GetCommandLineParametersFromObject writes, for example "Outer.Width" when
                    ' the prefix is "Outer".
                    Dim sValue As String = cmlp(If(prefixObject = "", prp.Name, prefixObject + "." + prp.Name))
                    If sValue IsNot Nothing AndAlso sValue <> "" Then

                        ' The branch is chosen by the type's short name. CInt, CDbl, CDec and
                        ' CDate parse with the current culture. Each branch compares before
                        ' setting, so the setter only runs when the value differs.
                        Dim sName As String = prp.PropertyType.Name
                        If sName = GetType(Integer).Name Then
                            Dim val As Integer = CInt(sValue)
                            If prp.GetValue(obj, Nothing) <> val Then
                                prp.SetValue(obj, val, Nothing)
                            End If
                        ElseIf sName = GetType(Double).Name Then
                            Dim val As Double = CDbl(sValue)
                            If prp.GetValue(obj, Nothing) <> val Then
                                prp.SetValue(obj, val, Nothing)
                            End If
                        ElseIf sName = GetType(Decimal).Name Then
                            Dim val As Decimal = CDec(sValue)
                            If prp.GetValue(obj, Nothing) <> val Then
                                prp.SetValue(obj, val, Nothing)
                            End If
                        ElseIf sName = GetType(DateTime).Name Then
                            Dim val As DateTime = CDate(sValue)
                            If prp.GetValue(obj, Nothing) <> val Then
                                prp.SetValue(obj, val, Nothing)
                            End If
                        ElseIf sName = GetType(Boolean).Name Then
                            ' Matching ignores case. For example, "on" becomes "ON" and sets True.
                            ' Any text outside the eight listed spellings leaves the property
                            ' unchanged.
                            sValue = sValue.ToUpper()
                            Select Case sValue
                                Case "1", "ON", "TRUE", "T"
                                    prp.SetValue(obj, True, Nothing)
                                Case "0", "OFF", "FALSE", "F"
                                    prp.SetValue(obj, False, Nothing)
                                Case Else
                            End Select
                        ElseIf sName = GetType(String).Name Then
                            Dim val As String = sValue
                            val = StringFromCSharp.StringFromCSharpLiteral(val)
                            If prp.GetValue(obj, Nothing) <> val Then
                                prp.SetValue(obj, (val), Nothing)
                            End If
                        ElseIf sName = GetType(Guid).Name Then
                            ' The Guid constructor parses the text and throws on bad input, and
                            ' the handler below logs that throw.
                            Dim val As New Guid(sValue)
                            If CType(prp.GetValue(obj, Nothing), Guid) <> val Then
                                prp.SetValue(obj, (val), Nothing)
                            End If
                        Else
                            ' Only enums are set here, by Enum.Parse, which takes a member name or
                            ' a number. Other types that reach this branch, such as Long or
                            ' Single, are left unchanged.
                            If prp.GetValue(obj, Nothing).ToString() <> sValue Then
                                If prp.PropertyType.IsEnum Then
                                    prp.SetValue(obj, [Enum].Parse(prp.PropertyType, sValue), Nothing)
                                End If
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                ' With a debugger attached, the full exception and stack trace are logged;
                ' otherwise only the message is.
                If (Debugger.IsAttached) Then
                    Logger.Warning("Error setting property " + prp.Name + ": " + ex.ToString(), Nothing)
                Else
                    Logger.Warning("Error setting property " + prp.Name + ": " + ex.Message, Nothing)
                End If
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Parses the text into CommandLineArguments and fills propO from it. A Nothing object, or text
    ''' that is empty or only white space, returns without changes.
    ''' </summary>
    Public Shared Sub SetObjectFromCmdLineString(propO As Object, lplPropsString As String, Optional prefixObjectString As String = "")
        If propO Is Nothing Then
            Return
        End If
        If String.IsNullOrWhiteSpace(lplPropsString) Then Return
        Dim cmlp As New CommandLineArguments(lplPropsString)

        SetObjectFromCmdLineString(propO, cmlp, prefixObjectString)
    End Sub
End Class
End Namespace
