' Maps each kind of marketing link or text to a string. GetUrl and GetText both take a value of
' the nested enum, which is the only key either method receives.
Namespace Services.RunningApplication
Public Interface IMarketingHelperService
	Enum MarketingHelperType
		TweetAbout = 1
		ShareOnFacebook = 2
		ShareOnLinkedIn = 3
		LikeOurFacebookPage = 4
		AlreLorWebSite = 5
		AlreLorSupportPortal = 6
		FollowUsOnTwitter = 7
		ShareOnEmail = 8
		SendUsEmail = 9
		BuyUrl = 10
		ProductURL = 11
		Slogan = 12
		Description = 13
		''' <summary>
		''' These aliases reuse earlier values, so ShareByTwitter equals TweetAbout and a Select
		''' Case treats them as one case. AppUrl then resumes the numbering at 14.
		''' </summary>
		ShareByTwitter = TweetAbout
		ShareByFacebook = ShareOnFacebook
		ShareByLinkedIn = ShareOnLinkedIn
		FacebookPage = LikeOurFacebookPage
		OfficialWebSite = AlreLorWebSite
		OfficialHelp = AlreLorSupportPortal
		ShareByEamil = ShareOnEmail
		BuyLogParserLizard = BuyUrl
		AppUrl = 14
		SocialNetwork_Twitter = 15
		SocialNetwork_LinkedIn = 16
		RegisterOnline = 17
		LocalValues_AccountSettings = 18
	End Enum
	Function GetUrl(helperType As MarketingHelperType) As String
	Function GetText(helperType As MarketingHelperType) As String
End Interface
End Namespace
