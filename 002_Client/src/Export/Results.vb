' Export result codes: Base is 200 * 100 = 20000, so the members that follow are numbered 20001,
' 20002 and 20003.
Imports Sy.Data

Namespace Export
    Public Enum Results
        ApiNum = 200
        Base = ApiNum * 100
        <EnumExtension.Description("客户不存在")>
        ClientNotExist
        <EnumExtension.Description("参数错误")>
        ParameterError
        <EnumExtension.Description("客户数量与id数组 数量不符 但是有部分客户数据")>
        ClientError
    End Enum

End Namespace
