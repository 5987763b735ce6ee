' Turns a raw user-agent string into a flat 'Key=Value;' summary using one of two parsing
' libraries. GetUserAgentString uses the UAParser instance and GetUserAgentStringDDN uses the
' DeviceDetector instance, and both are created lazily on first use. The calculated field built in
' InitValueExtractor calls one or the other according to DetailedUserAgentInfo. Each method keeps
' its own cache of results, keyed on the exact string.
Imports System.Runtime.CompilerServices
Imports System.Text

Imports DeviceDetectorNET.Results

Partial Public Class W3CLogFormatEnhanced

	''' <summary>
	''' Shared by all instances, so a string parsed by one reader is served from cache to every
	''' other. Each dictionary is trimmed to stay under 10000 entries before an add.
	''' </summary>
	Private Shared m_uaCache As New System.Collections.Generic.Dictionary(Of String, String)()
	Private Shared m_uaCacheDD As New System.Collections.Generic.Dictionary(Of String, String)()

	Private Function GetUserAgentStringDDN(ua As String) As String
		If String.IsNullOrWhiteSpace(ua) Then Return Nothing

		Dim tmp As String = Nothing
		' A cached Nothing is also returned here, so a string that produced no summary is never
		' parsed again.
		If m_uaCacheDD.TryGetValue(ua, tmp) Then Return tmp

		m_deviceDetector.Value.SetUserAgent(ua)

		m_deviceDetector.Value.Parse()

		If (m_deviceDetector.Value.IsParsed()) Then
			Dim result = New StringBuilder()
			If Not m_deviceDetector.Value.IsBot() Then
				Dim clientInfo As ParseResult(Of DeviceDetectorNET.Results.Client.ClientMatchResult) = m_deviceDetector.Value.GetClient()
				Dim osInfo As ParseResult(Of OsMatchResult) = m_deviceDetector.Value.GetOs()

				Dim deviceInfo = m_deviceDetector.Value.GetDeviceName()
				Dim brandInfo = m_deviceDetector.Value.GetBrandName()
				Dim modelInfo = m_deviceDetector.Value.GetModel()
				If clientInfo.Success Then
					result.Append("Client")
					result.Append(clientInfo.ToString())
					' These replacements run over the whole builder and flatten the library's
					' multi-line ToString text into one line. A ';' plus a line break and a space
					' becomes ';Client', and ': ' becomes '='. This is done before the OS text is
					' appended, and the OS text then gets its own prefix the same way.
					result.Replace("; " & vbCrLf & " ", ";Client")
					result.Replace(";" & vbCrLf & " ", ";Client")
					result.Replace(": ", "=")
				End If
				If osInfo.Success Then
					result.Append("OS")
					result.Append(osInfo.ToString())
					result.Replace("; " & vbCrLf & " ", ";OS")
					result.Replace(";" & vbCrLf & " ", ";OS")
					result.Replace(": ", "=")
				End If
				If Not String.IsNullOrEmpty(deviceInfo) Then
					result.Append("Device=")
					' A ';' inside a value becomes '+' so that ';' stays the only pair separator.
					result.Append(deviceInfo.Replace(";", "+"))
					result.Append(";")
				End If
				If Not String.IsNullOrEmpty(brandInfo) Then
					result.Append("DeviceBrand=")
					result.Append(brandInfo.Replace(";", "+"))
					result.Append(";")
				End If
				If Not String.IsNullOrEmpty(modelInfo) Then
					result.Append("DeviceModel=")
					result.Append(modelInfo.Replace(";", "+"))
					result.Append(";")
				End If
			Else
				Dim botInfo As ParseResult(Of BotMatchResult) = m_deviceDetector.Value.GetBot()
				If botInfo.Success Then
					result.Append("Bot=")
					result.Append(botInfo.ToString().Replace(";", "+"))
					result.Append(";")
				End If
			End If
			' IsBot is added only when something else was written; an empty result leaves tmp as
			' Nothing.
			If (result.Length > 0) Then
				result.Append(System.String.Format("IsBot={0};", m_deviceDetector.Value.IsBot()))
				tmp = result.ToString()
			End If
		End If

		' Once the cache is full, one existing key is evicted before the new entry is added. The
		' key is chosen by the current tick count modulo the cache size.
		If (m_uaCacheDD.Count >= 10000) Then
			m_uaCacheDD.Remove(m_uaCacheDD.Keys(CInt((Date.Now.Ticks Mod m_uaCacheDD.Count))))
		End If
		m_uaCacheDD.Add(ua, tmp)
		Return tmp
	End Function
	Private Function GetUserAgentString(ua As String) As String
		If String.IsNullOrWhiteSpace(ua) Then Return Nothing

		Dim tmp As String = Nothing
		If m_uaCache.TryGetValue(ua, tmp) Then Return tmp

		Dim ci = m_UserAgentParser.Value.Parse(ua)
		If Not ci Is Nothing Then
			Dim sb = New System.Text.StringBuilder()
			With ci
				' When Family is Nothing the comparison yields Nothing and the block is skipped,
				' as it is for 'Other'. Example: Family 'Chrome', Major '100', Minor '0', Patch
				' '4896' gives 'ClientName=Chrome;ClientVersion=100.0.4896;'.
				If .UA.Family?.Equals("Other") = False Then
					sb.Append($"ClientName={ .UA.Family.Replace(";", "+")};")
					If Not String.IsNullOrWhiteSpace(.UA.Major) Then
						sb.Append($"ClientVersion={ .UA.Major}")
						If Not String.IsNullOrWhiteSpace(.UA.Minor) Then sb.Append($".{ .UA.Minor}")
						If Not String.IsNullOrWhiteSpace(.UA.Patch) Then sb.Append($".{ .UA.Patch}")
						sb.Append(";")
					End If
				End If

				If .OS.Family?.Equals("Other") = False Then
					sb.Append($"OSName={ .OS.Family.Replace(";", "+")};")
					If Not String.IsNullOrWhiteSpace(.OS.Major) Then
						sb.Append($"OSVersion={ .OS.Major}")
						If Not String.IsNullOrWhiteSpace(.OS.Minor) Then sb.Append($".{ .OS.Minor}")
						If Not String.IsNullOrWhiteSpace(.OS.Patch) Then sb.Append($".{ .OS.Patch}")
						sb.Append(";")
					End If
				End If

				If Not String.IsNullOrWhiteSpace(.Device.Family) Then
					sb.Append($"Device={ .Device.Family.Replace(";", "+")};")
					If Not String.IsNullOrWhiteSpace(.Device.Brand) Then
						sb.Append($"DeviceBrand={ .Device.Brand.Replace(";", "+")};")
					End If
					If Not String.IsNullOrWhiteSpace(.Device.Model) Then
						sb.Append($"DeviceModel={ .Device.Model.Replace(";", "+")};")
					End If
				End If
				' IsBot is written for every parsed result, so even an agent reported as 'Other'
				' caches 'IsBot=False;'.
				sb.Append($"IsBot={ .Device.IsSpider};")
			End With
			tmp = sb.ToString()
		End If

		If (m_uaCache.Count >= 10000) Then
			m_uaCache.Remove(m_uaCache.Keys(CInt((Date.Now.Ticks Mod m_uaCache.Count))))
		End If
		m_uaCache.Add(ua, tmp)
		Return tmp
	End Function

End Class
