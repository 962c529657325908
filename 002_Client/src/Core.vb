Imports Sy.Data
Imports Sy.Net
Imports Sy.Text

''' <summary>
''' ERP API 核心
''' </summary>
Public Class Core
    Inherits SingletonObject(Of Core)
    ''' <summary>
    ''' 字段名
    ''' </summary>
    Private Const FieldName As String = "request"

    ''' <summary>
    ''' 版本
    ''' </summary>
    Private Const Version As String = "20210531"

    ''' <summary>
    ''' 服务器注册地址
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property ServerAddress As String
        Get
            Return Mod_UserInfo.LoginAddress
        End Get
    End Property

    ''' <summary>
    ''' 会话消息
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property ServerSession As String
        Get
            Return Mod_UserInfo.LoginSession
        End Get
    End Property

    ''' <summary>
    ''' 返回数据  锁定线程
    ''' </summary>
    ''' <param name="Action"></param>
    ''' <param name="JsonObject"></param>
    Public Function PostData(ByVal Action As String, ByVal JsonObject As JsonObject) As String
        ' A fresh timestamp is read on every call; the version and timestamp go in the query
        ' string, not the body.
        Dim Url = $"{ServerAddress}{Action}?version={Version}&t={Mod_GlobalFunction.GetTimeStamp}"
        ' A null JsonObject is sent as the literal JSON text "null", not as an empty body.
        Dim str = If(JsonObject Is Nothing, "null", JsonObject.ToJson)
        Dim data = $"{FieldName}={Encode.Url_Encode(str, Nothing)}"
        ' The url-encoded request field is posted as the body, and the logged-in session is sent as the erp_session
        ' cookie.
        Dim result =
            Factory.
                Http(Url).
                SetData(data).
                SetCookies($"erp_session={ServerSession};").
                Post
        Return result
    End Function

    ''' <summary>
    ''' 通用调用接口，并返回结果  锁定线程
    ''' </summary>
    ''' <param name="Api"></param>
    ''' <param name="JsonObject"></param>
    Public Function Invoke(ByVal Api As IApi, ByVal JsonObject As JsonObject, ByVal Log As LogSub) As TryResult
        Dim str = PostData(Api.Action, JsonObject)
        ' Analysis never returns Nothing; a reply that cannot be parsed comes back with Code 100
        ' (Analysis).
        Dim rsp = Response.Analysis(str)
        ' An empty reply is logged as a network or server fault and returns TryResult.Error.
        If str.Length > 0 Then
            ' Code 100 covers both an unparseable reply and a server that sent 100; both log the
            ' action and return Error.
            If rsp.Code.Equals(StateCode.Analysis) Then
                Log($"服务器出现异常:[{Api.Action}]")
            Else
                '动态展示 结合StateCode
                Dim Result As StateCode
                ' Only codes defined in StateCode reach DealSuccess or DealFail; any other code,
                ' such as the Client result codes, goes to Deal.
                If [Enum].IsDefined(GetType(StateCode), rsp.Code) AndAlso [Enum].TryParse(Of StateCode)(rsp.Code, Result) Then
                    If Result = StateCode.Success Then
                        ' DealSuccess receives the raw integer, which is always 1000 here.
                        Return Api.DealSuccess(rsp.Code, rsp.Data, Log)
                    End If
                    Return Api.DealFail(Result, rsp.Data, Log)
                End If
                Return Api.Deal(rsp.Code, rsp.Data, Log)
            End If
        Else
            Log("网络或服务器出现异常")
        End If
        Return TryResult.Error
    End Function

End Class
