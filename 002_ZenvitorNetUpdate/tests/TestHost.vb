Imports System.Net
Imports System.Threading

''' <summary>
''' The update server for the tests (GET answers Files, optionally after Delay) and a shown owner
''' window on its own UI thread, as a program would have.
''' </summary>
Friend Module TestHost
    ''' <summary>
    ''' Bodies served by path, such as "/update.xml"; tests add or remove entries to decide what a
    ''' check downloads.
    ''' </summary>
    Public ReadOnly Files As New Dictionary(Of String, String)
    ''' <summary>
    ''' Milliseconds the server waits before each answer, used to keep a check running long enough
    ''' to cancel it.
    ''' </summary>
    Public Property Delay As Integer
    Public ReadOnly Owner As Form
    Public Const Url As String = "http://127.0.0.1:18767/"

    ''' <summary>
    ''' As the module's shared constructor, this runs once on first use, so all tests share one
    ''' server and one owner window.
    ''' </summary>
    Sub New()
        Dim listener As New HttpListener()
        listener.Prefixes.Add(Url)
        listener.Start()
        Dim server As New Thread(Sub()
                                     While True
                                         Dim context = listener.GetContext()
                                         Thread.Sleep(Delay)
                                         Dim body As String = Nothing
                                         ' An unknown path gets 404 with an empty body, which
                                         ' makes the download throw and ReadUpdateInfo return
                                         ' Nothing.
                                         If Not Files.TryGetValue(context.Request.Url.AbsolutePath, body) Then
                                             context.Response.StatusCode = 404
                                             body = ""
                                         End If
                                         Dim bytes = Text.Encoding.UTF8.GetBytes(body)
                                         context.Response.OutputStream.Write(bytes, 0, bytes.Length)
                                         context.Response.Close()
                                     End While
                                 End Sub)
        server.IsBackground = True
        server.Start()
        Dim shown As New ManualResetEvent(False)
        Dim form As Form = Nothing
        ' The owner window runs its own message loop on an STA thread, so BeginInvoke calls from
        ' tests and from the updater's worker run there while the test thread waits.
        Dim ui As New Thread(Sub()
                                 form = New Form With {.Width = 800, .Height = 600}
                                 AddHandler form.Shown, Sub() shown.Set()
                                 Application.Run(form)
                             End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.IsBackground = True
        ui.Start()
        ' Waits until the window is shown, so its handle exists before Updater uses it; after 30
        ' seconds it goes on anyway.
        shown.WaitOne(30000)
        Owner = form
        ' With a created handle as owner, every check ends on the owner's thread through
        ' BeginInvoke.
        Updater.OwnerWindow = Owner
    End Sub

    ''' <summary>
    ''' An update file offering version.
    ''' </summary>
    Public Function UpdateFile(ByVal version As String) As String
        Return "<item><version>" & version & "</version><url>" & Url & "setup.zip</url><md5>0123</md5><changelog>Notes</changelog>" &
            "<checklicense identifys=""pro,vol"">true</checklicense><push height=""70""><en>&lt;p&gt;en&lt;/p&gt;</en><fr>&lt;p&gt;fr&lt;/p&gt;</fr></push></item>"
    End Function

    ''' <summary>
    ''' Starts a check on the owner's thread, as a program's button would.
    ''' </summary>
    Public Sub StartCheck(ByVal isAuto As Boolean, Optional ByVal ignoreRemindLater As Boolean = True)
        ' Start runs on the owner's thread because a manual check shows frmChecking there and
        ' blocks until it closes; on the test thread it would block the test.
        Owner.BeginInvoke(New Action(Sub()
                                         Updater.IsAutoCheck = isAuto
                                         Updater.AppCastURL = Url & "update.xml"
                                         Updater.Start(ignoreRemindLater)
                                     End Sub))
    End Sub

    Public Function FindForm(ByVal name As String, Optional ByVal seconds As Integer = 20) As Form
        ' Polls every 100 ms, seconds * 10 + 1 times; with seconds = 0 it looks exactly once.
        For i As Integer = 0 To seconds * 10
            ' ToArray copies the open forms first, because the UI thread can open or close forms
            ' during the search.
            Dim found = Application.OpenForms.Cast(Of Form)().ToArray().FirstOrDefault(Function(f) f.GetType().Name = name)
            If found IsNot Nothing Then Return found
            Thread.Sleep(100)
        Next
        Return Nothing
    End Function

    Public Sub Click(ByVal form As Form, ByVal buttonName As String)
        ' Invoke waits for the click handler to return, so a click that opens a modal dialog would
        ' block the caller.
        form.Invoke(New Action(Sub() CType(form.Controls(buttonName), Button).PerformClick()))
    End Sub

    Public Sub WaitIdle()
        For i As Integer = 0 To 200
            ' Idle means no check running and neither result dialog open; after about 20 seconds
            ' it returns regardless.
            If Not Updater.IsChecking AndAlso FindForm("frmUpdate", 0) Is Nothing AndAlso FindForm("frmMessagebox", 0) Is Nothing Then Exit Sub
            Thread.Sleep(100)
        Next
    End Sub

    ''' <summary>
    ''' Forgets the skipped version and the remind-later time.
    ''' </summary>
    Public Sub ClearChoices()
        ' False means no error when the key does not exist yet.
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\" & Application.ProductName & "\AutoUpdater", False)
    End Sub
End Module
