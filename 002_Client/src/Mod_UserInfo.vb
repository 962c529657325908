''' <summary>
''' 登录信息,由调用方设置
''' </summary>
Public Module Mod_UserInfo
    ''' <summary>
    ''' 服务器地址
    ''' </summary>
    Public Property LoginAddress As String

    ''' <summary>
    ''' 会话
    ''' </summary>
    Public Property LoginSession As String
End Module
