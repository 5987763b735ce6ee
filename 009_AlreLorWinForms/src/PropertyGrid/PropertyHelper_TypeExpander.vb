Imports System.ComponentModel
Imports System.Globalization
Imports System.Text
Imports AlreLor.Utilities.SerializationHelpers

Namespace PropertyGrid
''' <summary>
''' This class provides the base type for CommonPropertyGridEditorNames
''' </summary>
''' <remarks>Because the types below are abstract (or can be), we want to store common names in one spot, and use them everywhere
''' without duplication</remarks>
Public NotInheritable Class CommonPropertyGridEditorNames
    ''' <summary>
    ''' Holds only constants and is never instantiated.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' The editor name for the RegexBuilder library
    ''' </summary>
    Public Const RegexPatternEditor As String = "AlreLor.WinForms.RegExBuilder.PropertyGridEditor_RegularExpressionStringBuilder, AlreLor.RegExBuilder"


    ''' <summary>
    ''' An assembly-qualified type name as a string, so an Editor attribute can name this editor
    ''' without a compile-time reference to that assembly.
    ''' </summary>
    Public Const RegexConfigEditor As String = "AlreLor.WinForms.RegExBuilder.PropertyGridEditor_RegularExpressionConfigurationBuilder, AlreLor.RegExBuilder"

End Class

''' <summary>
''' Provides a property grid converter for expanding the type name property edit and selection lces
''' </summary>
Public Class PropertyHelper_TypeExpander
    Inherits TypeConverter

    ''' <summary>
    ''' Overrides the base ConvertTo, allowing a class name to be edited and re-created by the Property Grid.
    ''' </summary>
    ''' <remarks>We split out the basename from the base name using a mixed case, as by default the property grid doesn't split based on mixed case</remarks>
    Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As CultureInfo, value As Object, destinationType As Type) As Object
        ' Override ToString
        If destinationType Is GetType(String) Then
            If value Is Nothing Then
                Return ""
            Else
                ' Shows the runtime type name of the value, not its contents, split into words.
                ' For example, "SqlServerConfig" becomes "Sql Server Config".
                Dim valueAsString As String = SplitName(value.GetType().Name)
                Return valueAsString
            End If
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)

    End Function

    ''' <summary>
    ''' We override and allow for "" to be passed in, which will null the type.
    ''' </summary>
    Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As CultureInfo, value As Object) As Object
        If TypeOf (value) Is String Then
            ' An empty string converts to Nothing, which clears the property. Any other input goes
            ' to the base TypeConverter, which throws NotSupportedException for types it cannot
            ' convert.
            If value = "" Then
                Return Nothing
            End If
        End If
        Return MyBase.ConvertFrom(context, culture, value)
    End Function

    ''' <summary>
    ''' Exposes the value's own properties so the grid can expand it. GetPropertiesSupported
    ''' returning True is what enables this.
    ''' </summary>
    Public Overrides Function GetProperties(context As ITypeDescriptorContext, value As Object, attributes() As Attribute) As PropertyDescriptorCollection
        'The following line retrieves the PropertyDescriptorCollection for
        'the current type.
        Return TypeDescriptor.GetProperties(value, attributes)
    End Function

    Public Overrides Function GetPropertiesSupported(context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Takes a string and splits it based on a Mixed Case basis
    ''' </summary>
    Private Shared Function SplitName(ByVal name As String) As String
        Dim sb As New StringBuilder()
        For i As Integer = 0 To name.Length - 1
            ' A space goes before an upper-case letter or digit that follows a lower-case letter,
            ' and before the last capital of an acronym when a lower-case letter follows. The
            ' first and last characters never get a space. "XMLReader" gives "XML Reader", but
            ' "MyClassA" gives "My ClassA". An empty name returns "".
            If i > 0 And i < name.Length - 1 AndAlso (((Char.IsUpper(name(i)) Or Char.IsNumber(name(i))) AndAlso Char.IsLower(name(i - 1))) OrElse (Char.IsUpper(name(i)) AndAlso Char.IsUpper(name(i - 1)) AndAlso Char.IsLower(name(i + 1)))) Then
                sb.Append(" ")
                sb.Append(name(i))

                'check for Uppercase
                'and whether the previous is lower
                'or uppercase
                'and whether the next is lower
            Else
                sb.Append(name(i))
            End If
        Next
        Return sb.ToString()
    End Function

End Class


''' <summary>
''' Displays the object as command-line text while still letting the grid expand its properties.
''' </summary>
Public Class PropertyHelper_CommandLineParamsTypeExpander
    Inherits ExpandableObjectConverter

    Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As CultureInfo, value As Object, destinationType As Type) As Object
        ' Override ToString
        If destinationType Is GetType(String) Then
            If value Is Nothing Then
                Return ""
            Else
                ' Display only: the text is built from the object's properties. Only an empty
                ' string converts back, to Nothing.
                Return ToCommandLine(value)
            End If
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)

    End Function

    Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As CultureInfo, value As Object) As Object
        If TypeOf (value) Is String Then
            If value = "" Then
                Return Nothing
            End If
        End If
        Return MyBase.ConvertFrom(context, culture, value)
    End Function

    Private Shared Function ToCommandLine(ByVal o As Object) As String
        Return AlreLor.Utilities.SerializationHelpers.GetCommandLineParametersFromObject(o, Nothing, False, "")
    End Function

