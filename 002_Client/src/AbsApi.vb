' Base class for API handlers: subclasses supply the endpoint path and Deal for codes outside
' StateCode. The default DealSuccess returns Success without logging, and the default DealFail
' logs the code's description and returns Fail.
Imports System.Runtime.CompilerServices
Imports Sy.Data

Public MustInherit Class AbsApi
    Implements IApi

    '路径
    Public MustOverride ReadOnly Property Action As String Implements IApi.Action

    '处理
    Public MustOverride Function Deal(ByVal Result As Integer, ByVal Data As String, ByVal Log As LogSub) As TryResult Implements IApi.Deal

    '展示成功内容
    Public Overridable Function DealSuccess(ByVal Result As Integer, ByVal Data As String, ByVal Log As LogSub) As TryResult Implements IApi.DealSuccess
        Return TryResult.Success
    End Function

    '展示失败内容
    Public Overridable Function DealFail(ByVal Result As StateCode, ByVal Data As String, ByVal Log As LogSub) As TryResult Implements IApi.DealFail
        ' For Parameter errors, the server's data is appended to the description, and nothing is
        ' logged if the data is blank. Any other code logs only its description.
        If Result = StateCode.Parameter Then
            If Not String.IsNullOrWhiteSpace(Data) Then
                Log($"{Result.GetDescription()}==>{Data}")
            End If
        Else
            Log(Result.GetDescription)
        End If
        Return TryResult.Fail
    End Function
End Class
