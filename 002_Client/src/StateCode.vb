' Server response codes, each with a default, a zh-CN and an en-US description. Core.Invoke checks
' the response Code against this enum: Success goes to DealSuccess, any other listed value goes to
' DealFail, and an unlisted number goes to the API's own Deal. Analysis is also what
' Response.Analysis returns when the body cannot be deserialized, and Invoke then logs a server
' exception without dispatching.
Imports Sy.Data

''' <summary>
''' Values are sparse (100, 1000 to 1005, 9999), so Enum.IsDefined rejects numbers in between, such
''' as 1006, and those reach Deal.
''' </summary>
Public Enum StateCode
    ''' <summary>
    ''' 数据解析失败
    ''' </summary>
    <EnumExtension.Description("数据解析出错")>
    <EnumExtension.Description("zh-CN", "数据解析出错")>
    <EnumExtension.Description("en-US", "Data parsing error")>
    Analysis = 100
    ''' <summary>
    ''' 成功
    ''' </summary>
    <EnumExtension.Description("成功")>
    <EnumExtension.Description("zh-CN", "成功")>
    <EnumExtension.Description("en-US", "success")>
    Success = 1000
    ''' <summary>
    ''' 校验版本号失败
    ''' </summary>
    <EnumExtension.Description("版本校验不通过")>
    <EnumExtension.Description("zh-CN", "版本校验不通过")>
    <EnumExtension.Description("en-US", "Version verification failed")>
    Version = 1001
    ''' <summary>
    ''' 校验字段不合法
    ''' </summary>
    <EnumExtension.Description("字段不合法")>
    <EnumExtension.Description("zh-CN", "字段不合法")>
    <EnumExtension.Description("en-US", "Invalid field")>
    Field = 1002
    ''' <summary>
    ''' 参数有误
    ''' </summary>
    <EnumExtension.Description("参数有误")>
    <EnumExtension.Description("zh-CN", "参数有误")>
    <EnumExtension.Description("en-US", "Incorrect parameters")>
    Parameter = 1003
    ''' <summary>
    ''' 未登陆
    ''' </summary>
    <EnumExtension.Description("用户未登陆")>
    <EnumExtension.Description("zh-CN", "用户未登陆")>
    <EnumExtension.Description("en-US", "User not logged in")>
    User = 1004
    ''' <summary>
    ''' 未实现
    ''' </summary>
    <EnumExtension.Description("服务器未实现")>
    <EnumExtension.Description("zh-CN", "服务器未实现")>
    <EnumExtension.Description("en-US", "Server not implemented")>
    NotImpt = 1005
    ''' <summary>
    ''' 未知错误
    ''' </summary>
    <EnumExtension.Description("未知错误")>
    <EnumExtension.Description("zh-CN", "未知错误")>
    <EnumExtension.Description("en-US", "unknown mistake")>
    Unknow = 9999

End Enum
