' Shared helpers that copy settings objects to and from text and fill Windows Forms controls.
' Property values go out as YAXLib XML through DumpObject and come back through SetObject or
' CreateObject. A second path walks public properties by reflection in two mirrored directions.
' GetLogparserCommandLineParameters writes a format switch followed by " -Name:value" pairs, and
' SetObjectFromCmdLineString reads the same dotted names back, so the escaping, the ON/OFF
' spelling of booleans and the skipping of non-browsable properties must stay matched on both
' sides. The remaining members are small standalone helpers for combo boxes, forms, strings and
' embedded resources.
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text
Imports AlreLor.GlobalSettings
Imports AlreLor.LogParser
Imports AlreLor.LogParser.InputFormats
Imports AlreLor.LogParserLizard.LogParserFormatsProperties
Imports AlreLor.PortableLogParserCommon
Imports AlreLor.RunningApplication
Imports AlreLor.Services
Imports AlreLor.Services.Logging
Imports AlreLor.Utilities
Imports YAXLib

''' <summary>
''' Holds only shared members; the private constructor below stops any instance from being created.
''' </summary>
Public Class LplHelpers
    Private Sub New()
    End Sub

#Region "Dump and Set Object"

    ''' <summary>
    '''     Serialize and Object using YAXlib framework
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns>The string XML of serialized object according to YAXlib framework</returns>
    Public Shared Function DumpObject(obj As Object) As String
        ' A null object yields Nothing rather than an empty XML string, so callers must handle
        ' Nothing.
        If obj Is Nothing Then Return Nothing
        Dim serializer As YAXSerializer

        If False Then
            serializer = New YAXSerializer(obj.GetType(), YAXExceptionHandlingPolicies.ThrowErrorsOnly)
        Else
            ' The serializer is built from the object's runtime type, not a declared base type, so
            ' properties added by a derived class are included in the dump.
            serializer = New YAXSerializer(obj.GetType(), YAXExceptionHandlingPolicies.DoNotThrow, YAXExceptionTypes.Ignore)
        End If
        Return serializer.Serialize(obj)
    End Function

    ''' <summary>
    '''     Deserialize XML string into Object
    ''' </summary>
    ''' <param name="obj">Object to replace</param>
    ''' <param name="obdump">string XML data to deserialize into object base on YAXLib framework</param>
    Public Shared Sub SetObject(ByRef obj As Object, obdump As String)
        ' A null, empty or whitespace-only dump leaves obj exactly as it was, so callers can pass
        ' a missing setting without clearing the existing values.
        If String.IsNullOrWhiteSpace(obdump) Then
            Return
        End If

        Dim serializer As YAXSerializer

        If False Then
            serializer = New YAXSerializer(obj.GetType(), YAXExceptionHandlingPolicies.ThrowErrorsOnly)
        Else
            serializer = New YAXSerializer(obj.GetType(), YAXExceptionHandlingPolicies.DoNotThrow)
        End If

        ' Deserialization fills the existing instance instead of creating a new one, so properties
        ' that do not appear in the XML keep their current values.
        serializer.SetDeserializationBaseObject(obj)
        serializer.Deserialize(obdump)
    End Sub

    ''' <summary>
    '''     Create new Object base on xml dump
    ''' </summary>
    ''' <param name="tp">Type of object to create</param>
    ''' <param name="obdump">XML string represending the Object</param>
    ''' <returns>New object of type ?tp? and set it's properties base on the Dump XML string</returns>
    Public Shared Function CreateObject(tp As Type, obdump As String) As Object
        ' In Visual Basic a Nothing string compares equal to "", so both null and empty dumps
        ' return Nothing; unlike SetObject, a whitespace-only dump is still passed to the
        ' serializer.
        If obdump = "" Then Return Nothing
        Dim serializer As YAXSerializer

        If False Then
            serializer = New YAXSerializer(tp, YAXExceptionHandlingPolicies.ThrowErrorsOnly)
        Else
            serializer = New YAXSerializer(tp, YAXExceptionHandlingPolicies.DoNotThrow)
        End If
        Return serializer.Deserialize(obdump)
    End Function

#End Region

