' Wraps each input-format object in a class that a property grid can edit. Each class derives from
' LogParserFormatPropertiesBase, creates the object it wraps in the private field o when it is
' instantiated, and forwards its option properties' gets and sets to the same-named member of that
' object, so no value is held here and the grid edits the wrapped object directly. Each class also
' overrides FormatType with a fixed integer, LpDirection with InputFormat, and LogParserObject to
' hand out o itself, which is how the configured object reaches its caller. The attributes only
' shape the grid: Category groups rows, Browsable hides them, DefaultValue and Description feed
' the grid, and Editor attaches an editor type. IISW3CInputProperties is the one class that
' changes a value in transit, mapping an empty minDateMod to a fixed date in both directions.
Imports System.ComponentModel
Imports AlreLor.WinForms.PropertyGrid

Namespace LogParserFormatsProperties
 ''' <summary>
 ''' Grid-facing options for the CSV input context; every option reads and writes the COM object
 ''' held in o.
 ''' </summary>
 Public Class CSVInputProperties
   Inherits LogParserFormatPropertiesBase

   ''' <summary>
   ''' Created with the wrapper, so each CSVInputProperties instance configures its own context
   ''' object, and nothing ever replaces it afterwards.
   ''' </summary>
   Private o As New MSUtil.COMCSVInputContextClass
   ''' <summary>
   ''' Hidden from the grid here by Browsable(False), while several other classes in this namespace
   ''' leave FormatType visible as a read-only row.
   ''' </summary>
   <ComponentModel.Browsable(False), ComponentModel.Category("General Properties")> Public Overrides ReadOnly Property FormatType As Integer
     Get
       ' A constant per class; the twelve classes here return twelve different values, so the
       ' number tells apart which wrapper a base-typed reference holds.
       Return 3
     End Get
   End Property

   ''' <summary>
   ''' Browsable(True) is stated explicitly, so the direction shows as a read-only row under General
   ''' Properties.
   ''' </summary>
   <ComponentModel.Browsable(True), ComponentModel.Category("General Properties")> Public Overrides ReadOnly Property LpDirection As LogParserFormatDirection
     Get
       Return LogParserFormatDirection.InputFormat
     End Get
   End Property

   ''' <summary>
   ''' Returns the same instance every call, so settings made through the grid are already on the
   ''' object the caller receives; the row is hidden because the grid cannot edit a raw COM object
   ''' usefully.
   ''' </summary>
   <ComponentModel.Browsable(False), ComponentModel.Category("General Properties")> Public Overrides ReadOnly Property LogParserObject As Object
     Get
       ' No copy is made; a caller that changes the returned object changes what this wrapper's
       ' getters report.
       Return o
     End Get
   End Property

   ''' <summary>
   ''' DefaultValue sets nothing on o; it only lets the grid compare the current value against True,
   ''' and the starting value is whatever the new context object reports.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(True), Description("Default value: True")> Public Property headerRow As Boolean
     Get
       Return o.headerRow
     End Get
     Set(value As Boolean)
       o.headerRow = value
     End Set
   End Property

   ''' <summary>
   ''' The Editor attribute makes the grid open PropertyHelper_SelectFile for this string instead of
   ''' plain text entry; the chosen path is stored unchanged.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(""), Description("Default value: ")> <ComponentModel.Editor(GetType(PropertyHelper_SelectFile), GetType(Drawing.Design.UITypeEditor))> Public Property iHeaderFile As String
     Get
       Return o.iHeaderFile
     End Get
     Set(value As String)
       o.iHeaderFile = value
     End Set
   End Property


   ''' <summary>
   ''' Taken as free text; this wrapper checks nothing, so any validation of the text happens inside
   ''' o.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue("Auto"), Description("Default value: Auto")> Public Property iDQuotes As String
     Get
       Return o.iDQuotes
     End Get
     Set(value As String)
       o.iDQuotes = value
     End Set
   End Property

   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(True), Description("Default value: True")> Public Property fixedFields As Boolean
     Get
       Return o.fixedFields
     End Get
     Set(value As Boolean)
       o.fixedFields = value
     End Set
   End Property

   ''' <summary>
   ''' Negative default is passed through as an ordinary integer; no range check happens here.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(-1), Description("Default value: -1")> Public Property nFields As Integer
     Get
       Return o.nFields
     End Get
     Set(value As Integer)
       o.nFields = value
     End Set
   End Property

   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(10), Description("Default value: 10")> Public Property dtLines As Integer
     Get
       Return o.dtLines
     End Get
     Set(value As Integer)
       o.dtLines = value
     End Set
   End Property

   ''' <summary>
   ''' Any integer the grid accepts is written straight to o, including negative values.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(0), Description("Default value: 0")> Public Property nSkipLines As Integer
     Get
       Return o.nSkipLines
     End Get
     Set(value As Integer)
       o.nSkipLines = value
     End Set
   End Property

   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(""), Description("Default value: ")> Public Property comment As String
     Get
       Return o.comment
     End Get
     Set(value As String)
       o.comment = value
     End Set
   End Property

   ''' <summary>
   ''' A default of 0 here, while the IIS text wrappers below declare -2 for their own iCodepage.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(0), Description("Default value: 0")> Public Property iCodepage As Integer
     Get
       Return o.iCodepage
     End Get
     Set(value As Integer)
       o.iCodepage = value
     End Set
   End Property

   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue("yyyy-MM-dd hh:mm:ss"), Description("Default value: yyyy-MM-dd hh:mm:ss")> Public Property iTsFormat As String
     Get
       Return o.iTsFormat
     End Get
     Set(value As String)
       o.iTsFormat = value
     End Set
   End Property

   ''' <summary>
   ''' Uses PropertyHelper_SaveFile rather than the SelectFile editor of iHeaderFile, so the two
   ''' path rows open different editor types.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(""), Description("Default value: ")> <ComponentModel.Editor(GetType(PropertyHelper_SaveFile), GetType(Drawing.Design.UITypeEditor))> Public Property iCheckpoint As String
     Get
       Return o.iCheckpoint
     End Get
     Set(value As String)
       o.iCheckpoint = value
     End Set
   End Property

 End Class

 ''' <summary>
 ''' Grid-facing options for the ETW input context, forwarded member by member to o.
 ''' </summary>
 Public Class ETWInputProperties
   Inherits LogParserFormatPropertiesBase

   ''' <summary>
   ''' One context object per wrapper instance, kept for its whole lifetime.
   ''' </summary>
   Private o As New MSUtil.COMETWInputContextClass
   ''' <summary>
   ''' No Browsable attribute, so the constant appears as a read-only row under General Properties.
   ''' </summary>
   <ComponentModel.Category("General Properties")> Public Overrides ReadOnly Property FormatType As Integer
     Get
       Return 8
     End Get
   End Property
   ''' <summary>
   ''' Carries no Category attribute, so the grid files this row under its default Misc group rather
   ''' than General Properties.
   ''' </summary>
   Public Overrides ReadOnly Property LpDirection As LogParserFormatPropertiesBase.LogParserFormatDirection
     Get
       Return LogParserFormatDirection.InputFormat
     End Get
   End Property

   <ComponentModel.Browsable(False), ComponentModel.Category("General Properties")> Public Overrides ReadOnly Property LogParserObject As Object
     Get
       Return o
     End Get
   End Property

   ''' <summary>
   ''' Stored as one string; any splitting into a list is left to o.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(""), Description("Default value: ")> Public Property providers As String
     Get
       Return o.providers
     End Get
     Set(value As String)
       o.providers = value
     End Set
   End Property

   ''' <summary>
   ''' This class holds three timing-like integers with different declared defaults (3000, 20, 500);
   ''' each is forwarded separately with no cross-checks between them.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(3000), Description("Default value: 3000")> Public Property dtEventsLog As Integer
     Get
       Return o.dtEventsLog
     End Get
     Set(value As Integer)
       o.dtEventsLog = value
     End Set
   End Property


   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(20), Description("Default value: 20")> Public Property dtEventsLive As Integer
     Get
       Return o.dtEventsLive
     End Get
     Set(value As Integer)
       o.dtEventsLive = value
     End Set
   End Property


   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(500), Description("Default value: 500")> Public Property flushPeriod As Integer
     Get
       Return o.flushPeriod
     End Get
     Set(value As Integer)
       o.flushPeriod = value
     End Set
   End Property


   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(True), Description("Default value: True")> Public Property ignoreEventTrace As Boolean
     Get
       Return o.ignoreEventTrace
     End Get
     Set(value As Boolean)
       o.ignoreEventTrace = value
     End Set
   End Property


   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue("FNames"), Description("Default value: FNames")> Public Property fMode As String
     Get
       Return o.fMode
     End Get
     Set(value As String)
       o.fMode = value
     End Set
   End Property


   ''' <summary>
   ''' The declared default includes the single quotes, so the grid compares the current value
   ''' against that three-character text.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue("'|'"), Description("Default value: '|'")> Public Property compactModeSep As String
     Get
       Return o.compactModeSep
     End Get
     Set(value As String)
       o.compactModeSep = value
     End Set
   End Property


   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(True), Description("Default value: True")> Public Property expandEnums As Boolean
     Get
       Return o.expandEnums
     End Get
     Set(value As Boolean)
       o.expandEnums = value
     End Set
   End Property


   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(True), Description("Default value: True")> Public Property ignoreLostEvents As Boolean
     Get
       Return o.ignoreLostEvents
     End Get
     Set(value As Boolean)
       o.ignoreLostEvents = value
     End Set
   End Property


   ''' <summary>
   ''' An empty string is the declared default and is written through as-is.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(""), Description("Default value: ")> Public Property schemaServer As String
     Get
       Return o.schemaServer
     End Get
     Set(value As String)
       o.schemaServer = value
     End Set
   End Property

 End Class

 ''' <summary>
 ''' Grid-facing options for the event log input context held in o.
 ''' </summary>
 Public Class EventLogInputProperties
   Inherits LogParserFormatPropertiesBase

   Private o As New MSUtil.COMEventLogInputContextClass
   ''' <summary>
   ''' Without attributes, this FormatType row is visible and falls under the grid's Misc group.
   ''' </summary>
   Public Overrides ReadOnly Property FormatType As Integer
     Get
       Return 1
     End Get
   End Property

   ''' <summary>
   ''' Also unattributed, so it sits beside FormatType in the Misc group.
   ''' </summary>
   Public Overrides ReadOnly Property LpDirection As LogParserFormatPropertiesBase.LogParserFormatDirection
     Get
       Return LogParserFormatDirection.InputFormat
     End Get
   End Property
   ''' <summary>
   ''' Hidden like its counterparts elsewhere; callers take the configured object from here.
   ''' </summary>
   <ComponentModel.Browsable(False), ComponentModel.Category("General Properties")> Public Overrides ReadOnly Property LogParserObject As Object
     Get
       Return o
     End Get
   End Property

   ''' <summary>
   ''' The only option in this class whose Description holds explanatory text instead of a plain
   ''' "Default value" note.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(True), Description("Retrieve the full text message. This parameter enables/disables the retrieval of Event Log text messages.. ")> Public Property fullText As Boolean
     Get
       Return o.fullText
     End Get
     Set(value As Boolean)
       o.fullText = value
     End Set
   End Property

   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(False), Description("Default value: False")> Public Property resolveSIDs As Boolean
     Get
       Return o.resolveSIDs
     End Get
     Set(value As Boolean)
       o.resolveSIDs = value
     End Set
   End Property

   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(True), Description("Default value: True")> Public Property formatMsg As Boolean
     Get
       Return o.formatMsg
     End Get
     Set(value As Boolean)
       o.formatMsg = value
     End Set
   End Property

   ''' <summary>
   ''' Free text passed straight to o with no check against allowed values.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue("MSG"), Description("Default value: MSG")> Public Property msgErrorMode As String
     Get
       Return o.msgErrorMode
     End Get
     Set(value As String)
       o.msgErrorMode = value
     End Set
   End Property

   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(False), Description("Default value: False")> Public Property fullEventCode As Boolean
     Get
       Return o.fullEventCode
     End Get
     Set(value As Boolean)
       o.fullEventCode = value
     End Set
   End Property

   ''' <summary>
   ''' Despite the name, this is a string option on o and is unrelated to LpDirection.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue("FW"), Description("Default value: FW")> Public Property direction As String
     Get
       Return o.direction
     End Get
     Set(value As String)
       o.direction = value
     End Set
   End Property

   ''' <summary>
   ''' The separator is written through unchanged, whatever its length.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue("|"), Description("Default value: |")> Public Property stringsSep As String
     Get
       Return o.stringsSep
     End Get
     Set(value As String)
       o.stringsSep = value
     End Set
   End Property

   ''' <summary>
   ''' PropertyHelper_SaveFile editor again; the same checkpoint pattern repeats in the HTTP error
   ''' and IIS wrappers.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(""), Description("Default value: ")> <ComponentModel.Editor(GetType(PropertyHelper_SaveFile), GetType(Drawing.Design.UITypeEditor))> Public Property iCheckpoint As String
     Get
       Return o.iCheckpoint
     End Get
     Set(value As String)
       o.iCheckpoint = value
     End Set
   End Property
   ''' <summary>
   ''' Declares HEX here, while NetMonInputProperties declares ASC for its own binaryFormat; each
   ''' forwards to a different object.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue("HEX"), Description("Default value: HEX")> Public Property binaryFormat As String
     Get
       Return o.binaryFormat
     End Get
     Set(value As String)
       o.binaryFormat = value
     End Set
   End Property

 End Class

 ''' <summary>
 ''' Grid-facing options for the file system input context in o.
 ''' </summary>
 Public Class FileSystemInputProperties
   Inherits LogParserFormatPropertiesBase


   ''' <summary>
   ''' Created with the wrapper and returned as-is by LogParserObject.
   ''' </summary>
   Private o As New MSUtil.COMFileSystemInputContextClass
   ''' <summary>
   ''' Shown as a read-only General Properties row because no Browsable attribute hides it.
   ''' </summary>
   <ComponentModel.Category("General Properties")> Public Overrides ReadOnly Property FormatType As Integer
     Get
       Return 9
     End Get
   End Property

   <ComponentModel.Browsable(False), ComponentModel.Category("General Properties")> Public Overrides ReadOnly Property LogParserObject As Object
     Get
       Return o
     End Get
   End Property
   <ComponentModel.Browsable(True), ComponentModel.Category("General Properties")> Public Overrides ReadOnly Property LpDirection As LogParserFormatPropertiesBase.LogParserFormatDirection
     Get
       Return LogParserFormatDirection.InputFormat
     End Get
   End Property

   ''' <summary>
   ''' Declared default is -1 here, unlike the 0 that the IIS wrappers declare for their recurse
   ''' option.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(-1), Description("Default value: -1")> Public Property recurse As Integer
     Get
       Return o.recurse
     End Get
     Set(value As Integer)
       o.recurse = value
     End Set
   End Property

   ''' <summary>
   ''' Boolean flag forwarded directly; toggling it in the grid writes immediately to o.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(False), Description("Default value: False")> Public Property preserveLastAccTime As Boolean
     Get
       Return o.preserveLastAccTime
     End Get
     Set(value As Boolean)
       o.preserveLastAccTime = value
     End Set
   End Property

   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(True), Description("Default value: True")> Public Property useLocalTime As Boolean
     Get
       Return o.useLocalTime
     End Get
     Set(value As Boolean)
       o.useLocalTime = value
     End Set
   End Property

 End Class

 ''' <summary>
 ''' Grid-facing options for the HTTP error log input context in o.
 ''' </summary>
 Public Class HttpErrorInputProperties
   Inherits LogParserFormatPropertiesBase

   Private o As New MSUtil.COMHttpErrorInputContextClass
   <ComponentModel.Category("General Properties")> Public Overrides ReadOnly Property FormatType As Integer
     Get
       ' Constant per class; readers compare it rather than inspecting o's type.
       Return 10
     End Get
   End Property
   <ComponentModel.Browsable(True), ComponentModel.Category("General Properties")> Public Overrides ReadOnly Property LpDirection As LogParserFormatPropertiesBase.LogParserFormatDirection
     Get
       Return LogParserFormatDirection.InputFormat
     End Get
   End Property
   <ComponentModel.Browsable(False), ComponentModel.Category("General Properties")> Public Overrides ReadOnly Property LogParserObject As Object
     Get
       Return o
     End Get
   End Property

   ''' <summary>
   ''' Forwarded without any local state, so the grid always shows o's current value.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(False), Description("Default value: False")> Public Property dirTime As Boolean
     Get
       Return o.dirTime
     End Get
     Set(value As Boolean)
       o.dirTime = value
     End Set
   End Property
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(0), Description("Default value: 0")> Public Property iCodepage As Integer
     Get
       Return o.iCodepage
     End Get
     Set(value As Integer)
       o.iCodepage = value
     End Set
   End Property

   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(""), Description("Default value: ")> <ComponentModel.Editor(GetType(PropertyHelper_SaveFile), GetType(Drawing.Design.UITypeEditor))> Public Property iCheckpoint As String
     Get
       Return o.iCheckpoint
     End Get
     Set(value As String)
       o.iCheckpoint = value
     End Set
   End Property
   ''' <summary>
   ''' Plain pass-through here; an empty string stays empty, unlike the IISW3C wrapper's minDateMod.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(""), Description("Default value: ")> Public Property minDateMod As String
     Get
       Return o.minDateMod
     End Get
     Set(value As String)
       o.minDateMod = value
     End Set
   End Property

 End Class

 ''' <summary>
 ''' Exposes no format options, so the grid shows only the general rows for this context.
 ''' </summary>
 Public Class IISBINInputProperties
   Inherits LogParserFormatPropertiesBase

   ''' <summary>
   ''' Still created per instance so LogParserObject has an object to return.
   ''' </summary>
   Private o As New MSUtil.COMIISBINInputContextClass
   Public Overrides ReadOnly Property FormatType As Integer
     Get
       Return 7
     End Get
   End Property
   Public Overrides ReadOnly Property LpDirection As LogParserFormatPropertiesBase.LogParserFormatDirection
     Get
       Return LogParserFormatDirection.InputFormat
     End Get
   End Property
   <ComponentModel.Browsable(False), ComponentModel.Category("General Properties")> Public Overrides ReadOnly Property LogParserObject As Object
     Get
       Return o
     End Get
   End Property

 End Class

 ''' <summary>
 ''' Grid-facing options for its IIS context, forwarding codepage, recursion, locale, checkpoint and
 ''' date filter.
 ''' </summary>
 Public Class IISIISInputProperties
   Inherits LogParserFormatPropertiesBase

   Private o As New MSUtil.COMIISIISInputContextClass
   Public Overrides ReadOnly Property FormatType As Integer
     Get
       Return 6
     End Get
   End Property
   Public Overrides ReadOnly Property LpDirection As LogParserFormatPropertiesBase.LogParserFormatDirection
     Get
       Return LogParserFormatDirection.InputFormat
     End Get
   End Property
   <ComponentModel.Browsable(False), ComponentModel.Category("General Properties")> Public Overrides ReadOnly Property LogParserObject As Object
     Get
       Return o
     End Get
   End Property

   ''' <summary>
   ''' Declared default -2 is only a grid hint; o's own starting value is what a new wrapper shows.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(-2), Description("Default value: -2")> Public Property iCodepage As Integer
     Get
       Return o.iCodepage
     End Get
     Set(value As Integer)
       o.iCodepage = value
     End Set
   End Property

   ''' <summary>
   ''' Declared default 0 here, so the grid treats any other recursion value as changed.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(0), Description("Default value: 0")> Public Property recurse As Integer
     Get
       Return o.recurse
     End Get
     Set(value As Integer)
       o.recurse = value
     End Set
   End Property


   ''' <summary>
   ''' Free-text locale passed straight through to o.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue("DEF"), Description("Default value: DEF")> Public Property locale As String
     Get
       Return o.locale
     End Get
     Set(value As String)
       o.locale = value
     End Set
   End Property

   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(""), Description("Default value: ")> <ComponentModel.Editor(GetType(PropertyHelper_SaveFile), GetType(Drawing.Design.UITypeEditor))> Public Property iCheckpoint As String
     Get
       Return o.iCheckpoint
     End Get
     Set(value As String)
       o.iCheckpoint = value
     End Set
   End Property
   ''' <summary>
   ''' Unlike the IISW3C version, an empty value is stored and returned as empty.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(""), Description("Default value: ")> Public Property minDateMod As String
     Get
       Return o.minDateMod
     End Get
     Set(value As String)
       o.minDateMod = value
     End Set
   End Property

 End Class

 ''' <summary>
 ''' Grid-facing options for the NCSA-named IIS context, the same set as IISIISInputProperties minus
 ''' locale.
 ''' </summary>
 Public Class IISNCSAInputProperties
   Inherits LogParserFormatPropertiesBase

   Private o As New MSUtil.COMIISNCSAInputContextClass
   Public Overrides ReadOnly Property FormatType As Integer
     Get
       ' Constant per class; 12 here.
       Return 12
     End Get
   End Property
   Public Overrides ReadOnly Property LpDirection As LogParserFormatPropertiesBase.LogParserFormatDirection
     Get
       Return LogParserFormatDirection.InputFormat
     End Get
   End Property
   <ComponentModel.Browsable(False), ComponentModel.Category("General Properties")> Public Overrides ReadOnly Property LogParserObject As Object
     Get
       Return o
     End Get
   End Property

   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(-2), Description("Default value: -2")> Public Property iCodepage As Integer
     Get
       Return o.iCodepage
     End Get
     Set(value As Integer)
       o.iCodepage = value
     End Set
   End Property

   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(0), Description("Default value: 0")> Public Property recurse As Integer
     Get
       Return o.recurse
     End Get
     Set(value As Integer)
       o.recurse = value
     End Set
   End Property


   ''' <summary>
   ''' Checkpoint path chosen through the PropertyHelper_SaveFile editor and stored unchanged.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(""), Description("Default value: ")> <ComponentModel.Editor(GetType(PropertyHelper_SaveFile), GetType(Drawing.Design.UITypeEditor))> Public Property iCheckpoint As String
     Get
       Return o.iCheckpoint
     End Get
     Set(value As String)
       o.iCheckpoint = value
     End Set
   End Property
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(""), Description("Default value: ")> Public Property minDateMod As String
     Get
       Return o.minDateMod
     End Get
     Set(value As String)
       o.minDateMod = value
     End Set
   End Property

 End Class

 ''' <summary>
 ''' Like the IISBIN wrapper, offers no format options beyond the general rows.
 ''' </summary>
 Public Class IISODBCInputProperties
   Inherits LogParserFormatPropertiesBase

   Private o As New MSUtil.COMIISODBCInputContextClass
   Public Overrides ReadOnly Property FormatType As Integer
     Get
       Return 11
     End Get
   End Property
   Public Overrides ReadOnly Property LpDirection As LogParserFormatPropertiesBase.LogParserFormatDirection
     Get
       Return LogParserFormatDirection.InputFormat
     End Get
   End Property
   <ComponentModel.Browsable(False), ComponentModel.Category("General Properties")> Public Overrides ReadOnly Property LogParserObject As Object
     Get
       Return o
     End Get
   End Property

 End Class

 ''' <summary>
 ''' Grid-facing options for the W3C-named IIS context, including the one property in this namespace
 ''' that rewrites a value.
 ''' </summary>
 Public Class IISW3CInputProperties
   Inherits LogParserFormatPropertiesBase

   Private o As New MSUtil.COMIISW3CInputContextClass
   Public Overrides ReadOnly Property FormatType As Integer
     Get
       ' Zero is still a distinct value among this namespace's FormatType constants, not an unset
       ' marker.
       Return 0
     End Get
   End Property
   Public Overrides ReadOnly Property LpDirection As LogParserFormatPropertiesBase.LogParserFormatDirection
     Get
       Return LogParserFormatDirection.InputFormat
     End Get
   End Property
   <ComponentModel.Browsable(False), ComponentModel.Category("General Properties")> Public Overrides ReadOnly Property LogParserObject As Object
     Get
       Return o
     End Get
   End Property

   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(-2), Description("Default value: -2")> Public Property iCodepage As Integer
     Get
       Return o.iCodepage
     End Get
     Set(value As Integer)
       o.iCodepage = value
     End Set
   End Property

   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(0), Description("Default value: 0")> Public Property recurse As Integer
     Get
       Return o.recurse
     End Get
     Set(value As Integer)
       o.recurse = value
     End Set
   End Property

   ''' <summary>
   ''' Boolean forwarded directly; the declared default False is only the grid's comparison value.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(False), Description("Default value: False")> Public Property dQuotes As Boolean
     Get
       Return o.dQuotes
     End Get
     Set(value As Boolean)
       o.dQuotes = value
     End Set
   End Property

   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(False), Description("Default value: False")> Public Property useDirectiveDateTime As Boolean
     Get
       Return o.useDirectiveDateTime
     End Get
     Set(value As Boolean)
       o.useDirectiveDateTime = value
     End Set
   End Property

   ''' <summary>
   ''' Boolean forwarded straight to o, with no interaction with the other options in this class.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(False), Description("Default value: False")> Public Property consolidateLogs As Boolean
     Get
       Return o.consolidateLogs
     End Get
     Set(value As Boolean)
       o.consolidateLogs = value
     End Set
   End Property

   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue(""), Description("Default value: ")> <ComponentModel.Editor(GetType(PropertyHelper_SaveFile), GetType(Drawing.Design.UITypeEditor))> Public Property iCheckpoint As String
     Get
       Return o.iCheckpoint
     End Get
     Set(value As String)
       o.iCheckpoint = value
     End Set
   End Property
   ''' <summary>
   ''' Empty and missing values both become the fixed date, so the grid never shows a blank for this
   ''' option.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue("1990-01-01"), Description("Default value: 1990-01-01")> Public Property minDateMod As String
     Get
       ' VB's string = treats Nothing as equal to "", so a null stored value is reported as
       ' "1990-01-01" too.
       If o.minDateMod = "" Then
         Return "1990-01-01"
       Else
         Return o.minDateMod
       End If
     End Get
     Set(value As String)
       ' Rewrites empty input before storing, so clearing the row in the grid stores "1990-01-01"
       ' on o; for example, setting "" and then reading back returns "1990-01-01", not "".
       If value = "" Then value = "1990-01-01"
       o.minDateMod = value
     End Set
   End Property

 End Class

 ''' <summary>
 ''' Grid-facing options for a managed Log4Net reader rather than a COM context; the forwarding
 ''' pattern is the same.
 ''' </summary>
 Public Class Log4NetProperties
   Inherits LogParserFormatPropertiesBase

   ''' <summary>
   ''' A .NET object from AlreLor.LogParser.InputFormats; LogParserObject hands it out exactly as
   ''' the COM wrappers hand out theirs.
   ''' </summary>
   Private o As New AlreLor.LogParser.InputFormats.Log4Net

   Public Overrides ReadOnly Property FormatType As Integer
     Get
       ' Constant 20, distinct from the COM wrappers' values.
       Return 20
     End Get
   End Property

   Public Overrides ReadOnly Property LpDirection As LogParserFormatPropertiesBase.LogParserFormatDirection
     Get
       Return LogParserFormatDirection.InputFormat
     End Get
   End Property

   ''' <summary>
   ''' Hidden from the grid; the caller receives this same Log4Net instance with every setting
   ''' applied.
   ''' </summary>
   <ComponentModel.Browsable(False), ComponentModel.Category("General Properties")> Public Overrides ReadOnly Property LogParserObject As Object
     Get
       Return o
     End Get
   End Property

  ''' <summary>The location of the configuration file.</summary>
   <ComponentModel.DefaultValue("log4netconfig.xml"), ComponentModel.Description("Default value: log4netconfig.xml. "), ComponentModel.Category("Format Properties")> <ComponentModel.Editor(GetType(PropertyHelper_SelectFile), GetType(Drawing.Design.UITypeEditor))> Public Property ConfigFile() As String
     Get
       ' The getter reads the path from o each time; nothing is cached in the wrapper.
       Return o.ConfigFile
     End Get
     Set
       ' Uses the implicit Value parameter of an untyped Set, which takes the property's String
       ' type.
       o.ConfigFile = Value
     End Set
   End Property

  ''' <summary>Replace values that cannot be parsed to FieldType with NULL instead of aborting.</summary>
  ''' <value>bool.</value>
   <ComponentModel.DefaultValue(False), ComponentModel.Description("Replace values that cannot be parsed to FieldType with NULL instead of aborting. (Default false). "), ComponentModel.Category("Format Properties")> Public Property ReplaceInvalidFieldsWithNull() As Boolean
     Get
       ' Forwarded unchanged; how unparsable fields are treated is decided inside o.
       Return o.ReplaceInvalidFieldsWithNull
     End Get
     Set
       o.ReplaceInvalidFieldsWithNull = Value
     End Set
   End Property

  ''' <summary>Gets or sets the Number of lines to skip from beginning of each file.</summary>
   <ComponentModel.DefaultValue(0), ComponentModel.Description("Number of lines to skip from beginning of each file: 0. "), ComponentModel.Category("Format Properties")> Public Property TextLinesToSkip() As Integer
     Get
       Return o.TextLinesToSkip
     End Get
     Set
       ' No range check here; negative counts reach o unchanged.
       o.TextLinesToSkip = Value
     End Set
   End Property

  ''' <summary>Combine last field and rest of the record in &apos;Full Message&apos;.  If the second line of full message begins with &apos;Exception&apos;, the recocd is added to the &apos;Exception&apos; field.</summary>
  ''' <value>Default:<c>false</c>.</value>
   <ComponentModel.DefaultValue(False), ComponentModel.Description("Combine last field and rest of the record in 'Full Message'. If the second line of full message begins with 'Exception', the recocd is added to the 'Exception' field. Default: false . "), ComponentModel.Category("Format Properties")> Public Property IncludeFullMessageAndExceptionForLog4net() As Boolean
     Get
       ' Boolean flag forwarded directly to the wrapped reader.
       Return o.IncludeFullMessageAndExceptionForLog4net
     End Get
     Set
       o.IncludeFullMessageAndExceptionForLog4net = Value
     End Set
   End Property

  ''' <summary>Add field that contains complete text of the record.</summary>
  ''' <value>Default:<c>false</c>.</value>
   <ComponentModel.DefaultValue(False), ComponentModel.Description("Add field that contains complete text of the record). Default value: False. "), ComponentModel.Category("Format Properties")> Public Property IncludeFullRecord() As Boolean
     Get
       Return o.IncludeFullRecord
     End Get
     Set
       o.IncludeFullRecord = Value
     End Set
   End Property

  ''' <summary>Code page of the log files.</summary>
  ''' <value>Default value 65001.</value>
   <ComponentModel.DefaultValue(65001), ComponentModel.Description("Code page of the log files. Default is UTF-8 (65001)."), ComponentModel.Category("Format Properties")> Public Property CodePage() As Integer
     Get
       ' Declared default 65001 is only the grid's comparison value; o supplies the real starting
       ' code page.
       Return o.CodePage
     End Get
     Set
       o.CodePage = Value
     End Set
   End Property

   ''' <summary>
   ''' Has no Category attribute, so the grid places it in the Misc group instead of Format
   ''' Properties.
   ''' </summary>
   <ComponentModel.Description("Recursion level (max subdirectory recursion level). 0 disables subdirectory recursion; -1 enables unlimited recursion."),
    ComponentModel.DefaultValue(0)>
   Public Property Recurse() As Integer
     Get
       Return o.Recurse
     End Get
     Set
       ' Any integer is written through; the meaning of 0 and -1 in the Description is left to o.
       o.Recurse = Value
     End Set
   End Property

   ''' <summary>
   ''' Carries neither DefaultValue nor Category, so the grid has no declared default to compare
   ''' against and lists the row under Misc.
   ''' </summary>
   <ComponentModel.Description("Ignore errors (set error fields to NULL). Set to TRUE when debugging RegEx configuration.")>
   Public Property IgnoreErrors() As Boolean
     Get
       Return o.IgnoreErrors
     End Get
     Set
       ' Written straight to o; this wrapper does not act on the flag itself.
       o.IgnoreErrors = Value
     End Set
   End Property

 End Class

 ''' <summary>
 ''' Grid-facing options for the network capture input context held in o.
 ''' </summary>
 Public Class NetMonInputProperties
   Inherits LogParserFormatPropertiesBase

   ''' <summary>
   ''' Created per wrapper instance and returned by LogParserObject.
   ''' </summary>
   Private o As New MSUtil.COMNetMonInputContextClass
   Public Overrides ReadOnly Property FormatType As Integer
     Get
       Return 13
     End Get
   End Property

   Public Overrides ReadOnly Property LpDirection As LogParserFormatPropertiesBase.LogParserFormatDirection
     Get
       Return LogParserFormatDirection.InputFormat
     End Get
   End Property
   <ComponentModel.Browsable(False), ComponentModel.Category("General Properties")> Public Overrides ReadOnly Property LogParserObject As Object
     Get
       Return o
     End Get
   End Property

   ''' <summary>
   ''' Shares the name fMode with the ETW wrapper but declares TCPIP as its default and writes to a
   ''' different object.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue("TCPIP"), Description("Default value: TCPIP")> Public Property fMode As String
     Get
       Return o.fMode
     End Get
     Set(value As String)
       o.fMode = value
     End Set
   End Property

   ''' <summary>
   ''' Declared default ASC here; the value is passed through as free text.
   ''' </summary>
   <ComponentModel.Category("Format Properties"), ComponentModel.DefaultValue("ASC"), Description("Default value: ASC")> Public Property binaryFormat As String
     Get
       Return o.binaryFormat
     End Get
     Set(value As String)
       o.binaryFormat = value
     End Set
   End Property

 End Class

End Namespace