End Class


''' <summary>
''' Same display as the expandable version, but based on TypeConverter, so the grid shows no child
''' properties.
''' </summary>
Public Class PropertyHelper_CommandLineParamsStringType
    Inherits TypeConverter
    Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As CultureInfo, value As Object, destinationType As Type) As Object
        ' Override ToString
        If destinationType Is GetType(String) Then
            If value Is Nothing Then
                Return ""
            Else
                Return ToCommandLine(value)
            End If
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)

    End Function

    Public Overrides Function ConvertFrom(context As ITypeDescriptorContext, culture As CultureInfo, value As Object) As Object
        If TypeOf (value) Is String Then
            If value = "" Then
                Return Nothing
            End If
        End If
        Return MyBase.ConvertFrom(context, culture, value)
    End Function

    Private Shared Function ToCommandLine(ByVal o As Object) As String
        Return AlreLor.Utilities.SerializationHelpers.GetCommandLineParametersFromObject(o, Nothing, False, "")
    End Function
End Class

''' <summary>
''' Each subclass only fixes the dialog type. This gives the grid an editor with a parameterless
''' constructor to create from an Editor attribute.
''' </summary>
Public Class PropertyHelper_SqlConnStringBuilder
    Inherits PropertyHelper_CommonDialogBoxes

    Public Sub New()
        MyBase.New(PropertyExtensionDialogTypeEnum.MsSqlServer)
    End Sub
End Class


Public Class PropertyHelper_OleDBConnStringBuilder
    Inherits PropertyHelper_CommonDialogBoxes

    Public Sub New()
        MyBase.New(PropertyExtensionDialogTypeEnum.OleDB)
    End Sub
End Class


Public Class PropertyHelper_MsSqlServerAndOleDBConnStringBuilder
    Inherits PropertyHelper_CommonDialogBoxes

    Public Sub New()
        MyBase.New(PropertyExtensionDialogTypeEnum.MsSqlServerAndOleDb)
    End Sub
End Class


Public Class PropertyHelper_AllAvailibleDataSources
    Inherits PropertyHelper_CommonDialogBoxes

    Public Sub New()
        MyBase.New(PropertyExtensionDialogTypeEnum.AllAvailibleDataSources)
    End Sub
End Class

Public Class PropertyHelper_SelectFile
    Inherits PropertyHelper_CommonDialogBoxes

    Public Sub New()
        MyBase.New(PropertyExtensionDialogTypeEnum.SelectFile)
    End Sub
End Class

Public Class PropertyHelper_SelectFiles
    Inherits PropertyHelper_CommonDialogBoxes

    Public Sub New()
        MyBase.New(PropertyExtensionDialogTypeEnum.SelectFiles)
    End Sub
End Class

Public Class PropertyHelper_SelectFolder
    Inherits PropertyHelper_CommonDialogBoxes

    Public Sub New()
        MyBase.New(PropertyExtensionDialogTypeEnum.SelectFolder)
    End Sub
End Class

Public Class PropertyHelper_SaveFile
    Inherits PropertyHelper_CommonDialogBoxes

    Public Sub New()
        MyBase.New(PropertyExtensionDialogTypeEnum.SaveFile)
    End Sub
End Class

Public Class PropertyHelper_PropertiesDialogBox
    Inherits PropertyHelper_CommonDialogBoxes

    Public Sub New()
        MyBase.New(PropertyExtensionDialogTypeEnum.PropertyDialogBox)
    End Sub
End Class


Public Class PropertyHelper_MultilineTextBox
    Inherits PropertyHelper_CommonDialogBoxes

    Public Sub New()
        MyBase.New(PropertyExtensionDialogTypeEnum.MultilineTextBox)
    End Sub
End Class
End Namespace
