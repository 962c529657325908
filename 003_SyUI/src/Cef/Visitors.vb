Namespace Cef
    ''' <summary>
    ''' 取得页面源码后触发 SourceCompleted 与 DocumentCompleted
    ''' </summary>
    Public Class SourceVisitor
        Implements IStringVisitor
        Private ReadOnly Browser As CefBrowser

        Public Sub New(Browser As CefBrowser)
            Me.Browser = Browser
        End Sub

        Public Sub Visit(Source As String) Implements IStringVisitor.Visit
            ' Url is read once so that both events report the same address.
            Dim Url = Browser.Url
            ' SourceCompleted is raised before DocumentCompleted, so its handlers always run
            ' first.
            Browser.OnSourceCompleted(Url)
            Browser.OnDocumentCompleted(New DocumentCompletedEventArgs With {.Url = Url, .Source = Source})
        End Sub
    End Class

    ''' <summary>
    ''' 收集Cookie,Wait等待访问结束
    ''' </summary>
    Public Class CookieVisitor
        Implements ICookieVisitor
        Public ReadOnly Property Cookies As New List(Of Cookie)
        ''' <summary>
        ''' Starts unset. Dispose sets it to mark that no more Visit calls will come, which releases
        ''' Wait.
        ''' </summary>
        Private ReadOnly Done As New System.Threading.ManualResetEvent(False)

        Public Function Visit(Cookie As Cookie, Count As Integer, Total As Integer, ByRef DeleteCookie As Boolean) As Boolean Implements ICookieVisitor.Visit
            Cookies.Add(Cookie)
            ' Returning True keeps the visit going, and DeleteCookie stays False, so cookies are
            ' only read.
            Return True
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Done.Set()
        End Sub

        Public Sub Wait()
            ' Blocks the calling thread with no timeout until Dispose runs.
            Done.WaitOne()
        End Sub
    End Class

    Public Class DocumentCompletedEventArgs
        Inherits EventArgs
        Public Property Url As String
        Public Property Source As String
    End Class

    Public Class NewWindowEventArgs
        Inherits EventArgs
        Public Property Url As String
    End Class

    Public Class BeforeResourceLoadEventArgs
        Inherits EventArgs
        Public Property Request As Request
        ''' <summary>
        ''' Continue by default, so a resource loads unless a handler changes this.
        ''' </summary>
        Public Property [Return] As CefReturnValue = CefReturnValue.Continue
    End Class
End Namespace
