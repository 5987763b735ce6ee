Namespace Services.RunningApplication
''' <summary>
''' LicensedUserFullName is the only writable property. Order, code and date are read-only here, so
''' through this contract they change only via RegisterApplication. RegisterApplication reports
''' failure by returning False and gives no reason.
''' </summary>
Public Interface ILicenseHelpersService

    ''' <summary>
    ''' Get edition name for current license type
    ''' </summary>
    ReadOnly Property EditionName As String
    ''' <summary>
    ''' The licensed user name
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property LicensedUserFullName As String


    ''' <summary>
    ''' Type of the licensed software
    ''' </summary>
    ''' <remarks></remarks>
    ReadOnly Property LicenseType As LicenseTypeEnum


    ''' <summary>
    ''' Registered order id
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property OrderID As String
    ''' <summary>
    ''' Registration code
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property RegistrationCode As String


    ''' <summary>
    ''' Registration date
    ''' </summary>
    ''' <remarks></remarks>
    ReadOnly Property RegistrationDate As Date


    ''' <summary>
    ''' Register the application with the given orderId + RegCode
    ''' </summary>
    ''' <param name="OrderID">Order ID recieved upon purchase</param>
    ''' <param name="regCode">Registration code</param>
    ''' <param name="UserName">Registration user name</param>
    ''' <param name="CompanyName">Registration company name</param>
    ''' <returns>True if registration successful, else false</returns>
    ''' <remarks></remarks>
    Function RegisterApplication(OrderID As String, regCode As String, UserName As String, CompanyName As String) As Boolean

    ''' <summary>
    ''' True if the product is registered
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property IsRegisteredProduct As Boolean



    ''' <summary>
    ''' If registration code is older than the current code scheme
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function IsOlderCode(regCode As String) As Boolean

    ''' <summary>
    ''' Gets a value that indicates whether standard edition is available
    ''' </summary>
    ''' <value>true or false.</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property IsStandardEditionAvailible As Boolean


    ''' <summary>
    ''' Values start at 1, so zero, the default of an unset field, is not a valid license type.
    ''' There are three separate free variants, so a test for free use must check Free,
    ''' FreeForEducationalOrGovUse and FreeForPersonalUse.
    ''' </summary>
    Enum LicenseTypeEnum
        NotLicensed = 1
        Standard = 2
        Professional = 3
        Free = 4
        FreeForEducationalOrGovUse = 5
        FreeForPersonalUse = 6
        Dev = 7
        Trial = 8
        Business = 9
        Enterprise = 10
        Pro = 11
        License_Personal = 12
        [Public] = 13
        StandardTrialEditionAvailible = 14
    End Enum
End Interface
End Namespace
