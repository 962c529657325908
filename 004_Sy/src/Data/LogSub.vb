Namespace Data
    ''' <summary>
    ''' 日志输出
    ''' </summary>
    Public Delegate Sub LogSub(Message As String)

    ''' <summary>
    ''' 时间格式
    ''' </summary>
    Public NotInheritable Class DataTimeFormat
        ''' <summary>
        ''' 日志时间,Nothing为当前时间
        ''' </summary>
        Public Shared Function [Default](Time As Date?) As String
            Return If(Time, Date.Now).ToString("yyyy-MM-dd HH:mm:ss.fff")
        End Function
    End Class
End Namespace
