Imports System.Collections.Specialized
Imports System.IO
Imports System.Net

Namespace Net
    ''' <summary>
    ''' HTTP请求
    ''' </summary>
    Public Module Mod_HTTP
        ''' <summary>
        ''' 发送请求,Data为Nothing时为GET;失败时调用ErrorHandler并返回""
        ''' </summary>
        ''' <param name="ResponseHandler">读取返回,为Nothing时以ResponseEncoding读出文本</param>
        Public Function Post(Url As String, Data As Byte(), Cookie As String, Proxy As IWebProxy,
                             UserAgent As String, Referer As String, Accept As String, AcceptLanguage As String,
                             AllowAutoRedirect As Boolean, KeepAlive As Boolean,
                             ContentType As String, Headers As NameValueCollection, Timeout As Integer?,
                             ResponseEncoding As System.Text.Encoding,
                             ResponseHandler As Func(Of HttpWebResponse, Stream, String),
                             ErrorHandler As Action(Of Exception)) As String
            Try
                Dim Request = DirectCast(WebRequest.Create(Url), HttpWebRequest)
                With Request
                    ' Only Nothing means GET; an empty array still sends a POST with a zero-length
                    ' body.
                    .Method = If(Data Is Nothing, "GET", "POST")
                    ' When Proxy is Nothing, the request keeps its default proxy.
                    If Proxy IsNot Nothing Then .Proxy = Proxy
                    .UserAgent = UserAgent
                    .Referer = Referer
                    .Accept = Accept
                    If AcceptLanguage IsNot Nothing Then .Headers("Accept-Language") = AcceptLanguage
                    If Cookie IsNot Nothing Then .Headers("Cookie") = Cookie
                    .AllowAutoRedirect = AllowAutoRedirect
                    .KeepAlive = KeepAlive
                    ' Restricted headers in this collection, such as Content-Type or Host, make
                    ' Add throw, and the Catch below then returns "".
                    If Headers IsNot Nothing Then .Headers.Add(Headers)
                    ' Without a value, HttpWebRequest's default timeout applies.
                    If Timeout.HasValue Then .Timeout = Timeout.Value
                End With
                If Data IsNot Nothing Then
                    Request.ContentType = If(ContentType, "application/x-www-form-urlencoded")
                    ' ContentLength is set before GetRequestStream, which is the order
                    ' HttpWebRequest requires.
                    Request.ContentLength = Data.Length
                    Using RequestStream = Request.GetRequestStream()
                        RequestStream.Write(Data, 0, Data.Length)
                    End Using
                End If
                ' A non-success status makes GetResponse throw WebException, so an error page goes
                ' to ErrorHandler and is never read.
                Using Response = DirectCast(Request.GetResponse(), HttpWebResponse), ResponseStream = Response.GetResponseStream()
                    ' The handler gets the open stream. Both the response and the stream are
                    ' disposed as soon as it returns, so it has to read everything it needs
                    ' inside.
                    If ResponseHandler IsNot Nothing Then Return ResponseHandler(Response, ResponseStream)
                    Using Reader As New StreamReader(ResponseStream, If(ResponseEncoding, System.Text.Encoding.UTF8))
                        Return Reader.ReadToEnd()
                    End Using
                End Using
            Catch ex As Exception
                ErrorHandler?.Invoke(ex)
                ' "" is also what an empty successful body returns; TryGetHtml tracks failure in a
                ' separate flag for this reason.
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' 重试任务,CheckFunc为Nothing时非空文本为成功;都失败时返回""
        ''' </summary>
        Public Function [Try](Task As Func(Of String), Optional MaxTryCount As UInt16 = 5, Optional CheckFunc As Func(Of String, Boolean) = Nothing) As String
            ' Without CheckFunc, any non-empty text counts as success.
            Dim Check = If(CheckFunc, Function(s As String) Not String.IsNullOrEmpty(s))
            Dim Result As String = Nothing
            ' Result keeps the output of the last call to Task and is returned only when Execute
            ' reports success.
            If Sy.Try.Execute(Function() As Boolean
                                  Result = Task()
                                  Return Check(Result)
                              End Function, MaxTryCount) Then
                Return Result
            End If
            Return ""
        End Function

        ''' <summary>
        ''' 获取页面文本(空页面也算成功),请求都失败时返回""
        ''' </summary>
        Public Function TryGetHtml(Url As String, Cookie As String, Proxy As IWebProxy, Data As Byte(),
                                   UserAgent As String, Referer As String, Accept As String, AcceptLanguage As String) As String
            ' Set by ErrorHandler and cleared at the start of each attempt, so an earlier failure
            ' cannot mark a later success as failed.
            Dim Failed As Boolean
            Return [Try](Function()
                             Failed = False
                             Return Post(Url, Data, Cookie, Proxy, UserAgent, Referer, Accept, AcceptLanguage,
                                         True, True, Nothing, Nothing, Nothing, Nothing, Nothing, Sub(ex) Failed = True)
                         End Function, 5, Function(s) Not Failed)
        End Function
    End Module

    ''' <summary>
    ''' 请求工厂
    ''' </summary>
    Public NotInheritable Class Factory
        Public Shared Function Http(Url As String) As HttpRequest
            Return New HttpRequest(Url)
        End Function
    End Class

    ''' <summary>
    ''' 链式HTTP请求
    ''' </summary>
    Public Class HttpRequest
        Public ReadOnly Property Url As String
        Private Data As String
        Private Cookies As String

        Public Sub New(Url As String)
            Me.Url = Url
        End Sub

        ''' <summary>
        ''' Returns Me so setters can be chained after Factory.Http.
        ''' </summary>
        Public Function SetData(Data As String) As HttpRequest
            Me.Data = Data
            Return Me
        End Function

        Public Function SetCookies(Cookies As String) As HttpRequest
            Me.Cookies = Cookies
            Return Me
        End Function

        ''' <summary>
        ''' 发送POST,返回文本,失败返回""
        ''' </summary>
        Public Function Post() As String
            ' Nothing becomes an empty body, so this always sends POST with form content type and
            ' UTF-8 bytes. AcceptLanguage.Config is read at call time.
            Return Mod_HTTP.Post(Url, System.Text.Encoding.UTF8.GetBytes(If(Data, "")), Cookies, Nothing, Nothing, Nothing, Nothing,
                                 AcceptLanguage.Config, True, True, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        End Function
    End Class

    ''' <summary>
    ''' 请求所带的Accept-Language
    ''' </summary>
    Public NotInheritable Class AcceptLanguage
        ''' <summary>
        ''' Shared and writable, so a change affects every later HttpRequest.Post in the process.
        ''' </summary>
        Public Shared Property Config As String = "zh-CN,zh;q=0.9"
    End Class
End Namespace
