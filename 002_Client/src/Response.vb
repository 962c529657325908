Imports Sy.Data

''' <summary>
''' 返回包
''' </summary>
Public Class Response
    Inherits Sy.Data.JsonObject(Of Response)

    ''' <summary>
    ''' 返回码
    ''' </summary>
    ''' <returns></returns>
    Property Code As Integer

    ''' <summary>
    ''' 返回数据
    ''' </summary>
    ''' <returns></returns>
    Property Data As String

    ''' <summary>
    ''' 静态缺省值:{100}
    ''' </summary>
    Private Shared ReadOnly Empty As New Response(StateCode.Analysis)

    ''' <summary>
    ''' This is the only public constructor; the coded one is private and used for Empty.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' 私有化构造函数
    ''' </summary>
    ''' <param name="Code">返回码</param>
    Private Sub New(ByVal Code As Integer)
        Me.Code = Code
    End Sub

    ''' <summary>
    ''' 解析数据
    ''' </summary>
    Public Shared Function Analysis(ByVal rsp As String) As Response
        Dim rtn = JsonOtherObject(Of Response).DeserializeSafety(rsp)
        ' A failed parse returns the shared Empty (Code 100), never Nothing. Every caller gets the
        ' same instance, so don't modify it.
        Return If(rtn, Empty)
    End Function

End Class
