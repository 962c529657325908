''' <summary>
''' Runs UI.CefBrowser inside a WinForms form against a local HttpListener site, checking its
''' events, cookies, navigation, request cancellation and the MsgBox dialog. Serve starts a
''' background thread that answers each request with the Html page for its path, sets a page cookie
''' to that path, and records the path and Accept-Language in Seen. Browse runs the form's message
''' loop until the test calls Done or a 10 second timer closes the form, so each test's assertions
''' run only after the loop ends. Handlers record InvokeRequired to show which thread raised them.
''' </summary>
Public Class UITests
    Private Shared Function Html(Name As String) As String
        ' For "a" the title is "Page a" and the body is "a".
        Return $"<html><head><title>Page {Name}</title></head><body>{Name}</body></html>"
    End Function

    ''' <summary>
    ''' 127.0.0.1 上的测试站点:页面 Html(路径),设 Cookie page=路径;Seen 记下路径与 Accept-Language
    ''' </summary>
    Private Shared Function Serve(Seen As List(Of String)) As System.Net.HttpListener
        Dim Port = UpdateTests.FreePort()
        Dim Listener As New System.Net.HttpListener
        Listener.Prefixes.Add($"http://127.0.0.1:{Port}/")
        Listener.Start()
        ' A background thread does not keep the process alive while it blocks in GetContext.
        Call New System.Threading.Thread(Sub() Answer(Listener, Seen)) With {.IsBackground = True}.Start()
        Return Listener
    End Function

    Private Shared Sub Answer(Listener As System.Net.HttpListener, Seen As List(Of String))
        ' Once the listener is disposed, GetContext throws and the empty Catch ends the thread.
        Try
            Do
                Dim C = Listener.GetContext
                ' Path "/a" becomes "a", which names both the page and the cookie value.
                Dim Name = C.Request.Url.AbsolutePath.TrimStart("/"c)
                ' Seen is filled on this thread and read by the test thread.
                SyncLock Seen
                    Seen.Add(Name & " " & C.Request.Headers("Accept-Language"))
                End SyncLock
                C.Response.AppendHeader("Set-Cookie", $"page={Name}; Path=/")
                C.Response.ContentType = "text/html; charset=utf-8"
                Dim Body = System.Text.Encoding.UTF8.GetBytes(Html(Name))
                C.Response.OutputStream.Write(Body, 0, Body.Length)
                C.Response.Close()
            Loop
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' 在窗体中打开 Url,直到 Done 或 10 秒
    ''' </summary>
    Private Shared Sub Browse(Url As String, Setup As Action(Of UI.CefBrowser, Action))
        ' The timer is enabled on creation, so the 10 second limit counts from before the browser
        ' loads.
        Using Window As New Windows.Forms.Form, Timeout As New Windows.Forms.Timer With {.Interval = 10000, .Enabled = True}
            AddHandler Timeout.Tick, Sub() Window.Close()
            ' LoadBrowser gives the created browser to Setup together with a Done action that
            ' closes the form.
            UI.CefBrowser.LoadBrowser(Window, Url, Sub(B) Setup(B, AddressOf Window.Close))
            ' Application.Run blocks until the form closes, so Browse returns only after Done or
            ' the timeout.
            Windows.Forms.Application.Run(Window)
        End Using
    End Sub

    <Fact>
    Public Sub BrowserRaisesPageEventsOnUIThread()
        Dim Seen As New List(Of String), Events As New List(Of String)
        ' The shared Accept-Language setting is saved here and put back in Finally, so this test's
        ' choice does not reach other tests.
        Dim Language = Sy.Net.AcceptLanguage.Config
        Using Server = Serve(Seen)
            Dim Url = Server.Prefixes.First & "a"
            Try
                Browse(Url, Sub(B, Done)
                                B.AcceptLanguage = "de-CH"
                                AddHandler B.TitleChanged, Sub(s, Title) Events.Add($"title {Title} {s.InvokeRequired}")
                                AddHandler B.SourceCompleted, Sub(s, u) Events.Add($"source {u} {s.InvokeRequired}")
                                AddHandler B.DocumentCompleted, Sub(s, e)
                                                                    Events.Add($"document {e.Source} {s.InvokeRequired}")
                                                                    Events.Add("dom " & s.GetDomHtml())
                                                                    Done()
                                                                End Sub
                            End Sub)
            Finally
                Sy.Net.AcceptLanguage.Config = Language
            End Try
            ' The expected order is title, source, document, then DOM, all with InvokeRequired
            ' False. DocumentCompleted's Source carries the page HTML, while SourceCompleted
            ' carries the URL.
            Assert.Equal({"title Page a False", $"source {Url} False", $"document {Html("a")} False", "dom " & Html("a")}, Events)
            ' Exactly one request reaches the server, and it carries the language set on the
            ' browser.
            Assert.Equal({"a de-CH"}, Seen)
        End Using
    End Sub

    <Fact>
    Public Sub GetCookieGivesCookiesThePageSet()
        Dim Cookies As New List(Of String)
        Using Server = Serve(New List(Of String))
            Dim Url = Server.Prefixes.First & "c"
            Browse(Url, Sub(B, Done)
                            AddHandler B.DocumentCompleted, Sub(s, e)
                                                                ' Cookies are read both for the page URL and from
                                                                ' the whole store, the latter filtered by name.
                                                                Cookies.AddRange(s.GetCookie(Url).Select(Function(c) $"url {c.Name}={c.Value}"))
                                                                Cookies.AddRange(s.GetCookie().Where(Function(c) c.Name = "page").Select(Function(c) $"all {c.Name}={c.Value}"))
                                                                Done()
                                                            End Sub
                        End Sub)
        End Using
        Assert.Equal({"url page=c", "all page=c"}, Cookies)
    End Sub

    <Fact>
    Public Sub NavigateLoadsSecondPage()
        Dim Titles As New List(Of String), Last As String = Nothing
        Using Server = Serve(New List(Of String))
            Dim Root = Server.Prefixes.First
            Browse(Root & "a", Sub(B, Done)
                                   AddHandler B.TitleChanged, Sub(s, Title) Titles.Add(Title)
                                   AddHandler B.DocumentCompleted, Sub(s, e)
                                                                       ' The first completion, on /a, starts navigation to
                                                                       ' b; the second records the URL and source and ends
                                                                       ' the test.
                                                                       If s.Url.EndsWith("/a") Then
                                                                           s.Navigate(Root & "b")
                                                                       Else
                                                                           Last = s.Url & " " & e.Source
                                                                           Done()
                                                                       End If
                                                                   End Sub
                               End Sub)
            Assert.Equal({"Page a", "Page b"}, Titles)
            Assert.Equal(Root & "b " & Html("b"), Last)
        End Using
    End Sub

    <Fact>
    Public Sub BeforeResourceLoadCancelsRequest()
        Dim Titles As New List(Of String)
        Using Server = Serve(New List(Of String))
            Dim Root = Server.Prefixes.First
            Browse(Root & "a", Sub(B, Done)
                                   AddHandler B.BeforeResourceLoad, Sub(s, e)
                                                                        ' Only the request for /a is cancelled, so the
                                                                        ' request for b passes and page a never produces a
                                                                        ' title.
                                                                        If Not e.Request.Url.EndsWith("/a") Then Exit Sub
                                                                        e.Return = CefSharp.CefReturnValue.Cancel
                                                                        s.Navigate(Root & "b")
                                                                    End Sub
                                   AddHandler B.TitleChanged, Sub(s, Title) Titles.Add(Title)
                                   AddHandler B.DocumentCompleted, Sub(s, e) Done()
                               End Sub)
        End Using
        Assert.Equal({"Page b"}, Titles)
    End Sub

    <Fact>
    Public Sub MsgBoxRunsClickedButtonsAction()
        Dim Ran As New List(Of String)
        ' Show is expected to block until a button is pressed, so a timer on this thread polls
        ' every 50 ms for the dialog titled "Ask".
        Using Clicker As New Windows.Forms.Timer With {.Interval = 50, .Enabled = True}
            AddHandler Clicker.Tick, Sub()
                                         Dim Dialog = Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).FirstOrDefault(Function(f) f.Text = "Ask")
                                         If Dialog Is Nothing Then Exit Sub
                                         ' The timer stops before clicking so the dialog is not
                                         ' clicked twice.
                                         Clicker.Stop()
                                         Dialog.Controls.OfType(Of Windows.Forms.Button).First(Function(b) b.Text = "No").PerformClick()
                                     End Sub
            ' Buttons pair with actions by position, so pressing "No" runs the second action.
            UI.Form.MsgBox.Show("Go on?", {"Yes", "No"}, "Ask", Nothing, {Sub() Ran.Add("Yes"), Sub() Ran.Add("No")})
        End Using
        Assert.Equal({"No"}, Ran)
    End Sub
End Class
