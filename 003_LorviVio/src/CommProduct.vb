Imports System.Web
''' <summary>
''' Each product is a nested class with only Shared members, so callers write
''' CommProduct.&lt;Product&gt;.&lt;Method&gt;(lang) and never create an instance. Every lang value
''' is compared with the exact keys listed. Any other value, including Nothing, which VB compares as
''' an empty string, falls through to the default branch. The default is the English name or the
''' international page.
''' </summary>
Public Class CommProduct
    ''' <summary>
    ''' This is rebuilt on every read, so the end year comes from the local machine clock at call
    ''' time, not at build time.
    ''' </summary>
    Public Shared ReadOnly Property Copyright As String
        Get
            Return String.Format("Copyright(c) 2008 - {0} Zenvitor. All Rights Reserved", Now.Year.ToString)
        End Get
    End Property
    ''' <summary>
    ''' Name localizes only Japanese and the two Chinese keys. The other languages still get
    ''' localized pages from UrlHome and UrlPurchase, but an English name.
    ''' </summary>
    Public Class StreamingAudioRecorder

        ''' <summary>
        ''' A method with no access modifier in a class is Public in VB, so this is callable the
        ''' same way as the Public Shared members.
        ''' </summary>
        Shared Function Name(lang As String) As String
            ' Select Case on a String compares under the project's Option Compare setting, which
            ' defaults to Binary, so under that default "japanese" or "JAPANESE" does not match
            ' and gets the English name. The Case Else branch means every path returns inside the
            ' Select, while the URL methods below fall out of the Select to a trailing Return
            ' instead. Both shapes give the same result for an unmatched key. For example,
            ' "ChineseTraditional" matches the third Case, and "Dutch" reaches Case Else.
            Select Case lang
                Case "Japanese"
                    Return "ストリーミング音声録音ソフト"
                Case "ChineseSimplified"
                    Return "录音精灵"
                Case "ChineseTraditional"
                    Return "錄音精靈"
                Case Else
                    Return "Streaming Audio Recorder"
            End Select
        End Function
        ''' <summary>
        ''' The alias pairs "German"/"Deutsch", "Dutch"/"Nederlands" and
        ''' "PortugueseBrazil"/"Portugese" recur in most classes. Adding a language or alias means
        ''' editing every method that should localize it, because no table is shared.
        ''' </summary>
        Public Shared Function UrlHome(ByVal lang As String) As String
            ' Each Case returns at once, so only the first matching Case is used. Because no key
            ' appears in two Cases, reordering them would not change any result. A comma list such
            ' as "German", "Deutsch" matches if lang equals any one of its values, so "Deutsch"
            ' returns the same page as "German". Any key that matches nothing leaves the Select
            ' with no value set and reaches the Return after End Select.
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/streaming-audio-recorder.html"
                Case "German", "Deutsch"
                    Return "http://www.vendor-de.example/audio-aufnahme-software.html"
                Case "Italian"
                    Return "http://www.vendor-it.example/registratore-audio-in-streaming"
                Case "Spanish"
                    Return "http://www.vendor-es.example/grabador-de-audio"
                ' Only "PortugueseBrazil" and "Portugese" reach this branch. "Portuguese" is not
                ' listed in this class, so it falls through to the international page, as any
                ' other unlisted key does.
                Case "PortugueseBrazil", "Portugese"
                    Return "http://www.vendor-br.example/gravador-de-audio"
                ' Wherever a Chinese key gets a regional page in this file, "ChineseSimplified"
                ' goes to one regional site and "ChineseTraditional" to another, and the pairing
                ' is the same in every such table. A new Chinese entry has to follow that pairing
                ' to stay consistent with the other products.
                Case "ChineseSimplified"
                    Return "http://www.vendor-hk.example/streaming-audio-recorder"
                Case "ChineseTraditional"
                    Return "http://www.vendor-tw.example/streaming-audio-recorder"
                Case "Dutch", "Nederlands"
                    Return "http://www.vendor-nl.example/streaming-audio-recorder"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/streaming-audio-recorder"
            End Select
            ' This line is reached only when no Case matched, because every Case above returns.
            ' That includes an empty lang and Nothing, which VB compares as an empty string.
            Return "http://www.vendor.example/streaming-audio-recorder.html"
        End Function

        ''' <summary>
        ''' AudioRecorderPro.UrlPurchase returns whatever this returns, so an edit here changes both
        ''' products. FreeAudioRecorder.UrlPurchase keeps its own copy of the same table, so this
        ''' edit does not reach it.
        ''' </summary>
        Public Shared Function UrlPurchase(ByVal lang As String) As String
            ' Every regional entry here has the same path and differs only in host, so the table
            ' picks a regional store for one fixed order page. For example, "Nederlands" matches
            ' the Dutch Case and returns the Dutch store's order page for this product. An
            ' unlisted key such as "Polish" returns the international store's copy of the same
            ' page.
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/store/order-streaming-audio-recorder.html"
                Case "German", "Deutsch"
                    Return "http://www.vendor-de.example/store/order-streaming-audio-recorder.html"
                Case "Italian"
                    Return "http://www.vendor-it.example/store/order-streaming-audio-recorder.html"
                Case "Spanish"
                    Return "http://www.vendor-es.example/store/order-streaming-audio-recorder.html"
                Case "PortugueseBrazil", "Portugese"
                    Return "http://www.vendor-br.example/store/order-streaming-audio-recorder.html"
                Case "ChineseSimplified"
                    Return "http://www.vendor-hk.example/store/order-streaming-audio-recorder.html"
                Case "ChineseTraditional"
                    Return "http://www.vendor-tw.example/store/order-streaming-audio-recorder.html"
                Case "Dutch", "Nederlands"
                    Return "http://www.vendor-nl.example/store/order-streaming-audio-recorder.html"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/store/order-streaming-audio-recorder.html"
            End Select
            Return "http://www.vendor.example/store/order-streaming-audio-recorder.html"
        End Function
        ''' <summary>
        ''' Only the product name inside the sentence is localized. For "Japanese", the result is
        ''' the English sentence ending in the Japanese name.
        ''' </summary>
        Public Shared Function ShareText(ByVal lang As String) As String
            ' The prefix is a fixed English literal and only the appended name can vary. For
            ' example, "ChineseTraditional" gives the English sentence followed by the Traditional
            ' Chinese name, and "Spanish" gives a wholly English sentence because Name falls to
            ' Case Else. No space or punctuation is added after the name.
            Return "Listen and record radio with " & CommProduct.StreamingAudioRecorder.Name(lang)
        End Function
    End Class
    ''' <summary>
    ''' Every member ignores lang and returns a fixed value. The parameter only keeps the call shape
    ''' the same as the localized product classes.
    ''' </summary>
    Public Class StreamingMusicRecorder
        ''' <summary>
        ''' There is no access modifier here either, so this is Public. The result is the same text
        ''' for any lang, including Nothing, because lang is never read.
        ''' </summary>
        Shared Function Name(lang As String) As String
            Return "Streaming Music Recorder"
        End Function
        ''' <summary>
        ''' This returns the bare product site root with no path, and lang is never read, so every
        ''' caller gets the same string.
        ''' </summary>
        Public Shared Function UrlHome(ByVal lang As String) As String
            Return "http://www.product-one.example"
        End Function
        ''' <summary>
        ''' This is a page on the product's own site rather than a regional store page, so the
        ''' affiliate and regional logic used elsewhere does not apply.
        ''' </summary>
        Public Shared Function UrlPurchase(ByVal lang As String) As String
            Return "http://www.product-one.example/order-music-recorder"
        End Function

        ''' <summary>
        ''' Name ignores lang, so this always returns "Listen and record radio with Streaming Music
        ''' Recorder". The sentence prefix is a separate literal in each class, so editing it here
        ''' changes no other product's text.
        ''' </summary>
        Public Shared Function ShareText(ByVal lang As String) As String
            Return "Listen and record radio with " & CommProduct.StreamingMusicRecorder.Name(lang)
        End Function
    End Class

    ''' <summary>
    ''' Every member ignores lang and returns a fixed value. The parameter only keeps the call shape
    ''' the same as the localized product classes.
    ''' </summary>
    Public Class FreeMusicDownloader
        ''' <summary>
        ''' Like the other fixed names in this file, the parameter is unused and any value,
        ''' including Nothing, gives the same text.
        ''' </summary>
        Shared Function Name(lang As String) As String
            Return "Free Music Downloader"
        End Function
        ''' <summary>
        ''' This is the bare root of the product's own site, with no path and no regional variant.
        ''' </summary>
        Public Shared Function UrlHome(ByVal lang As String) As String
            Return "http://www.product-two.example"
        End Function
        ''' <summary>
        ''' This is a fixed order page on the product site, so no lang value reaches a regional
        ''' store.
        ''' </summary>
        Public Shared Function UrlPurchase(ByVal lang As String) As String
            Return "http://www.product-two.example/order-free-music-downloader"
        End Function

        ''' <summary>
        ''' The sentence reuses the radio wording of the recorder classes with this product's fixed
        ''' name, so the result is always "Listen and record radio with Free Music Downloader".
        ''' </summary>
        Public Shared Function ShareText(ByVal lang As String) As String
            Return "Listen and record radio with " & CommProduct.FreeMusicDownloader.Name(lang)
        End Function
    End Class
    ''' <summary>
    ''' Neither URL table here has Chinese cases, so both Chinese keys get the international pages.
    ''' </summary>
    Public Class YouTubeToMP3
        ''' <summary>
        ''' This name is fixed, so ShareText below produces one sentence for all languages.
        ''' </summary>
        Shared Function Name(lang As String) As String
            Return "YouTube To MP3"
        End Function
        ''' <summary>
        ''' Unlike UrlPurchase, each Case here carries its own path as well as its own host, so both
        ''' parts of the page come from the table. Seven key groups are listed, and the
        ''' international page is the fallback for all others.
        ''' </summary>
        Public Shared Function UrlHome(ByVal lang As String) As String
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/convertisseur-youtube-vers-mp3.html"
                Case "German", "Deutsch"
                    Return "http://www.vendor-de.example/youtube-zu-mp3.html"
                Case "Italian"
                    Return "http://www.vendor-it.example/youtube-music-in-mp3"
                Case "Spanish"
                    Return "http://www.vendor-es.example/conversor-de-youtube-a-mp3"
                Case "PortugueseBrazil", "Portugese"
                    Return "http://www.vendor-br.example/conversor-do-youtube-para-mp3"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/youtube-to-mp3.html"
                Case "Dutch", "Nederlands"
                    Return "http://www.vendor-nl.example/youtube-naar-mp3"
            End Select
            Return "http://www.vendor.example/youtube-to-mp3.html"
        End Function
        ''' <summary>
        ''' This method lists the same seven key groups as UrlHome, so a key gets a regional home
        ''' page and a regional store page together, or neither. For example, "Deutsch" matches both
        ''' German Cases, while "ChineseSimplified" reaches both international defaults.
        ''' </summary>
        Public Shared Function UrlPurchase(ByVal lang As String) As String
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/store/order-youtube-to-mp3.html"
                Case "German", "Deutsch"
                    Return "http://www.vendor-de.example/store/order-youtube-to-mp3.html"
                Case "Italian"
                    Return "http://www.vendor-it.example/store/order-youtube-to-mp3.html"
                Case "Spanish"
                    Return "http://www.vendor-es.example/store/order-youtube-to-mp3.html"
                Case "PortugueseBrazil", "Portugese"
                    Return "http://www.vendor-br.example/store/order-youtube-to-mp3.html"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/store/order-youtube-to-mp3.html"
                Case "Dutch", "Nederlands"
                    Return "http://www.vendor-nl.example/store/order-youtube-to-mp3.html"
            End Select
            Return "http://www.vendor.example/store/order-youtube-to-mp3.html"
        End Function

        Public Shared Function ShareText(ByVal lang As String) As String
            ' Name ignores lang, so this text is the same for every language.
            Return "Download MP3 files from YouTube easily with " & CommProduct.YouTubeToMP3.Name(lang)
        End Function
    End Class
    ''' <summary>
    ''' The localized home pages match YouTubeToMP3.UrlHome entry for entry. Only the default page
    ''' differs between the two products.
    ''' </summary>
    Public Class YouTubeMusicConverter

        ''' <summary>
        ''' This name is fixed, and the parameter is passed with ByVal explicitly where most fixed
        ''' names omit it. With a String argument the effect is the same.
        ''' </summary>
        Shared Function Name(ByVal lang As String) As String
            Return "YouTube Music Converter"
        End Function

        ''' <summary>
        ''' For example, "Italian" returns the same Italian page here as
        ''' YouTubeToMP3.UrlHome("Italian"). An unlisted key such as "Polish" returns this class's
        ''' own international page, which is the one URL that tells the two products apart.
        ''' </summary>
        Public Shared Function UrlHome(ByVal lang As String) As String
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/convertisseur-youtube-vers-mp3.html"
                Case "German", "Deutsch"
                    Return "http://www.vendor-de.example/youtube-zu-mp3.html"
                Case "Italian"
                    Return "http://www.vendor-it.example/youtube-music-in-mp3"
                Case "Spanish"
                    Return "http://www.vendor-es.example/conversor-de-youtube-a-mp3"
                Case "PortugueseBrazil", "Portugese"
                    Return "http://www.vendor-br.example/conversor-do-youtube-para-mp3"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/youtube-to-mp3.html"
                Case "Dutch", "Nederlands"
                    Return "http://www.vendor-nl.example/youtube-naar-mp3"
            End Select
            ' The default is this product's own international page, unlike the localized entries
            ' above, which are shared with YouTubeToMP3.
            Return "http://www.vendor.example/youtube-music-converter.html"
        End Function
        ''' <summary>
        ''' Unlike UrlHome, every entry here is an order page for this product alone, so no regional
        ''' store result is shared with YouTubeToMP3. The key groups are the same seven as in
        ''' UrlHome.
        ''' </summary>
        Public Shared Function UrlPurchase(ByVal lang As String) As String
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/store/order-youtube-music-converter.html"
                Case "German", "Deutsch"
                    Return "http://www.vendor-de.example/store/order-youtube-music-converter.html"
                Case "Italian"
                    Return "http://www.vendor-it.example/store/order-youtube-music-converter.html"
                Case "Spanish"
                    Return "http://www.vendor-es.example/store/order-youtube-music-converter.html"
                Case "PortugueseBrazil", "Portugese"
                    Return "http://www.vendor-br.example/store/order-youtube-music-converter.html"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/store/order-youtube-music-converter.html"
                Case "Dutch", "Nederlands"
                    Return "http://www.vendor-nl.example/store/order-youtube-music-converter.html"
            End Select
            Return "http://www.vendor.example/store/order-youtube-music-converter.html"
        End Function


        ''' <summary>
        ''' Name ignores lang, so the result is always "Download MP3 files from YouTube easily with
        ''' YouTube Music Converter" for any input.
        ''' </summary>
        Public Shared Function ShareText(ByVal lang As String) As String
            Return "Download MP3 files from YouTube easily with " & CommProduct.YouTubeMusicConverter.Name(lang)
        End Function
    End Class

    ''' <summary>
    ''' Only Name, UrlPurchase, UrlSupport and UrlForum use lang. UrlHome always returns the product
    ''' site.
    ''' </summary>
    Public Class VideoDownloadCapture
        ''' <summary>
        ''' Only three keys get a localized name, the same three that StreamingAudioRecorder.Name
        ''' localizes. The two Chinese names carry the brand word and the Japanese one does not. For
        ''' example, "French" reaches Case Else and gets the English name even though
        ''' UrlPurchase("French") returns the French store.
        ''' </summary>
        Shared Function Name(lang As String) As String
            Select Case lang
                Case "Japanese"
                    Return "動画ダウンロード無双"
                Case "ChineseSimplified"
                    Return "Zenvitor视频下载王"
                Case "ChineseTraditional"
                    Return "Zenvitor影片下載王"
                Case Else
                    Return "Video Download Capture"
            End Select
        End Function

        ''' <summary>
        ''' The bare product site root is returned, so all languages share one home page even though
        ''' the store, support and forum links vary.
        ''' </summary>
        Public Shared Function UrlHome(ByVal lang As String) As String
            Return "http://www.product-three.example"
        End Function

        ''' <summary>
        ''' The link starts at the default and is overwritten by a matching case, so there is one
        ''' Return. The default is the product site's compare page, while every listed language goes
        ''' to its store order page.
        ''' </summary>
        Public Shared Function UrlPurchase(ByVal lang As String) As String
            Dim link As String = "http://www.product-three.example/video-download-compare"
            Select Case lang
                Case "French"
                    link = "http://www.vendor-fr.example/store/order-video-download-capture.html"
                Case "German", "Deutsch"
                    link = "http://www.vendor-de.example/store/order-video-download-capture.html"
                Case "Italian"
                    link = "http://www.vendor-it.example/store/order-video-download-capture.html"
                Case "Spanish"
                    link = "http://www.vendor-es.example/store/order-video-download-capture.html"
                Case "PortugueseBrazil", "Portugese"
                    link = "http://www.vendor-br.example/store/order-video-download-capture.html"
                Case "Japanese"
                    link = "http://www.vendor-jp.example/store/order-video-download-capture.html"
                Case "ChineseSimplified"
                    link = "http://www.vendor-hk.example/store/order-video-download-capture.html"
                Case "ChineseTraditional"
                    link = "http://www.vendor-tw.example/store/order-video-download-capture.html"
                Case "Dutch", "Nederlands"
                    link = "http://www.vendor-nl.example/store/order-video-download-capture.html"
            End Select
            ' This is the only exit, so the value is either the compare page set at the start or
            ' one regional store page. The four-argument overload below starts from this value and
            ' adds affiliate data to it.
            Return link
        End Function
        ''' <summary>
        ''' This builds an affiliate purchase link around the plain UrlPurchase(lang) result. If
        ''' either affiliate value is blank, the plain link is returned unchanged.
        ''' </summary>
        Public Shared Function UrlPurchase(ByVal lang As String, ByVal versionNumber As String, ByVal AffiliateID As String, ByVal AffiliateName As String) As String
            ' The link is set before the Try, so any failure inside still returns at least the
            ' plain purchase page.
            Dim link As String = UrlPurchase(lang)
            ' VB chooses between the two UrlPurchase overloads by argument count, so the
            ' one-argument call above goes to the plain table and does not recurse. AndAlso
            ' short-circuits: when AffiliateID is blank, AffiliateName.Trim is never evaluated, so
            ' a Nothing AffiliateName with a blank ID still returns the plain link without an
            ' exception.
            Try
                ' A value of only spaces counts as blank. If AffiliateID or AffiliateName is
                ' Nothing, Trim throws, the Catch swallows it, and the plain link comes back.
                If Not AffiliateID.Trim = "" AndAlso Not AffiliateName.Trim = "" Then
                    ' The "?" assumes the base link has no query string of its own, which holds
                    ' for every URL UrlPurchase(lang) returns here. For example, lang "French",
                    ' AffiliateName "abc" and versionNumber "1.2" give
                    ' ".../store/order-video-download-capture.html?abc&v=1.2".
                    link = link & String.Format("?{0}&v={1}", AffiliateName, versionNumber)
                    ' The whole inner link, query included, goes through Utils.UrlEncode before it
                    ' is placed in PATH. That keeps its "?" and "&" from splitting the outer
                    ' query. AffiliateID and AffiliateName go into the outer query as passed, so
                    ' callers must give values with no "&", "#" or spaces.
                    link = String.Format("https://secure.avangate.com/affiliate.php?ACCOUNT=YOUR_ACCOUNT_ID&AFFILIATE={0}&PATH={1}&AFFSRC={2}", AffiliateID, Utils.UrlEncode(link), AffiliateName)
                End If
            Catch ex As Exception

            End Try
            ' versionNumber is never checked. String.Format renders a Nothing argument as an empty
            ' string, so lang "French", AffiliateName "abc" and versionNumber Nothing give an
            ' inner link ending "?abc&v=". When the affiliate test fails, link still holds the
            ' plain page from UrlPurchase(lang).
            Return link
        End Function

        ''' <summary>
        ''' These roots have no trailing slash, unlike getSupportUrl, which returns "/support/" for
        ''' the same languages.
        ''' </summary>
        Public Shared Function UrlSupport(ByVal lang As String) As String
            ' Every listed key returns its regional host's support root, and the table covers all
            ' nine key groups, including both Chinese keys. StreamingVideoRecorder.UrlSupport
            ' holds an identical but separate copy, so the two must be edited together to stay
            ' alike.
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/support"
                Case "German", "Deutsch"
                    Return "http://www.vendor-de.example/support"
                Case "Italian"
                    Return "http://www.vendor-it.example/support"
                Case "Spanish"
                    Return "http://www.vendor-es.example/support"
                Case "PortugueseBrazil", "Portugese"
                    Return "http://www.vendor-br.example/support"
                Case "ChineseSimplified"
                    Return "http://www.vendor-hk.example/support"
                Case "ChineseTraditional"
                    Return "http://www.vendor-tw.example/support"
                Case "Dutch", "Nederlands"
                    Return "http://www.vendor-nl.example/support"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/support"
            End Select
            ' Any unmatched key, including Nothing, gets the international support root, which has
            ' the same shape as the regional results.
            Return "http://www.vendor.example/support"
        End Function

        ''' <summary>
        ''' Only French and Japanese have their own forum. Every other key gets the international
        ''' forum.
        ''' </summary>
        Public Shared Function UrlForum(ByVal lang As String) As String
            ' This table matches StreamingVideoRecorder.UrlForum entry for entry, but each class
            ' has its own copy. For example, "German" or "Deutsch" gets the international forum
            ' here, even though this class's UrlPurchase and UrlSupport localize both keys.
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/forum/telecharger-la-video-f3.html"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/forum/video-download-faq-f5.html"
            End Select
            Return "http://www.vendor.example/forum/video-download-faq-f1.html"
        End Function
        ''' <summary>
        ''' The sentence localizes only as far as Name does. For example, "ChineseSimplified" gives
        ''' the radio sentence ending in the Simplified Chinese product name, and "Italian" gives
        ''' the English sentence with the English name.
        ''' </summary>
        Public Shared Function ShareText(ByVal lang As String) As String
            Return "Listen and record radio with " & CommProduct.VideoDownloadCapture.Name(lang)
        End Function
    End Class

    ''' <summary>
    ''' UrlHome ignores lang. UrlPurchase has no "ChineseSimplified" case, so that key gets the
    ''' international store page while "ChineseTraditional" gets its own.
    ''' </summary>
    Public Class StreamingVideoRecorder

        ''' <summary>
        ''' This Name has no access modifier, so it is Public, and lang is never read, so every key
        ''' returns the English name.
        ''' </summary>
        Shared Function Name(lang As String) As String
            Return "Streaming Video Recorder"
        End Function
        ''' <summary>
        ''' The fixed page sits on the international vendor site rather than on a separate product
        ''' root, as the other lang-free UrlHome methods in this file do.
        ''' </summary>
        Public Shared Function UrlHome(ByVal lang As String) As String
            Return "http://www.vendor.example/streaming-video-recorder.html"
        End Function
        ''' <summary>
        ''' Eight key groups are listed. For example, "Deutsch" returns the German store's order
        ''' page, "ChineseTraditional" returns its regional store, and "ChineseSimplified" drops to
        ''' the international store at the end.
        ''' </summary>
        Public Shared Function UrlPurchase(ByVal lang As String) As String
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/store/order-streaming-video-recorder.html"
                Case "German", "Deutsch"
                    Return "http://www.vendor-de.example/store/order-streaming-video-recorder.html"
                Case "Italian"
                    Return "http://www.vendor-it.example/store/order-streaming-video-recorder.html"
                Case "Spanish"
                    Return "http://www.vendor-es.example/store/order-streaming-video-recorder.html"
                Case "PortugueseBrazil", "Portugese"
                    Return "http://www.vendor-br.example/store/order-streaming-video-recorder.html"
                Case "ChineseTraditional"
                    Return "http://www.vendor-tw.example/store/order-streaming-video-recorder.html"
                Case "Dutch", "Nederlands"
                    Return "http://www.vendor-nl.example/store/order-streaming-video-recorder.html"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/store/order-streaming-video-recorder.html"
            End Select
            Return "http://www.vendor.example/store/order-streaming-video-recorder.html"
        End Function
        ''' <summary>
        ''' This table is identical to VideoDownloadCapture.UrlSupport, with all nine key groups and
        ''' roots without a trailing slash, but it is a separate copy.
        ''' </summary>
        Public Shared Function UrlSupport(ByVal lang As String) As String
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/support"
                Case "German", "Deutsch"
                    Return "http://www.vendor-de.example/support"
                Case "Italian"
                    Return "http://www.vendor-it.example/support"
                Case "Spanish"
                    Return "http://www.vendor-es.example/support"
                Case "PortugueseBrazil", "Portugese"
                    Return "http://www.vendor-br.example/support"
                Case "ChineseSimplified"
                    Return "http://www.vendor-hk.example/support"
                Case "ChineseTraditional"
                    Return "http://www.vendor-tw.example/support"
                Case "Dutch", "Nederlands"
                    Return "http://www.vendor-nl.example/support"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/support"
            End Select
            Return "http://www.vendor.example/support"
        End Function
        ''' <summary>
        ''' This is the same two-language forum table as VideoDownloadCapture.UrlForum. For example,
        ''' "Spanish" gets the international forum here even though UrlPurchase and UrlSupport
        ''' localize it.
        ''' </summary>
        Public Shared Function UrlForum(ByVal lang As String) As String
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/forum/telecharger-la-video-f3.html"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/forum/video-download-faq-f5.html"
            End Select
            Return "http://www.vendor.example/forum/video-download-faq-f1.html"
        End Function
    End Class

    ''' <summary>
    ''' The two Chinese names equal StreamingAudioRecorder's Chinese names, so both products show
    ''' the same text for those keys.
    ''' </summary>
    Public Class AudioRecorderPro
        ''' <summary>
        ''' All nine key groups have their own case here, so unlike StreamingAudioRecorder.Name, the
        ''' European languages get localized names too. For example, "Portugese" returns the
        ''' Portuguese name, while "Portuguese" is not listed and reaches Case Else with the English
        ''' name.
        ''' </summary>
        Public Shared Function Name(lang As String) As String
            Select Case lang
                Case "German", "Deutsch"
                    Return "Audiorekorder Pro"
                Case "French"
                    Return "Enregistreur audio Pro"
                Case "Italian"
                    Return "Registratore Audio Pro"
                Case "PortugueseBrazil", "Portugese"
                    Return "Gravador de áudio Pro"
                Case "Spanish"
                    Return "Grabadora de Audio"
                Case "Japanese"
                    Return "音声録音プロ"
                Case "ChineseSimplified"
                    Return "录音精灵"
                Case "ChineseTraditional"
                    Return "錄音精靈"
                Case "Dutch", "Nederlands"
                    Return "Audiorecorder Pro"
                Case Else
                    Return "Audio Recorder Pro"
            End Select
        End Function

        ''' <summary>
        ''' This is a copy of StreamingAudioRecorder.UrlHome, not a call to it, so the two tables
        ''' must be edited together to stay alike.
        ''' </summary>
        Public Shared Function UrlHome(ByVal lang As String) As String
            ' The Case order differs from StreamingAudioRecorder.UrlHome, but each key appears
            ' once in both tables. So every lang, listed or not, gets the same page from the two
            ' methods as long as both copies are unchanged.
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/streaming-audio-recorder.html"
                Case "German", "Deutsch"
                    Return "http://www.vendor-de.example/audio-aufnahme-software.html"
                Case "Italian"
                    Return "http://www.vendor-it.example/registratore-audio-in-streaming"
                Case "Spanish"
                    Return "http://www.vendor-es.example/grabador-de-audio"
                Case "PortugueseBrazil", "Portugese"
                    Return "http://www.vendor-br.example/gravador-de-audio"
                Case "Dutch", "Nederlands"
                    Return "http://www.vendor-nl.example/streaming-audio-recorder"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/streaming-audio-recorder"
                Case "ChineseSimplified"
                    Return "http://www.vendor-hk.example/streaming-audio-recorder"
                Case "ChineseTraditional"
                    Return "http://www.vendor-tw.example/streaming-audio-recorder"
            End Select
            Return "http://www.vendor.example/streaming-audio-recorder.html"
        End Function

        ''' <summary>
        ''' This delegates, so the purchase page always matches StreamingAudioRecorder's for every
        ''' lang.
        ''' </summary>
        Public Shared Function UrlPurchase(ByVal lang As String) As String
            Return CommProduct.StreamingAudioRecorder.UrlPurchase(lang)
        End Function

    End Class

    ''' <summary>
    ''' Several products share tables with this class: FreeScreenRecorder.UrlPurchase returns this
    ''' class's UrlPurchase, and ScreenRecordingSuite.UrlPurchase sends both Chinese keys to the
    ''' same order pages as here. Each method in this class localizes its own set of keys, so the
    ''' same lang can get a localized result from one method and the English or international
    ''' default from another.
    ''' </summary>
    Public Class ScreenRecorderPro
        ''' <summary>
        ''' Most names carry the brand word first, while the Portuguese and Spanish names end with
        ''' it and the Japanese name has no brand word. For example, "Nederlands" matches the Dutch
        ''' Case, and "Polish" reaches Case Else and gets the English name.
        ''' </summary>
        Public Shared Function Name(lang As String) As String
            Select Case lang
                Case "German", "Deutsch"
                    Return "Zenvitor Bildschirmrekorder Pro"
                Case "French"
                    Return "Zenvitor Enregistreur d'écran Pro"
                Case "Italian"
                    Return "Zenvitor Registratore dello schermo Pro"
                Case "PortugueseBrazil", "Portugese"
                    Return "Gravador de Tela Pro da Zenvitor"
                Case "Spanish"
                    Return "Grabador de Pantalla Pro de Zenvitor"
                Case "Dutch", "Nederlands"
                    Return "Zenvitor Pro Schermrecorder"
                Case "Japanese"
                    Return "PC画面録画ソフト"
                Case "ChineseSimplified"
                    Return "Zenvitor录屏王"
                Case "ChineseTraditional"
                    Return "Zenvitor螢幕錄影王"
                Case Else
                    Return "Zenvitor Screen Recorder Pro"
            End Select
        End Function
        ''' <summary>
        ''' There is no Dutch case here. So "Dutch" or "Nederlands" gets a localized name and store
        ''' page from this class but the international home page from this method.
        ''' </summary>
        Public Shared Function UrlHome(ByVal lang As String) As String
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/screen-recording-suite.html"
                Case "German", "Deutsch"
                    Return "http://www.vendor-de.example/bildschirm-aufnehmen.html"
                Case "Italian"
                    Return "http://www.vendor-it.example/cattura-schermo"
                Case "Spanish"
                    Return "http://www.vendor-es.example/grabador-de-pantalla"
                Case "PortugueseBrazil", "Portugese"
                    Return "http://www.vendor-br.example/gravador-de-tela"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/screen-recorder.html"
                Case "ChineseSimplified"
                    Return "http://www.vendor-hk.example/screen-recorder"
                Case "ChineseTraditional"
                    Return "http://www.vendor-tw.example/screen-recorder"
            End Select
            Return "http://www.vendor.example/screen-recorder.html"
        End Function
        ''' <summary>
        ''' FreeScreenRecorder.UrlPurchase returns this result as well, so edits here change both
        ''' products.
        ''' </summary>
        Public Shared Function UrlPurchase(ByVal lang As String) As String
            ' All nine key groups are listed, and each regional entry differs only in host. For
            ' example, "Portugese" returns the Brazilian store's order page for the screen
            ' recorder. Because FreeScreenRecorder delegates here, this table also decides that
            ' product's purchase links.
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/store/order-screen-recorder.html"
                Case "German", "Deutsch"
                    Return "http://www.vendor-de.example/store/order-screen-recorder.html"
                Case "Italian"
                    Return "http://www.vendor-it.example/store/order-screen-recorder.html"
                Case "Spanish"
                    Return "http://www.vendor-es.example/store/order-screen-recorder.html"
                Case "PortugueseBrazil", "Portugese"
                    Return "http://www.vendor-br.example/store/order-screen-recorder.html"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/store/order-screen-recorder.html"
                Case "ChineseSimplified"
                    Return "http://www.vendor-hk.example/store/order-screen-recorder.html"
                Case "ChineseTraditional"
                    Return "http://www.vendor-tw.example/store/order-screen-recorder.html"
                Case "Dutch", "Nederlands"
                    Return "http://www.vendor-nl.example/store/order-screen-recorder.html"
            End Select
            Return "http://www.vendor.example/store/order-screen-recorder.html"
        End Function
        ''' <summary>
        ''' Unlike Name, these strings carry no brand prefix. There is no Japanese or Dutch case, so
        ''' those keys get the English default even though Name localizes them.
        ''' </summary>
        Public Shared Function AdsName(lang As String) As String
            ' For example, "Spanish" returns the Spanish ads name, while "Dutch" and "Japanese"
            ' fall past the Select to the English phrase. The branches return directly, and the
            ' default is the trailing Return, not a Case Else.
            Select Case lang
                Case "French"
                    Return "Enregistreur d'écran de Pro"
                Case "German", "Deutsch"
                    Return "Teste Bildschirmaufnahme Pro"
                Case "Italian"
                    Return "Cattura Schermo Pro"
                Case "Spanish"
                    Return "Grabador de Pantalla Pro"
                Case "PortugueseBrazil", "Portugese"
                    Return "Gravador de Tela Pro"
                Case "ChineseSimplified"
                    Return "屏幕录像高级版"
                Case "ChineseTraditional"
                    Return "螢幕錄像高級版"
            End Select
            Return "Try Screen Recorder Pro"
        End Function
        ''' <summary>
        ''' This ignores lang. ScreenRecordingSuite and FreeScreenRecorder return the same sentence.
        ''' </summary>
        Public Shared Function ShareText(ByVal lang As String) As String
            Return "Smart Screen Recorder - Record computer screen, desktop activities and webcam with audio."
        End Function
        ''' <summary>
        ''' Only German, French and Japanese have their own forum. Every other key gets the
        ''' international forum.
        ''' </summary>
        Public Shared Function UrlForum(ByVal lang As String) As String
            ' For example, "Deutsch" matches the German Case and gets the German forum. "Italian"
            ' has no Case and gets the international forum, even though this class's UrlHome and
            ' UrlPurchase localize Italian.
            Select Case lang
                Case "German", "Deutsch"
                    Return "http://www.vendor-de.example/forum/bildschirmaufnahme-f4.html"
                Case "French"
                    Return "http://www.vendor-fr.example/forum/capture-decran-pc-f5.html"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/forum/screen-video-capture-f4.html"
            End Select
            Return "http://www.vendor.example/forum/screen-video-capture-f6.html"
        End Function
    End Class
    ''' <summary>
    ''' Name, UrlHome, UrlSupport and ShareText read nothing from lang, so only UrlPurchase and
    ''' UrlForum give different results for different languages.
    ''' </summary>
    Public Class ScreenRecordingSuite
        Public Shared Function Name(lang As String) As String
            Return "Screen Recording Suite"
        End Function
        Public Shared Function UrlHome(ByVal lang As String) As String
            Return "http://www.product-four.example"
        End Function
        ''' <summary>
        ''' The two Chinese keys return the screen recorder order page, the same one
        ''' ScreenRecorderPro uses. The other listed languages get suite order pages. The default is
        ''' the product site's purchase page, not the international store.
        ''' </summary>
        Public Shared Function UrlPurchase(ByVal lang As String) As String
            ' For example, "Dutch" returns the Dutch store's suite order page, "ChineseSimplified"
            ' returns the screen recorder order page, and "Polish" returns the purchase page on
            ' the product's own site.
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/store/order-screen-recording-suite.html"
                Case "German", "Deutsch"
                    Return "http://www.vendor-de.example/store/order-screen-recording-suite.html"
                Case "Italian"
                    Return "http://www.vendor-it.example/store/order-screen-recording-suite.html"
                Case "Spanish"
                    Return "http://www.vendor-es.example/store/order-screen-recording-suite.html"
                Case "PortugueseBrazil", "Portugese"
                    Return "http://www.vendor-br.example/store/order-screen-recording-suite.html"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/store/order-screen-recording-suite.html"
                Case "Dutch", "Nederlands"
                    Return "http://www.vendor-nl.example/store/order-screen-recording-suite.html"
                Case "ChineseSimplified"
                    Return "http://www.vendor-hk.example/store/order-screen-recorder.html"
                Case "ChineseTraditional"
                    Return "http://www.vendor-tw.example/store/order-screen-recorder.html"
            End Select
            Return "http://www.product-four.example/purchase"
        End Function
        Public Shared Function UrlSupport(ByVal lang As String) As String
            ' This ignores lang and always returns the product site's support page.
            Return "http://www.product-four.example/support"
        End Function
        ''' <summary>
        ''' This is the same sentence as ScreenRecorderPro.ShareText, written as a separate literal,
        ''' so editing one of them leaves the other unchanged.
        ''' </summary>
        Public Shared Function ShareText(ByVal lang As String) As String
            Return "Smart Screen Recorder - Record computer screen, desktop activities and webcam with audio."
        End Function
        ''' <summary>
        ''' There is no German case here, unlike ScreenRecorderPro.UrlForum, so "German" and
        ''' "Deutsch" get the international forum.
        ''' </summary>
        Public Shared Function UrlForum(ByVal lang As String) As String
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/forum/capture-decran-pc-f5.html"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/forum/screen-video-capture-f4.html"
            End Select
            Return "http://www.vendor.example/forum/screen-video-capture-f6.html"
        End Function
    End Class
    ''' <summary>
    ''' Name and UrlHome here localize all nine key groups with this product's own text and pages.
    ''' UrlPurchase, however, hands off to ScreenRecorderPro, so this product has no store table of
    ''' its own.
    ''' </summary>
    Public Class FreeScreenRecorder
        ''' <summary>
        ''' For example, "Portugese" returns the Portuguese name with the brand word at the end,
        ''' "Japanese" returns the Japanese name with the brand word first, and an unlisted key
        ''' reaches Case Else with the English name.
        ''' </summary>
        Public Shared Function Name(lang As String) As String
            Select Case lang
                Case "German", "Deutsch"
                    Return "Zenvitor kostenloser Bildschirmrekorder"
                Case "French"
                    Return "Zenvitor Enregistreur d'écran gratuit"
                Case "Italian"
                    Return "Zenvitor Registratore gratuito dello schermo"
                Case "PortugueseBrazil", "Portugese"
                    Return "Gravador de Tela Grátis da Zenvitor"
                Case "Spanish"
                    Return "Grabador de Pantalla Gratis de Zenvitor"
                Case "Japanese"
                    Return "Zenvitorフリースクリーン録画ソフト"
                Case "ChineseSimplified"
                    Return "Zenvitor免费录屏精灵"
                Case "ChineseTraditional"
                    Return "Zenvitor螢幕錄影免費版"
                Case "Dutch", "Nederlands"
                    Return "Zenvitor Gratis Schermrecorder"
                Case Else
                    Return "Zenvitor Free Screen Recorder"
            End Select
        End Function
        ''' <summary>
        ''' Each of the nine key groups has its own regional host and path. For example, "Dutch"
        ''' returns the Dutch page, and an unmatched key returns the international page.
        ''' </summary>
        Public Shared Function UrlHome(ByVal lang As String) As String
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/zenvitor-enregistreur-decran-gratuit"
                Case "German", "Deutsch"
                    Return "http://www.vendor-de.example/kostenloser-online-bildschirm-recorder"
                Case "Italian"
                    Return "http://www.vendor-it.example/registratore-gratuito-online-dello-schermo"
                Case "Spanish"
                    Return "http://www.vendor-es.example/grabador-de-pantalla-gratis"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/free-online-screen-recorder"
                Case "PortugueseBrazil", "Portugese"
                    Return "http://www.vendor-br.example/gravador-de-tela-gratis"
                Case "Dutch", "Nederlands"
                    Return "http://www.vendor-nl.example/online-screen-recorder"
                Case "ChineseSimplified"
                    Return "http://www.vendor-hk.example/free-online-screen-recorder"
                Case "ChineseTraditional"
                    Return "http://www.vendor-tw.example/free-online-screen-recorder"
            End Select
            Return "http://www.vendor.example/free-online-screen-recorder"
        End Function
        ''' <summary>
        ''' This delegates, so the purchase page always matches ScreenRecorderPro's for every lang.
        ''' </summary>
        Public Shared Function UrlPurchase(ByVal lang As String) As String
            Return CommProduct.ScreenRecorderPro.UrlPurchase(lang)
        End Function

        ''' <summary>
        ''' This sentence is identical to ScreenRecorderPro.ShareText and
        ''' ScreenRecordingSuite.ShareText, but each class holds its own literal, so the three stay
        ''' alike only if they are edited together.
        ''' </summary>
        Public Shared Function ShareText(ByVal lang As String) As String
            Return "Smart Screen Recorder - Record computer screen, desktop activities and webcam with audio."
        End Function

        ''' <summary>
        ''' This table matches ScreenRecorderPro.UrlForum, so "German" and "Deutsch" get the German
        ''' forum here, unlike ScreenRecordingSuite.UrlForum. It is a separate copy, not a call.
        ''' </summary>
        Public Shared Function UrlForum(ByVal lang As String) As String
            Select Case lang
                Case "German", "Deutsch"
                    Return "http://www.vendor-de.example/forum/bildschirmaufnahme-f4.html"
                Case "French"
                    Return "http://www.vendor-fr.example/forum/capture-decran-pc-f5.html"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/forum/screen-video-capture-f4.html"
            End Select
            Return "http://www.vendor.example/forum/screen-video-capture-f6.html"
        End Function
    End Class

    ''' <summary>
    ''' Name, AdsName and UrlHome each localize all nine key groups, and UrlForum localizes three.
    ''' UrlPurchase is a separate copy of StreamingAudioRecorder's store table.
    ''' </summary>
    Public Class FreeAudioRecorder
        ''' <summary>
        ''' For example, "Dutch" returns the Dutch name with the brand word, "Spanish" returns a
        ''' name with no brand word, and an unlisted key such as "Polish" reaches Case Else with the
        ''' English name.
        ''' </summary>
        Public Shared Function Name(lang As String) As String
            Select Case lang
                Case "German", "Deutsch"
                    Return "Zenvitor Gratis - Audiorekorder"
                Case "French"
                    Return "Zenvitor Enregistreur audio gratuit"
                Case "Italian"
                    Return "Zenvitor Registratore Audio Gratuito"
                Case "PortugueseBrazil", "Portugese"
                    Return "Gravador de Áudio Grátis"
                Case "Spanish"
                    Return "Grabadora de Audio Gratis"
                Case "Japanese"
                    Return "Zenvitor フリー音声録音ソフト"
                Case "ChineseSimplified"
                    Return "Zenvitor免费录音机"
                Case "ChineseTraditional"
                    Return "Zenvitor免費錄音機"
                Case "Dutch", "Nederlands"
                    Return "Zenvitor Gratis Audiorecorder"
                Case Else
                    Return "Zenvitor Free Audio Recorder"

            End Select
        End Function
        ''' <summary>
        ''' Each string is Name without its brand prefix. Where Name has no prefix, as for
        ''' "PortugueseBrazil" and "Spanish", the two methods return identical text.
        ''' </summary>
        Public Shared Function AdsName(lang As String) As String
            ' For example, "Japanese" gives the Japanese ads text, while Name("Japanese") gives
            ' the brand word, a space and the same text. The Chinese Name entries have no space
            ' after the brand, so their ads names are the Name text with only the brand word
            ' removed.
            Select Case lang
                Case "German", "Deutsch"
                    Return "Gratis - Audiorekorder"
                Case "French"
                    Return "Enregistreur audio gratuit"
                Case "Italian"
                    Return "Registratore Audio Gratuito"
                Case "PortugueseBrazil", "Portugese"
                    Return "Gravador de Áudio Grátis"
                Case "Spanish"
                    Return "Grabadora de Audio Gratis"
                Case "Japanese"
                    Return "フリー音声録音ソフト"
                Case "ChineseSimplified"
                    Return "免费录音机"
                Case "ChineseTraditional"
                    Return "免費錄音機"
                Case "Dutch", "Nederlands"
                    Return "Gratis Audiorecorder"
            End Select
            Return "Free Audio Recorder"
        End Function
        ''' <summary>
        ''' Each of the nine key groups has its own regional host and path, and the default is the
        ''' international page for any other key, including Nothing.
        ''' </summary>
        Public Shared Function UrlHome(ByVal lang As String) As String
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/enregistreur-audio-en-ligne"
                Case "German", "Deutsch"
                    Return "http://www.vendor-de.example/online-audio-recorder"
                Case "Italian"
                    Return "http://www.vendor-it.example/registratore-audio-gratuito-online"
                Case "Spanish"
                    Return "http://www.vendor-es.example/grabador-de-audio-gratis"
                Case "PortugueseBrazil", "Portugese"
                    Return "http://www.vendor-br.example/gravador-de-audio-online-gratis"
                Case "Dutch", "Nederlands"
                    Return "http://www.vendor-nl.example/gratis-online-audio-recorder"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/free-audio-recorder-online"
                Case "ChineseSimplified"
                    Return "http://www.vendor-hk.example/free-audio-recorder-online"
                Case "ChineseTraditional"
                    Return "http://www.vendor-tw.example/free-audio-recorder-online"
            End Select
            Return "http://www.vendor.example/free-audio-recorder-online"
        End Function
        ''' <summary>
        ''' This table holds the same URLs as StreamingAudioRecorder.UrlPurchase but is a separate
        ''' copy. A change to one does not reach the other.
        ''' </summary>
        Public Shared Function UrlPurchase(ByVal lang As String) As String
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/store/order-streaming-audio-recorder.html"
                Case "German", "Deutsch"
                    Return "http://www.vendor-de.example/store/order-streaming-audio-recorder.html"
                Case "Italian"
                    Return "http://www.vendor-it.example/store/order-streaming-audio-recorder.html"
                Case "Spanish"
                    Return "http://www.vendor-es.example/store/order-streaming-audio-recorder.html"
                Case "PortugueseBrazil", "Portugese"
                    Return "http://www.vendor-br.example/store/order-streaming-audio-recorder.html"
                Case "ChineseSimplified"
                    Return "http://www.vendor-hk.example/store/order-streaming-audio-recorder.html"
                Case "ChineseTraditional"
                    Return "http://www.vendor-tw.example/store/order-streaming-audio-recorder.html"
                Case "Dutch", "Nederlands"
                    Return "http://www.vendor-nl.example/store/order-streaming-audio-recorder.html"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/store/order-streaming-audio-recorder.html"
            End Select
            Return "http://www.vendor.example/store/order-streaming-audio-recorder.html"
        End Function
        ''' <summary>
        ''' The result localizes only through Name. For example, "French" gives the English radio
        ''' sentence ending in the French product name, and "Polish" gives the English name.
        ''' </summary>
        Public Shared Function ShareText(ByVal lang As String) As String
            Return "Listen and record radio with " & CommProduct.FreeAudioRecorder.Name(lang)
        End Function
        ''' <summary>
        ''' Only the German pair, French and Japanese have forums here, and these are audio forums,
        ''' not the screen or video forums used by other classes. For example, "Spanish" gets the
        ''' international audio forum.
        ''' </summary>
        Public Shared Function UrlForum(ByVal lang As String) As String
            Select Case lang
                Case "German", "Deutsch"
                    Return "http://www.vendor-de.example/forum/streaming-sounds-aufnehmen-f7.html"
                Case "French"
                    Return "http://www.vendor-fr.example/forum/telecharger-des-fichiers-audio-f4.html"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/forum/audio-recorder-faq-f6.html"
            End Select
            Return "http://www.vendor.example/forum/audio-recorder-faq-f3.html"
        End Function
    End Class

    ''' <summary>
    ''' This class and YouTubeDownloaderSuite use a different key set from most classes. They accept
    ''' "German" without "Deutsch", and "Portuguese" where the others accept "Portugese", plus
    ''' "Janpanese" as a Japanese alias. So "Deutsch" or "Portugese" passed here gets the English
    ''' name and international pages.
    ''' </summary>
    Public Class FreeYouTubeDownloader
        ''' <summary>
        ''' For example, "Portuguese" returns the Portuguese name, "Portugese" reaches Case Else,
        ''' and "Janpanese" returns the same Japanese name as "Japanese". The Spanish and Portuguese
        ''' names have no brand word, unlike the other localized names here.
        ''' </summary>
        Public Shared Function Name(lang As String) As String
            Select Case lang
                Case "French"
                    Return "Zenvitor Téléchargeur YouTube Gratuit"
                Case "German"
                    Return "Zenvitor YouTube Downloader Kostenlos"
                Case "Italian"
                    Return "ZenviTor Scarica YouTube Gratis"
                Case "Spanish"
                    Return "Downloader para YouTube Gratis"
                Case "PortugueseBrazil", "Portuguese"
                    Return "Downloader para YouTube Grátis"
                Case "Dutch", "Nederlands"
                    Return "Zenvitor Gratis YouTube Downloader"
                Case "Japanese", "Janpanese"
                    Return "Zenvitor Youtube無料ダウンローダ"
                Case "ChineseSimplified"
                    Return "Zenvitor免费YouTube下载精灵"
                Case "ChineseTraditional"
                    Return "Zenvitor免費YouTube下載軟體"
                Case Else
                    Return "Zenvitor Free YouTube Downloader"
            End Select
        End Function

        ''' <summary>
        ''' The French, Portuguese, Spanish, Japanese and both Chinese entries are the same pages
        ''' OnlineVideoDownloader.UrlHome returns for those languages. The German, Italian and Dutch
        ''' entries differ between the two classes, so a home page change here may also need one
        ''' there.
        ''' </summary>
        Public Shared Function UrlHome(ByVal lang As String) As String
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/telechargeur-video-gratuit"
                Case "German"
                    Return "http://www.vendor-de.example/youtube-downloader-kostenlos"
                Case "Italian"
                    Return "http://www.vendor-it.example/downloader-youtube-online-gratuito"
                Case "Spanish"
                    Return "http://www.vendor-es.example/descargador-de-videos-gratis"
                Case "PortugueseBrazil", "Portuguese"
                    Return "http://www.vendor-br.example/programa-online-para-baixar-videos"
                Case "Dutch", "Nederlands"
                    Return "http://www.vendor-nl.example/gratis-youtube-downloader"
                Case "Japanese", "Janpanese"
                    Return "http://www.vendor-jp.example/online-video-downloader"
                Case "ChineseSimplified"
                    Return "http://www.vendor-hk.example/online-video-downloader"
                Case "ChineseTraditional"
                    Return "http://www.vendor-tw.example/online-video-downloader"
            End Select
            Return "http://www.vendor.example/free-youtube-downloader"
        End Function

        ''' <summary>
        ''' Each regional entry differs only in host, and the nine key groups match this class's
        ''' Name and UrlHome. So "Portuguese" localizes all three methods, while "Deutsch" reaches
        ''' the international default in all three.
        ''' </summary>
        Public Shared Function UrlPurchase(ByVal lang As String) As String
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/store/order-youtube-downloader.html"
                Case "German"
                    Return "http://www.vendor-de.example/store/order-youtube-downloader.html"
                Case "Italian"
                    Return "http://www.vendor-it.example/store/order-youtube-downloader.html"
                Case "Spanish"
                    Return "http://www.vendor-es.example/store/order-youtube-downloader.html"
                Case "PortugueseBrazil", "Portuguese"
                    Return "http://www.vendor-br.example/store/order-youtube-downloader.html"
                Case "Dutch", "Nederlands"
                    Return "http://www.vendor-nl.example/store/order-youtube-downloader.html"
                Case "Japanese", "Janpanese"
                    Return "http://www.vendor-jp.example/store/order-youtube-downloader.html"
                Case "ChineseSimplified"
                    Return "http://www.vendor-hk.example/store/order-youtube-downloader.html"
                Case "ChineseTraditional"
                    Return "http://www.vendor-tw.example/store/order-youtube-downloader.html"
            End Select
            Return "http://www.vendor.example/store/order-youtube-downloader.html"
        End Function

        Public Shared Function ShareText(ByVal lang As String) As String
            ' This ignores lang. YouTubeDownloaderSuite returns the same sentence.
            Return "Best YouTube downloader - watch, download, and convert YouTube videos."
        End Function
    End Class

    ''' <summary>
    ''' This class uses the same key set as FreeYouTubeDownloader. "German", "Portuguese" and
    ''' "Janpanese" are accepted where listed, while "Deutsch" and "Portugese" reach the defaults.
    ''' Name and ShareText ignore lang.
    ''' </summary>
    Public Class YouTubeDownloaderSuite
        ''' <summary>
        ''' This name is fixed, so no key, including those this class's UrlPurchase localizes,
        ''' changes it.
        ''' </summary>
        Public Shared Function Name(lang As String) As String
            Return "YouTube Downloader Suite"
        End Function

        ''' <summary>
        ''' There are no French, Japanese or Chinese cases, so those keys get the international page
        ''' even though UrlPurchase localizes them.
        ''' </summary>
        Public Shared Function UrlHome(ByVal lang As String) As String
            ' For example, "PortugueseBrazil" or "Portuguese" returns the Brazilian page, while
            ' "Janpanese" is not listed here and returns the international page, even though
            ' UrlPurchase accepts it.
            Select Case lang
                Case "German"
                    Return "http://www.vendor-de.example/youtube-downloader-suite"
                Case "Italian"
                    Return "http://www.vendor-it.example/youtube-downloader"
                Case "Spanish"
                    Return "http://www.vendor-es.example/descargador-de-youtube"
                Case "PortugueseBrazil", "Portuguese"
                    Return "http://www.vendor-br.example/youtube-downloader"
                Case "Dutch", "Nederlands"
                    Return "http://www.vendor-nl.example/youtube-downloader"
            End Select
            Return "http://www.vendor.example/youtube-downloader-suite.html"
        End Function

        ''' <summary>
        ''' This table is identical to FreeYouTubeDownloader.UrlPurchase, so both products share one
        ''' order page per language.
        ''' </summary>
        Public Shared Function UrlPurchase(ByVal lang As String) As String
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/store/order-youtube-downloader.html"
                Case "German"
                    Return "http://www.vendor-de.example/store/order-youtube-downloader.html"
                Case "Italian"
                    Return "http://www.vendor-it.example/store/order-youtube-downloader.html"
                Case "Spanish"
                    Return "http://www.vendor-es.example/store/order-youtube-downloader.html"
                Case "PortugueseBrazil", "Portuguese"
                    Return "http://www.vendor-br.example/store/order-youtube-downloader.html"
                Case "Dutch", "Nederlands"
                    Return "http://www.vendor-nl.example/store/order-youtube-downloader.html"
                Case "Japanese", "Janpanese"
                    Return "http://www.vendor-jp.example/store/order-youtube-downloader.html"
                Case "ChineseSimplified"
                    Return "http://www.vendor-hk.example/store/order-youtube-downloader.html"
                Case "ChineseTraditional"
                    Return "http://www.vendor-tw.example/store/order-youtube-downloader.html"
            End Select
            Return "http://www.vendor.example/store/order-youtube-downloader.html"
        End Function

        ''' <summary>
        ''' This is the same literal as FreeYouTubeDownloader.ShareText, held separately, so both
        ''' must be edited together to stay alike.
        ''' </summary>
        Public Shared Function ShareText(ByVal lang As String) As String
            Return "Best YouTube downloader - watch, download, and convert YouTube videos."
        End Function
    End Class

    ''' <summary>
    ''' This class has only Name and UrlHome. "Polish" localizes the name, but UrlHome has no Polish
    ''' case and returns the international page.
    ''' </summary>
    Public Class OnlineVideoConverter
        ''' <summary>
        ''' This is the only Name in the file with a "Polish" case. The table uses the common key
        ''' set, so "Portugese" matches and "Portuguese" reaches Case Else with the English name.
        ''' </summary>
        Public Shared Function Name(lang As String) As String
            Select Case lang
                Case "German", "Deutsch"
                    Return "Video Konverter"
                Case "French"
                    Return "Convertisseur Vidéo"
                Case "Italian"
                    Return "Convertitore Video"
                Case "PortugueseBrazil", "Portugese"
                    Return "Conversor de Vídeo"
                Case "Spanish"
                    Return "Convertidor de Video"
                Case "Japanese"
                    Return "ビデオ転換ツール"
                Case "ChineseSimplified"
                    Return "视频转换器"
                Case "ChineseTraditional"
                    Return "影片轉檔器"
                Case "Dutch", "Nederlands"
                    Return "Video-converter"
                Case "Polish"
                    Return "Konwerter Video"
                Case Else
                    Return "Video Converter"
            End Select
        End Function

        ''' <summary>
        ''' Nine key groups are listed, each with its own host and path. For example, "Nederlands"
        ''' returns the Dutch page, and "Polish" returns the international page.
        ''' </summary>
        Public Shared Function UrlHome(ByVal lang As String) As String
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/convertisseur-video-en-ligne"
                Case "German", "Deutsch"
                    Return "http://www.vendor-de.example/online-video-konverter-kostenlos"
                Case "Italian"
                    Return "http://www.vendor-it.example/convertitore-video-gratuito"
                Case "Spanish"
                    Return "http://www.vendor-es.example/convertidor-de-video-gratis"
                Case "PortugueseBrazil", "Portugese"
                    Return "http://www.vendor-br.example/conversor-de-video-gratis"
                Case "Dutch", "Nederlands"
                    Return "http://www.vendor-nl.example/gratis-online-video-audio-converter"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/free-online-video-converter"
                Case "ChineseSimplified"
                    Return "http://www.vendor-hk.example/free-online-video-converter"
                Case "ChineseTraditional"
                    Return "http://www.vendor-tw.example/free-online-video-converter"
            End Select
            Return "http://www.vendor.example/free-online-video-converter"
        End Function
    End Class

    ''' <summary>
    ''' This class has only Name and UrlHome. Several home pages here, including French, Spanish,
    ''' Portuguese, Japanese and both Chinese, are the same URLs FreeYouTubeDownloader.UrlHome uses.
    ''' </summary>
    Public Class OnlineVideoDownloader
        ''' <summary>
        ''' This table uses the common key set with "Deutsch" and "Portugese", unlike
        ''' FreeYouTubeDownloader. For example, "Deutsch" returns the German name here but the
        ''' English name from FreeYouTubeDownloader.Name.
        ''' </summary>
        Public Shared Function Name(lang As String) As String
            Select Case lang
                Case "German", "Deutsch"
                    Return "Video Downloader kostenlos"
                Case "French"
                    Return "Téléchargeur Vidéo Gratuit"
                Case "Italian"
                    Return "Video Downloader Gratuito"
                Case "PortugueseBrazil", "Portugese"
                    Return "Baixe vídeos de graça"
                Case "Spanish"
                    Return "Descargar  vídeos  Gratis"
                Case "Japanese"
                    Return "フリービデオダウンロードツール"
                Case "ChineseSimplified"
                    Return "免费视频下载工具"
                Case "ChineseTraditional"
                    Return "免費線上影片下載器"
                Case "Dutch", "Nederlands"
                    Return "Gratis Video downloader"
                Case Else
                    Return "Free Video Downloader"
            End Select
        End Function
        ''' <summary>
        ''' For example, "French" returns the same page as FreeYouTubeDownloader.UrlHome("French"),
        ''' while "German" returns a different German page from the one that method gives. The
        ''' default here is also a different international page.
        ''' </summary>
        Public Shared Function UrlHome(ByVal lang As String) As String
            Select Case lang
                Case "German", "Deutsch"
                    Return "http://www.vendor-de.example/online-video-downloader-kostenlos"
                Case "French"
                    Return "http://www.vendor-fr.example/telechargeur-video-gratuit"
                Case "Italian"
                    Return "http://www.vendor-it.example/video-downloader-online"
                Case "PortugueseBrazil", "Portugese"
                    Return "http://www.vendor-br.example/programa-online-para-baixar-videos"
                Case "Spanish"
                    Return "http://www.vendor-es.example/descargador-de-videos-gratis"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/online-video-downloader"
                Case "ChineseSimplified"
                    Return "http://www.vendor-hk.example/online-video-downloader"
                Case "ChineseTraditional"
                    Return "http://www.vendor-tw.example/online-video-downloader"
                Case "Dutch", "Nederlands"
                    Return "http://www.vendor-nl.example/gratis-video-downloader"
            End Select
            Return "http://www.vendor.example/online-video-downloader"
        End Function
    End Class

    ''' <summary>
    ''' This class has only Name and UrlHome, and both use the common key set with "Deutsch" and
    ''' "Portugese".
    ''' </summary>
    Public Class VideoEditor
        ''' <summary>
        ''' For example, "Italian" returns the same text as Case Else, so Italian and unlisted keys
        ''' show the same name. "Nederlands" returns the Dutch entry, which carries the brand word.
        ''' </summary>
        Public Shared Function Name(ByVal lang As String) As String
            Select Case lang
                Case "French"
                    Return "L'éditeur vidéo Pro"
                Case "German", "Deutsch"
                    Return "Videobearbeitung Pro"
                Case "Italian"
                    Return "Video Editor Pro"
                Case "Spanish"
                    Return "Editor de Video Pro"
                Case "PortugueseBrazil", "Portugese"
                    Return "Editor de Vídeo Pro"
                Case "ChineseSimplified"
                    Return "视频编辑器高级版本"
                Case "ChineseTraditional"
                    Return "視頻編輯器高級版本"
                Case "Japanese"
                    Return "Zenvitor動画編集ソフト"
                Case "Dutch", "Nederlands"
                    Return "Zenvitor Video Editor"
                Case Else
                    Return "Video Editor Pro"
            End Select
        End Function
        ''' <summary>
        ''' For example, "Japanese" returns its regional page, "Dutch" returns the Dutch page, and
        ''' "ChineseTraditional" returns the same page as an unlisted key.
        ''' </summary>
        Public Shared Function UrlHome(ByVal lang As String) As String
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/editer-Video"
                Case "German", "Deutsch"
                    Return "http://www.vendor-de.example/video-bearbeiten"
                Case "Italian"
                    Return "http://www.vendor-it.example/modifica-video"
                Case "Spanish"
                    Return "http://www.vendor-es.example/editar-video"
                Case "PortugueseBrazil", "Portugese"
                    Return "http://www.vendor-br.example/editar-video"
                Case "Dutch", "Nederlands"
                    Return "http://www.vendor-nl.example/video-editor"
                ' Both Chinese keys return the same page as the default.
                Case "ChineseSimplified", "ChineseTraditional"
                    Return "http://www.vendor.example/edit-video"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/video-editor"
            End Select
            Return "http://www.vendor.example/edit-video"
        End Function
    End Class

    ''' <summary>
    ''' This class has only Name and UrlHome. Name localizes all nine key groups, while UrlHome
    ''' localizes seven.
    ''' </summary>
    Public Class DVDCreator
        ''' <summary>
        ''' Most entries here are a phrase without the brand word, but the Dutch and Japanese
        ''' entries carry it. For example, "Spanish" returns the Spanish phrase, and "Polish"
        ''' reaches Case Else with the English phrase.
        ''' </summary>
        Public Shared Function Name(lang As String) As String
            Select Case lang
                Case "French"
                    Return "Graver des vidéos sur DVD"
                Case "German", "Deutsch"
                    Return "Brenne Videos auf DVD"
                Case "Italian"
                    Return "Masterizzare video su DVD"
                Case "Spanish"
                    Return "Grabar videos en DVD"
                Case "PortugueseBrazil", "Portugese"
                    Return "Gravar vídeos em DVD"
                Case "ChineseSimplified"
                    Return "刻录视频到DVD"
                Case "ChineseTraditional"
                    Return "刻錄視頻到DVD"
                Case "Dutch", "Nederlands"
                    Return "Zenvitor DVD-brander"
                Case "Japanese"
                    Return "Zenvitor DVDメーカー"
                Case Else
                    Return "Burn Video to DVD"
            End Select
        End Function

        ''' <summary>
        ''' There are no Chinese cases, so both Chinese keys get the international page while Name
        ''' still localizes them.
        ''' </summary>
        Public Shared Function UrlHome(ByVal lang As String) As String
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/createur-de-dvd"
                Case "German", "Deutsch"
                    Return "http://www.vendor-de.example/dvd-creator"
                Case "Italian"
                    Return "http://www.vendor-it.example/creatore-dvd"
                Case "Spanish"
                    Return "http://www.vendor-es.example/creador-de-dvd"
                Case "PortugueseBrazil", "Portugese"
                    Return "http://www.vendor-br.example/criador-de-dvd"
                Case "Dutch", "Nederlands"
                    Return "http://www.vendor-nl.example/dvd-brander"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/dvd-creator"
            End Select
            Return "http://www.vendor.example/dvd-creator"
        End Function
    End Class
    ''' <summary>
    ''' Name, AdsName and UrlHome all localize the common nine key groups under their long keys.
    ''' Only Name also accepts the short keys and extra languages.
    ''' </summary>
    Public Class FreeScreenCapture
        ''' <summary>
        ''' Besides the long keys, this Name also accepts the short keys listed beside them. AdsName
        ''' and UrlHome accept only the long keys, so "fr", for example, gives the French name but
        ''' the English ads name and the international home page.
        ''' </summary>
        Public Shared Function Name(lang As String) As String
            Select Case lang
                Case "French", "fr"
                    Return "Zenvitor Capture d'écran Gratuit"
                Case "German", "Deutsch", "de"
                    Return "Zenvitor Kostenloser Screen Capture"
                Case "Italian", "it"
                    Return "Zenvitor Istantanea Schermo Gratis"
                Case "Spanish", "es"
                    Return "Captura de Pantalla Gratis de Zenvitor"
                Case "PortugueseBrazil", "Portugese", "pt"
                    Return "Captura de tela grátis da Zenvitor"
                ' The short keys for the two Chinese branches are "hk" and "tw". A value such as
                ' "zh" matches no Case here and reaches the default.
                Case "ChineseSimplified", "hk"
                    Return "Zenvitor 免费截屏王"
                Case "ChineseTraditional", "tw"
                    Return "Zenvitor 免费螢幕擷取王"
                Case "Dutch", "Nederlands", "nl"
                    Return "Zenvitor Gratis Schermopname"
                Case "Japanese", "jp"
                    Return "Zenvitor画面キャプチャ無料"
                ' The branches from here to Case Else all return the default text. The keys only
                ' mark languages without a translation yet.
                Case "Turkish", "tr"
                    Return "Zenvitor Free Screen Capture"
                Case "Swedish", "se"
                    Return "Zenvitor Free Screen Capture"
                Case "Polish", "pl"
                    Return "Zenvitor Free Screen Capture"
                Case "Norwegian", "no"
                    Return "Zenvitor Free Screen Capture"
                Case "Hungarian", "hu"
                    Return "Zenvitor Free Screen Capture"
                Case "Czech", "cz"
                    Return "Zenvitor Free Screen Capture"
                Case "Danish", "dk"
                    Return "Zenvitor Free Screen Capture"
                Case "Finnish", "fi"
                    Return "Zenvitor Free Screen Capture"
                Case Else
                    Return "Zenvitor Free Screen Capture"
            End Select
        End Function
        ''' <summary>
        ''' For example, "Italian" returns the Italian ads text, while "it" reaches Case Else
        ''' because only Name accepts short keys. Each localized entry equals the Name entry with
        ''' the brand word and any following space removed.
        ''' </summary>
        Public Shared Function AdsName(lang As String) As String
            Select Case lang
                Case "French"
                    Return "Capture d'écran Gratuit"
                Case "German", "Deutsch"
                    Return "Kostenloser Screen Capture"
                Case "Italian"
                    Return "Istantanea Schermo Gratis"
                Case "Spanish"
                    Return "Captura de Pantalla Gratis"
                Case "PortugueseBrazil", "Portugese"
                    Return "Captura de tela grátis"
                Case "ChineseSimplified"
                    Return "免费截屏王"
                Case "ChineseTraditional"
                    Return "免费螢幕擷取王"
                Case "Dutch", "Nederlands"
                    Return "Gratis Schermopname"
                Case "Japanese"
                    Return "画面キャプチャ無料"
                Case Else
                    Return "Free Screen Capture"
            End Select
        End Function
        ''' <summary>
        ''' Nine key groups are listed with their own hosts and paths. For example, "Nederlands"
        ''' returns the Dutch page, and "nl" or "Turkish" returns the international page.
        ''' </summary>
        Public Shared Function UrlHome(ByVal lang As String) As String
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/capture-decran-gratuit"
                Case "German", "Deutsch"
                    Return "http://www.vendor-de.example/kostenloser-screen-capture"
                Case "Italian"
                    Return "http://www.vendor-it.example/istantanea-schermo-gratis"
                Case "Spanish"
                    Return "http://www.vendor-es.example/captura-de-pantalla-gratis"
                Case "PortugueseBrazil", "Portugese"
                    Return "http://www.vendor-br.example/captura-de-tela-gratis"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/free-screen-capture"
                Case "ChineseSimplified"
                    Return "http://www.vendor-hk.example/free-screen-capture"
                Case "ChineseTraditional"
                    Return "http://www.vendor-tw.example/free-screen-capture"
                Case "Dutch", "Nederlands"
                    Return "http://www.vendor-nl.example/gratis-schermopname"
            End Select
            Return "http://www.vendor.example/free-screen-capture"
        End Function
    End Class
    ''' <summary>
    ''' This class has only Name, and it accepts both long and short keys for seventeen language
    ''' groups.
    ''' </summary>
    Public Class ScreenCapturePro

        ''' <summary>
        ''' This Name also accepts "ja" as well as "jp" for Japanese, which FreeScreenCapture.Name
        ''' does not. Every listed language has its own text here.
        ''' </summary>
        Shared Function Name(lang As String) As String
            ' For example, "ja" and "jp" both return the Japanese name, "Polish" or "pl" returns
            ' the Polish name, and "de", "German" or "Deutsch" returns the same text as Case Else.
            ' Any key not listed, including "Japanese" in lower case under the default Option
            ' Compare Binary, reaches Case Else.
            Select Case lang
                Case "French", "fr"
                    Return "Zenvitor Capture d'écran Pro"
                Case "German", "Deutsch", "de"
                    Return "Zenvitor Screen Capture Pro"
                Case "Italian", "it"
                    Return "Zenvitor Istantanea Schermo Pro"
                Case "Spanish", "es"
                    Return "Captura de Pantalla Pro de Zenvitor"
                Case "PortugueseBrazil", "Portugese", "pt"
                    Return "Captura de Tela Pro da Zenvitor"
                Case "ChineseSimplified", "hk"
                    Return "Zenvitor专业截屏王"
                Case "ChineseTraditional", "tw"
                    Return "Zenvitor專業螢幕擷取王"
                Case "Dutch", "Nederlands", "nl"
                    Return "Zenvitor Schermopname Pro"
                Case "Japanese", "jp", "ja"
                    Return "Zenvitor画面キャプチャプロ"
                Case "Turkish", "tr"
                    Return "Zenvitor Ekran Görüntüsü Alma Pro"
                Case "Swedish", "se"
                    Return "Zenvitor Skärmdump Pro"
                Case "Polish", "pl"
                    Return "Zenvitor Przechwytywanie Ekranu Pro"
                Case "Norwegian", "no"
                    Return "Zenvitor Skjermfangst Pro"
                Case "Hungarian", "hu"
                    Return "Zenvitor Képernyő Rögzítő Pro"
                Case "Czech", "cz"
                    Return "Zenvitor Zachycení Obrazovky Pro"
                Case "Danish", "dk"
                    Return "Zenvitor Skærmbillede Fangst Pro"
                Case "Finnish", "fi"
                    Return "Zenvitor Ruudunkaappaus Pro"
                Case Else
                    Return "Zenvitor Screen Capture Pro"
            End Select
        End Function
    End Class
    Public Class WindowsShutdownAssistant
        ''' <summary>
        ''' This uses the same key set as FreeYouTubeDownloader: "German" only, "Portuguese" and
        ''' "Janpanese". Name and UrlHome below use "Deutsch" and "Portugese" instead. So "Deutsch"
        ''' localizes the name and home page but gets the international store page.
        ''' </summary>
        Public Shared Function UrlPurchase(ByVal lang As String) As String
            ' For example, "Portugese" reaches the international store here, while Name and
            ' UrlHome localize it to Portuguese. "Janpanese" returns the Japanese store here, but
            ' Name and UrlHome do not list that key and return their defaults.
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/store/order-windows-shutdown.html"
                Case "German"
                    Return "http://www.vendor-de.example/store/order-windows-shutdown.html"
                Case "Italian"
                    Return "http://www.vendor-it.example/store/order-windows-shutdown.html"
                Case "Spanish"
                    Return "http://www.vendor-es.example/store/order-windows-shutdown.html"
                Case "PortugueseBrazil", "Portuguese"
                    Return "http://www.vendor-br.example/store/order-windows-shutdown.html"
                Case "Dutch", "Nederlands"
                    Return "http://www.vendor-nl.example/store/order-windows-shutdown.html"
                Case "Japanese", "Janpanese"
                    Return "http://www.vendor-jp.example/store/order-windows-shutdown.html"
                Case "ChineseSimplified"
                    Return "http://www.vendor-hk.example/store/order-windows-shutdown.html"
                Case "ChineseTraditional"
                    Return "http://www.vendor-tw.example/store/order-windows-shutdown.html"
            End Select
            Return "http://www.vendor.example/store/order-windows-shutdown.html"
        End Function
        ''' <summary>
        ''' French and German return the same text as the default.
        ''' </summary>
        Public Shared Function Name(ByVal lang As String) As String
            ' For example, "Deutsch" returns the same text as an unlisted key. "Dutch" returns the
            ' Dutch name, and "Portugese" matches the Portuguese Case.
            Select Case lang
                Case "French"
                    Return "Windows Shutdown Assistant"
                Case "German", "Deutsch"
                    Return "Windows Shutdown Assistant"
                Case "Italian"
                    Return "Assistente all'Arresto di Windows"
                Case "Spanish"
                    Return "Asistente de Apagado de Windows"
                Case "PortugueseBrazil", "Portugese"
                    Return "Assistente do Desligamento do Windows"
                Case "ChineseSimplified"
                    Return "Windows定时关机助手"
                Case "ChineseTraditional"
                    Return "Windows定時關機助手"
                Case "Dutch", "Nederlands"
                    Return "Assistent voor Windows Uitschakelen"
                Case "Japanese"
                    Return "Windowsシャットダウンタイマー"
                Case Else
                    Return "Windows Shutdown Assistant"
            End Select
        End Function

        ''' <summary>
        ''' All nine key groups of the common set are listed, each with its own host and path. For
        ''' example, "Dutch" returns the Dutch page, and "Portuguese" returns the international page
        ''' because only "Portugese" is listed.
        ''' </summary>
        Public Shared Function UrlHome(ByVal lang As String) As String
            Select Case lang
                Case "French"
                    Return "http://www.vendor-fr.example/eteindre-automatiquement-ordinateur.html"
                Case "German", "Deutsch"
                    Return "http://www.vendor-de.example/windows-shutdown-assistant.html"
                Case "Italian"
                    Return "http://www.vendor-it.example/arresto-automatico-windows"
                Case "Spanish"
                    Return "http://www.vendor-es.example/apagar-windows-automaticamente"
                Case "PortugueseBrazil", "Portugese"
                    Return "http://www.vendor-br.example/desligar-Windows-automaticamente"
                Case "ChineseSimplified"
                    Return "http://www.vendor-hk.example/windows-shutdown-assistant.html"
                Case "ChineseTraditional"
                    Return "http://www.vendor-tw.example/windows-shutdown-assistant.html"
                Case "Dutch", "Nederlands"
                    Return "http://www.vendor-nl.example/windows-automatisch-uitschakelen"
                Case "Japanese"
                    Return "http://www.vendor-jp.example/windows-shutdown-assistant.html"
            End Select
            Return "http://www.vendor.example/windows-shutdown-assistant.html"
        End Function
    End Class

    ''' <summary>
    ''' There is no As clause, so the declared return type is Object. Callers get a String at run
    ''' time but must convert it to use it as one.
    ''' </summary>
    Public Shared Function getSupportUrl(ByVal lang As String)
        ' This is a Shared member of CommProduct itself, not of a product class, so callers write
        ' CommProduct.getSupportUrl(lang). It uses the common key set, so "Deutsch" returns the
        ' German support root and "Portuguese" reaches Case Else.
        Select Case lang
            Case "French"
                ' Every listed language returns a folder root ending in "/". The default instead
                ' returns a page, so callers cannot append a path to every result the same way.
                Return "http://www.vendor-fr.example/support/"
            Case "German", "Deutsch"
                Return "http://www.vendor-de.example/support/"
            Case "Italian"
                Return "http://www.vendor-it.example/support/"
            Case "Spanish"
                Return "http://www.vendor-es.example/support/"
            Case "PortugueseBrazil", "Portugese"
                Return "http://www.vendor-br.example/support/"
            Case "Japanese"
                Return "http://www.vendor-jp.example/support/"
            Case "Dutch", "Nederlands"
                Return "http://www.vendor-nl.example/support/"
            Case "ChineseSimplified"
                Return "http://www.vendor-hk.example/support/"
            Case "ChineseTraditional"
                Return "http://www.vendor-tw.example/support/"
            Case Else
                Return "http://www.vendor.example/support/support.html"
        End Select
    End Function

    'This new method returns the new location of the main .xml file names
    Public Shared Function getUpdateUrl(ByVal appName As String, Optional ByVal v2 As Boolean = False) As String
        ' Spaces become hyphens and the result is lower-cased, with "-v2" added before ".xml" when
        ' v2 is True. For example, "Free Audio Recorder" gives
        ' ".../update/free-audio-recorder.xml", or ".../update/free-audio-recorder-v2.xml" with
        ' v2. Replace runs before Trim, so leading or trailing spaces end up as hyphens and Trim
        ' only removes other whitespace. If appName is Nothing, this throws. ToLower follows the
        ' current culture.
        If v2 Then
            ' appName goes into the path as given apart from the space and case changes, with no
            ' URL encoding. So characters such as "/", "?" or "#" in appName change the path or
            ' add a query or fragment. For example, "My App" with v2 True gives the update file
            ' stem "my-app-v2".
            Return "http://support.vendor.example/update/" & appName.Replace(" ", "-").ToLower.Trim & "-v2.xml"
        Else
            ' This branch differs from the one above only in the suffix, so the two stems must be
            ' kept in step if the mapping changes.
            Return "http://support.vendor.example/update/" & appName.Replace(" ", "-").ToLower.Trim & ".xml"
        End If


    End Function

    ''' <summary>
    ''' The name is mapped the same way as in getUpdateUrl, so one app has the same file stem in the
    ''' news and update folders. For example, "Free Audio Recorder" gives
    ''' ".../news/free-audio-recorder.xml".
    ''' </summary>
    Public Shared Function getNewsUrl(ByVal appName As String) As String
        ' There is no v2 switch here, so an app gets one news file whichever update file
        ' getUpdateUrl points it to. As in getUpdateUrl, a Nothing appName throws at Replace, and
        ' no other character is encoded.
        Return "http://support.vendor.example/news/" & appName.Replace(" ", "-").ToLower.Trim & ".xml"
    End Function
End Class
