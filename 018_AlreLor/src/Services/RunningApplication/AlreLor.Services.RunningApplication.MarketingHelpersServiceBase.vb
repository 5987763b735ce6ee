' Supplies marketing texts and links for the running application: share and tweet texts, buy,
' product, social and support URLs, and a buy link tagged with a discount. GetText and GetUrl call
' each other; for example, the tweet text embeds the product URL, and the LinkedIn and email share
' links embed the share text. The discount is picked once per process, at random unless this is
' the first run, and cached in a shared field.
Namespace Services.RunningApplication
Public Class MarketingHelpersServiceBase
    Implements IMarketingHelperService
#Region "Discounts"
    ''' <summary>
    ''' Each member's value is its percentage; Unknown marks a discount not yet chosen.
    ''' </summary>
    Public Enum DiscounTypeEnum
        Unknown = -1
        Percent0 = 0
        Percent10 = 10
        Percent15 = 15
        Percent20 = 20
        Percent25 = 25
        Percent50 = 50
    End Enum

    Public Shared Function GetDiscountLink(dt As DiscounTypeEnum) As String
        'Discounts for badges
        Dim ret = CommonServiceProviders.AppContext.Extensions.Marketing.GetUrl(IMarketingHelperService.MarketingHelperType.BuyUrl)
        If dt = DiscounTypeEnum.Unknown Then
            Return ret
        End If
        ' The discount is added with "&" as the lowercased member name, so Percent20 appends
        ' "&discount=percent20".
        Return ret + $"&discount={dt.ToString("G").ToLower()}"
    End Function

    ''' <summary>
    ''' Shared by all instances and kept until the process ends or the setter changes it.
    ''' </summary>
    Private Shared m_DiscounType As DiscounTypeEnum = DiscounTypeEnum.Unknown
    Public Shared Property CurrentDiscoun As DiscounTypeEnum
        Get
            ' A random number is drawn on every read but used only on the first, while the
            ' discount is still Unknown.
            Dim rd As Integer = CommonServiceProviders.RandomNumberGeneretor.Next()
            If m_DiscounType = DiscounTypeEnum.Unknown Then
                m_DiscounType = DiscounTypeEnum.Percent0

                ' A first run always gets 20 percent, whatever the random number.
                If CommonServiceProviders.AppContext.Extensions.DateFirstRun.IsFirstRun Then
                    m_DiscounType = DiscounTypeEnum.Percent20
                Else
                    ' The checks run from the largest discount down and the first match wins: rd
                    ' 101 gives 50, rd 61 gives 25, rd 41 gives 20, rd 21 gives 15, rd 11 gives
                    ' 10, and rd 7 gives 0.
                    If rd Mod 100 = 1 Then
                        m_DiscounType = DiscounTypeEnum.Percent50
                    ElseIf rd Mod 60 = 1 Then
                        m_DiscounType = DiscounTypeEnum.Percent25
                    ElseIf rd Mod 40 = 1 Then
                        m_DiscounType = DiscounTypeEnum.Percent20
                    ElseIf rd Mod 20 = 1 Then
                        m_DiscounType = DiscounTypeEnum.Percent15
                    ElseIf rd Mod 10 = 1 Then
                        m_DiscounType = DiscounTypeEnum.Percent10
                    Else
                        m_DiscounType = DiscounTypeEnum.Percent0
                    End If
                End If

            End If
            Return m_DiscounType
        End Get
        Set(value As DiscounTypeEnum)
            ' Setting Unknown makes the next read choose again.
            m_DiscounType = value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Types not listed here return an empty string; the email share uses the same text as
    ''' LinkedIn.
    ''' </summary>
    Public Overridable Function GetText(urlType As IMarketingHelperService.MarketingHelperType) As String Implements IMarketingHelperService.GetText
        Dim ret As String = String.Empty
        Select Case urlType

            Case IMarketingHelperService.MarketingHelperType.ShareOnLinkedIn, IMarketingHelperService.MarketingHelperType.ShareOnEmail
                ret = CommonServiceProviders.AppContext.ApplicationName + " (www.vendor.example). It’s probably hard for non-developers to appreciate just how much work goes into even a modest set of improvements. Software is hard work. And the hard work isn’t all in the functionality, but in the fine-tuning. Carpenters knows that the amount of time spent polishing and sanding often far surpass the time spent crudely cutting out the shape of a wood. So let’s give Example Vendor Software (https://www.vendor.example) a big hand by downloading, trying, sharing out or even buying their latest masterpieces."

            Case IMarketingHelperService.MarketingHelperType.TweetAbout
                ret = "Yes, I'm using " + CommonServiceProviders.AppContext.ApplicationName + ", a great tool from @examplevendor. Follow this link for more info " + GetUrl(IMarketingHelperService.MarketingHelperType.ProductURL) + " Check the site for other useful SQL data tools. Feel free to RT if you like it."

            Case IMarketingHelperService.MarketingHelperType.Slogan
                Return $"Engineered for Efficiency, Delivering Results."
            Case IMarketingHelperService.MarketingHelperType.Description
                Return $"A versatile software solution engineered for enhanced efficiency."
        End Select
        Return ret
    End Function

    Public Overridable Function GetUrl(urlType As IMarketingHelperService.MarketingHelperType) As String Implements IMarketingHelperService.GetUrl
        Dim ret As String = String.Empty
        Dim src_param = "src"
        Select Case urlType
            Case IMarketingHelperService.MarketingHelperType.BuyUrl
                ' Business licences are sent to the product page instead of the buy page. If the
                ' context, extensions or licence is Nothing, the comparison is not True and the
                ' buy page is used.
                If CommonServiceProviders.AppContext?.Extensions?.License?.LicenseType = ILicenseHelpersService.LicenseTypeEnum.Business Then
                    'No need for other "calll to action" in this case. 
                    'Show the product page on the website: 
                    Return GetUrl(IMarketingHelperService.MarketingHelperType.ProductURL)
                End If
                ret = "https://www.vendor.example/buyproduct.aspx?product=" & CommonServiceProviders.AppContext.ApplicationCodeName

            Case IMarketingHelperService.MarketingHelperType.ProductURL
                Return "https://www.vendor.example/"

            Case IMarketingHelperService.MarketingHelperType.TweetAbout
                ' EscapeUriString leaves '#' as is, so it is replaced with %23 afterwards to keep
                ' hashtags in the text instead of turning them into a URL fragment.
                ret = "https://twitter.com/intent/tweet?text=" + Uri.EscapeUriString(GetText(IMarketingHelperService.MarketingHelperType.TweetAbout)).Replace("#", "%23")

            Case IMarketingHelperService.MarketingHelperType.FollowUsOnTwitter
                Return "https://twitter.com/examplevendor"

            Case IMarketingHelperService.MarketingHelperType.ShareOnFacebook
                ret = "https://www.facebook.com/sharer/sharer.php?u=" + Uri.EscapeUriString(GetUrl(IMarketingHelperService.MarketingHelperType.ProductURL) + $"/?{src_param}=shr_fb")

            Case IMarketingHelperService.MarketingHelperType.ShareOnLinkedIn
                ' The product link carries src=shr_lin; the summary joins the share text, hashtags
                ' and product link, with '#' escaped as in the tweet link.
                ret = "https://www.linkedin.com/shareArticle?mini=true&url=" + Uri.EscapeUriString(GetUrl(IMarketingHelperService.MarketingHelperType.ProductURL) + $"/?{src_param}=shr_lin") + "&title=" + Uri.EscapeUriString("Take a look at this awesome " + CommonServiceProviders.AppContext.ApplicationName) +
                    "&summary=" + Uri.EscapeUriString(GetText(IMarketingHelperService.MarketingHelperType.ShareOnLinkedIn) + " #logparser #dashboard #report #SQL #data #dataanalysis #devops #logmanagement " + GetUrl(IMarketingHelperService.MarketingHelperType.ProductURL) + $"?{src_param}=shr_lin").Replace("#", "%23")
            Case IMarketingHelperService.MarketingHelperType.LikeOurFacebookPage
                Return "https://www.facebook.com/pages/ExampleVendor/100000000000000"
            Case IMarketingHelperService.MarketingHelperType.AlreLorWebSite
                ret = "https://www.vendor.example/default.aspx?" + src_param + "=inappclick&app=" + Uri.EscapeUriString(CommonServiceProviders.AppContext.ApplicationCodeName)
            Case IMarketingHelperService.MarketingHelperType.AlreLorSupportPortal
                Return "https://support.vendor.example/"
            Case IMarketingHelperService.MarketingHelperType.SendUsEmail
                ' The mailto link fills in a subject and the start of a body, both escaped; the
                ' body is left open for the user to finish.
                ret = "mailto:support@vendor.example?subject=" + Uri.EscapeUriString("I like " + CommonServiceProviders.AppContext.ApplicationName + " – thank you for making it!") + "&body="
                ret = ret + Uri.EscapeUriString("Hi " + CommonServiceProviders.AppContext.ApplicationName + " Team!" + vbCrLf + vbCrLf + "Bravo on such an awesome product!" + vbCrLf + vbCrLf + "I just want to say that... ")
            Case IMarketingHelperService.MarketingHelperType.ShareOnEmail
                'Share on email
                ret = "mailto:?subject=" + Uri.EscapeUriString("Check this awesome software - " + CommonServiceProviders.AppContext.ApplicationName) + "&body=" + Uri.EscapeUriString("Hi " + vbCrLf + vbCrLf + GetText(IMarketingHelperService.MarketingHelperType.ShareOnLinkedIn) + vbCrLf + vbCrLf + " Here is the link: " + GetUrl(IMarketingHelperService.MarketingHelperType.ProductURL))
            ' Unlisted types throw only under a debugger; otherwise the site's home page is
            ' returned.
            Case Else
                If Debugger.IsAttached Then
                    Throw New Exception($"Unknown URL type: {urlType.ToString()}")
                End If
                ret = "https://www.vendor.example"
        End Select
        Return ret
    End Function

End Class
End Namespace