#Region "Set Object from string"

    ''' <summary>
    ''' Use cmdlineparams to populate object obj
    ''' </summary>
    ''' <param name="obj">The object to be populated</param>
    ''' <param name="cmdlineparams">command line parameters</param>
    Public Shared Sub SetObjectFromCmdLineString(ByRef obj As Object, cmdlineparams As String)
        ' Parses the raw text into a CommandLineArguments and then uses the same reflection walk
        ' as the overload that takes parsed arguments.
        Dim cmd As New CommandLineArguments(cmdlineparams)
        SetObjectFromCmdLineString(obj, cmd)
    End Sub

    ''' <summary>
    ''' Use commandline parameters to populate the object passed.
    ''' </summary>
    ''' <param name="obj">Object to populate</param>
    ''' <param name="cmlp">Command line parameters</param>
    Public Shared Sub SetObjectFromCmdLineString(ByRef obj As Object, cmlp As CommandLineArguments)
        ' Starts the recursion with an empty prefix, so top-level properties are matched by their
        ' bare names.
        SetObjectFromCmdLineString(obj, cmlp, "")
    End Sub

    ''' <summary>
    ''' Recursive worker. Each nested object adds its property name to the prefix, so a property
    ''' Delimiter inside a property Options is read from the argument "Options.Delimiter".
    ''' </summary>
    Private Shared Sub SetObjectFromCmdLineString(ByRef obj As Object, cmlp As CommandLineArguments, prefixObject As String)
        ' With no arguments nothing can match, so the object is returned untouched and no nested
        ' objects get created.
        If cmlp.Arguments.Count = 0 Then Return
        For Each prp As PropertyInfo In obj.GetType().GetProperties()
            Try
                Dim atr As BrowsableAttribute = Nothing

                ' Properties marked Browsable(False) are skipped, just as the writer skips them,
                ' so hidden settings can neither be emitted nor set.
                If prp.GetCustomAttributes(GetType(BrowsableAttribute), True).Length > 0 Then
                    atr = CType(prp.GetCustomAttributes(GetType(BrowsableAttribute), True)(0), BrowsableAttribute)
                    If Not atr.Browsable Then
                        Continue For
                    End If
                End If

                ' Any type outside this list of simple value types is treated as a nested settings
                ' object and walked recursively instead of being parsed from text.
                If Not prp.PropertyType.IsPrimitive AndAlso Not prp.PropertyType.IsEnum _
                    AndAlso prp.PropertyType IsNot GetType(String) AndAlso prp.PropertyType IsNot GetType(DateTime) _
                    AndAlso prp.PropertyType IsNot GetType(Date) AndAlso prp.PropertyType IsNot GetType(Decimal) _
                    AndAlso prp.PropertyType IsNot GetType(Guid) Then
                    ' Generic collections are not walked, because they have no single dotted name
                    ' that could hold their items.
                    If prp.PropertyType.GetInterface(GetType(IEnumerable(Of )).FullName) IsNot Nothing Then
                        Continue For
                    End If

                    Dim propertyObject As Object = prp.GetValue(obj, Nothing)
                    If propertyObject Is Nothing Then
                        ' A null nested object is created with its parameterless constructor so
                        ' its properties can be filled; a type without one throws and is handled
                        ' by the catch below.
                        propertyObject = Activator.CreateInstance(prp.PropertyType)
                    End If
                    Dim itemName As String = If((prefixObject = ""), prp.Name, prefixObject + "." + prp.Name)
                    SetObjectFromCmdLineString(propertyObject, cmlp, itemName)
                    ' The nested object is written back because it may be newly created or a value
                    ' type whose changes would otherwise be lost.
                    prp.SetValue(obj, propertyObject)
                    Continue For
                End If


                If prp.CanWrite Then
                    ' Looks the argument up by its full dotted name.
                    Dim value As String = cmlp(If((prefixObject = ""), prp.Name, prefixObject + "." + prp.Name))
                    ' A missing or empty argument leaves the property unchanged.
                    If value IsNot Nothing AndAlso value <> "" Then
                        ' Dispatch is by the type's short name (Int32, Double and so on). Other
                        ' primitives such as Long fall to Case Else, which only assigns enums.
                        Select Case prp.PropertyType.Name

                            Case GetType(Integer).Name
                                ' CInt and the other converters below use the current culture and
                                ' throw on bad text; the catch at the end of the loop logs this
                                ' and moves on to the next property.
                                Dim i As Integer = CInt(value)
                                ' The setter is only called when the parsed value differs from the
                                ' current one.
                                If prp.GetValue(obj, Nothing) <> i Then
                                    prp.SetValue(obj, i, Nothing)
                                End If

                            Case GetType(Double).Name
                                Dim i As Double = CDbl(value)
                                If prp.GetValue(obj, Nothing) <> i Then
                                    prp.SetValue(obj, i, Nothing)
                                End If

                            Case GetType(Decimal).Name
                                Dim i As Decimal = CDec(value)
                                If prp.GetValue(obj, Nothing) <> i Then
                                    prp.SetValue(obj, i, Nothing)
                                End If

                            Case GetType(DateTime).Name
                                Dim i As Date = CDate(value)
                                If prp.GetValue(obj, Nothing) <> i Then
                                    prp.SetValue(obj, i, Nothing)
                                End If

                            Case GetType(Boolean).Name
                                ' Matching is case-insensitive. Any other word, such as "yes", is
                                ' ignored and the property keeps its value.
                                value = value.ToUpper()
                                Select Case value
                                    Case "1", "ON", "TRUE", "T"
                                        prp.SetValue(obj, True, Nothing)
                                    Case "0", "OFF", "FALSE", "F"
                                        prp.SetValue(obj, False, Nothing)
                                End Select

                            Case GetType(String).Name
                                Dim s As String = value
                                ' Undoes the C# escaping that the writer applies, so a parameter
                                ' written by GetLogparserCommandLineParameters reads back as the
                                ' original text.
                                s = StringFromCSharp.StringFromCSharpLiteral(s)
                                If prp.GetValue(obj, Nothing) <> s Then
                                    prp.SetValue(obj, s, Nothing)
                                End If

                            Case GetType(Guid).Name
                                ' The Guid constructor throws on malformed text; the catch below
                                ' logs it and the property keeps its value.
                                Dim g As New Guid(value)
                                If CType(prp.GetValue(obj, Nothing), Guid) <> g Then
                                    prp.SetValue(obj, g, Nothing)
                                End If

                            Case Else
                                ' Compares the current value's text with the argument and parses
                                ' enums by member name. A null current value throws here, and that
                                ' property is skipped.
                                Dim s As String = prp.GetValue(obj, Nothing).ToString()
                                If s <> value Then
                                    If prp.PropertyType.IsEnum Then
                                        prp.SetValue(obj, [Enum].Parse(prp.PropertyType, value), Nothing)
                                    End If
                                End If
                        End Select
                    End If
                End If
            Catch ex As Exception
                ' Errors are handled one property at a time, so a single bad argument does not
                ' stop the rest of the object from being filled.
                GlobalAppProperties.ExceptionHandler.HandleDebugException(ex)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Builds the complete Log Parser argument string: a format switch followed by the object's
    ''' non-default property values.
    ''' </summary>
    Public Shared Function GetLogparserCommandLineParameters(obj As Object) As String
        Try

            Dim sb As New StringBuilder()

            If obj Is Nothing Then
                Return ""
            End If

            ' Format property objects carry their own direction. Input contexts have no direction
            ' and are always treated as input.
            If TypeOf obj Is LogParserFormatPropertiesBase OrElse TypeOf obj Is ILogParserInputContext Then
                Dim formatdirection As LogParserFormatPropertiesBase.LogParserFormatDirection = LogParserFormatPropertiesBase.LogParserFormatDirection.InputFormat
                If TypeOf obj Is LogParserFormatPropertiesBase Then
                    formatdirection = DirectCast(obj, LogParserFormatPropertiesBase).LpDirection
                End If

                If formatdirection = LogParserFormatPropertiesBase.LogParserFormatDirection.InputFormat Then
                    Dim inp As DataFactory.InputTypes = DataFactory.GetInputFormatType(obj)
                    sb.Append("-i:")
                    ' TrimEnd removes every trailing "I" from the enum name, so a member named
                    ' XMLI is emitted as "-i:XML".
                    sb.Append(inp.ToString().TrimEnd("I"c))
                ElseIf formatdirection = LogParserFormatPropertiesBase.LogParserFormatDirection.OutputFormat Then
                    ' For output formats the switch comes from the object's FormatType, cast to
                    ' the output enum, rather than from GetInputFormatType.
                    Dim outp As DataFactory.OutputTypes = CType(DirectCast(obj, LogParserFormatPropertiesBase).FormatType, DataFactory.OutputTypes)
                    sb.Append("-o:")
                    sb.Append(outp.ToString().TrimEnd("O"c))
                End If
            Else
                ' For any other object the input type name is emitted as it is, without trimming.
                Dim formatdirection As LogParserFormatPropertiesBase.LogParserFormatDirection = LogParserFormatPropertiesBase.LogParserFormatDirection.InputFormat
                Dim inp As DataFactory.InputTypes = DataFactory.GetInputFormatType(obj)
                sb.Append("-i:")
                sb.Append(inp.ToString())
            End If


            ' A Nothing prefix behaves like an empty one in the worker, so top-level names are
            ' written without a dot.
            sb.Append(GetLogparserCommandLineParameters(obj, Nothing))
            Return sb.ToString()
        Catch ex As Exception
            ' Any failure gives an empty string instead of a partial command line.
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Recursive writer that mirrors SetObjectFromCmdLineString: each emitted " -Name:value" uses
    ''' the same dotted naming and skipping rules that the reader expects.
    ''' </summary>
    Private Shared Function GetLogparserCommandLineParameters(obj As Object, prefixObject As String) As String

        If obj Is Nothing Then
            Return ""
        End If

        Try


            Dim sb As New StringBuilder()
            Dim nfi As New Globalization.NumberFormatInfo
            nfi.NumberDecimalSeparator = "."

            Dim first As Boolean = True

            For Each prp As PropertyInfo In obj.GetType().GetProperties()

                ' Indexed properties need arguments to read, so they cannot be written as a single
                ' value.
                If prp.GetGetMethod().GetParameters().Length <> 0 Then
                    Continue For

                Else
                    Try
                        ' These two describe the format itself, which the public overload has
                        ' already emitted as -i: or -o:.
                        If prp.Name = "FormatType" OrElse prp.Name = "LpDirection" Then
                            ' skip this property
                            Continue For
                        End If

                        ' Read-only properties are left out because the reader could never apply
                        ' them.
                        If Not prp.CanWrite Then
                            Continue For
                        End If

                        Dim atr As BrowsableAttribute = Nothing

                        If prp.GetCustomAttributes(GetType(BrowsableAttribute), True).Length > 0 Then
                            atr = CType(prp.GetCustomAttributes(GetType(BrowsableAttribute), True)(0), BrowsableAttribute)
                            If Not atr.Browsable Then
                                Continue For
                            End If
                        End If

                        ' Null values produce no argument at all, and nested objects that are null
                        ' are not walked.
                        Dim propertyObject As Object = prp.GetValue(obj, Nothing)
                        If propertyObject Is Nothing Then
                            Continue For
                        End If

                        ' Unlike the reader, arrays are excluded from recursion here; they are
                        ' dropped further down.
                        If Not prp.PropertyType.IsArray AndAlso Not prp.PropertyType.IsPrimitive AndAlso
                           Not prp.PropertyType.IsEnum _
                           AndAlso prp.PropertyType IsNot GetType(String) AndAlso prp.PropertyType IsNot GetType(DateTime) _
                           AndAlso prp.PropertyType IsNot GetType(Date) AndAlso prp.PropertyType IsNot GetType(Decimal) _
                           AndAlso prp.PropertyType IsNot GetType(Guid) Then

                            If prp.PropertyType.GetInterface(GetType(IEnumerable(Of )).FullName) IsNot Nothing Then
                                Continue For
                            End If


                            ' Nested values are written with the parent's name as a prefix, for
                            ' example " -Options.Delimiter:tab".
                            Dim itemName As String = If((prefixObject = ""), prp.Name, prefixObject + "." + prp.Name)
                            sb.Append(GetLogparserCommandLineParameters(propertyObject, itemName))
                            Continue For
                        End If

                        ' A value equal to its DefaultValue is left out, so the command line
                        ' carries only changed settings.
                        Dim dval As DefaultValueAttribute = Nothing
                        If prp.GetCustomAttributes(GetType(DefaultValueAttribute), True).Length > 0 Then
                            dval = CType(prp.GetCustomAttributes(GetType(DefaultValueAttribute), True)(0), DefaultValueAttribute)
                            Try
                                ' Three comparisons are tried in turn: late-bound =, Equals, and
                                ' Equals after converting the default to the property type. Each
                                ' one's exception is swallowed so the next can still match.
                                If dval.Value = propertyObject Then
                                    Continue For
                                End If
                            Catch ex As Exception
                            End Try
                            Try
                                If dval.Value.Equals(propertyObject) Then
                                    Continue For
                                End If
                            Catch ex As Exception
                            End Try
                            Try
                                If (Convert.ChangeType(dval.Value, prp.PropertyType).Equals(prp.GetValue(obj, Nothing))) Then
                                    Continue For
                                End If
                            Catch ex As Exception
                            End Try
                        End If

                        If prp.PropertyType.IsArray Then
                            Continue For

                        Else
                            ' Each argument begins with a space and a dash.
                            sb.Append(" -")

                            If Not String.IsNullOrEmpty(prefixObject) Then
                                sb.Append(prefixObject)
                                sb.Append(".")
                            End If
                            sb.Append(prp.Name)
                            sb.Append(":")
                            Dim s As String = prp.GetValue(obj, Nothing).ToString()
                            ' Do NOT use normal string replace. Use \" to indicate the " inside a string escape, 
                            ' Always use C# style string escaping for the command line, since C# is the only one
                            ' I know that is compatible with Logparser and also .NET library. Logparser otherwise uses SQL
                            s = StringFromCSharp.ToEscapedCSharpLiteral(s, False)
                            ' An escaped quote \" is then changed to a doubled quote "", so a
                            ' value a"b is written as a""b.
                            s = s.Replace("\""", """""")
                            ' To make sure we send the correct parameter value, always put in "" if value contains a space
                            If s.IndexOf(" ") >= 0 Then
                                sb.Append("""")
                                sb.Append(s)
                                sb.Append("""")
                            ElseIf s.ToUpper() = "TRUE" Then
                                ' Booleans are written as ON and OFF, which the reader also
                                ' accepts.
                                sb.Append("ON")
                            ElseIf s.ToUpper() = "FALSE" Then
                                sb.Append("OFF")
                            Else
                                sb.Append(s)
                            End If


                            first = False
                        End If
                    Catch ex As Exception
                        ' A failing property is logged and skipped, and the remaining properties
                        ' are still written.
                        GlobalAppProperties.ExceptionHandler.HandleDebugException(ex)
                    End Try

                End If
            Next

            Return sb.ToString()
        Catch ex As Exception
            ' Any failure outside the per-property handling returns an empty string for this
            ' object.
            Return ""
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Populate dropDownList with ordered Enum Values in the UI/Description
    ''' Add an empty option if Nullable
    ''' </summary>
    ''' <param name="dropDownList"></param>
    ''' <param name="typeEnum"></param>
    ''' <param name="bIsNulable"></param>
    Public Shared Sub FillDropDownListWithEnums(ByRef dropDownList As ComboBox, typeEnum As Type,
                                                Optional bIsNulable As Boolean = False)
        ' The combo box binds to a two-column table: "text" holds the enum's description and
        ' "value" holds its numeric value.
        Dim dt As New DataTable()
        dt.Columns.Add("text")
        dt.Columns.Add("value")

        ' For nullable settings, a blank first row with a DBNull value lets the user choose no
        ' value.
        If bIsNulable Then
            Dim dr As DataRow = dt.NewRow()
            dr("text") = ""
            dr("value") = DBNull.Value
            dt.Rows.Add(dr)
        End If

        ' Each enum value is turned back into its member so that EnumDescriptionAttribute can
        ' provide the text shown in the list.
        For Each value As Long In [Enum].GetValues(typeEnum)
            Dim name As String = EnumDescriptionAttribute.GetEnumDescription([Enum].Parse(typeEnum, [Enum].GetName(typeEnum, value)))
            Dim row As DataRow = dt.NewRow()
            row("text") = name
            row("value") = value
            dt.Rows.Add(row)
        Next
        With dropDownList
            .DisplayMember = "text"
            .ValueMember = "value"
            .DataSource = dt
            If bIsNulable Then
                ' Nullable lists start on the blank row, and others start on the first value that
                ' GetValues returns.
                .SelectedValue = DBNull.Value
            Else
                .SelectedValue = CInt([Enum].GetValues(typeEnum)(0))
            End If
        End With
    End Sub

    ''' <summary>
    '''     Populate dropDownList with order Enum Values in the UI/Description
    '''     Add and empty option if Nullable
    '''     Set CurrentEnumValue as the default selected value
    ''' </summary>
    ''' <param name="dropDownList">The dropdown</param>
    ''' <param name="typeEnum">Type</param>
    ''' <param name="bIsNulable">True – Empty option is added for a Nullable value</param>
    ''' <param name="excludeValues">Exclude the option from the list</param>
    Public Shared Sub FillDropDownListWithEnums(ByRef dropDownList As ComboBox, typeEnum As Type,
                                                bIsNulable As Boolean, excludeValues() As Integer)
        Dim dt As New DataTable()
        dt.Columns.Add("text")
        dt.Columns.Add("value")

        If bIsNulable Then
            Dim dr As DataRow = dt.NewRow()
            dr("text") = ""
            dr("value") = DBNull.Value
            dt.Rows.Add(dr)
        End If

        ' Same as the overload above, except that values listed in excludeValues are left out of
        ' the table.
        For Each value As Integer In [Enum].GetValues(typeEnum)
            ' Array.IndexOf returns -1 when the value is not in the list, so only listed values
            ' are skipped.
            If Array.IndexOf(excludeValues, value) >= 0 Then Continue For
            Dim name As String = EnumDescriptionAttribute.GetEnumDescription([Enum].Parse(typeEnum, [Enum].GetName(typeEnum, value)))
            Dim row As DataRow = dt.NewRow()
            row("text") = name
            row("value") = value
            dt.Rows.Add(row)
        Next
        With dropDownList
            .DisplayMember = "text"
            .ValueMember = "value"
            .DataSource = dt
            If bIsNulable Then
                .SelectedValue = DBNull.Value
            Else
                .SelectedValue = CInt([Enum].GetValues(typeEnum)(0))
            End If
        End With
    End Sub

    ''' <summary>
    ''' Clears every message the provider shows (callers pass their form and its own provider), not
    ''' through SetError on each control: under Mono that adds the provider's icon window to the
    ''' parent's controls, so a walk over them never ends, and fails for a TabControl's pages.
    ''' provider must not be Nothing.
    ''' </summary>
    Public Shared Sub ClearAllErrors(ctrl As Control, provider As ErrorProvider)
        If ctrl Is Nothing Then
            Return
        End If
        ' ctrl is only checked for Nothing; Clear removes every error message the provider holds,
        ' on all of its controls at once.
        provider.Clear()
    End Sub

    Public Shared Sub CloseForm(form As Form)
        ' Close is called only on a live, visible form; a form that is disposing, disposed or
        ' hidden is left alone, so calling this twice does no harm.
        If form IsNot Nothing AndAlso Not form.Disposing AndAlso Not form.IsDisposed AndAlso form.Visible Then
            form.Close()
        End If
    End Sub

    Public Shared Function ReplaceString(sourceString As String, oldValue As String, newValue As String,
                                         isCaseSensitive As Boolean) As String
        ' oldValue is escaped so it matches literally, for example "a.b" matches only a dot.
        ' newValue is still read as a regex replacement pattern, so "$" sequences in it are
        ' interpreted.
        Return RegularExpressions.Regex.Replace(sourceString,
                                                RegularExpressions.Regex.Escape(oldValue),
                                                newValue, CType(CInt(IIf(Not isCaseSensitive, RegularExpressions.RegexOptions.IgnoreCase, RegularExpressions.RegexOptions.None)), RegularExpressions.RegexOptions))
    End Function

    Public Shared Function ReplaceNonAlphaNumericChars(sourceString As String, replaceWith As String) As String
        ' Keeps ASCII letters, digits, spaces and hyphens and replaces every other character one
        ' at a time, so "a_b!c" with "" gives "abc"; accented letters are replaced too.
        Dim regx As New Text.RegularExpressions.Regex("[^a-zA-Z0-9 -]")
        Return regx.Replace(sourceString, replaceWith)
    End Function

    Public Shared Function GetResourceStream(EmbededResourcefileName As String) As Stream
        Dim st As Stream = Nothing
        ' The lookup uses the caller's assembly with the namespace prepended. For example,
        ' "Query.sql" is looked up as "AlreLor.LogParserLizard.Query.sql".
        st = Reflection.Assembly.GetCallingAssembly().GetManifestResourceStream("AlreLor.LogParserLizard." _
                                                                                & EmbededResourcefileName)
        ' A missing resource throws instead of returning Nothing, so callers never need a null
        ' check.
        If st Is Nothing Then
            Throw New Resources.MissingManifestResourceException("Missing resource file for AlreLor.LogParserLizard: " &
                                                                 EmbededResourcefileName)
        End If

        ' Rewinds the stream so that reading always starts at the beginning of the resource.
        st.Seek(0, SeekOrigin.Begin)
        Return st
    End Function

    Public Shared Sub ReportFileSavedSuccessfully(fname As String)
        ' The notice goes to whichever IReportFileSaved implementation the service registry
        ' provides.
        ServiceProviders.Instance.GetProvider(Of IReportFileSaved)().ReportFileSaved(fname)
    End Sub
End Class
