Imports System.Threading
Imports System.Xml

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The tests share one owner window, one server and the registry, so the assembly attribute makes
''' them run one at a time.
''' </summary>
Public Class UpdaterTests
    ''' <summary>
    ''' Filled from CheckForUpdateEvent on the owner's thread and read on the test thread, hence the
    ''' lock.
    ''' </summary>
    Private ReadOnly m_Results As New List(Of UpdateInfo)

    ''' <summary>
    ''' Each test waits for the previous test's check and dialogs to finish, then starts with no
    ''' skipped version, no remind-later time and no server delay.
    ''' </summary>
    Public Sub New()
        TestHost.WaitIdle()
        TestHost.ClearChoices()
        TestHost.Delay = 0
    End Sub

    Private Sub Record(ByVal info As UpdateInfo)
        SyncLock m_Results
            m_Results.Add(info)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Nothing is a valid result here, meaning the file could not be read; only an empty list after
    ''' about 20 seconds times out.
    ''' </summary>
    Private Function WaitResult() As UpdateInfo
        For i As Integer = 0 To 200
            SyncLock m_Results
                If m_Results.Count > 0 Then Return m_Results(0)
            End SyncLock
            Thread.Sleep(100)
        Next
        Throw New TimeoutException()
    End Function

    <Fact>
    Public Sub ManualCheckShowsTheNewVersionAndUpdateStartsTheInstaller()
        TestHost.Files("/update.xml") = TestHost.UpdateFile("99.1")
        TestHost.StartCheck(False)
        Dim update As Form = TestHost.FindForm("frmUpdate")
        Dim texts As String = ""
        ' The dialog's texts may be filled after the form is found, so the test polls until the
        ' version text "( V" appears.
        For i As Integer = 0 To 100
            texts = String.Join("|", update.Controls.Cast(Of Control)().Select(Function(c) c.Text))
            If texts.Contains("( V") Then Exit For
            Thread.Sleep(100)
        Next
        Assert.Contains("( V99.1 )", texts)
        Assert.Contains("You have version " & Utils.GetVer(New UpdateInfo().InstalledVersion) & " installed", texts)
        ' Deleting the file named by the product hash and the download first means the checks
        ' below prove that this run created them.
        Dim xmlPath As String = Path.Combine(Path.GetTempPath(), Utils.GetProductHash() & ".xml")
        File.Delete(xmlPath)
        Dim download As String = Path.Combine(Path.GetTempPath(), "setup.zip")
        File.Delete(download)
        TestHost.Files("/setup.zip") = "setup"
        TestHost.Click(update, "buttonUpdate")
        TestHost.WaitIdle()
        Dim doc As New XmlDocument()
        doc.Load(xmlPath)
        ' The download URL is stored Base64-encoded, and the language table goes in as items named
        ' by their keys.
        Assert.Equal(Utils.Base64.Encoder(TestHost.Url & "setup.zip"), doc.SelectSingleNode("/Zenvitor/Update/DownloadURL").InnerText)
        Assert.Equal("Remind me later", doc.SelectSingleNode("/Zenvitor/Lang/item[@name='button_remind_later']").InnerText)
        Assert.True(File.Exists(Path.Combine(Path.GetTempPath(), "ZenvitorAutoUpdater.exe")))
        ' The installer read the file it was given and downloaded the update.
        For i As Integer = 0 To 100
            If File.Exists(download) Then Exit For
            Thread.Sleep(100)
        Next
        Assert.True(File.Exists(download))
    End Sub

    <Fact>
    Public Sub CancelWhileCheckingShowsNoResult()
        TestHost.Files("/update.xml") = TestHost.UpdateFile("99.1")
        ' A two-second server delay keeps the check running while Cancel is clicked.
        TestHost.Delay = 2000
        TestHost.StartCheck(False)
        Dim checking As Form = TestHost.FindForm("frmChecking")
        Assert.Equal("Checking for updates...", checking.Controls("lblChecking").Text)
        TestHost.Click(checking, "buttonCancel")
        ' Waits past the delay so the worker ends; CheckFinished sees Canceled, shows nothing, but
        ' still clears IsChecking.
        Thread.Sleep(3000)
        Assert.Null(TestHost.FindForm("frmUpdate", 0))
        Assert.False(Updater.IsChecking)
    End Sub

    <Fact>
    Public Sub NoNewerVersionShowsTheInstalledOneUnlessAListenerAnswers()
        ' 0.1 is older than the installed version, so no update is offered.
        TestHost.Files("/update.xml") = TestHost.UpdateFile("0.1")
        TestHost.StartCheck(False)
        Dim latest As Form = TestHost.FindForm("frmMessagebox")
        Assert.StartsWith("You are using the latest version!", latest.Controls("lblContent").Text)
        latest.Invoke(New Action(AddressOf latest.Close))
        TestHost.WaitIdle()

        AddHandler Updater.CheckForUpdateEvent, AddressOf Record
        Try
            TestHost.StartCheck(False)
            ' With a handler attached, CheckFinished leaves the answer to it and shows no
            ' latest-version box.
            Assert.False(WaitResult().IsUpdateAvailable)
            Assert.Null(TestHost.FindForm("frmMessagebox", 2))
        Finally
            RemoveHandler Updater.CheckForUpdateEvent, AddressOf Record
        End Try
    End Sub

    <Fact>
    Public Sub AutomaticCheckRaisesTheEventAndNothingWhenTheFileCantBeRead()
        AddHandler Updater.CheckForUpdateEvent, AddressOf Record
        Try
            TestHost.Files("/update.xml") = TestHost.UpdateFile("0.1")
            ' An automatic check shows no checking window and no box when nothing is newer, so the
            ' event is its only result.
            TestHost.StartCheck(True)
            Dim info As UpdateInfo = WaitResult()
            Assert.Equal(New String() {"pro", "vol"}, info.NeedCheckLicenseFromServerIdentifys)
            Assert.Equal("<p>fr</p>", info.PushContents("fr"))
            Assert.Equal(70, info.PushContentHeight)
            Assert.Null(TestHost.FindForm("frmMessagebox", 1))

            m_Results.Clear()
            ' Without the file the server answers 404 and the event carries Nothing.
            TestHost.Files.Remove("/update.xml")
            TestHost.StartCheck(True)
            Assert.Null(WaitResult())
        Finally
            RemoveHandler Updater.CheckForUpdateEvent, AddressOf Record
        End Try
    End Sub

    <Fact>
    Public Sub SkipAndRemindLaterHoldBackLaterChecks()
        TestHost.Files("/update.xml") = TestHost.UpdateFile("99.2")
        TestHost.StartCheck(True)
        ' Remind me later stores a time RemindLaterDays ahead, so IsRemindLaterDue is true right
        ' after.
        TestHost.Click(TestHost.FindForm("frmUpdate"), "buttonRemindLater")
        TestHost.WaitIdle()
        Assert.True(Updater.IsRemindLaterDue())
        AddHandler Updater.CheckForUpdateEvent, AddressOf Record
        Try
            ' Not ignoring remind-later makes Start return before any check, so no event arrives
            ' during the wait.
            TestHost.StartCheck(True, False)
            Thread.Sleep(1500)
            Assert.Empty(m_Results)
            TestHost.StartCheck(True, True)
            Assert.True(WaitResult().IsUpdateAvailable)
            Dim update As Form = TestHost.FindForm("frmUpdate")
            ' BeginInvoke rather than Click, because Skip opens a modal confirmation that Invoke
            ' would wait on.
            update.BeginInvoke(New Action(Sub() CType(update.Controls("buttonSkip"), Button).PerformClick()))
            Dim confirm As Form = TestHost.FindForm("MessageBoxForm")
            ' Setting DialogResult to Yes closes the confirmation as a confirmed answer, so the
            ' version is skipped.
            confirm.BeginInvoke(New Action(Sub() confirm.DialogResult = DialogResult.Yes))
            TestHost.WaitIdle()
            ' Each read passes the skipped version from the registry to Parse, so 99.2 is no
            ' longer offered.
            Assert.False(Updater.ReadUpdateInfo().IsUpdateAvailable)
        Finally
            RemoveHandler Updater.CheckForUpdateEvent, AddressOf Record
        End Try
    End Sub

    <Fact>
    Public Sub VersionsCompareAsNumbers()
        ' As text "10.0" sorts before "9.9"; as a Version it is larger.
        Assert.True(UpdateInfo.Parse("<item><version>10.0</version></item>", "").AvalibleVersion > New Version("9.9"))
        Dim installed As String = New UpdateInfo().InstalledVersion.ToString()
        ' A version equal to the installed one is not newer, so no update.
        Assert.False(UpdateInfo.Parse("<item><version>" & installed & "</version></item>", "").IsUpdateAvailable)
        Assert.False(UpdateInfo.Parse("<item><version>99.0</version></item>", "99.0").IsUpdateAvailable)
        ' GetVer drops a zero fourth part and keeps a nonzero one.
        Assert.Equal("2.4.4", Utils.GetVer(New Version(2, 4, 4, 0)))
        Assert.Equal("2.4.4.1", Utils.GetVer(New Version(2, 4, 4, 1)))
    End Sub
End Class
