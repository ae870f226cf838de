Imports System.Xml

''' <summary>
''' What the update file at Updater.AppCastURL says, beside this installation. The file:
''' &lt;item&gt;&lt;version/&gt;&lt;url/&gt;&lt;md5/&gt;&lt;changelog/&gt;&lt;fullupdate/&gt;&lt;installtype/&gt;&lt;advertisement/&gt;
''' &lt;checklicense identifys="a,b"&gt;true&lt;/checklicense&gt;&lt;push height="90"&gt;&lt;en&gt;html&lt;/en&gt;...&lt;/push&gt;&lt;/item&gt;
''' </summary>
Public Class UpdateInfo
    Public ProductName As String = Application.ProductName
    Public ExecutablePath As String = Application.ExecutablePath
    ''' <summary>
    ''' The installed version is the product version cut at its first '+', '-' or space, so
    ''' "1.2.3-beta" becomes 1.2.3; the Version constructor throws if what is left is not two to
    ''' four dotted numbers.
    ''' </summary>
    Public InstalledVersion As Version = New Version(Application.ProductVersion.Split("+"c, "-"c, " "c)(0))
    Public AvalibleVersion As Version
    ''' <summary>
    ''' Optional fields start as "" and Text also returns "" for an absent element, so callers never
    ''' see Nothing in these strings.
    ''' </summary>
    Public DownloadURL As String = ""
    Public MD5 As String = ""
    Public Changelog As String = ""
    Public FullUpdate As Boolean
    Public InstallType As String = ""
    Public DisplayLanguageName As String = "English"
    Public DisplayLanguageCode As String = "en"
    Public Advertisement As String = ""
    Public IsUpdateAvailable As Boolean
    Public NeedCheckLicenseFromServer As Boolean
    Public NeedCheckLicenseFromServerIdentifys As String() = New String() {}
    Public PushContents As New Dictionary(Of String, String)
    Public PushContentHeight As Integer

    ''' <summary>
    ''' Parses the update file. An update is available when its version is newer than the installed
    ''' one and is not the version the user skipped.
    ''' </summary>
    Public Shared Function Parse(ByVal xml As String, ByVal skippedVersion As String) As UpdateInfo
        Dim doc As New XmlDocument()
        ' With no resolver, loading the downloaded text does not fetch any DTD or external entity
        ' it names.
        doc.XmlResolver = Nothing
        doc.LoadXml(xml)
        Dim root As XmlElement = doc.DocumentElement
        Dim info As New UpdateInfo()
        ' Only version is required: a missing element throws on InnerText and a bad value throws
        ' from Version, and ReadUpdateInfo turns either into Nothing.
        info.AvalibleVersion = New Version(root.SelectSingleNode("version").InnerText.Trim())
        info.DownloadURL = Text(root, "url")
        info.MD5 = Text(root, "md5")
        info.Changelog = Text(root, "changelog")
        ' Only the text "true", in any case, gives True; an absent element gives "" and so False.
        info.FullUpdate = Text(root, "fullupdate").ToLower() = "true"
        info.InstallType = Text(root, "installtype")
        info.Advertisement = Text(root, "advertisement")
        Dim license As XmlElement = root.SelectSingleNode("checklicense")
        If license IsNot Nothing Then
            info.NeedCheckLicenseFromServer = license.InnerText.Trim().ToLower() = "true"
            ' identifys="pro,vol" gives {"pro", "vol"}; empty entries are dropped, so an absent
            ' attribute gives an empty array.
            info.NeedCheckLicenseFromServerIdentifys = license.GetAttribute("identifys").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
        End If
        Dim push As XmlElement = root.SelectSingleNode("push")
        If push IsNot Nothing Then
            ' A missing or non-numeric height leaves PushContentHeight at 0.
            Integer.TryParse(push.GetAttribute("height"), info.PushContentHeight)
            For Each node As XmlNode In push.ChildNodes
                ' Each child element is stored under its tag, such as "en" or "fr"; a repeated tag
                ' keeps its last text, and non-element nodes are skipped.
                If node.NodeType = XmlNodeType.Element Then info.PushContents(node.Name) = node.InnerText
            Next
        End If
        ' Versions compare part by part as numbers, so 10.0 is newer than 9.9; the skipped version
        ' is matched against Version.ToString text, which is the form SkipAvalibleVersion writes.
        info.IsUpdateAvailable = info.AvalibleVersion > info.InstalledVersion AndAlso info.AvalibleVersion.ToString() <> skippedVersion
        Return info
    End Function

    ''' <summary>
    ''' Trimmed inner text of the named child element, or "" when there is none.
    ''' </summary>
    Private Shared Function Text(ByVal root As XmlElement, ByVal name As String) As String
        Dim node As XmlNode = root.SelectSingleNode(name)
        If node Is Nothing Then Return ""
        Return node.InnerText.Trim()
    End Function
End Class
