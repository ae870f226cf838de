Imports System.Web

''' <summary>
''' Builds localized share menus listing ten web services; each item opens a share URL filled in
''' with the given text and address.
''' </summary>
Public Class CommShare
    ''' <summary>
    ''' According to language, get the correct languageText
    ''' </summary>
    Private Shared Function getLanguageTextShareTo(lang As String) As String
        ' Maps a language name, in English or its own spelling, to the tooltip prefix. Matching is
        ' an exact string compare, so any other value, including Nothing, reaches Case Else and
        ' gives English "Share to".
        Select Case lang
            Case "French", "Français"
                Return "Partager sur"
            Case "German", "Deutsch"
                Return "Teilen auf"
            Case "Italian"
                Return "Condividi con"
            Case "Spanish", "Español"
                Return "Compartir en"
            Case "PortugueseBrazil", "Portugese"
                Return "Partihar no"
            Case "Dutch", "Nederlands"
                Return "Delen via"
            Case "ChineseSimplified", "ChineseTraditional"
                Return "分享至"
            Case "Japanese"
                Return "Facebook で共有します"
            Case "Polish", "Polski"
                Return "Udostępnij w usłudze"
            Case "Русский", "Russian"
                Return "Отправить в"
            Case "Türkçe", "Turkish"
                Return "ortamında paylaş"
            Case "Ukrainian"
                Return "Опублікувати на"
            Case Else
                Return "Share to"
        End Select
    End Function

    ''' <summary>
    ''' According to language, get the correct languageText
    ''' </summary>
    Private Shared Function getLanguageTextShare(lang As String) As String
        ' Same lookup as getLanguageTextShareTo, but for the caption on the share control itself;
        ' unmatched names give "Share".
        Select Case lang
            Case "German", "Deutsch"
                Return "Teilen"
            Case "Spanish", "Español"
                Return "Compartir"
            Case "French", "Français"
                Return "Partager"
            Case "Italian"
                Return "Condividi"
            Case "PortugueseBrazil", "Portugese"
                Return "Partihar"
            Case "Dutch", "Nederlands"
                Return "Delen"
            Case "ChineseSimplified", "ChineseTraditional"
                Return "分享"
            Case "Japanese"
                Return "共有"
            Case "Polish", "Polski"
                Return "Udostępnij"
            Case "Русский", "Russian"
                Return "Поделиться"
            Case "Türkçe", "Turkish"
                Return "Paylaş"
            Case "Ukrainian"
                Return "Опублікувати"
            Case Else
                Return "Share"
        End Select
    End Function

    ''' <summary>
    ''' Each public overload fills one of the three control slots of _LoadShareTo and passes Nothing
    ''' for the other two, so only the control it was given is changed.
    ''' </summary>
    Public Shared Sub LoadShareTo(shareButton As System.Windows.Forms.ContextMenuStrip, shareText As String, shareUrl As String, lang As String)
        _LoadShareTo(Nothing, Nothing, shareButton, shareText, shareUrl, lang)
    End Sub

    Public Shared Sub LoadShareTo(shareButton As System.Windows.Forms.ToolStripDropDownButton, shareText As String, shareUrl As String, lang As String)
        _LoadShareTo(Nothing, shareButton, Nothing, shareText, shareUrl, lang)
    End Sub


    Public Shared Sub LoadShareTo(shareButton As System.Windows.Forms.ToolStripMenuItem, shareText As String, shareUrl As String, lang As String)
        _LoadShareTo(shareButton, Nothing, Nothing, shareText, shareUrl, lang)
    End Sub

    ''' <summary>
    ''' Load ContextMenuStrip or ToolStripMenuItem or ToolStripDropDownButton to shareTo
    ''' </summary>
    ''' <param name="shareButtonMenuItem">ToolStripMenuItem which is going to show share to</param>
    ''' <param name="shareButtonDropDown">ToolStripDropDownButton which is going to show share to</param>
    ''' <param name="shareButtonContextMenu">ContextMenuStrip which is going to show share to</param>
    ''' <param name="shareText">Share Text</param>
    ''' <param name="shareUrl">Share Wevsite URL</param>
    ''' <param name="lang">Show Language</param>
    Private Shared Sub _LoadShareTo(shareButtonMenuItem As System.Windows.Forms.ToolStripMenuItem, shareButtonDropDown As System.Windows.Forms.ToolStripDropDownButton, shareButtonContextMenu As System.Windows.Forms.ContextMenuStrip, shareText As String, shareUrl As String, lang As String)
        ' Clearing first makes repeated calls, for example after a language change, replace the
        ' old items instead of appending to them.
        If shareButtonMenuItem IsNot Nothing Then
            shareButtonMenuItem.DropDownItems.Clear()
            shareButtonMenuItem.Text = getLanguageTextShare(lang)
        End If

        If shareButtonDropDown IsNot Nothing Then
            shareButtonDropDown.DropDownItems.Clear()
            shareButtonDropDown.Text = getLanguageTextShare(lang)
        End If

        ' A ContextMenuStrip keeps its items in Items rather than DropDownItems, so it is handled
        ' apart from the two ToolStrip item types.
        If shareButtonContextMenu IsNot Nothing Then
            shareButtonContextMenu.Items.Clear()
            shareButtonContextMenu.Text = getLanguageTextShare(lang)
        End If

        Dim ShareToInfos() As ShareToInfo
        ShareToInfos = getShare(shareText, shareUrl)

        ' The caption is already set and the list cleared before this check, so an empty shareText
        ' leaves a labelled control with no items.
        If ShareToInfos Is Nothing OrElse ShareToInfos.Length = 0 OrElse shareText = "" Then
            Return
        End If

        ' Entries that are Nothing are skipped, so a sparse array from getShare still builds
        ' without errors.
        For Each ShareToInfoItem As CommShare.ShareToInfo In ShareToInfos
            If ShareToInfoItem IsNot Nothing Then
                ' One item per service, with the service name as text and the 24x24 icon from
                ' getShare, and the info object kept in Tag.
                Dim openUrlMenuItem As New System.Windows.Forms.ToolStripMenuItem(ShareToInfoItem.Name, ShareToInfoItem.Image)
                openUrlMenuItem.Tag = ShareToInfoItem
                ' None keeps the icon at the size getShare produced instead of rescaling it to the
                ' menu's default.
                openUrlMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None

                ' For these languages the service name comes before the phrase. Turkish with
                ' Facebook gives "Facebook ortamında paylaş", while English gives "Share to
                ' Facebook".
                If lang = "Japanese" OrElse lang = "Turkish" OrElse lang = "Türkçe" Then
                    openUrlMenuItem.ToolTipText = String.Format("{1} {0}", getLanguageTextShareTo(lang), ShareToInfoItem.Name)
                Else
                    openUrlMenuItem.ToolTipText = String.Format("{0} {1}", getLanguageTextShareTo(lang), ShareToInfoItem.Name)
                End If

                ' The handler reads the URL from Tag at click time, not at build time, so
                ' replacing an item's Tag changes what it opens.
                AddHandler openUrlMenuItem.Click, Sub(s, e)
                                                      Utils.Open(DirectCast(openUrlMenuItem.Tag, ShareToInfo).URL)
                                                  End Sub

                ' The same item is added to whichever single control the calling overload
                ' supplied.
                If shareButtonMenuItem IsNot Nothing Then
                    shareButtonMenuItem.DropDownItems.Add(openUrlMenuItem)
                End If

                If shareButtonDropDown IsNot Nothing Then
                    shareButtonDropDown.DropDownItems.Add(openUrlMenuItem)
                End If

                If shareButtonContextMenu IsNot Nothing Then
                    shareButtonContextMenu.Items.Add(openUrlMenuItem)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns one ShareToInfo per supported service, in menu order, each with its name, scaled
    ''' icon and a ready-to-open share URL.
    ''' </summary>
    Public Shared Function getShare(appText As String, appUrl As String) As ShareToInfo()
        ' Both values are URL-encoded once here so they can be inserted directly into the query
        ' strings below; callers pass raw text and address.
        appUrl = Utils.UrlEncode(appUrl)
        appText = Utils.UrlEncode(appText)

        ' ReDim takes an upper bound, so 9 yields ten slots, indices 0 to 9, one for each service
        ' filled in below.
        Dim maxIndex As Integer = 9

        ' Every icon is scaled to this fixed size through Utils.ZoomImage, so menu items line up
        ' regardless of each resource's original dimensions.
        Dim ImageSize As New System.Drawing.Size(24, 24)
        Dim ShareToInfos() As ShareToInfo
        ReDim ShareToInfos(maxIndex)

        ' Each slot is created before the With blocks so that each block sets properties on an
        ' existing object.
        For index As Integer = 0 To maxIndex
            ShareToInfos(index) = New ShareToInfo()
        Next

        With ShareToInfos(0)
            .Name = "Facebook"
            .Image = Utils.ZoomImage(My.Resources.facebook, ImageSize)
            .URL = String.Format("http://www.facebook.com/sharer/sharer.php?u={0}", appUrl)
        End With

        With ShareToInfos(1)
            .Name = "Twitter"
            .Image = Utils.ZoomImage(My.Resources.twitter, ImageSize)
            ' Where a service template has a {1} placeholder, the encoded text goes there
            ' alongside the URL; templates with only {0} receive just the URL.
            .URL = String.Format("https://twitter.com/intent/tweet?url={0}&text={1}", appUrl, appText)
        End With

        With ShareToInfos(2)
            .Name = "Google+"
            .Image = Utils.ZoomImage(My.Resources.google, ImageSize)
            .URL = String.Format("https://plusone.google.com/_/+1/confirm?hl=en-US&url={0}", appUrl)
        End With

        With ShareToInfos(3)
            .Name = "Tumblr"
            .Image = Utils.ZoomImage(My.Resources.tumblr, ImageSize)
            .URL = String.Format("http://www.tumblr.com/share?v=3&u={0}", appUrl)
        End With

        With ShareToInfos(4)
            .Name = "Myspace"
            .Image = Utils.ZoomImage(My.Resources.myspace, ImageSize)
            .URL = String.Format("http://www.myspace.com/Modules/PostTo/Pages/?t={1}&u={0}", appUrl, appText)
        End With

        With ShareToInfos(5)
            .Name = "StumbleUpon"
            .Image = Utils.ZoomImage(My.Resources.stumbleupon, ImageSize)
            .URL = String.Format("http://www.stumbleupon.com/badge/?url={0}", appUrl, appText)
        End With

        With ShareToInfos(6)
            .Name = "LinkedIn"
            .Image = Utils.ZoomImage(My.Resources.linkedin, ImageSize)
            .URL = String.Format("http://www.linkedin.com/shareArticle?mini=true&url={0}&title={1}", appUrl, appText)
        End With

        With ShareToInfos(7)
            .Name = "Pinterest"
            .Image = Utils.ZoomImage(My.Resources.pinterest, ImageSize)
            .URL = String.Format("http://pinterest.com/pin/create/button/?url={0}", appUrl)
        End With

        With ShareToInfos(8)
            .Name = "Digg"
            .Image = Utils.ZoomImage(My.Resources.digg, ImageSize)
            .URL = String.Format("http://digg.com/submit?phase=2&url={0}&title={1}", appUrl, appText)
        End With

        With ShareToInfos(9)
            .Name = "Bebo"
            .Image = Utils.ZoomImage(My.Resources.bebo, ImageSize)
            .URL = String.Format("http://www.bebo.com/c/share?Url={0}&Title={1}", appUrl, appText)
        End With

        Return ShareToInfos
    End Function

    ''' <summary>
    ''' Plain holder for one service. ToString returns Name so that list-style controls display the
    ''' service name.
    ''' </summary>
    Public Class ShareToInfo
        Public Property Name As String = ""
        Public Property Image As System.Drawing.Image = Nothing
        Public Property URL As String = ""
        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

End Class

Public Class CommTools
    ''' <summary>
    ''' Reversible character shift. Encoding adds each offset in encryBasedOn to every character
    ''' code in turn, and decoding subtracts them in the same sequence.
    ''' </summary>
    Public Class SimpleEncrypt
        Private Shared ReadOnly Property encryBasedOn As Integer()
            Get
                ' Offsets are applied one after another; with 3 and 5, each character moves by 8
                ' in total.
                Return {3, 5}
            End Get
        End Property

        Private Shared Function _encode(pwd As String, number As Integer) As String
            ' VB compares Nothing as equal to "", so null and empty input both return "".
            If pwd = "" Then Return ""
            Dim p() As Char
            p = pwd.ToCharArray
            Dim newpwd As String = ""
            For i As Integer = 0 To p.Length - 1
                ' Example: "A" is 65, and with number 3 it becomes 68, "D"; the next pass with 5
                ' gives 73, "I".
                p(i) = Convert.ToChar(Asc(p(i)) + number)
                newpwd += p(i).ToString
            Next
            Return newpwd
        End Function

        Private Shared Function _decode(pwd As String, number As Integer) As String
            If pwd = "" Then Return ""
            Dim p() As Char
            p = pwd.ToCharArray
            Dim newpwd As String = ""
            For i As Integer = 0 To p.Length - 1
                ' A result below zero makes Convert.ToChar throw an OverflowException, which the
                ' public caller turns into "".
                p(i) = Convert.ToChar(Asc(p(i)) - number)
                newpwd += p(i).ToString
            Next
            Return newpwd
        End Function

        Public Shared Function StringEncoding(pwd As String) As String
            Try
                Dim tempPwd As String = pwd
                ' An empty result from a pass can only come from empty input, since each pass
                ' keeps the string's length, so the loop stops early.
                For i As Integer = 0 To encryBasedOn.Length - 1
                    tempPwd = _encode(tempPwd, encryBasedOn(i))
                    If tempPwd = "" Then Return ""
                Next
                Return tempPwd
            Catch ex As Exception
                Return ""
            End Try
        End Function

        Public Shared Function StringDecoding(pwd As String) As String
            Try
                Dim tempPwd As String = pwd
                ' Decoding walks the same offsets; since each step is a plain subtraction, the
                ' order does not change the result, so "I" (73) minus 3 then 5 gives back "A".
                For i As Integer = 0 To encryBasedOn.Length - 1
                    tempPwd = _decode(tempPwd, encryBasedOn(i))
                    If tempPwd = "" Then Return ""
                Next
                Return tempPwd
            Catch ex As Exception
                Return ""
            End Try
        End Function
    End Class
End Class
