' Calls each job of the common library: LorviVioExample <update file URL on the local server>.
Module Program
    ''' <summary>
    ''' args(0) is required; the POST address is made from it by replacing the update file's path
    ''' with "echo".
    ''' </summary>
    Sub Main(ByVal args As String())
        Console.WriteLine("Name: " & CommProduct.ScreenRecorderPro.Name("French"))
        Console.WriteLine("Support: " & CommProduct.getSupportUrl("German"))
        Console.WriteLine("Update file: " & CommProduct.getUpdateUrl("Screen Recorder Pro"))
        Console.WriteLine("Language code: " & CommLanguage.getLangCode("Italian") & ", forum: " & CommLanguage.Langs.langOnlineForum("Italian"))
        Console.WriteLine("Benefits: " & String.Join("; ", CommLanguage.PurchaseBenefits.getLang("Dutch").ToArray()))
        Dim secret As String = CommTools.SimpleEncrypt.StringEncoding("secret")
        Console.WriteLine("Encoded: " & secret & " decoded: " & CommTools.SimpleEncrypt.StringDecoding(secret))

        Dim menu As New ContextMenuStrip()
        CommShare.LoadShareTo(menu, "Try this", "http://www.vendor.example/", "German")
        For Each item As ToolStripItem In menu.Items
            Console.WriteLine("Share: " & item.ToolTipText & " -> " & CType(item.Tag, CommShare.ShareToInfo).URL)
        Next

        Console.WriteLine("GET: " & EasyHttp.Send(args(0)).Substring(0, 60) & "...")
        Console.WriteLine("POST: " & EasyHttp.Send(args(0).Replace("update/lorvivio-example.xml", "echo"), "a=1", EasyHttp.HTTPMethod.HTTP_POST))
        ' Nothing listens on port 1, so this prints the text Send returns for a failed request
        ' instead of an exception.
        Console.WriteLine("Failure: " & EasyHttp.Send("http://127.0.0.1:1/"))

        Dim report As New ZenvitorReport("LorviVio example", "1.0")
        report.ConvertSuccessCount_Add()
        Console.WriteLine("Report sent: " & report.StartReport("user@example.org"))

        Dim folder As String = Path.Combine(Path.GetTempPath(), "LorviVioExample")
        Dim config As String = Path.Combine(folder, "config.ini")
        ' WriteINI creates the folder and the file when missing, so the read below finds Days=7.
        INI.WriteINI("Update", "Days", "7", config)
        Console.WriteLine("INI: Days=" & INI.GetINI("Update", "Days", "", config))

        ' The push content of the update file, as the program's window would show it.
        Dim form As New Form With {.ShowInTaskbar = False}
        Dim browser As New WebBrowser()
        form.Controls.Add(browser)
        ' The licence result marks the end of the check; BeginInvoke queues Close on the window's
        ' thread, which ends Application.Run.
        AddHandler ZenvitorUpdater.onRegisterVerifyChanged, Sub(fromServer, identifys)
                                                                  Console.WriteLine("Check done; licence check from server: " & fromServer)
                                                                  form.BeginInvoke(New Action(AddressOf form.Close))
                                                              End Sub
        ' The check starts from Shown, so the window has a handle when the updater uses it as
        ' owner.
        AddHandler form.Shown, Sub()
                                   ' folder is where push.html is cached and config holds the
                                   ' snooze settings; "Latest!" is the text a manual check shows
                                   ' when nothing is newer.
                                   ZenvitorUpdater.InitAutoUpdate("LorviVio example", Nothing, "English", args(0), folder, config, browser, "Latest!", False)
                                   ' True starts the automatic form of the check, which does not
                                   ' show the latest-version box.
                                   ZenvitorUpdater.startCheck(True, form)
                               End Sub
        Application.Run(form)
        ' Runs after the window has closed, when the check has written push.html into folder.
        Console.WriteLine("Push content cached: " & File.ReadAllText(Path.Combine(folder, "push.html")))
    End Sub
End Module
