' Shows update-check results and server-pushed HTML content for one application, keeping all state
' in shared fields. InitAutoUpdate must run first: it stores the settings, attaches the handler
' that receives check results, wires the push browser and renders any cached content. startCheck
' then begins a check whose result comes back through Updater_CheckForUpdateEvent, which raises
' onRegisterVerifyChanged, shows content in the current language (falling back to "en") and caches
' every language as XML. Close links in that content record snooze times in an INI file. Fresh
' server content may also auto-open links and show a popup, each limited by its own seven-day
' timer.
Imports System.IO
Imports System.Xml
Imports System.Text

''' <summary>
''' the latest Auto Updater
''' </summary>
Public Class ZenvitorUpdater
    ''' <summary>
    ''' event fired when check update is complete
    ''' </summary>
    Public Shared Event onRegisterVerifyChanged(ByVal verfiyFromServer As Boolean, ByVal verfiyFromServerIdentifys As String())

    ''' <summary>
    ''' the controll to run the invoke
    ''' </summary>
    Private Shared _delegateControl As Control = Nothing

    ''' <summary>
    ''' the push content web browser result
    ''' </summary>
    Private Shared _pushContentWebbrowser As WebBrowser = Nothing

    ''' <summary>
    ''' name of the app for update
    ''' </summary>
    Private Shared _appName As String = ""
    ''' <summary>
    ''' logo of thte app for update
    ''' </summary>
    Private Shared _appLogo As Drawing.Icon = Nothing
    ''' <summary>
    ''' the push content file path
    ''' </summary>
    Private Shared _filePushAds As String = ""
    ''' <summary>
    ''' close config file path to control the ads show
    ''' </summary>
    Private Shared _fileConfig As String = ""

    ''' <summary>
    ''' current language
    ''' </summary>
    Private Shared _currentLanguage As String = "English"

    ''' <summary>
    ''' language for the latest verion tips
    ''' </summary>
    Private Shared _langLatestVerion As String = "You are using the latest version!"

    ''' <summary>
    ''' Gates all push content: ShowWebbrowserWithHtml hides the browser and the DocumentCompleted
    ''' handler does nothing while this is True.
    ''' </summary>
    Private Shared _IsRegistered As Boolean = False

    ''' <summary>
    ''' Holds the single open popup; PopupAdsWindow refuses to create another until the FormClosed
    ''' handler resets this to Nothing.
    ''' </summary>
    Private Shared adsPopupWindow As Form = Nothing

    ''' <summary>
    ''' Init the auto updater st tup
    ''' </summary>
    ''' <param name="AppName">name of the app to update</param>
    ''' <param name="AppLogo">logo of the app to update</param>
    ''' <param name="AppLanguage">the current language of the app</param>
    ''' <param name="UpdateUrl">url of the update.xml config file</param>
    ''' <param name="UserAppDataPath">the user application data path</param>
    ''' <param name="pushContentWebbrowser">the webbrowser to render push content</param>
    Public Shared Sub InitAutoUpdate(ByVal AppName As String, ByVal AppLogo As Drawing.Icon, ByVal AppLanguage As String, ByVal UpdateUrl As String, ByVal UserAppDataPath As String, ByVal ConfigFile As String, ByVal pushContentWebbrowser As WebBrowser, ByVal LangLatestVerion As String, ByVal Registered As Boolean)
        ' Any exception ends setup silently. Passing Nothing for the browser stops it at the With
        ' block below, after the Updater wiring has already been done.
        Try
            _appName = AppName
            _appLogo = AppLogo
            ' The cache file is named push.html but holds the XML built in
            ' Updater_CheckForUpdateEvent and parsed by ChangePushMultiLangContent.
            _filePushAds = Path.Combine(UserAppDataPath, "push.html")
            _fileConfig = ConfigFile
            _currentLanguage = AppLanguage
            _pushContentWebbrowser = pushContentWebbrowser
            _langLatestVerion = LangLatestVerion
            IsRegistered = Registered

            ' Calling this method twice attaches the handler twice, so every check result would
            ' then be processed twice.
            AddHandler Updater.CheckForUpdateEvent, AddressOf Updater_CheckForUpdateEvent
            Updater.Icon = _appLogo
            Updater.AppCastURL = UpdateUrl

            With _pushContentWebbrowser
                .Visible = False
                ' Tag 0 marks the loaded content as coming from the local cache; only server
                ' content, tagged 1, can trigger the auto-open links and popup in the
                ' DocumentCompleted handler.
                .Tag = 0
                AddHandler .Navigating, AddressOf webBrowserPushContent_Navigating
                AddHandler .DocumentCompleted, AddressOf webBrowserPushContent_DocumentCompleted
            End With

            ' Renders the cached content right away, before any server check has finished.
            ChangePushMultiLangContent()
        Catch ex As Exception
        End Try

    End Sub

    Public Shared Property CurrentLanguage() As String
        Get
            Return _currentLanguage
        End Get
        Set(ByVal value As String)
            ' Re-rendering happens only on a real change, and it reads the cache file again rather
            ' than the last server result.
            If _currentLanguage <> value Then
                _currentLanguage = value
                ChangePushMultiLangContent()
            End If
        End Set
    End Property

    Public Shared Property LangLatestVerion() As String
        Get
            Return _langLatestVerion
        End Get
        Set(ByVal value As String)
            _langLatestVerion = value
        End Set
    End Property

    Public Shared Property IsRegistered() As Boolean
        Get
            Return _IsRegistered
        End Get
        Set(ByVal value As Boolean)
            _IsRegistered = value
        End Set
    End Property

    ''' <summary>
    ''' can show ads with days
    ''' </summary>
    ''' <param name="days">the days to show and close</param>
    ''' <param name="time">last close ads time info</param>
    Private Shared Function can_show(ByVal days As Integer, ByVal time As Date) As Boolean
        ' A time equal to Nothing (Date.MinValue, also left behind by a failed parse) or a days
        ' value of zero or less leaves show at True.
        Dim show = True

        If time <> Nothing Then
            If days > 0 Then
                If days > 0 And time <> Nothing Then
                    ' Seconds of snooze left. With days = 3 and a close two days ago: 259200 -
                    ' 172800 = 86400 > 0, so content stays hidden. Math.Abs also counts a stored
                    ' time in the future as elapsed distance.
                    Dim showAfter = days * 24 * 60 * 60 - Math.Abs(DateDiff(DateInterval.Second, time, Now))

                    If showAfter > 0 Then
                        show = False
                    End If
                End If
            End If
        End If

        Return show
    End Function

    ''' <summary>
    ''' save close normal
    ''' </summary>
    Private Shared Sub save_close_normal_info(ByVal days As Int16)
        ' Days and ClosedTime are read back together by can_show_normal_ads. The time is written
        ' with the current culture format and parsed with the same culture.
        INI.WriteINI("Update", "Days", CStr(CInt(days)), _fileConfig)
        INI.WriteINI("Update", "ClosedTime", Now.ToString, _fileConfig)
    End Sub

    ''' <summary>
    ''' save open url ads close
    ''' </summary>
    Private Shared Sub save_close_openurl_info()
        INI.WriteINI("Update", "OpenUrlTime", Now.ToString, _fileConfig)
    End Sub

    ''' <summary>
    ''' save popup window close info
    ''' </summary>
    Private Shared Sub save_close_popupwindow_info()
        INI.WriteINI("Update", "ClosePopupTime", Now.ToString, _fileConfig)
    End Sub

    ''' <summary>
    ''' can show normal ads
    ''' </summary>
    Private Shared Function can_show_normal_ads() As Boolean
        Try
            Dim days As String = INI.GetINI("Update", "Days", "0", _fileConfig)
            Dim daysint As Int32 = 0
            ' A value that fails to parse, including one outside the Int16 range, leaves 0, and
            ' can_show then allows showing.
            Int16.TryParse(days, daysint)
            Dim timeStr As String = INI.GetINI("Update", "ClosedTime", "", _fileConfig)
            Dim time As New Date

            ' An empty or unparsable ClosedTime leaves the default Date, which means nothing has
            ' been closed yet.
            If timeStr <> "" Then
                Date.TryParse(timeStr, time)
            End If

            ' Any INI read failure falls to the Catch below and allows showing.
            Return can_show(daysint, time)
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' can show open url ads
    ''' </summary>
    Private Shared Function can_open_url_ads() As Boolean
        Try
            ' Auto-opening links is fixed to once per seven days, counted from the last time a
            ' link was opened.
            Dim days As Integer = 7
            Dim timeStr As String = INI.GetINI("Update", "OpenUrlTime", "", _fileConfig)
            Dim time As New Date

            If timeStr <> "" Then
                Date.TryParse(timeStr, time)
            End If

            Return can_show(days, time)
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' can show popup window ads
    ''' </summary>
    Private Shared Function can_popup_window_ads() As Boolean
        Try
            ' The popup is fixed to once per seven days, counted from ClosePopupTime. That time is
            ' written when popup content finishes loading, not when the window is closed.
            Dim days As Integer = 7
            Dim timeStr As String = INI.GetINI("Update", "ClosePopupTime", "", _fileConfig)
            Dim time As New Date()

            If timeStr <> "" Then
                Date.TryParse(timeStr, time)
            End If

            Return can_show(days, time)
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' web browser ads navigating
    ''' </summary>
    Private Shared Sub webBrowserPushContent_Navigating(ByVal sender As Object, ByVal e As WebBrowserNavigatingEventArgs)
        Try
            Dim url As String = e.Url.ToString

            ' Setting DocumentText first navigates to about:blank, so that URL must pass or the
            ' push content never loads.
            If url <> "about:blank" Then
                Select Case url
                    ' The about:cmd_* URLs are commands placed in the push HTML. Plain close only
                    ' hides the browser until the next render, while the timed variants store a
                    ' snooze in days.
                    Case "about:cmd_close"
                        _pushContentWebbrowser.Visible = False
                    Case "about:cmd_close_one_day"
                        _pushContentWebbrowser.Visible = False
                        save_close_normal_info(1)
                    Case "about:cmd_close_three_day"
                        _pushContentWebbrowser.Visible = False
                        save_close_normal_info(3)
                    Case "about:cmd_close_week"
                        _pushContentWebbrowser.Visible = False
                        save_close_normal_info(7)
                    Case "about:cmd_close_month"
                        _pushContentWebbrowser.Visible = False
                        save_close_normal_info(30)
                    ' Any other link is handed to Utils.Open only if IsWebUrl accepts it; every
                    ' other scheme is dropped.
                    Case Else
                        If IsWebUrl(e.Url.ToString()) Then
                            Utils.Open(e.Url.ToString())
                        End If
                End Select

                ' Every non-blank navigation is cancelled, so the embedded browser never leaves
                ' the push content.
                e.Cancel = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' web browser document completed, do the auto open, show popup window
    ''' </summary>
    Private Shared Sub webBrowserPushContent_DocumentCompleted(ByVal sender As Object, ByVal e As WebBrowserDocumentCompletedEventArgs)
        Try
            If Not IsRegistered Then
                'check if is registered yet
                If _pushContentWebbrowser.Visible Then
                    ' Tag is 1 only after Updater_CheckForUpdateEvent loaded server content.
                    ' Cached content shown at start-up, with Tag still 0, skips auto-open and
                    ' popup.
                    If _pushContentWebbrowser.Tag <> 0 Then
                        ' The seven-day check runs once before the loop, so every marked link on
                        ' the page opens in the same pass, and each one rewrites OpenUrlTime.
                        If can_open_url_ads() Then
                            'handle url 
                            Dim links As HtmlElementCollection = _pushContentWebbrowser.Document.GetElementsByTagName("a")

                            For Each link As HtmlElement In links
                                If (Not link.GetAttribute("force_auto_open") Is Nothing) Then
                                    Dim isAutoOpen As Boolean = link.GetAttribute("force_auto_open").ToLower = "yes"

                                    If isAutoOpen Then
                                        Dim href As String = link.GetAttribute("href")
                                        If IsWebUrl(href) Then
                                            Utils.Open(href)
                                            save_close_openurl_info()
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        'handle populate window
                        If can_popup_window_ads() Then
                            Dim BodyElement As HtmlElement = _pushContentWebbrowser.Document.Body

                            If BodyElement IsNot Nothing Then
                                ' The popup is described by attributes on the body element:
                                ' popup_window set to "yes" enables it, and width, height and data
                                ' give its size and source.
                                Dim isShow As Boolean = BodyElement.GetAttribute("popup_window").ToLower = "yes"
                                Dim popup_window_width = BodyElement.GetAttribute("popup_window_width")
                                Dim popup_window_data = BodyElement.GetAttribute("popup_window_data")
                                Dim popup_window_height = BodyElement.GetAttribute("popup_window_height")

                                If isShow Then
                                    Dim adsData As String = ""
                                    Dim isUrl As Boolean = False

                                    ' "self" reuses the push page's own HTML; any other value is
                                    ' loaded as a URL.
                                    If popup_window_data = "self" Then
                                        adsData = _pushContentWebbrowser.DocumentText
                                        isUrl = False
                                    Else
                                        adsData = popup_window_data
                                        isUrl = True
                                    End If

                                    ' Empty or non-numeric sizes, or values above Int16 range,
                                    ' make CType throw. The outer Catch then swallows it and no
                                    ' popup appears.
                                    PopupAdsWindow(adsData, isUrl, CType(popup_window_width, Int16), CType(popup_window_height, Int16))
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Popup ads window
    ''' </summary>
    ''' <param name="data">the data to show</param>
    ''' <param name="isUrl">the data is from server url or html value</param>
    ''' <param name="width">the window width</param>
    ''' <param name="height">window height</param>
    Private Shared Sub PopupAdsWindow(ByVal data As String, ByVal isUrl As Boolean, ByVal width As Int16, ByVal height As Int16)
        Try
            ' Empty data or a zero or negative size produces no window.
            If data <> "" AndAlso width > 0 AndAlso height > 0 Then
                ' Only one popup exists at a time. Requests are ignored while adsPopupWindow
                ' is set; closing it clears it.
                If Not adsPopupWindow Is Nothing Then
                    Exit Sub
                End If

                'create a new form for ads
                adsPopupWindow = New Form()
                With adsPopupWindow
                    .Text = _appName
                    .Icon = _appLogo
                    .ShowInTaskbar = False
                    ' Ten pixels are added to each dimension so the requested content area fits
                    ' inside the window border.
                    .Size = New Size(width + 10, height + 10)
                    .StartPosition = FormStartPosition.Manual
                    .TopMost = True
                    ' The window stays invisible until webBrowserAds_DocumentCompleted sets
                    ' Opacity to 1, so an empty frame is never seen while content loads.
                    .Opacity = 0
                    AddHandler .FormClosed, Sub() adsPopupWindow = Nothing
                    AddHandler .Shown, Sub()
                                           ' Places the window at the bottom-right of the primary
                                           ' screen's working area once its final size is known.
                                           adsPopupWindow.Location = New System.Drawing.Point(My.Computer.Screen.WorkingArea.Width - adsPopupWindow.Width, My.Computer.Screen.WorkingArea.Height - adsPopupWindow.Height)
                                       End Sub
                End With

                'create a browser
                Dim adsBrowser As New WebBrowser()
                With adsBrowser
                    .Dock = DockStyle.Fill
                    .ScrollBarsEnabled = False
                    .ScriptErrorsSuppressed = True
                    .IsWebBrowserContextMenuEnabled = False
                    AddHandler .DocumentCompleted, AddressOf webBrowserAds_DocumentCompleted
                    AddHandler .Navigating, AddressOf webBrowserAds_Navigating
                End With

                'show the ads
                adsPopupWindow.Controls.Add(adsBrowser)
                ' The form is shown before content is assigned. Its browser fills the client area
                ' through Dock = Fill.
                adsPopupWindow.Show()

                'set data for ads
                If isUrl Then
                    adsBrowser.Navigate(data)
                Else
                    adsBrowser.DocumentText = data
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' ads web browser document completed
    ''' </summary>
    Private Shared Sub webBrowserAds_DocumentCompleted(ByVal sender As Object, ByVal e As WebBrowserDocumentCompletedEventArgs)
        Try
            ' Also records ClosePopupTime, which starts the seven-day wait checked by
            ' can_popup_window_ads.
            adsPopupWindow.Opacity = 1
            save_close_popupwindow_info()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' web browser ads navgating
    ''' </summary>
    Private Shared Sub webBrowserAds_Navigating(ByVal sender As Object, ByVal e As WebBrowserNavigatingEventArgs)
        Try
            Dim url As String = e.Url.ToString

            ' Navigation to about:blank or to the page's own current URL goes ahead. Anything else
            ' is cancelled, and http or https links are passed to Utils.Open. If an exception
            ' occurs first, the navigation is not cancelled.
            If url <> "about:blank" AndAlso url <> sender.Document.Url.ToString Then
                If IsWebUrl(e.Url.ToString()) Then
                    Utils.Open(e.Url.ToString())
                End If
                e.Cancel = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' check if the url is an absolute http or https address
    ''' </summary>
    Private Shared Function IsWebUrl(ByVal url As String) As Boolean
        Dim target As Uri = Nothing
        ' Rejects relative paths such as "page.html" and schemes such as file: or javascript:, so
        ' only absolute http and https addresses are opened.
        Return Uri.TryCreate(url, UriKind.Absolute, target) AndAlso (target.Scheme = Uri.UriSchemeHttp OrElse target.Scheme = Uri.UriSchemeHttps)
    End Function

    ''' <summary>
    ''' check if current is a update
    ''' </summary>
    Public Shared Sub startCheck(ByVal isAutoCheck As Boolean, ByVal delegateControl As Control, Optional ByVal ignorRemindLater As Boolean = True)
        Try
            ' The control is replaced even while a check is running; the result callback uses
            ' whichever control was stored last.
            _delegateControl = delegateControl
            Updater.OwnerWindow = delegateControl

            ' A request made while a check is already running is ignored, along with its
            ' isAutoCheck and ignorRemindLater values.
            If Not Updater.IsChecking Then
                Updater.IsAutoCheck = isAutoCheck
                Updater.Start(ignorRemindLater)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' auto updater check update event
    ''' </summary>
    ''' <param name="args">check result</param>
    Private Shared Sub Updater_CheckForUpdateEvent(ByVal args As UpdateInfo)
        Try
            ' A Nothing result means the check failed; it skips to the error message below, which
            ' appears only for manual checks.
            If args IsNot Nothing Then
                ' Subscribers get the license-verification flags before any push content is
                ' handled.
                RaiseEvent onRegisterVerifyChanged(args.NeedCheckLicenseFromServer, args.NeedCheckLicenseFromServerIdentifys)

                If args.PushContents.Count > 0 AndAlso _pushContentWebbrowser IsNot Nothing Then
                    ' Invoke runs the rendering and the cache write on the browser's UI thread.
                    _pushContentWebbrowser.Invoke(Sub()
                                                      Dim lang As String = CommLanguage.getLangCode(_currentLanguage)
                                                      Dim langContent As String = ""
                                                      Dim hasValue As Boolean = args.PushContents.TryGetValue(lang, langContent)

                                                      ' Falls back to "en" when the current language code
                                                      ' is missing or maps to empty text. If both are
                                                      ' empty, nothing is shown and the existing cache is
                                                      ' kept.
                                                      If langContent = "" OrElse Not hasValue Then
                                                          hasValue = args.PushContents.TryGetValue("en", langContent)
                                                      End If

                                                      If langContent <> "" Then
                                                          ' Marks the content as fresh from the server, which
                                                          ' lets the DocumentCompleted handler run auto-open
                                                          ' and popup logic.
                                                          _pushContentWebbrowser.Tag = 1
                                                          ShowWebbrowserWithHtml(langContent, args.PushContentHeight)

                                                          'write ads to folder
                                                          Dim builder As New StringBuilder()

                                                          ' Cache format: root pushHtml with a height
                                                          ' attribute and one child per language code holding
                                                          ' HTML in CDATA. ChangePushMultiLangContent reads it.
                                                          ' Keys must be valid XML names and values must not
                                                          ' contain "]]>", or the cache will not load.
                                                          builder.Append(String.Format("<?xml version=""1.0"" encoding=""utf-8""?><pushHtml height=""{0}"">", args.PushContentHeight))

                                                          ' All languages are cached, not just the current
                                                          ' one, so a later CurrentLanguage change can switch
                                                          ' content without a new check.
                                                          For Each keyValue As KeyValuePair(Of String, String) In args.PushContents
                                                              builder.Append(String.Format("<{0}><![CDATA[{1}]]></{0}>", keyValue.Key, keyValue.Value))
                                                          Next

                                                          builder.Append("</pushHtml>")

                                                          'write the push content to local file
                                                          File.WriteAllText(_filePushAds, builder.ToString, Encoding.UTF8)
                                                      End If
                                                  End Sub)
                Else
                    ' When no push content arrives, the cache is emptied, so
                    ' ChangePushMultiLangContent shows nothing on the next start.
                    IO.File.WriteAllText(_filePushAds, "", Encoding.UTF8)
                    _pushContentWebbrowser.Visible = False
                End If

                ' The "latest version" message appears only for manual checks that found no
                ' update.
                If (Not Updater.IsAutoCheck AndAlso Not args.IsUpdateAvailable) Then
                    _delegateControl.Invoke(Sub()
                                                MsgBox(_langLatestVerion, MsgBoxStyle.Information, _appName)
                                            End Sub)
                End If

                Exit Sub
            End If

            If (Not Updater.IsAutoCheck) Then
                _delegateControl.Invoke(Sub()
                                            MsgBox("There is a problem reaching update server please check your internet connection and try again later.", MsgBoxStyle.Critical, _appName)
                                        End Sub)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' change the push webbrowser content
    ''' </summary>
    Private Shared Sub ChangePushMultiLangContent()
        Try
            ' Reads the cache written by Updater_CheckForUpdateEvent; a missing or blank file
            ' leaves the browser unchanged.
            If _pushContentWebbrowser IsNot Nothing AndAlso File.Exists(_filePushAds) Then
                Dim pushXmlContent As String = File.ReadAllText(_filePushAds, Encoding.UTF8).Trim

                If pushXmlContent <> "" Then
                    Dim pushFinalContent As String = ""
                    Dim langCode As String = CommLanguage.getLangCode(_currentLanguage)
                    Dim xmlDoc As New XmlDocument()
                    ' With no resolver, loading the XML does not fetch external resources such as
                    ' DTDs.
                    xmlDoc.XmlResolver = Nothing

                    xmlDoc.Load(Utils.GetStreamFromString(pushXmlContent))

                    ' If the pushHtml root is missing, rootNode is Nothing. The next line then
                    ' throws, and the Catch leaves the browser unchanged.
                    Dim rootNode As XmlNode = xmlDoc.SelectSingleNode("/pushHtml")
                    Dim langNodes As XmlNodeList = rootNode.ChildNodes
                    Dim mainHeight As Integer = 0

                    If rootNode.Attributes("height") IsNot Nothing Then
                        ' A missing height leaves 0, which ShowWebbrowserWithHtml treats as
                        ' keeping the browser's current height.
                        mainHeight = CType(rootNode.Attributes("height").Value, Integer)
                    End If

                    'get current language content
                    For Each node As XmlNode In langNodes
                        ' Language codes match element names case-insensitively, and the first
                        ' matching element wins.
                        If langCode.ToLower = node.Name.ToLower Then
                            pushFinalContent = node.InnerText

                            Exit For
                        End If
                    Next

                    'not getting any content, get english 
                    If pushFinalContent Is Nothing OrElse pushFinalContent = "" Then
                        langCode = "en"

                        For Each node As XmlNode In langNodes
                            If langCode.ToLower = node.Name.ToLower Then
                                pushFinalContent = node.InnerText

                                Exit For
                            End If
                        Next
                    End If

                    'show the ads
                    ShowWebbrowserWithHtml(pushFinalContent, mainHeight)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' show webbrowser with html
    ''' </summary>
    Private Shared Sub ShowWebbrowserWithHtml(ByVal html As String, ByVal height As Integer)
        Try
            ' Checks run in order: the normal snooze first, then registration, then whether a
            ' browser exists. Both the snooze and registration result in hiding the browser.
            If can_show_normal_ads() Then
                If Not IsRegistered Then

                    'set push ads webbrowser
                    If _pushContentWebbrowser IsNot Nothing Then
                        If html <> "" Then
                            ' A height of 0 or less keeps the browser's current height.
                            If height > 0 Then
                                _pushContentWebbrowser.Height = height
                            End If

                            ' Assigning DocumentText triggers webBrowserPushContent_Navigating
                            ' with about:blank, then DocumentCompleted, where the Tag and
                            ' seven-day checks apply.
                            _pushContentWebbrowser.DocumentText = html
                            _pushContentWebbrowser.Visible = True
                        Else
                            _pushContentWebbrowser.Visible = False
                        End If

                        Exit Sub
                    End If
                Else
                    _pushContentWebbrowser.Visible = False
                End If

                Exit Sub
            End If

            ' Reached only while a normal snooze is active. A Nothing browser would throw here,
            ' and the Catch swallows it.
            _pushContentWebbrowser.Visible = False
        Catch ex As Exception

        End Try
    End Sub
End Class
