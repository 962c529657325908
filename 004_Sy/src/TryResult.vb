''' <summary>
''' 重试结果
''' </summary>
Public Enum TryResult
    Success
    ReTry
    Fail
    [Error]
End Enum
