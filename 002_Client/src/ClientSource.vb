' Numbered client origins, starting at 1, each with a display description.
Imports Sy.Data

''' <summary>
''' 客户来源
''' </summary>
Public Enum ClientSource
    <EnumExtension.Description("全球类型")>
    GlobalType = 1
    <EnumExtension.Description("数据营销")>
    DataMarketing = 2
    <EnumExtension.Description("外部导入")>
    ExternalImport = 3
End Enum
