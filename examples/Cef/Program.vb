''' <summary>
''' 打开命令行所给网址,加载完成后输出标题、地址、源码与Cookie
''' </summary>
Module Program
    ''' <summary>
    ''' Args.FirstOrDefault gives Nothing when no address is given. The handlers are attached inside
    ''' the callback that receives the browser from LoadBrowser.
    ''' </summary>
    Sub Main(Args As String())
        Dim Window As New Form With {.Text = "CefBrowser", .Width = 800, .Height = 600}
        CefBrowser.LoadBrowser(Window, Args.FirstOrDefault, Sub(Browser)
                                                                ' Standard Accept-Language value: US English first,
                                                                ' then any English with weight 0.8.
                                                                Browser.AcceptLanguage = "en-US,en;q=0.8"
                                                                AddHandler Browser.TitleChanged, Sub(s, Title) Console.WriteLine("Title: " & Title)
                                                                AddHandler Browser.AddressChanged, Sub(s, Address) Console.WriteLine("Address: " & Address)
                                                                AddHandler Browser.SourceCompleted, Sub(s, Url) Console.WriteLine("SourceCompleted: " & Url)
                                                                AddHandler Browser.DocumentCompleted, Sub(s, e)
                                                                                                          Dim Html = s.GetDomHtml()
                                                                                                          ' Length shows the full size, while Left cuts the
                                                                                                          ' printed text to at most 200 characters; a shorter
                                                                                                          ' string prints whole.
                                                                                                          Console.WriteLine($"Html ({Html.Length}): {Left(Html, 200)}")
                                                                                                          For Each Cookie In s.GetCookie(s.Url)
                                                                                                              Console.WriteLine($"Cookie: {Cookie.Name}={Cookie.Value}")
                                                                                                          Next
                                                                                                          ' Closing the main form ends Application.Run, so the
                                                                                                          ' program exits after the first completed document.
                                                                                                          Window.Close()
                                                                                                      End Sub
                                                            End Sub)
        ' Shows the window and pumps messages until it is closed.
        Application.Run(Window)
    End Sub
End Module
