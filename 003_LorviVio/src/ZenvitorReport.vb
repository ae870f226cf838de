' Collects download URLs and conversion counts during a session and posts them, with machine
' details, to the URL in My.Settings.ReportUrl in a single request. The constructor stamps the
' start time and creates both URL lists, so the _Add methods work only on a constructed instance.
' StartReport then stamps the end time, gathers OS, culture, framework folders and a
' volume-derived ID, encodes each field with Utils.Base64.Encoder and joins them with "&". It
' returns True only when the reply is exactly "ok"; any exception inside it yields False.
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices
Public Class ZenvitorReport

	''' <summary>
	''' Product and version are stored already encoded by the constructor.
	''' </summary>
	Dim product As String = ""
	Dim version As String = ""
	''' <summary>
	''' Stays empty unless StartReport receives an affiliate ID, leaving the last payload field
	''' blank.
	''' </summary>
	Dim affID As String = ""

	Dim os As String = ""
	Dim dotnet As String = ""
	Dim language As String = ""
	Dim email As String = ""
	Dim hash As String = ""

	''' <summary>
	''' Both lists hold distinct URLs: the Contains check means a URL added twice appears once.
	''' </summary>
	Dim arry_download_error_url As ArrayList
	Dim arry_download_success_url As ArrayList
	Dim convert_error_count As Integer = 0
	Dim convert_success_count As Integer = 0
	Dim download_error_urls As String = ""
	Dim download_success_urls As String = ""
	''' <summary>
	''' Encoded copies filled in by StartReport just before the payload is built.
	''' </summary>
	Dim convert_error_count_base64 As String = ""
	Dim convert_success_count_base64 As String = ""

	Dim start_time As DateTime
	Dim end_time As DateTime
	Dim elapse_seconds As Long = 0

	Private Declare Function GetSystemWow64Directory Lib "Kernel32.dll" Alias "GetSystemWow64DirectoryA" (ByVal lpBuffer As String, ByVal uSize As Integer) As Integer

	Private Declare Function GetVolumeInformation Lib "kernel32" Alias "GetVolumeInformationA" (ByVal lpRootPathName As String, ByVal lpVolumeNameBuffer As String, ByVal nVolumeNameSize As Integer, ByRef lpVolumeSerialNumber As Long, ByVal lpMaximumComponentLength As Integer, ByVal lpFileSystemFlags As Integer, ByVal lpFileSystemNameBuffer As String, ByVal nFileSystemNameSize As Integer) As Integer

	''' <summary>
	''' ArrayList.Contains scans the whole list, so each add costs time in proportion to the list's
	''' size.
	''' </summary>
	Public Sub DownloadErrorUrl_Add(ByVal url As String)
		If Not arry_download_error_url.Contains(url) Then
			arry_download_error_url.Add(url)
		End If
	End Sub

	Public Sub DownloadSuccessUrl_Add(ByVal url As String)
		If Not arry_download_success_url.Contains(url) Then
			arry_download_success_url.Add(url)
		End If
	End Sub

	Public Sub ConvertErrorCount_Add()
		convert_error_count = convert_error_count + 1
	End Sub
	Public Sub ConvertSuccessCount_Add()
		convert_success_count = convert_success_count + 1
	End Sub


	'report kernel
	Public Sub New(ByVal productName As String, ByVal productVersion As String)
		product = Utils.Base64.Encoder(productName)
		version = Utils.Base64.Encoder(productVersion)
		arry_download_error_url = New ArrayList
		arry_download_success_url = New ArrayList
		start_time = Now()

	End Sub

	''' <summary>
	''' GetSystemWow64Directory returns nonzero only on 64-bit Windows, which has a WOW64 system
	''' folder, so only there " 64bit" is appended; if the call throws, the plain version string is
	''' kept.
	''' </summary>
	Public Function getOs() As String
		Dim os_version As String = Environment.OSVersion.VersionString
		Try
			Dim system_32 As String = Space(255)
			Dim ret As Integer = GetSystemWow64Directory(system_32, system_32.Length)
			If ret <> 0 Then
				os_version = os_version + " 64bit"
			End If
		Catch ex As Exception

		End Try

		Return Utils.Base64.Encoder(os_version)
	End Function


	Public Function StartReport(ByVal userEmail As String, Optional ByVal affiliateID As String = "") As Boolean
		Try

			' An empty ID leaves any value kept from an earlier call unchanged.
			If affiliateID <> "" Then
				affID = Utils.Base64.Encoder(affiliateID)
			End If


			Dim url As String = My.Settings.ReportUrl

			Dim postData As String

			' A null email becomes "" so the encoder always receives a string.
			If userEmail Is Nothing Then
				userEmail = ""
			End If

			email = Utils.Base64.Encoder(userEmail)
			end_time = Now()
			Dim diff As TimeSpan = end_time - start_time
			' TotalSeconds is a Double; assigning it to Long rounds to the nearest whole number,
			' so 12.6 seconds becomes 13.
			elapse_seconds = diff.TotalSeconds


			os = getOs()
			' Current culture and installed UI culture are joined with "#", e.g. "de-DE#en-US".
			language = Utils.Base64.Encoder(Threading.Thread.CurrentThread.CurrentCulture.Name & "#" & System.Globalization.CultureInfo.InstalledUICulture.Name)
			dotnet = Utils.Base64.Encoder(GetDotnet())
			hash = Utils.Base64.Encoder(getUID())
			download_error_urls = Utils.Base64.Encoder(get_error_urls())
			download_success_urls = Utils.Base64.Encoder(get_success_urls())
			convert_error_count_base64 = Utils.Base64.Encoder(convert_error_count)
			convert_success_count_base64 = Utils.Base64.Encoder(convert_success_count)
			Dim str_start_time As String = start_time.ToString("yyyy-MM-dd HH:mm:ss")

			Dim str_end_time As String = end_time.ToString("yyyy-MM-dd HH:mm:ss")

			' Fields are positional: each URL field already holds its own "&"-joined entries
			' inside one encoded value, so reordering fields changes what a reader of the payload
			' finds at each position.
			postData = product & "&" & version & "&" & os & "&" & dotnet & "&" & language & "&" & email & "&" & hash _
				& "&" & download_success_urls & "&" & download_error_urls & "&" & convert_error_count_base64 & "&" & convert_success_count_base64 & "&" & Utils.Base64.Encoder(str_start_time) & "&" & Utils.Base64.Encoder(str_end_time) & "&" & Utils.Base64.Encoder(elapse_seconds) & "&" & affID
			' The whole joined string is encoded twice and sent as the single form field
			' "content".
			postData = "content=" + Utils.Base64.Encoder(Utils.Base64.Encoder(postData))


			Dim wb_channel As Net.HttpWebRequest = DirectCast(Net.WebRequest.Create(url), Net.HttpWebRequest)
			wb_channel.ServicePoint.Expect100Continue = False
			Dim webresponse As Net.HttpWebResponse = Nothing
			Dim reader As IO.StreamReader = Nothing
			Dim streamPostData As IO.Stream = Nothing


			Dim PostDatabytes As Byte() = System.Text.Encoding.UTF8.GetBytes(postData)
			With wb_channel
				' A redirect is not followed, so only the configured URL's own reply is read.
				.AllowAutoRedirect = False
				.Method = "POST"
				.UserAgent = "Zenvitor"
				.ContentType = "application/x-www-form-urlencoded"
				.ContentLength = PostDatabytes.Length
				.Proxy = Nothing
			End With


			' Failures writing the request are outside the inner Try and reach the outer Catch,
			' which returns False.
			streamPostData = wb_channel.GetRequestStream
			streamPostData.Write(PostDatabytes, 0, PostDatabytes.Length)
			streamPostData.Close()

			Try
				webresponse = DirectCast(wb_channel.GetResponse, Net.HttpWebResponse)
				reader = New IO.StreamReader(webresponse.GetResponseStream, System.Text.Encoding.UTF8, True)

				Dim content As String = reader.ReadToEnd

				' The match is exact: "OK" or "ok" followed by a newline gives False.
				If content = "ok" Then
					Return True
				Else
					Return False
				End If

			Catch ex As Net.WebException
				Return False
			Finally
				If reader IsNot Nothing Then
					reader.Close()
				End If
			End Try

		Catch ex As Exception
			Return False
		End Try

	End Function

	''' <summary>
	''' Each URL is encoded on its own and followed by "&amp;"; Trim then strips the trailing
	''' separator, and an empty list gives "".
	''' </summary>
	Private Function get_error_urls() As String
		Dim str As String = ""
		If arry_download_error_url IsNot Nothing Then
			For Each obj As Object In arry_download_error_url
				Dim url As String = obj
				str = str + Utils.Base64.Encoder(url) & "&"
			Next
			If str <> "" Then
				str = str.Trim("&")
			End If
		End If
		Return str
	End Function

	Private Function get_success_urls() As String
		Dim str As String = ""
		If arry_download_success_url IsNot Nothing Then
			For Each obj As Object In arry_download_success_url
				Dim url As String = obj
				str = str + Utils.Base64.Encoder(url) & "&"
			Next
			If str <> "" Then
				str = str.Trim("&")
			End If
		End If
		Return str
	End Function


	''' <summary>
	''' Lists subfolders of the Microsoft.NET\Framework folder beside the System folder whose names
	''' match v&lt;digit&gt;.&lt;digit&gt;, e.g. "v2.0.50727" and "v4.0.30319" give
	''' "v2.0.50727#v4.0.30319"; the pattern is unanchored, and any error leaves the result empty.
	''' </summary>
	Private Function GetDotnet() As String
		Dim str As String = ""
		Try
			Dim system_root As String = IO.Directory.GetParent(Environment.GetFolderPath(Environment.SpecialFolder.System)).FullName
			Dim dotnet_path As String = system_root & "\Microsoft.NET\Framework"

			If IO.Directory.Exists(dotnet_path) Then
				Dim strarr() = IO.Directory.GetDirectories(dotnet_path)
				For Each path As String In strarr

					path = path.Substring(path.LastIndexOf("\") + 1).Trim
					If Text.RegularExpressions.Regex.IsMatch(path, "[vV]\d\.\d\S*") Then
						str += path & " "
					End If

				Next
				str = str.Trim.Replace(" ", "#")
			End If

		Catch ex As Exception
		End Try
		Return str

	End Function

	Private Class LibWrap
		<DllImport("Kernel32.dll", EntryPoint:="GetVolumeInformation")>
		Friend Shared Function GetVolumeInformation(ByVal strRoot As String, ByVal strVolumeName As Text.StringBuilder, ByVal nSizeName As Integer, ByRef serial As Integer, ByRef maxComponentLength As Integer, ByRef nFSOptions As Integer, ByVal strFileSystemName As Text.StringBuilder, ByVal nFSNameSize As Integer) As Boolean
		End Function
	End Class

	''' <summary>
	''' Reads the system drive's volume serial twice, through the Declare (Long) and LibWrap
	''' (Integer); it joins the first in decimal with the ASCII codes of the second's hex digits,
	''' passes this through Utils.Enc with 32, then takes the first 20 digits of that result's ASCII
	''' codes, e.g. hex "1a" gives "4997". Any exception returns a fixed 20-nine string.
	''' </summary>
	Public Shared Function getUID() As String
		Try
			Dim WinDiskSerial As String
			Dim tmpVolumeNameBuffer As New String(ControlChars.NullChar, 255)
			Dim tmpFileSystemNameBuffer As New String(ControlChars.NullChar, 255)
			' GetDirectoryRoot yields the drive root of the System folder, e.g. "C:\".
			Dim system_root As String = IO.Directory.GetDirectoryRoot(Environment.GetFolderPath(Environment.SpecialFolder.System))
			Dim DiskSerial As Long
			Dim mx_comp_len As Integer
			Dim volOps As Integer
			GetVolumeInformation(system_root, tmpVolumeNameBuffer, 256, DiskSerial, mx_comp_len, volOps, tmpFileSystemNameBuffer, 256)
			WinDiskSerial = DiskSerial
			Dim volNameSB As New System.Text.StringBuilder(1024) ' seems large enough
			Dim fsNmSB As New System.Text.StringBuilder(1024) ' ditto
			Dim volNmSzChars As Integer = volNameSB.Capacity
			Dim zero As Integer = 0
			Dim DiskSerialNumber As Integer = 0
			LibWrap.GetVolumeInformation(system_root, volNameSB, volNmSzChars, DiskSerialNumber, zero, zero, fsNmSB, volNmSzChars)
			Dim serialHex As String
			' Convert.ToString with base 16 prints an Integer in two's complement, so a negative
			' serial gives eight hex digits, e.g. -1 gives "ffffffff".
			serialHex = Convert.ToString(DiskSerialNumber, 16)
			Dim charCodes As String
			Dim i As Integer
			charCodes = ""

			For i = 0 To serialHex.Length - 1
				charCodes = charCodes + CStr(Asc(serialHex.Substring(i, 1)))
			Next
			Dim serialHash As String
			serialHash = Utils.Enc(WinDiskSerial + charCodes, 32)

			charCodes = ""
			For i = 0 To serialHash.Length - 1
				charCodes = charCodes + CStr(Asc(serialHash.Substring(i, 1)))
			Next

			' Substring(0, 20) throws when fewer than 20 digits exist, and the Catch then returns
			' the fixed fallback.
			Dim uid As String = charCodes.Substring(0, 20)

			If uid = "" Then
				uid = "88888888888888888888"
			End If

			Return uid
		Catch ex As Exception
			Return "99999999999999999999"

		End Try



	End Function


End Class
