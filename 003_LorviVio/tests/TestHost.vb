Imports System.Net
Imports System.Threading

''' <summary>
''' The vendor's servers for the tests: GET answers Files, POST is kept in Posts and answered with
''' PostAnswer; the last request's headers are kept in LastHeaders. Also a shown window with the push
''' content browser, on its own UI thread.
''' </summary>
Friend Module TestHost
    Public ReadOnly Files As New Dictionary(Of String, String)
    Public ReadOnly Posts As New List(Of String)
    Public Property PostAnswer As String = "ok"
    Public Property LastHeaders As Specialized.NameValueCollection
    Public ReadOnly Owner As Form
    Public ReadOnly Browser As WebBrowser
    ''' <summary>
    ''' This base address is both the listener prefix and the base of the ReportUrl setting written
    ''' at the end of the constructor.
    ''' </summary>
    Public Const Url As String = "http://127.0.0.1:18768/"

    ''' <summary>
    ''' The module constructor runs once, on first use of any member, so the listener and the window
    ''' exist before any test reads Owner, Browser or Files.
    ''' </summary>
    Sub New()
        Dim listener As New HttpListener()
        listener.Prefixes.Add(Url)
        listener.Start()
        ' One thread serves requests one at a time: GetContext blocks until the next request comes
        ' in, and LastHeaders is overwritten by each one.
        Dim server As New Thread(Sub()
                                     While True
                                         Dim context = listener.GetContext()
                                         LastHeaders = context.Request.Headers
                                         Dim body As String = Nothing
                                         If context.Request.HttpMethod = "POST" Then
                                             Using reader As New StreamReader(context.Request.InputStream)
                                                 SyncLock Posts
                                                     Posts.Add(reader.ReadToEnd())
                                                 End SyncLock
                                             End Using
                                             body = PostAnswer
                                         ElseIf Not Files.TryGetValue(context.Request.Url.AbsolutePath, body) Then
                                             context.Response.StatusCode = 404
                                             body = ""
                                         End If
                                         ' Every response, including a 404, sets the cookie
                                         ' seen=1.
                                         context.Response.SetCookie(New Cookie("seen", "1"))
                                         Dim bytes = Text.Encoding.UTF8.GetBytes(body)
                                         context.Response.OutputStream.Write(bytes, 0, bytes.Length)
                                         context.Response.Close()
                                     End While
                                 End Sub)
        ' Both threads are background threads, so their endless loops do not keep the test process
        ' alive.
        server.IsBackground = True
        server.Start()
        ' Waiting for Shown means the form's handle exists before OnUi calls Invoke on it; after
        ' 30 seconds the wait gives up without raising an error.
        Dim shown As New ManualResetEvent(False)
        Dim form As Form = Nothing
        Dim pushBrowser As WebBrowser = Nothing
        Dim ui As New Thread(Sub()
                                 form = New Form With {.Width = 800, .Height = 600}
                                 pushBrowser = New WebBrowser With {.Dock = DockStyle.Bottom}
                                 form.Controls.Add(pushBrowser)
                                 AddHandler form.Shown, Sub() shown.Set()
                                 Application.Run(form)
                             End Sub)
        ' The WebBrowser control needs a single-threaded apartment.
        ui.SetApartmentState(ApartmentState.STA)
        ui.IsBackground = True
        ui.Start()
        shown.WaitOne(30000)
        Owner = form
        Browser = pushBrowser
        Dim settings = GetType(ZenvitorReport).Assembly.GetType("LorviVio.My.MySettings")
        CType(settings.GetProperty("Default").GetValue(Nothing), System.Configuration.ApplicationSettingsBase)("ReportUrl") = Url & "report"
    End Sub

    ''' <summary>
    ''' Invoke runs func on the window's UI thread and blocks until it returns the result.
    ''' </summary>
    Public Function OnUi(Of T)(ByVal func As Func(Of T)) As T
        Return Owner.Invoke(func)
    End Function

    Public Function FindForm(ByVal match As Func(Of Form, Boolean), Optional ByVal seconds As Integer = 20) As Form
        ' The list of open forms is polled every 100 ms, seconds*10+1 times (201 tries for 20),
        ' and a snapshot array is matched each time; Nothing is returned if no form matches.
        For i As Integer = 0 To seconds * 10
            Dim found = Application.OpenForms.Cast(Of Form)().ToArray().FirstOrDefault(match)
            If found IsNot Nothing Then Return found
            Thread.Sleep(100)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The text of a message box (Mono's MessageBoxForm).
    ''' </summary>
    Public Function MessageBoxText(ByVal form As Form) As String
        ' The text is read from a non-public instance field; form types without that field give
        ' Nothing.
        Dim field = form.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        If field Is Nothing Then Return Nothing
        Return field.GetValue(form)
    End Function

    Public Sub WaitUntil(ByVal condition As Func(Of Boolean))
        ' The condition is checked up to 201 times, 100 ms apart (about 20 seconds), before a
        ' TimeoutException is thrown.
        For i As Integer = 0 To 200
            If condition() Then Exit Sub
            Thread.Sleep(100)
        Next
        Throw New TimeoutException()
    End Sub
End Module
