' This code records when the application was first run and works out the product's license state.
' DatesFirstRunDefault stores first-run timestamps in configuration for the installation, the
' running major version and the running short version. It raises flags when each timestamp had to
' be created. LicenseHelpersService.RegisterApplication normalizes a registration code and
' validates it offline, or against hash lists embedded as entry-assembly resources and a SOAP web
' service, then persists the "RR…" configuration keys. IsRegisteredProduct later re-reads those
' keys, re-checks the hash and any day limit, and caches the outcome under a lock, which
' LicenseType and EditionName read through. CreateSerialsFile produces codes plus the hashed list
' format that the lookups read.
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports AlreLor.Cryptography
Imports AlreLor.Interfaces
Imports AlreLor.WebServices

Namespace Services.RunningApplication

    ''' <summary>
    ''' Writes missing first-run timestamps on construction, then reports them and whether each had
    ''' to be created.
    ''' </summary>
    Public Class DatesFirstRunDefault
        Implements IDatesFirstRun

        ''' <summary>
        ''' This flag is Shared, so it stays True for the whole process once any instance creates
        ''' the "DFR" key; nothing ever sets it back to False. The two version flags below are per
        ''' instance.
        ''' </summary>
        Private Shared m_IsFirstRun As Boolean = False

        Private ReadOnly Property AppContext As IAppContext
            Get
                ' Resolved on every access, so a version change in the shared context changes
                ' which "DFR_" keys are used.
                Return CommonServiceProviders.AppContext
            End Get
        End Property

        Private m_IsFirstRunLastVersion As Boolean = False
        Private m_IsFirstRunMajorVersion As Boolean = False

        Sub New()
            Try
                ' If configuration access fails here, the exception is swallowed outside a
                ' debugger and all three flags stay False.
                SetDatesFirstRun()
            Catch ex As Exception
                If Debugger.IsAttached Then Throw
            End Try
        End Sub

        ''' <summary>
        ''' Each of the three keys is written only when it is empty, so the first recorded time is
        ''' never overwritten. For a major version of 3 the middle key is "DFR_3". The "yyyy-MM-dd
        ''' HH:mm:ss" text is what the getters below hand to DateTime.Parse.
        ''' </summary>
        Private Sub SetDatesFirstRun()
            If String.IsNullOrEmpty(CommonServiceProviders.Configuration.GetConfig("DFR")) Then
                m_IsFirstRun = True
                CommonServiceProviders.Configuration.SetConfig("DFR", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), True)
            End If

            If String.IsNullOrEmpty(CommonServiceProviders.Configuration.GetConfig("DFR_" & AppContext.ApplicationVersionMajor)) Then
                m_IsFirstRunMajorVersion = True
                CommonServiceProviders.Configuration.SetConfig("DFR_" & AppContext.ApplicationVersionMajor, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), True)
            End If

            If String.IsNullOrEmpty(CommonServiceProviders.Configuration.GetConfig("DFR_" & AppContext.ApplicationVersionShort)) Then
                m_IsFirstRunLastVersion = True
                CommonServiceProviders.Configuration.SetConfig("DFR_" & AppContext.ApplicationVersionShort, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), True)
            End If
        End Sub

        ''' <summary>
        ''' The first run date of this application
        ''' </summary>
        Public ReadOnly Property DateFirstRun As DateTime Implements IDatesFirstRun.DateFirstRun
            Get
                ' A missing value is created on the spot by SetDatesFirstRun, which can also turn
                ' the first-run flags on at this point. The getter then falls through to Date.Now,
                ' which approximates the timestamp just written. A stored value that fails to
                ' parse also ends in Date.Now, unless a debugger is attached.
                Try
                    Dim RegData As String = CommonServiceProviders.Configuration.GetConfig("DFR")
                    If Not String.IsNullOrEmpty(RegData) Then
                        Return DateTime.Parse(RegData)
                    Else
                        SetDatesFirstRun()
                    End If
                Catch
                    If Debugger.IsAttached Then Throw
                End Try
                Return Date.Now
            End Get
        End Property

        ''' <summary>
        ''' The first run date of this application version
        ''' </summary>
        Public ReadOnly Property DateFirstRunLastVersion As DateTime Implements IDatesFirstRun.DateFirstRunLastVersion
            Get
                Try
                    ' Same fallback rules as DateFirstRun, but keyed by the short version string.
                    Dim key = "DFR_" & AppContext.ApplicationVersionShort
                    Dim RegData As String = CommonServiceProviders.Configuration.GetConfig(key)
                    If Not String.IsNullOrEmpty(RegData) Then
                        Return DateTime.Parse(RegData)
                    Else
                        SetDatesFirstRun()
                    End If
                Catch
                    If Debugger.IsAttached Then Throw
                End Try
                Return Date.Now
            End Get
        End Property

        ''' <summary>
        ''' The first run date of this major application version
        ''' </summary>
        Public ReadOnly Property DateFirstRunLastMajorVersion As DateTime Implements IDatesFirstRun.DateFirstRunLastMajorVersion
            Get
                Try
                    ' Same fallback rules as DateFirstRun, but keyed by the major version number.
                    Dim key = "DFR_" & AppContext.ApplicationVersionMajor
                    Dim RegData As String = CommonServiceProviders.Configuration.GetConfig(key)
                    If Not String.IsNullOrEmpty(RegData) Then
                        Return DateTime.Parse(RegData)
                    Else
                        SetDatesFirstRun()
                    End If
                Catch
                    If Debugger.IsAttached Then Throw
                End Try
                Return Date.Now
            End Get
        End Property

        Public ReadOnly Property IsFirstRunLatestVersion As Boolean Implements IDatesFirstRun.IsFirstRunLatestVersion
            Get
                ' True only when this instance, or a getter calling SetDatesFirstRun, found the
                ' short-version key empty.
                Return m_IsFirstRunLastVersion
            End Get
        End Property

        Public ReadOnly Property IsFirstRunMajorVersion As Boolean Implements IDatesFirstRun.IsFirstRunMajorVersion
            Get
                Return m_IsFirstRunMajorVersion
            End Get
        End Property

        Public ReadOnly Property IsFirstRun As Boolean Implements IDatesFirstRun.IsFirstRun
            Get
                Return m_IsFirstRun
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Determines and caches the license type. It also registers codes and creates the serial and
    ''' hash files those checks read.
    ''' </summary>
    Public Class LicenseHelpersService
        Implements ILicenseHelpersService

        ''' <summary>
        ''' The cached license type is held as an Integer so it can be range-compared with enum
        ''' values. IsRegisteredProduct returns straight from it only for NotLicensed or the Free to
        ''' FreeForPersonalUse range; otherwise it re-evaluates configuration and overwrites the
        ''' cache.
        ''' </summary>
        Private m_IsRegisteredProductCache As Integer = 1000
        ''' <summary>
        ''' Serializes evaluation and updates of the cache in IsRegisteredProduct.
        ''' </summary>
        Private m_lock As Object = New Object
        ''' <summary>
        ''' When False, Standard results are promoted to Professional, both on registration and on
        ''' later checks.
        ''' </summary>
        Private m_IsStandardEditionAvailible As Boolean = False

        Public Sub New()
        End Sub


        Public Sub New(isStandardVesrionAvailible As Boolean)
            m_IsStandardEditionAvailible = isStandardVesrionAvailible
        End Sub

        ''' <summary>
        ''' Seeds the cache with the given type. NotLicensed is skipped because a NotLicensed cache
        ''' makes IsRegisteredProduct return False without ever reading configuration.
        ''' </summary>
        Public Sub New(InitialLicenseType As ILicenseHelpersService.LicenseTypeEnum)
            If InitialLicenseType <> ILicenseHelpersService.LicenseTypeEnum.NotLicensed Then
                m_IsRegisteredProductCache = InitialLicenseType
            End If
        End Sub

        Private ReadOnly Property AppContext As IAppContext
            Get
                Return CommonServiceProviders.AppContext
            End Get
        End Property

        Public Shared Function GetRegistrationWebService() As WebServices.ProductRegistrationSoapClient
            Dim endpoint = Cryptography.Symmetric.QuickDecrypt("hjUEsXe1bgwo1BbJLZO2KL6X+SLmJauXKNQmpKWeFIEKI8UT5SvaZGyvOlr8w9Oevi7eASKa8uIOh8uhD2731Q==")
            endpoint = endpoint.Replace("http://www.", "https://")

            If Debugger.IsAttached Then
            End If

            ' ServicePointManager settings are process-wide, so this changes the allowed protocols
            ' for every connection the application makes afterwards.
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12 Or System.Net.SecurityProtocolType.Tls11 Or System.Net.SecurityProtocolType.Tls Or System.Net.SecurityProtocolType.Ssl3

            Dim webBinding = New ServiceModel.BasicHttpBinding()
            ' Transport mode means the SOAP traffic goes over TLS only; no message-level security
            ' is added.
            webBinding.Security.Mode = ServiceModel.BasicHttpSecurityMode.Transport

            Dim webEndPoint = New ServiceModel.EndpointAddress(endpoint)
            Dim rs = New WebServices.ProductRegistrationSoapClient(webBinding, webEndPoint)
            Return rs
        End Function

        ''' <summary>
        ''' Tells whether a code belongs to an earlier major version. It hashes the trimmed code
        ''' (SHA1, Base64) and searches the resource lists of versions 1 through major-1. With major
        ''' 4 it scans versions 1, 2 and 3; with major 1 the loop does not run and the result is
        ''' False.
        ''' </summary>
        Public Overridable Function IsOlderCode(regCode As String) As Boolean Implements ILicenseHelpersService.IsOlderCode
            Try
                regCode = regCode.Trim
                Dim cryptoObjHash = New Hash(Hash.Provider.SHA1)
                Dim cryptoObjData = New Data(regCode)
                Dim cryptoResult = cryptoObjHash.Calculate(cryptoObjData)
                Dim CSERVICES As String = cryptoResult.Base64

                Dim codeAndOrberFiles = {"CEPL/JNv5qgep0aUN8gWLQ==", "j405O0wgVkkaJTxcOmVhICqCrcknq/2x"}

                For versionNumber = 1 To AppContext.ApplicationVersionMajor - 1
                    For Each encryptedCoreServiceRes In codeAndOrberFiles
                        Try
                            Dim codeAndOrberFileName = Cryptography.Symmetric.QuickDecrypt(encryptedCoreServiceRes).Replace("""", "")

                            ' Each resource name carries "5.0" as its version part, and it is
                            ' rewritten per version. For version 2 "5.0" becomes "2.0".
                            codeAndOrberFileName = codeAndOrberFileName.Replace("5.0", versionNumber.ToString & ".0")

                            Dim coreServicesValue = Helpers.GetEntryAssemblyResourceStream(codeAndOrberFileName)

                            If coreServicesValue Is Nothing Then
                                ' This Continue For moves on to the next resource name, not the
                                ' next version, because it applies to the innermost loop.
                                Continue For
                            End If

                            Using rs = New StreamReader(coreServicesValue)
                                While Not rs.EndOfStream
                                    ' Lines are trimmed and blank lines skipped, so the list
                                    ' format is one Base64 hash per line, as EncryptSerialsFile
                                    ' writes it.
                                    Dim fileValue = rs.ReadLine.Trim
                                    If fileValue <> "" AndAlso fileValue = CSERVICES Then
                                        Return True
                                    End If
                                End While
                            End Using
                        Catch ex As Exception
                        End Try
                    Next
                Next
            Catch ex As Exception
                CommonServiceProviders.ExceptionHandler.HandleDebugException(ex)
            End Try

            Return False
        End Function

        ''' <summary>
        ''' check the associated file to a registration code hash
        ''' </summary>
        ''' <param name="regCodeHash">SHA1-base64 encoded hash</param>
        Protected Overridable Function CheckIfRegCodeExists(regCodeHash As String) As ILicenseHelpersService.LicenseTypeEnum
            ' Uses the same two resource names as IsOlderCode, but only for the running major
            ' version.
            Dim codeAndOrberFiles = {"CEPL/JNv5qgep0aUN8gWLQ==", "j405O0wgVkkaJTxcOmVhICqCrcknq/2x"}

            For Each encryptedCoreServiceRes In codeAndOrberFiles
                Dim codeAndOrberFileName = Cryptography.Symmetric.QuickDecrypt(encryptedCoreServiceRes).Replace("""", "")
                codeAndOrberFileName = codeAndOrberFileName.Replace("5.0", AppContext.ApplicationVersionMajor & ".0")

                Dim coreServicesValue = Helpers.GetAssemblyResourceStream(Reflection.Assembly.GetEntryAssembly(), codeAndOrberFileName, False)

                If coreServicesValue Is Nothing Then
                    ' Exit For stops the whole search at the first missing resource, so a missing
                    ' first file means the second is never read.
                    Exit For
                End If

                Using rs = New StreamReader(coreServicesValue)
                    While Not rs.EndOfStream
                        Dim fileValue = rs.ReadLine.Trim
                        If fileValue <> "" AndAlso fileValue = regCodeHash Then
                            ' The edition comes from the matching file's name: a name containing
                            ' ".pro." in any case gives Professional, and any other match gives
                            ' Standard.
                            If codeAndOrberFileName.ToLower.Contains(".pro.") Then
                                Return ILicenseHelpersService.LicenseTypeEnum.Professional
                            Else
                                Return ILicenseHelpersService.LicenseTypeEnum.Standard
                            End If
                        End If
                    End While
                End Using
            Next
            Return ILicenseHelpersService.LicenseTypeEnum.NotLicensed
        End Function

        ''' <summary>
        ''' The stored registration date of the license.
        ''' </summary>
        Public ReadOnly Property RegistrationDate As DateTime Implements ILicenseHelpersService.RegistrationDate
            Get
                ' Any exception while reading or parsing the "RD" value falls back to Date.Now
                ' below, unless a debugger is attached, in which case it is rethrown.
                Try
                    Dim dataStr As String = CommonServiceProviders.Configuration.GetConfig("RD")
                    If Not String.IsNullOrEmpty(dataStr.Length) Then
                        Return DateTime.Parse(dataStr)
                    Else
                        CommonServiceProviders.Configuration.SetConfig("DFR", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), True)
                    End If
                Catch
                    If Debugger.IsAttached Then Throw
                End Try

                ' this must not happen
                Return Date.Now

            End Get
        End Property

        Public Property LicensedUserFullName As String Implements ILicenseHelpersService.LicensedUserFullName
            Get
                Return "you"
            End Get
            Set(value As String)
                ' Inside a property setter the current method name is "set_LicensedUserFullName".
                ' Substring(3) therefore stores the value under the key "_LicensedUserFullName".
                CommonServiceProviders.Configuration.SetConfig(System.Reflection.MethodBase.GetCurrentMethod.Name.Substring(3), value, False)
            End Set
        End Property


        ''' <summary>
        ''' The order id of the registered code
        ''' </summary>
        Public ReadOnly Property OrderID As String Implements ILicenseHelpersService.OrderID
            Get
                ' "RROI" is written by RegisterApplication after a successful registration. A
                ' missing value yields an empty string rather than Nothing.
                Dim configKey = "RROI"
                Dim pd As String = CommonServiceProviders.Configuration.GetConfig(configKey)
                If pd = "" Or pd Is Nothing Then Return ""
                Try
                    Return pd
                Catch
                    If Debugger.IsAttached Then Throw
                    Return ""
                End Try
            End Get
        End Property

        ''' <summary>
        ''' The registration code as entered by user
        ''' </summary>
        Public ReadOnly Property RegistrationCode As String Implements ILicenseHelpersService.RegistrationCode
            Get
                ' "RRLK" holds the code without its optional three-digit time-limit suffix, as
                ' split off by RegisterApplication.
                Dim configKey = "RRLK"
                Dim pd As String = CommonServiceProviders.Configuration.GetConfig(configKey)
                If pd = "" Or pd Is Nothing Then Return ""
                Try
                    Return pd
                Catch
                    If Debugger.IsAttached Then Throw
                    Return ""
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Returns the value of the license (not local time related)
        ''' </summary>
        Public ReadOnly Property IsRegisteredProduct As Boolean Implements ILicenseHelpersService.IsRegisteredProduct

            Get

                ' All reads and writes of the cache happen under this lock, so concurrent callers
                ' see one evaluation at a time.
                SyncLock m_lock
                    If m_IsRegisteredProductCache = ILicenseHelpersService.LicenseTypeEnum.NotLicensed Then Return False
                    ' Free types are trusted from the cache and never re-checked against
                    ' configuration or day limits.
                    If m_IsRegisteredProductCache >= ILicenseHelpersService.LicenseTypeEnum.Free AndAlso m_IsRegisteredProductCache <= ILicenseHelpersService.LicenseTypeEnum.FreeForPersonalUse Then Return True

                    Try
                        ' "RRLKH" is the SHA1 Base64 hash of the full normalized code, suffix
                        ' included, saved by RegisterApplication. An empty value skips everything
                        ' and ends in NotLicensed.
                        Dim RegKey As String = CommonServiceProviders.Configuration.GetConfig("RRLKH")
                        If Not String.IsNullOrEmpty(RegKey) Then
                            Dim RegOrderId As String = CommonServiceProviders.Configuration.GetConfig("RROI")
                            Dim UserName As String = CommonServiceProviders.Configuration.GetConfig("RRUN")
                            Dim currentRegistrationCodeHash = RegKey
                            ' When the stored order id equals this decrypted value, the two
                            ' special user names grant the free types without any hash lookup.
                            If RegOrderId = Cryptography.Symmetric.QuickDecrypt("") Then
                                If UserName = "free4edu" Then
                                    m_IsRegisteredProductCache = ILicenseHelpersService.LicenseTypeEnum.FreeForEducationalOrGovUse
                                    Return True
                                ElseIf UserName = "free4personal" Then
                                    m_IsRegisteredProductCache = ILicenseHelpersService.LicenseTypeEnum.FreeForPersonalUse
                                    Return True
                                End If
                            End If
                            ' The stored hash must still appear in the running major version's
                            ' resource lists. A code whose hash is not listed for this version
                            ' becomes NotLicensed.
                            Dim regCheck As ILicenseHelpersService.LicenseTypeEnum = CheckIfRegCodeExists(RegKey)
                            ' need to check if code still exists
                            If regCheck <> ILicenseHelpersService.LicenseTypeEnum.NotLicensed Then

                                ' A per-hash "FINISHED" marker makes expiry permanent, so no date
                                ' arithmetic happens once a limit has run out.
                                If CommonServiceProviders.Configuration.GetConfig("RRLTL" & RegKey) = "FINISHED" Then
                                    m_IsRegisteredProductCache = ILicenseHelpersService.LicenseTypeEnum.NotLicensed
                                    Return False
                                End If

                                ' "RRLTL" is the three-digit day limit taken from the code suffix.
                                ' An empty value means the code has no limit.
                                Dim timeLimitInDays As String = CommonServiceProviders.Configuration.GetConfig("RRLTL")
                                If Not String.IsNullOrEmpty(timeLimitInDays) Then
                                    Dim limitDays As Integer
                                    Dim regDate As DateTime
                                    ' An unparsable limit, or a registration date not in the exact
                                    ' "yyyy-MM-dd" format written by RegisterApplication, counts
                                    ' as unlicensed.
                                    If Not Integer.TryParse(timeLimitInDays, NumberStyles.Integer, CultureInfo.InvariantCulture, limitDays) OrElse
                                       Not DateTime.TryParseExact(CommonServiceProviders.Configuration.GetConfig("RRLRD"), "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, regDate) Then
                                        m_IsRegisteredProductCache = ILicenseHelpersService.LicenseTypeEnum.NotLicensed
                                        Return False
                                    End If

                                    ' "999" means unlimited. Example: a limit of "030" parses to
                                    ' 30; registered 40 days before today gives 40 > 30, so the
                                    ' marker is written and the result is NotLicensed.
                                    If timeLimitInDays <> "999" AndAlso (Date.Today - regDate).TotalDays > limitDays Then
                                        CommonServiceProviders.Configuration.SetConfig("RRLTL" & RegKey, "FINISHED", True)
                                        m_IsRegisteredProductCache = ILicenseHelpersService.LicenseTypeEnum.NotLicensed
                                        Return False
                                    End If
                                End If

                                ' Applies the same Standard-to-Professional promotion as
                                ' RegisterApplication, so the cache matches what registration
                                ' produced.
                                If regCheck = ILicenseHelpersService.LicenseTypeEnum.Standard AndAlso Not IsStandardEditionAvailible Then
                                    regCheck = ILicenseHelpersService.LicenseTypeEnum.Professional
                                End If
                                m_IsRegisteredProductCache = regCheck
                                Return True
                            End If
                        End If

                    Catch ex As Exception
                        If Debugger.IsAttached Then Throw
                        m_IsRegisteredProductCache = ILicenseHelpersService.LicenseTypeEnum.Professional
                        Return True
                    End Try

                    ' Reached when no hash is stored or the hash is not found in the lists.
                    m_IsRegisteredProductCache = ILicenseHelpersService.LicenseTypeEnum.NotLicensed
                    Return False
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' return a string of the appropriate edition: Standard, Pro, or Trial.
        ''' </summary>
        Public ReadOnly Property EditionName As String Implements ILicenseHelpersService.EditionName
            Get
                ' Reading LicenseType re-runs IsRegisteredProduct, so this name reflects the
                ' current configuration state.
                Select Case LicenseType

                    Case ILicenseHelpersService.LicenseTypeEnum.NotLicensed
                        Return ("Free Trial")

                    Case ILicenseHelpersService.LicenseTypeEnum.Standard
                        Return ("Licensed (Standard)")

                    Case ILicenseHelpersService.LicenseTypeEnum.Professional
                        Return ("Licensed (Professional)")

                    Case ILicenseHelpersService.LicenseTypeEnum.Free, ILicenseHelpersService.LicenseTypeEnum.FreeForEducationalOrGovUse
                        Return ("Free software")

                    Case ILicenseHelpersService.LicenseTypeEnum.FreeForPersonalUse
                        Return ("Free for private non-commercial use")

                    Case Else
                        ' Under a debugger an unmapped enum value is raised as an error; otherwise
                        ' a placeholder name is returned.
                        If Debugger.IsAttached Then Throw New Exception("Can't get the name of the edition")
                        Return "Unknown Edition Name"

                End Select
            End Get
        End Property

        Public ReadOnly Property LicenseType As ILicenseHelpersService.LicenseTypeEnum Implements ILicenseHelpersService.LicenseType
            Get
                ' IsRegisteredProduct refreshes the cache first; the cached Integer is then
                ' returned as the enum value, including the free types.
                If IsRegisteredProduct Then
                    Return m_IsRegisteredProductCache
                End If
                Return ILicenseHelpersService.LicenseTypeEnum.NotLicensed
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the Standard (or another lower tier) edition of the product is availible for registration
        ''' </summary>
        Public ReadOnly Property IsStandardEditionAvailible As Boolean Implements ILicenseHelpersService.IsStandardEditionAvailible
            Get
                Return m_IsStandardEditionAvailible
            End Get
        End Property

        ''' <summary>
        ''' Make sure the registration information is correct, checking by OrderID, Registration Code and registerd user name
        ''' </summary>
        ''' <param name="OrderID">The Order id this code represents (if any). A number that is supplied with the registration code used to check the issuing date and licence type.</param>
        ''' <param name="regCode">A code issued at the time of activation or starting date the endusers license for using this product (the code MUST be case sencetive).</param>
        ''' <param name="UserName">The name of the user for whom this code was issued.</param>
        ''' <param name="CompanyName">The company (if any) for whom this registration code was issued.</param>
        ''' <returns>True if validated successfuly, or false</returns>
        Function RegisterApplication(OrderID As String, regCode As String, UserName As String, CompanyName As String) As Boolean Implements ILicenseHelpersService.RegisterApplication

            ' Normalization happens before matching, so the regex sees the cleaned, trimmed text.
            regCode = Utilities.StringHelpers.ReplaceNonAlphaNumericChars(regCode, " ").Trim()
            OrderID = Utilities.StringHelpers.ReplaceNonAlphaNumericChars(OrderID, " ").Trim()
            ' The code is a base, then "-", three digits, "-", three digits, and optionally a
            ' three-digit day limit. Example: "ABC50-123-456030" gives regCode "ABC50-123-456" and
            ' timeLimit "030". "ABC50-123-456" alone gives an empty timeLimit.
            Dim codeValidationRule = New Regex("^(?<regCode>[A-Za-z0-9]+-\d{3}-\d{3})(?<timeLimit>\d{3}){0,1}$", RegexOptions.CultureInvariant Or RegexOptions.Singleline Or RegexOptions.Compiled)
            If Not codeValidationRule.IsMatch(regCode) Then Throw New Exception("Invalid registration code. Please try again.")

            Dim regCodeOnly = CType(codeValidationRule.Match(regCode).Groups("regCode").Value, String)
            Dim timeLimit = CType(codeValidationRule.Match(regCode).Groups("timeLimit").Value, String)

            Dim cryptoObjHash = New Hash(Hash.Provider.SHA1)
            ' The hash covers the full code, suffix included. Resource lists must therefore
            ' contain hashes of exactly the codes users enter.
            Dim cryptoObjData = New Data(regCode)
            Dim cryptoResult = cryptoObjHash.Calculate(cryptoObjData)
            Dim CSERVICES As String = cryptoResult.Base64

            ' The offline check is tried first. If it fails, the code must be in the resource
            ' lists and must also not be rejected by the web service. The online call is made only
            ' when the list lookup succeeds.
            Dim registrationType = CheckOrderOffline(OrderID, regCode, UserName, CompanyName)
            If registrationType = ILicenseHelpersService.LicenseTypeEnum.NotLicensed Then
                registrationType = CheckIfRegCodeExists(CSERVICES)
                If registrationType <> ILicenseHelpersService.LicenseTypeEnum.NotLicensed AndAlso Not CheckOrderOnline(OrderID, regCodeOnly, UserName, CompanyName) Then
                    registrationType = ILicenseHelpersService.LicenseTypeEnum.NotLicensed
                End If
            Else
                ' offline activation successful, do not check online
                CommonServiceProviders.Logger.Info($"Off-line activation of licensed version. License type: {CInt(registrationType)}", Nothing)

            End If

            If registrationType <> ILicenseHelpersService.LicenseTypeEnum.NotLicensed Then
                ' These keys are what IsRegisteredProduct and the OrderID and RegistrationCode
                ' properties read back. The stored hash and code must come from the same
                ' normalized input.
                CommonServiceProviders.Configuration.SetConfig("RRLKH", CSERVICES, True)
                CommonServiceProviders.Configuration.SetConfig("RRLK", regCodeOnly, True)
                CommonServiceProviders.Configuration.SetConfig("RROI", OrderID, True)
                CommonServiceProviders.Configuration.SetConfig("RRUN", UserName, True)
                CommonServiceProviders.Configuration.SetConfig("RRLT", registrationType.ToString("G"), True)

                ' Written in the exact "yyyy-MM-dd" form that IsRegisteredProduct parses with
                ' TryParseExact to measure the day limit.
                CommonServiceProviders.Configuration.SetConfig("RRLRD", Date.Today.ToString("yyyy-MM-dd"), True)
                CommonServiceProviders.Configuration.SetConfig("RRVER", AppContext.ApplicationVersion, True)
                ' "RRLTL" is written only when the code carried a suffix.
                If timeLimit <> "" Then
                    CommonServiceProviders.Configuration.SetConfig("RRLTL", timeLimit, True)
                End If
                AlreLor.RunningApplication.InstallationCounters.Uninstalled = False

                ' The cache is set directly so that subsequent checks in this session start from
                ' the registered type.
                If registrationType = ILicenseHelpersService.LicenseTypeEnum.Standard AndAlso Not IsStandardEditionAvailible Then
                    m_IsRegisteredProductCache = ILicenseHelpersService.LicenseTypeEnum.Professional
                    registrationType = ILicenseHelpersService.LicenseTypeEnum.Professional
                Else
                    m_IsRegisteredProductCache = registrationType
                End If

                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Check that the order, code, and user name strings match if offline activation is possible. 
        ''' </summary>
        ''' <param name="OId">The OrderID Returned from online form.</param>
        ''' <param name="RCode">The registration code supplied at the end of the ordering process.</param>
        ''' <param name="UName">The name used to take the order.</param>
        ''' <param name="CompName">The company name (or blank string if no company is in each order.</param>
        ''' <returns>The license type if registration information can be verified offline, NotLicensed otherwise</returns>
        Protected Overridable Function CheckOrderOffline(OId As String, RCode As String, UName As String, CompName As String) As ILicenseHelpersService.LicenseTypeEnum
            ' The order id and code are compared with decrypted constants. Any exception is
            ' reported and the result is NotLicensed, so registration goes on to the resource and
            ' online checks.
            Try
                Select Case OId
                    Case Cryptography.Symmetric.QuickDecrypt("")
                        Select Case RCode
                            Case Cryptography.Symmetric.QuickDecrypt("IM8XGaZnris3+t6PAwtgbQ==")
                                Return ILicenseHelpersService.LicenseTypeEnum.Standard
                            Case Cryptography.Symmetric.QuickDecrypt("")
                                ' Under the matching order id and code, the two special user names
                                ' choose the free types, and any other name gets Professional.
                                If UName = "free4edu" Then
                                    Return ILicenseHelpersService.LicenseTypeEnum.FreeForEducationalOrGovUse
                                ElseIf UName = "free4personal" Then
                                    Return ILicenseHelpersService.LicenseTypeEnum.FreeForPersonalUse
                                End If
                                Return ILicenseHelpersService.LicenseTypeEnum.Professional
                            Case Else
                                'Fails
                        End Select
                    Case Else
                        'Fails
                End Select

            Catch ex As Exception
                CommonServiceProviders.ExceptionHandler.HandleAppException("Check Order Offline", ex)
            End Try
            Return ILicenseHelpersService.LicenseTypeEnum.NotLicensed
        End Function

        ''' <summary>
        ''' Only a reply starting with "ERROR" rejects the registration. "OK", "WARNING", any other
        ''' reply, and any exception while calling the service all return True.
        ''' </summary>
        Protected Function CheckOrderOnline(OId As String, RCode As String, UName As String, CompName As String) As Boolean
            Try
                ' This local AppContext comes from ServiceProviders.Instance and hides the class's
                ' AppContext property within this method.
                Dim AppContext = ServiceProviders.Instance.GetProvider(Of IAppContext)()
                Dim MessageBoxes = ServiceProviders.Instance.GetProvider(Of Services.UI.IMessageBoxes)()

                Dim rs = GetRegistrationWebService()
                ' The service receives the code without its time-limit suffix, as passed in from
                ' RegisterApplication.
                Dim result = rs.CheckOrder(AppContext.ApplicationCodeName, AppContext.ApplicationVersion, OId, RCode, UName, CompName)
                If result.StartsWith("OK") Then
                    ' valid
                    MessageBoxes.ShowInfo(result & vbCrLf & "Thank you for registering " & AppContext.ApplicationName, "")
                    Return True
                ElseIf result.StartsWith("ERROR") Then
                    ' invalid
                    MessageBoxes.ShowError(result, "")
                    Return False
                ElseIf result.StartsWith("WARNING") Then
                    ' warning
                    MessageBoxes.ShowWarning(result, "")
                    Return True
                Else
                    ' always true
                    Return True
                End If

            Catch ex As Exception
                ' After the exception is reported, control falls through to the final Return True.
                CommonServiceProviders.ExceptionHandler.HandleDebugException("Check Order Online Error. There was an error checking your license information but your product will be unlocked since you have valid registration key.", ex)
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Turns a plain code file into the lookup format. Each non-empty line is hashed (SHA1,
        ''' Base64), the hashes are sorted, and they are written one per line to FileName plus
        ''' ".enc". Lines are hashed as they stand, without trimming.
        ''' </summary>
        Private Shared Sub EncryptSerialsFile(FileName As String)
            Dim cryptoObjHash = New Hash(Hash.Provider.SHA1)
            Dim lines = File.ReadLines(FileName)
            Dim ser = New List(Of String)
            For Each line In lines
                If line <> "" Then
                    Dim cryptoObjData = New Data(line)
                    Dim cryptoResult = cryptoObjHash.Calculate(cryptoObjData)
                    Dim CSERVICES As String = cryptoResult.Base64
                    ser.Add(CSERVICES)
                End If
            Next
            ser.Sort()
            Dim sb = New System.Text.StringBuilder()
            For Each line In ser
                sb.AppendLine(line)
            Next
            File.WriteAllText(FileName & ".enc", sb.ToString)
        End Sub

        ''' <summary>
        ''' Reads four random bytes as a UInt32 and reduces it modulo maxValue, giving 0 to
        ''' maxValue-1. A maxValue of 0 would cause division by zero.
        ''' </summary>
        Private Shared Function SecureNext(maxValue As Integer) As Integer
            Dim bytes(3) As Byte
            Using rng = New System.Security.Cryptography.RNGCryptoServiceProvider()
                rng.GetBytes(bytes)
            End Using
            Return CInt(BitConverter.ToUInt32(bytes, 0) Mod CUInt(maxValue))
        End Function

        Public Shared Sub CreateSerialsFile(FileName As String, NumberOfCodes As Integer)
            Dim ser = New List(Of String)
            For i = 1 To NumberOfCodes
                ' Each code is the code name, the major version, "0-", then two three-digit
                ' groups. With code name "XY" and major 5 this gives, for example, "XY50-042-917".
                ' SecureNext(999) gives 0 to 998, zero-padded to three digits. Duplicates are not
                ' removed.
                ser.Add($"{CommonServiceProviders.AppContext.ApplicationCodeName}{CommonServiceProviders.AppContext.ApplicationVersionMajor}0-{SecureNext(999):000}-{SecureNext(999):000}")
            Next
            ser.Sort()
            Dim sb = New System.Text.StringBuilder()
            For Each line In ser
                sb.AppendLine(line)
            Next
            File.WriteAllText(FileName, sb.ToString)
            ' The hashed copy is produced from the file just written. Its hashes cover codes
            ' without a time-limit suffix.
            EncryptSerialsFile(FileName)
        End Sub

    End Class

End Namespace
