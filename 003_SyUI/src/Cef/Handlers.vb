Namespace Cef
    Public Class BrowserProcessHandler
        Implements IBrowserProcessHandler
    End Class

    Public Class MenuHandler
        Implements IContextMenuHandler
    End Class

    Public Class DragHandler
        Implements IDragHandler
    End Class

    Public Class DownloadHandler
        Implements IDownloadHandler
    End Class

    ''' <summary>
    ''' 脚本名称转换
    ''' </summary>
    Public Class JavascriptNameConverter
        Implements CefSharp.JavascriptBinding.IJavascriptNameConverter
    End Class

    Public Class JsDialogHandler
        Implements IJsDialogHandler
        ''' <summary>
        ''' The browser this handler belongs to, set through SetUI.
        ''' </summary>
        Private UI As CefBrowser

        ''' <summary>
        ''' 对话框所属的浏览器
        ''' </summary>
        Public Sub SetUI(Browser As CefBrowser)
            UI = Browser
        End Sub
    End Class

    Public Class LifeSpanHandler
        Implements ILifeSpanHandler

        ''' <summary>
        ''' 弹出窗口交给 NewWindow 事件
        ''' </summary>
        Public Function OnBeforePopup(Browser As ChromiumWebBrowser, TargetUrl As String) As Boolean Implements ILifeSpanHandler.OnBeforePopup
            ' Browser must be a CefBrowser, or the cast throws. The URL goes to the browser's
            ' NewWindow event so its owner decides how to open it.
            DirectCast(Browser, CefBrowser).OnNewWindow(New NewWindowEventArgs With {.Url = TargetUrl})
            ' Returning True cancels CEF's own popup window, so a popup shows up only as the
            ' NewWindow event.
            Return True
        End Function
    End Class

    Public Class LoadHandler
        Implements ILoadHandler

        Public Sub OnFrameLoadStart(Browser As ChromiumWebBrowser, e As FrameLoadStartEventArgs) Implements ILoadHandler.OnFrameLoadStart
            ' Loads inside sub-frames such as iframes are filtered out; only top-level navigations
            ' reach the browser.
            If e.Frame.IsMain Then DirectCast(Browser, CefBrowser).OnFrameLoadStart(e.Url)
        End Sub

        Public Sub OnLoadingStateChange(Browser As ChromiumWebBrowser, e As LoadingStateChangedEventArgs) Implements ILoadHandler.OnLoadingStateChange
            DirectCast(Browser, CefBrowser).OnLoadingStateChange(e)
        End Sub
    End Class

    Public Class RequestHandler
        Implements IRequestHandler

        Public Function OnBeforeResourceLoad(Browser As ChromiumWebBrowser, Frame As Frame, Request As Request) As CefReturnValue Implements IRequestHandler.OnBeforeResourceLoad
            ' The value the listeners leave in Return decides whether CEF goes on. Its default is
            ' Continue, so a listener that does nothing lets the request through.
            Return DirectCast(Browser, CefBrowser).OnBeforeResourceLoad(New BeforeResourceLoadEventArgs With {.Request = Request})
        End Function
    End Class

    Public Class DisplayHandler
        Implements IDisplayHandler

        ''' <summary>
        ''' Address and title changes are passed to the browser unchanged, and the browser raises
        ''' its own events for them.
        ''' </summary>
        Public Sub OnAddressChanged(Browser As ChromiumWebBrowser, e As AddressChangedEventArgs) Implements IDisplayHandler.OnAddressChanged
            DirectCast(Browser, CefBrowser).OnAddressChanged(e.Address)
        End Sub

        Public Sub OnTitleChanged(Browser As ChromiumWebBrowser, e As TitleChangedEventArgs) Implements IDisplayHandler.OnTitleChanged
            DirectCast(Browser, CefBrowser).OnTitleChanged(e.Title)
        End Sub
    End Class
End Namespace
