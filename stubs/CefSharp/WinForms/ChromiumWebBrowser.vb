' Stand-in for CefSharp (not served here): only the members the project calls, without a browser engine.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports CefSharp.JavascriptBinding

Namespace CefSharp.WinForms
    ''' <summary>Fetches pages (http:, file:) on a worker thread and calls the handlers in a browser's order; it renders nothing.</summary>
    Public Class ChromiumWebBrowser
        Inherits Control

        Public ReadOnly Property Address As String
        Public Property BrowserSettings As BrowserSettings
        Public ReadOnly Property JavascriptObjectRepository As New JavascriptObjectRepository
        Public Property MenuHandler As IContextMenuHandler
        Public Property DragHandler As IDragHandler
        Public Property DownloadHandler As IDownloadHandler
        Public Property LoadHandler As ILoadHandler
        Public Property LifeSpanHandler As ILifeSpanHandler
        Public Property JsDialogHandler As IJsDialogHandler
        Public Property RequestHandler As IRequestHandler
        Public Property DisplayHandler As IDisplayHandler
        Public Event FrameLoadEnd As EventHandler(Of FrameLoadEndEventArgs)
        Private ReadOnly MainFrame As New Frame(Me)
        Private Pending As String

        Public Sub New(address As String)
            _Address = address
            Pending = address
        End Sub

        ''' <summary>Loads once the handle exists, so handlers can invoke on the control.</summary>
        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            MyBase.OnHandleCreated(e)
            If Pending IsNot Nothing Then Load(Pending)
        End Sub

        Public Sub Load(url As String)
            Pending = url
            If Not IsHandleCreated Then Exit Sub
            Pending = Nothing
            Task.Run(Sub() Fetch(url))
        End Sub

        Private Sub Fetch(url As String)
            Dim Request As New Request With {.Url = url}
            ' ContinueAsync is treated as Continue, and Cancel ends the load with no further
            ' handler or event; CefSharp reports a cancelled load as a load error.
            If RequestHandler IsNot Nothing AndAlso RequestHandler.OnBeforeResourceLoad(Me, MainFrame, Request) = CefReturnValue.Cancel Then Exit Sub
            Dim WebRequest = System.Net.WebRequest.Create(url)
            Dim Http = TryCast(WebRequest, HttpWebRequest)
            If Http IsNot Nothing Then
                Http.Headers.Add(Request.Headers)
                Http.CookieContainer = Cef.GetGlobalCookieManager.Container
            End If
            Dim Response As WebResponse
            Try
                Response = WebRequest.GetResponse
            Catch ex As WebException When ex.Response IsNot Nothing
                Response = ex.Response
            End Try
            Using Response
                url = Response.ResponseUri.ToString
                If Http IsNot Nothing Then Cef.GetGlobalCookieManager.Keep(DirectCast(Response, HttpWebResponse).Cookies)
                Dim Charset = Regex.Match(If(Response.ContentType, ""), "charset=([\w-]+)", RegexOptions.IgnoreCase).Groups(1).Value
                Using Reader As New StreamReader(Response.GetResponseStream, If(Charset = "", Encoding.UTF8, Encoding.GetEncoding(Charset)))
                    MainFrame.Source = Reader.ReadToEnd
                End Using
            End Using
            ' Load start is announced only after the body has been read, with the final URL after
            ' redirects; CefSharp raises it when the frame begins loading.
            LoadHandler?.OnFrameLoadStart(Me, New FrameLoadStartEventArgs With {.Frame = MainFrame, .Url = url})
            _Address = url
            DisplayHandler?.OnAddressChanged(Me, New AddressChangedEventArgs With {.Address = url})
            Dim Title = Regex.Match(MainFrame.Source, "<title[^>]*>(.*?)</title>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            DisplayHandler?.OnTitleChanged(Me, New TitleChangedEventArgs With {.Title = If(Title.Success, WebUtility.HtmlDecode(Title.Groups(1).Value).Trim, url)})
            ' Only IsLoading False is reported, after the whole reply is read; CefSharp also
            ' reports True when loading starts.
            LoadHandler?.OnLoadingStateChange(Me, New LoadingStateChangedEventArgs With {.IsLoading = False})
            RaiseEvent FrameLoadEnd(Me, New FrameLoadEndEventArgs With {.Frame = MainFrame})
        End Sub

        Public ReadOnly Property CanExecuteJavascriptInMainFrame As Boolean
            Get
                Return MainFrame.Source IsNot Nothing
            End Get
        End Property

        Public Function GetMainFrame() As Frame
            Return MainFrame
        End Function

        Public Function EvaluateScriptAsync(script As String) As Task(Of JavascriptResponse)
            Return MainFrame.EvaluateScriptAsync(script)
        End Function
    End Class
End Namespace
