' Stand-in for CefSharp (not served here): only the members the project calls, without a browser engine.
Imports CefSharp.JavascriptBinding
Imports CefSharp.WinForms

Namespace CefSharp
    Public Enum CefReturnValue
        Cancel
        [Continue]
        ContinueAsync
    End Enum

    Public Class Request
        Public Property Url As String
        Public Property Headers As New NameValueCollection
    End Class

    Public Interface IStringVisitor
        Sub Visit(str As String)
    End Interface

    Public Class JavascriptResponse
        Public Property Success As Boolean
        Public Property Message As String
        Public Property Result As Object
    End Class

    ''' <summary>A page's frame; it holds the fetched text.</summary>
    Public Class Frame
        Private ReadOnly Browser As ChromiumWebBrowser
        Public ReadOnly Property IsMain As Boolean = True
        Friend Source As String

        Friend Sub New(browser As ChromiumWebBrowser)
            Me.Browser = browser
        End Sub

        Public ReadOnly Property IsValid As Boolean
            Get
                Return Not Browser.IsDisposed
            End Get
        End Property

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return Browser.IsDisposed
            End Get
        End Property

        Public Sub GetSource(visitor As IStringVisitor)
            ' The visitor runs at once on the caller's thread and gets Nothing before a load; in
            ' CefSharp it is called later and asynchronously.
            visitor.Visit(Source)
        End Sub

        ''' <summary>No script engine: only the document's outerHTML is answered (the fetched text).</summary>
        Public Function EvaluateScriptAsync(script As String, Optional scriptUrl As String = "about:blank", Optional startLine As Integer = 1) As Task(Of JavascriptResponse)
            Dim Known = script.Trim = "document.documentElement.outerHTML"
            Return Task.FromResult(New JavascriptResponse With {.Success = Known, .Result = If(Known, Source, Nothing), .Message = If(Known, Nothing, "no script engine")})
        End Function
    End Class

    Public Class FrameLoadStartEventArgs
        Inherits EventArgs
        Public Property Frame As Frame
        Public Property Url As String
    End Class

    Public Class FrameLoadEndEventArgs
        Inherits EventArgs
        Public Property Frame As Frame
    End Class

    Public Class LoadingStateChangedEventArgs
        Inherits EventArgs
        Public Property IsLoading As Boolean
    End Class

    Public Class AddressChangedEventArgs
        Inherits EventArgs
        Public Property Address As String
    End Class

    Public Class TitleChangedEventArgs
        Inherits EventArgs
        Public Property Title As String
    End Class

    Public Interface IBrowserProcessHandler
    End Interface

    Public Interface IContextMenuHandler
    End Interface

    Public Interface IDragHandler
    End Interface

    Public Interface IDownloadHandler
    End Interface

    Public Interface IJsDialogHandler
    End Interface

    Public Interface ILifeSpanHandler
        ''' <summary>True cancels the popup.</summary>
        Function OnBeforePopup(browser As ChromiumWebBrowser, targetUrl As String) As Boolean
    End Interface

    Public Interface ILoadHandler
        Sub OnFrameLoadStart(browser As ChromiumWebBrowser, e As FrameLoadStartEventArgs)
        Sub OnLoadingStateChange(browser As ChromiumWebBrowser, e As LoadingStateChangedEventArgs)
    End Interface

    Public Interface IRequestHandler
        Function OnBeforeResourceLoad(browser As ChromiumWebBrowser, frame As Frame, request As Request) As CefReturnValue
    End Interface

    Public Interface IDisplayHandler
        Sub OnAddressChanged(browser As ChromiumWebBrowser, e As AddressChangedEventArgs)
        Sub OnTitleChanged(browser As ChromiumWebBrowser, e As TitleChangedEventArgs)
    End Interface

    Public Class BindingOptions
        Public Shared ReadOnly Property DefaultBinder As New BindingOptions
    End Class

    ''' <summary>Keeps the objects handed to script binding.</summary>
    Public Class JavascriptObjectRepository
        Public ReadOnly Property Settings As New JavascriptBindingSettings
        Public Property NameConverter As IJavascriptNameConverter
        Private ReadOnly Objects As New Dictionary(Of String, Object)

        Public Sub Register(name As String, objectToBind As Object, isAsync As Boolean, options As BindingOptions)
            ' Registering a name again silently replaces the earlier object, and isAsync and
            ' options are ignored; CefSharp's repository throws ArgumentException for a name that
            ' is already bound.
            Objects(name) = objectToBind
        End Sub
    End Class
End Namespace
