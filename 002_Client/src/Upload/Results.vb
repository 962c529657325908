' Upload result codes: Base is 100 * 100 = 10000, so ClientExist through DataNotExist are numbered
' 10001 to 10007. None of these are StateCode values, so Core.Invoke routes them to Deal.
Imports Sy.Data

Namespace Upload
    Public Enum Results
        ApiNum = 100
        Base = ApiNum * 100
        <EnumExtension.Description("该客户已存在")>
        ClientExist
        <EnumExtension.Description("参数错误")>
        ParameterError
        <EnumExtension.Description("邮箱非法")>
        EmailError
        <EnumExtension.Description("导入失败")>
        ImportFail
        <EnumExtension.Description("手机号非法")>
        PhoneError
        <EnumExtension.Description("导入初始化失败")>
        ImportInitializtionFailed
        <EnumExtension.Description("数据不已存在")>
        DataNotExist
    End Enum

End Namespace
