' A window that checks for updates as a program does: UpdateExample <update file URL> [auto].
' A manual check shows "Checking for updates", then the new version or "latest version"; an
' automatic check shows a dialog only when an update is offered and "Remind me later" does not hold. The window closes afterwards.
Module Program
    Sub Main(ByVal args As String())
        Dim owner As New Form With {.Text = "Update example", .Width = 640, .Height = 480}
        AddHandler owner.Shown, Sub()
                                    Updater.OwnerWindow = owner
                                    Updater.AppCastURL = args(0)
                                    Updater.IsAutoCheck = args.Length > 1 AndAlso args(1) = "auto"
                                    Updater.Start(Not Updater.IsAutoCheck)
                                    owner.BeginInvoke(New Action(Sub()
                                                                     While Updater.IsChecking
                                                                         Application.DoEvents()
                                                                         Threading.Thread.Sleep(50)
                                                                     End While
                                                                     Dim info As UpdateInfo = Updater.ReadUpdateInfo()
                                                                     Console.WriteLine(If(info Is Nothing, "The update file can't be read.", String.Format("Installed {0}, offered {1}, update available: {2}", info.InstalledVersion, info.AvalibleVersion, info.IsUpdateAvailable)))
                                                                     owner.Close()
                                                                 End Sub))
                                End Sub
        Application.Run(owner)
    End Sub
End Module
