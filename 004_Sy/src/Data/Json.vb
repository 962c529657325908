Imports Newtonsoft.Json

Namespace Data
    ''' <summary>
    ''' 可序列化为Json的对象
    ''' </summary>
    Public Class JsonObject
        Public Function ToJson() As String
            ' Serializes the runtime type, so public members of derived classes are included.
            Return JsonConvert.SerializeObject(Me)
        End Function
    End Class

    Public Class JsonObject(Of T)
        Inherits JsonObject
    End Class

    ''' <summary>
    ''' 任意类型的Json解析
    ''' </summary>
    Public NotInheritable Class JsonOtherObject(Of T)
        ''' <summary>
        ''' 解析失败返回Nothing
        ''' </summary>
        Public Shared Function DeserializeSafety(Json As String) As T
            Try
                ' Any parse error returns Nothing; the input "null" also gives Nothing without
                ' throwing.
                Return JsonConvert.DeserializeObject(Of T)(Json)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
