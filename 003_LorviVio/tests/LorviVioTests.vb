Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' These tests share a local server and a browser control on one UI thread with static updater
''' state, so they run one at a time.
''' </summary>
Public Class LorviVioTests
    ''' <summary>
    ''' A fresh folder per test instance keeps INI and push cache files from other tests out of the
    ''' way.
    ''' </summary>
    Private ReadOnly m_Folder As String = Path.Combine(Path.GetTempPath(), "LorviVioTests-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(m_Folder)
    End Sub

    <Fact>
    Public Sub ProductAndLanguageTables()
        Assert.StartsWith("Grabadora de Audio", CommProduct.AudioRecorderPro.Name("Spanish"))
        Assert.Equal("http://support.vendor.example/update/free-audio-recorder-v2.xml", CommProduct.getUpdateUrl("Free Audio Recorder", True))
        Assert.Equal("http://support.vendor.example/news/free-audio-recorder.xml", CommProduct.getNewsUrl("Free Audio Recorder"))
        Assert.Equal("http://www.vendor-fr.example/support/", CommProduct.getSupportUrl("French"))
        Assert.Contains("AFFILIATE=42&", CommProduct.VideoDownloadCapture.UrlPurchase("English", "5", "42", "site"))
        Assert.Equal("fr", CommLanguage.getLangCode("French"))
        ' A language without a code gives "" rather than failing.
        Assert.Equal("", CommLanguage.getLangCode("Polish"))
        ' Language names match without regard to case, and an unknown name gives an empty list.
        Assert.Equal(6, CommLanguage.PurchaseBenefits.getLang("GERMAN").Count)
        Assert.Empty(CommLanguage.PurchaseBenefits.getLang("Klingon"))
        Assert.Equal("Foro", CommLanguage.Langs.langOnlineForum("Italian"))
        Dim encoded As String = CommTools.SimpleEncrypt.StringEncoding("Pass word")
        ' Only the first five characters are pinned here; the round trip below covers the whole
        ' text.
        Assert.Equal("Xi{{(", encoded.Substring(0, 5))
        Assert.Equal("Pass word", CommTools.SimpleEncrypt.StringDecoding(encoded))
    End Sub

    <Fact>
    Public Sub ShareMenusGetTheTenTargets()
        Dim menu As New ContextMenuStrip()
        CommShare.LoadShareTo(menu, "My text & more", "http://a.example/?x=1", "French")
        Assert.Equal(10, menu.Items.Count)
        Assert.Equal("Partager sur Facebook", menu.Items(0).ToolTipText)
        ' Share icons are scaled to 24 by 24.
        Assert.Equal(New Drawing.Size(24, 24), menu.Items(1).Image.Size)
        Dim dropDown As New ToolStripDropDownButton()
        ' A drop-down button gets the same targets plus a localized caption of its own.
        CommShare.LoadShareTo(dropDown, "t", "u", "Japanese")
        Assert.Equal("共有", dropDown.Text)
        Assert.Equal("Twitter Facebook で共有します", dropDown.DropDownItems(1).ToolTipText)
        Dim item As New ToolStripMenuItem()
        ' An empty text adds no targets at all.
        CommShare.LoadShareTo(item, "", "u", "English")
        Assert.Equal(0, item.DropDownItems.Count)
        ' The address and the text are both URL-encoded, the text with + for spaces and %26 for &.
        Assert.Equal("https://twitter.com/intent/tweet?url=http%3a%2f%2fa.example%2f%3fx%3d1&text=My+text+%26+more", CommShare.getShare("My text & more", "http://a.example/?x=1")(1).URL)
    End Sub

    <Fact>
    Public Sub EasyHttpSendsGetAndPostAndReportsFailures()
        TestHost.Files("/page") = "hello"
        Dim cookies As New Net.CookieContainer()
        Assert.Equal("hello", EasyHttp.Send(TestHost.Url & "page", cookies, "http://ref.example/"))
        ' The referer argument is sent as the Referer header, and the cookie the server sets lands
        ' in the container.
        Assert.Equal("http://ref.example/", TestHost.LastHeaders("Referer"))
        Assert.Equal(1, cookies.Count)
        ' In this overload the second string is sent as the User-Agent.
        Assert.Equal("hello", EasyHttp.Send(TestHost.Url & "page", "Agent/1"))
        Assert.Equal("Agent/1", TestHost.LastHeaders("User-Agent"))
        TestHost.PostAnswer = "posted"
        Assert.Equal("posted", EasyHttp.Send(TestHost.Url & "form", "a=1&b=2", EasyHttp.HTTPMethod.HTTP_POST))
        SyncLock TestHost.Posts
            Assert.Equal("a=1&b=2", TestHost.Posts.Last())
        End SyncLock
        ' A 404 comes back as text starting with "Exception:", not as a thrown exception.
        Assert.StartsWith("Exception:", EasyHttp.Send(TestHost.Url & "missing"))
    End Sub

    <Fact>
    Public Sub ReportIsPostedAndTrueOnlyOnOk()
        Dim report As New ZenvitorReport("Product", "1.2")
        report.DownloadSuccessUrl_Add("http://x.example/a")
        report.DownloadSuccessUrl_Add("http://x.example/a")
        report.ConvertErrorCount_Add()
        ' StartReport posts the report and is True only when the answer is exactly "ok"; "ok "
        ' below gives False.
        TestHost.PostAnswer = "ok"
        Assert.True(report.StartReport("me@example.org"))
        Dim body As String
        SyncLock TestHost.Posts
            body = TestHost.Posts.Last()
        End SyncLock
        ' After an 8-character prefix the body is Base64 of Base64 text, holding &-separated
        ' fields that are each Base64-encoded.
        Dim fields As String() = Text.Encoding.UTF8.GetString(Convert.FromBase64String(Text.Encoding.UTF8.GetString(Convert.FromBase64String(body.Substring(8))))).Split("&"c)
        ' Fields are found by position: 0 holds the product name and 5 the address given to
        ' StartReport.
        Assert.Equal("Product", Text.Encoding.UTF8.GetString(Convert.FromBase64String(fields(0))))
        Assert.Equal("me@example.org", Text.Encoding.UTF8.GetString(Convert.FromBase64String(fields(5))))
        Assert.Equal("1", Text.Encoding.UTF8.GetString(Convert.FromBase64String(fields(9))))
        TestHost.PostAnswer = "ok "
        Assert.False(report.StartReport(Nothing))
    End Sub

    <Fact>
    Public Sub IniKeysAreReadAndWritten()
        Dim file As String = Path.Combine(m_Folder, "sub", "config.ini")
        ' Before the file exists, the default comes back.
        Assert.Equal("none", INI.GetINI("Update", "Days", "none", file))
        INI.WriteINI("Update", "Days", "3", file)
        ' The same key in another section is a separate value, so [Other] is added at the end.
        INI.WriteINI("Other", "Days", "9", file)
        ' Section and key match without regard to case, so this overwrites Days=3 in place.
        INI.WriteINI("update", "days", "7", file)
        ' Only the first = splits key from value, so a=b reads back whole.
        INI.WriteINI("Update", "Time", "a=b", file)
        Assert.Equal("7", INI.GetINI("Update", "Days", "none", file))
        Assert.Equal("9", INI.GetINI("Other", "Days", "none", file))
        Assert.Equal("a=b", INI.GetINI("UPDATE", "time", "", file))
        ' Five lines: [Update], Days=7, Time=a=b, [Other], Days=9; Time goes after Days, the last
        ' key of Update, before [Other].
        Assert.Equal(5, IO.File.ReadAllLines(file).Length)
    End Sub

    Private Sub Navigate(ByVal url As String)
        ' The navigation handler is private, so it is reached by reflection and run on the UI
        ' thread with the URL wrapped as navigation arguments.
        Dim handler = GetType(ZenvitorUpdater).GetMethod("webBrowserPushContent_Navigating", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        TestHost.OnUi(Function() handler.Invoke(Nothing, New Object() {TestHost.Browser, New WebBrowserNavigatingEventArgs(New Uri(url), "")}))
    End Sub

    <Fact>
    Public Sub PushContentIsShownCachedSwitchedAndSnoozed()
        Dim config As String = Path.Combine(m_Folder, "config.ini")
        ' A cached push.html is shown as soon as InitAutoUpdate runs, at its cached height of 50,
        ' before any check.
        IO.File.WriteAllText(Path.Combine(m_Folder, "push.html"), "<?xml version=""1.0""?><pushHtml height=""50""><en><![CDATA[cached en]]></en></pushHtml>")
        TestHost.OnUi(Function()
                          ZenvitorUpdater.InitAutoUpdate("App", Nothing, "French", TestHost.Url & "update.xml", m_Folder, config, TestHost.Browser, "Latest!", False)
                          Return True
                      End Function)
        Assert.True(TestHost.OnUi(Function() TestHost.Browser.Visible))
        Assert.Equal(50, TestHost.OnUi(Function() TestHost.Browser.Height))

        ' A newer push block replaces the cache; the test waits for the rewritten file and then
        ' expects the new height of 80.
        TestHost.Files("/update.xml") = "<item><version>0.1</version><push height=""80""><en>english</en><fr>francais</fr></push></item>"
        TestHost.OnUi(Function()
                          ZenvitorUpdater.startCheck(True, TestHost.Owner)
                          Return True
                      End Function)
        TestHost.WaitUntil(Function() IO.File.ReadAllText(Path.Combine(m_Folder, "push.html")).Contains("francais"))
        Assert.Equal(80, TestHost.OnUi(Function() TestHost.Browser.Height))
        ' startCheck makes the window it is given the owner of the update dialogs.
        Assert.Same(TestHost.Owner, Updater.OwnerWindow)

        ' This link hides the push content and stores 3 as Days in the Update section of the
        ' config file.
        Navigate("about:cmd_close_three_day")
        Assert.False(TestHost.OnUi(Function() TestHost.Browser.Visible))
        Assert.Equal("3", INI.GetINI("Update", "Days", "", config))
        ' A language change does not show it again while the three days have not passed.
        ZenvitorUpdater.CurrentLanguage = "English"
        Assert.False(TestHost.OnUi(Function() TestHost.Browser.Visible))

        ' Moving ClosedTime four days back, past the three days, lets a language change show it
        ' again.
        INI.WriteINI("Update", "ClosedTime", Now.AddDays(-4).ToString(), config)
        ZenvitorUpdater.CurrentLanguage = "French"
        Assert.True(TestHost.OnUi(Function() TestHost.Browser.Visible))
        ' Once registered, a language change keeps it hidden.
        ZenvitorUpdater.IsRegistered = True
        ZenvitorUpdater.CurrentLanguage = "English"
        Assert.False(TestHost.OnUi(Function() TestHost.Browser.Visible))
        ' Resets static state so later tests see an unregistered updater.
        ZenvitorUpdater.IsRegistered = False
    End Sub

    <Fact>
    Public Sub ManualCheckSaysLatestVersionOrConnectionProblem()
        ' InitAutoUpdate runs on the UI thread because it works with the browser control.
        TestHost.OnUi(Function()
                          ZenvitorUpdater.InitAutoUpdate("App", Nothing, "English", TestHost.Url & "update.xml", m_Folder, Path.Combine(m_Folder, "c.ini"), TestHost.Browser, "Latest!", False)
                          Return True
                      End Function)
        TestHost.Files("/update.xml") = "<item><version>0.1</version></item>"
        ' The manual check starts on the owner's thread, where its box opens while the test thread
        ' looks for it.
        TestHost.Owner.BeginInvoke(New Action(Sub() ZenvitorUpdater.startCheck(False, TestHost.Owner)))
        ' With 0.1 nothing is newer, so the box carries the "Latest!" text given to
        ' InitAutoUpdate.
        Dim box As Form = TestHost.FindForm(Function(f) TestHost.MessageBoxText(f) = "Latest!")
        Assert.NotNull(box)
        box.BeginInvoke(New Action(AddressOf box.Close))
        ' Waits for the check to end and the box to close, since Start ignores a call while a
        ' check is running.
        TestHost.WaitUntil(Function() Not Updater.IsChecking AndAlso TestHost.FindForm(Function(f) f Is box, 0) Is Nothing)

        TestHost.Files.Remove("/update.xml")
        TestHost.Owner.BeginInvoke(New Action(Sub() ZenvitorUpdater.startCheck(False, TestHost.Owner)))
        ' Without the file the check fails, and the box shows a connection-problem text instead.
        box = TestHost.FindForm(Function(f) If(TestHost.MessageBoxText(f), "").StartsWith("There is a problem reaching update server"))
        Assert.NotNull(box)
        box.BeginInvoke(New Action(AddressOf box.Close))
        TestHost.WaitUntil(Function() Not Updater.IsChecking)
    End Sub
End Class
