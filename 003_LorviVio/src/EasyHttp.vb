''' <summary>
''' Sends one HTTP GET or POST through HttpWebRequest and returns the response body as a string, or
''' a string starting with "Exception:" when writing the body fails or getting the response raises a
''' WebException. The two short overloads forward to the full Send with fixed defaults, so every
''' request gets the same user agent, proxy and cookie setup.
''' </summary>
Public Class EasyHttp

	Enum HTTPMethod As Short
		HTTP_GET
		HTTP_POST
	End Enum

	Public Shared Function Send(ByVal url As String, ByVal userAgent As String)
		Return Send(url, "", 0, "", Nothing, userAgent)
	End Function
	Public Shared Function Send(ByVal url As String, ByVal cookie As Net.CookieContainer, Optional ByVal referer As String = "")
		Return Send(url, "", 0, referer, cookie, "")

	End Function

	Public Shared Function Send(ByVal url As String, Optional ByVal PostData As String = "", Optional ByVal Method As HTTPMethod = HTTPMethod.HTTP_GET, Optional ByVal Referer As String = "", Optional ByVal cookie As Net.CookieContainer = Nothing, Optional ByVal userAgent As String = "") As String
		Dim cookieTemp As New Net.CookieContainer

		'http请求通道
		Dim WB_Channel = DirectCast(Net.WebRequest.Create(url), Net.HttpWebRequest)

		With WB_Channel
			' Method.ToString gives the enum member name, e.g. "HTTP_POST"; Substring(5) drops
			' "HTTP_" to leave "POST", so any new member must keep that prefix.
			.Method = Method.ToString.Substring(5)
			'UserAgent
			If userAgent <> "" Then
				.UserAgent = userAgent
			Else
				.UserAgent = "Mozilla/5.0 (Windows NT 6.1; rv:32.0) Gecko/20100101 Firefox/32.0"
			End If
			' Without the Expect: 100-continue handshake a POST sends its body at once, and
			' setting Proxy to Nothing skips the system proxy.
			.ServicePoint.Expect100Continue = False
			.Proxy = Nothing
			If Referer <> "" Then
				.Referer = Referer
			End If

			' A caller's container keeps response cookies across calls; otherwise a fresh
			' container is used and dropped when the call ends.
			If cookie IsNot Nothing Then
				.CookieContainer = cookie
			Else
				.CookieContainer = New Net.CookieContainer()
				cookieTemp = .CookieContainer
			End If
		End With


		' A POST with empty PostData sends no body and no content type.
		If Method = HTTPMethod.HTTP_POST AndAlso PostData <> "" Then
			Dim streamPostData As IO.Stream = Nothing
			Dim PostDatabytes As Byte() = System.Text.Encoding.UTF8.GetBytes(PostData)
			With WB_Channel
				.ContentType = "application/x-www-form-urlencoded"
				' The length is the UTF-8 byte count, not the character count: "a=é" is 3
				' characters but 4 bytes.
				.ContentLength = PostDatabytes.Length
			End With

			Try
				streamPostData = WB_Channel.GetRequestStream
				streamPostData.Write(PostDatabytes, 0, PostDatabytes.Length)
				streamPostData.Close()
			Catch ex As Exception
				Return "Exception:" & ex.Message
			Finally
				If streamPostData IsNot Nothing Then
					streamPostData.Close()
				End If
			End Try
		End If

		Dim content As String = Nothing
		Dim reader As IO.StreamReader = Nothing
		Dim webresponse As Net.HttpWebResponse = Nothing

		Try
			webresponse = DirectCast(WB_Channel.GetResponse, Net.HttpWebResponse)
			' The encoding is taken from a byte order mark if one is present, otherwise UTF-8.
			reader = New IO.StreamReader(webresponse.GetResponseStream, True)
			content = reader.ReadToEnd

		Catch ex As Net.WebException
			' Only WebException is turned into a string here. Other exceptions reach the caller.
			' An error status's response is closed, so its connection is freed.
			If ex.Response IsNot Nothing Then
				ex.Response.Close()
			End If
			Return "Exception:" & ex.Message
		Finally
			If reader IsNot Nothing Then
				reader.Close()
			End If
		End Try

		Return content
	End Function

End Class
