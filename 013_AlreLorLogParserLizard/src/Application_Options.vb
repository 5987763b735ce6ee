''' <summary>
''' Application Options that are saved in XML under My Documents
''' </summary>
Public Class ApplicationOptions
    ''' <summary>
    ''' An empty string here means "use the default" and the getter never returns it. In Visual
    ''' Basic, Nothing compares equal to "", so Nothing also falls back to the default.
    ''' </summary>
    Private m_DefaultUserFilesFolder As String = ""
    ''' <summary>
    ''' Folder with user files (saved tasks, alarms, backups, log files, etc)
    ''' </summary>
    <System.ComponentModel.Category("Default Folders")>
    <System.ComponentModel.DisplayName("User Files Folder")>
    <System.ComponentModel.Description("Folder where LPL data files are located. By default this folder is located in My Documents or is LPL installation folder (depending on your installation)")>
    <System.ComponentModel.Editor(GetType(WinForms.PropertyGrid.PropertyHelper_SelectFolder), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property DefaultUserFilesFolder As String
        Get
            If m_DefaultUserFilesFolder = "" Then m_DefaultUserFilesFolder = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Log Parser Lizard\")
            Return m_DefaultUserFilesFolder
        End Get
        Set(value As String)
            ' Assigning "" or Nothing is allowed: the next read of the property stores the default
            ' again.
            m_DefaultUserFilesFolder = value
        End Set
    End Property

    Private m_DefaultOutputFolder As String = ""
    ''' <summary>
    ''' Default folder where the output is saved
    ''' </summary>
    <System.ComponentModel.Category("Default Folders")>
    <System.ComponentModel.DisplayName("Output Folder")>
    <System.ComponentModel.Description("Folder where LPL output files are saved by default. By default this folder is located in My Documents")>
    <System.ComponentModel.Editor(GetType(WinForms.PropertyGrid.PropertyHelper_SelectFolder), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property DefaultOutputFolder As String
        Get
            ' Unlike DefaultUserFilesFolder, the default is not stored in the field. It is worked
            ' out on every read, so it follows MyDocuments if that changes, and the field keeps
            ' "".
            If m_DefaultOutputFolder = "" Then
                ' The result ends with a separator, e.g. "...\Documents\Log Parser
                ' Lizard\Output\". It does not depend on DefaultUserFilesFolder.
                Return System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Log Parser Lizard\Output\")
            Else
                Return m_DefaultOutputFolder
            End If
        End Get
        Set(value As String)
            m_DefaultOutputFolder = value
        End Set
    End Property

    ''' <summary>
    ''' Default EvtxECmd Maps directory
    ''' </summary>
    <System.ComponentModel.Category("Default Folders")>
    <System.ComponentModel.DisplayName("EvtxECmd Maps Folder")>
    <System.ComponentModel.Description("Default EvtxECmd Maps directory (more info on EvtxECmd maps here https://github.com/EricZimmerman/evtx). Looking form maps in Documents folder by default. Has to be updated manually (ex. by using GIT). The application does not update the maps automatically from the EvtxECmd repository.")>
    <System.ComponentModel.Editor(GetType(WinForms.PropertyGrid.PropertyHelper_SelectFolder), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property DefaultEvtxeCmdMapsFolder As String = ""


    ''' <summary>
    ''' Default UI Culture
    ''' </summary>
    <System.ComponentModel.DisplayName("Default UI Culture")>
    <System.ComponentModel.Description("Gets or sets the default culture for the current application domain. By default this is empty and uses system settings, but you can change it to other MS .Net culture (en-US for instance). Doesn't affect to_timestamp and similar LP engine functions.")>
    Public Property DefaultUICulture As String = ""

    ''' <summary>
    ''' Default connectiion string for charts
    ''' </summary>
    <System.ComponentModel.Category("Default Database Connection Strings")>
    <System.ComponentModel.Editor(GetType(WinForms.PropertyGrid.PropertyHelper_SqlConnStringBuilder), GetType(System.Drawing.Design.UITypeEditor))>
    <System.ComponentModel.DisplayName("MS SQL Server Connection String")>
    Public Property SqlServerConnectionString As String = ""

    ''' <summary>
    ''' Connection string for OleDB
    ''' </summary>
    <System.ComponentModel.Category("Default Database Connection Strings")>
    <System.ComponentModel.Editor(GetType(WinForms.PropertyGrid.PropertyHelper_OleDBConnStringBuilder), GetType(System.Drawing.Design.UITypeEditor))>
    <System.ComponentModel.DisplayName("OleDB Connection String")>
    Public Property OLEDBConnectionString As String = ""

    ''' <summary>
    ''' SMTP Settings for the application
    ''' </summary>
    <System.ComponentModel.Category("Email settings")>
    <System.ComponentModel.Description("Open dialog box to set SMTP Client Settings")>
    <System.ComponentModel.DisplayName("SMTP Client Settings")>
    <System.ComponentModel.Editor(GetType(WinForms.PropertyGrid.PropertyHelper_PropertiesDialogBox), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property SMTP As New SmtpClientOptions

    ''' <summary>
    ''' Default email options
    ''' </summary>
    <System.ComponentModel.Category("Email settings")>
    <System.ComponentModel.Description("Default email(s) to send to (if not specified other)")>
    <System.ComponentModel.DisplayName("Default Email Settings")>
    <System.ComponentModel.Editor(GetType(WinForms.PropertyGrid.PropertyHelper_PropertiesDialogBox), GetType(System.Drawing.Design.UITypeEditor))>
    Public Property DefaultEmailOptions As New EmailOptions

End Class

''' <summary>
''' SMTP clinet options
''' </summary>
Public Class SmtpClientOptions

    ''' <summary>
    ''' The name or IP address of the host used for SMTP transactions
    ''' </summary>
    <System.ComponentModel.Category("SMTP Client Settings")>
    <System.ComponentModel.Description("The name or IP address of the host used for SMTP transactions")>
    Public Property Host As String = ""
    ''' <summary>
    ''' The port used for SMTP transactions
    ''' </summary>
    <System.ComponentModel.Category("SMTP Client Settings")>
    <System.ComponentModel.Description("The port used for SMTP transactions")>
    Public Property Port As Integer = 25
    ''' <summary>
    ''' Controls whether the DefaultCredentials are sent with requests
    ''' </summary>
    <System.ComponentModel.Category("SMTP Client Settings")>
    <System.ComponentModel.Description("Controls whether the DefaultCredentials are sent with requests")>
    Public Property UseDefaultCredentials As Boolean = True
    ''' <summary>
    ''' Specifies whether SSL is used to encrypt the connection
    ''' </summary>
    <System.ComponentModel.Category("SMTP Client Settings")>
    <System.ComponentModel.Description("Controls whether the DefaultCredentials are sent with requests")>
    Public Property EnableSsl As Boolean = False
    ''' <summary>
    ''' User name if you require credentials
    ''' </summary>
    <System.ComponentModel.Category("SMTP Client Credentials")>
    Public Property UserName As String = ""
    ''' <summary>
    ''' Password if you require credentials
    ''' </summary>
    <System.ComponentModel.Category("SMTP Client Credentials")>
    <System.ComponentModel.PasswordPropertyText(True)>
    Public Property Password As String = ""
    ''' <summary>
    ''' Domain if you require domain based credentials
    ''' </summary>
    <System.ComponentModel.Category("SMTP Client Credentials")>
    Public Property Domain As String = ""

    ''' <summary>
    ''' Generates SMTP Client based on settings
    ''' </summary>
    ''' <returns></returns>
    Public Function GetSmtpClient() As System.Net.Mail.SmtpClient
        ' Nothing also fails this check, because Visual Basic compares Nothing equal to "". The
        ' exception is raised before any client is built.
        If Host = "" Then
            Throw New System.Exception("SMTP Host Name is Empty. Please check your Email and SMTP application settings in Settings dialog box (Other options)")
        Else
            ' Port defaults to 25. No range check is made here, so any value given to the grid
            ' reaches the SmtpClient constructor.
            Dim A As New System.Net.Mail.SmtpClient(Me.Host, Me.Port)
            A.EnableSsl = Me.EnableSsl
            A.UseDefaultCredentials = Me.UseDefaultCredentials
            ' A NetworkCredential is built from UserName, Password and Domain unless the default
            ' credentials are used and no user name is given.
            If Not Me.UseDefaultCredentials OrElse Me.UserName <> "" Then
                A.Credentials = New System.Net.NetworkCredential(Me.UserName, Me.Password, Me.Domain)
            End If
            ' Each call returns a new client. SmtpClient implements IDisposable, so the caller
            ' owns and disposes it.
            Return A
        End If
    End Function

    ''' <summary>
    ''' The property grid shows this text as the value of the SMTP row, and the dialog editor opens
    ''' from it.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "Configure SMTP settings"
    End Function

End Class

''' <summary>
''' Default email options
''' </summary>
Public Class EmailOptions
    ''' <summary>
    ''' Email Address From
    ''' </summary>
    <System.ComponentModel.Category("Default Email to send report")>
    <System.ComponentModel.Description("Email Address From")>
    <System.ComponentModel.DisplayName("From")>
    Public Property EmailAddressFrom As String = ""
    ''' <summary>
    ''' List of emails addresses to send
    ''' </summary>
    <System.ComponentModel.Category("Default Email to send report")>
    <System.ComponentModel.Description("List of emails addresses to send")>
    <System.ComponentModel.DisplayName("To")>
    Public Property EmailAddressTo As String()
    ''' <summary>
    ''' List of emails addresses to send in CC
    ''' </summary>
    <System.ComponentModel.Category("Default Email to send report")>
    <System.ComponentModel.Description("List of emails addresses to send in CC")>
    <System.ComponentModel.DisplayName("CC")>
    Public Property EmailAddressCC As String()
    ''' <summary>
    ''' Email Address BCC
    ''' </summary>
    <System.ComponentModel.Category("Default Email to send report")>
    <System.ComponentModel.Description("Email Address BCC")>
    <System.ComponentModel.DisplayName("BCC")>
    Public Property EmailAddressBCC As String()
    ''' <summary>
    ''' Attach created file(s) with the message
    ''' </summary>
    <System.ComponentModel.Category("Default Email to send report")>
    <System.ComponentModel.Description("Attach created file(s) with the message if True. If False, just send notification that the files are created.")>
    Public Property AttachFiles As Boolean = True
    ''' <summary>
    ''' Subject
    ''' </summary>
    <System.ComponentModel.Category("Default Email to send report")>
    <System.ComponentModel.Description("Subject")>
    Public Property Subject As String = "LPL Auto Email: {QueryName} - {QueryGroup}"

    ''' <summary>
    ''' Text shown in the property grid
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "Default Email Options" ' <- text to show in property grid
    End Function
End Class
