Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Namespace Data
    ''' <summary>
    ''' 二进制序列化
    ''' </summary>
    Public NotInheritable Class BinObject
        Public Shared Function Serialize(Obj As Object) As Byte()
            Using Stream As New MemoryStream
                ' Obj and every object it references must be marked Serializable, or
                ' BinaryFormatter throws.
                Call New BinaryFormatter().Serialize(Stream, Obj)
                Return Stream.ToArray()
            End Using
        End Function

        ''' <summary>
        ''' 反序列化失败返回Nothing
        ''' </summary>
        Public Shared Function DeserializeSafety(Of T)(Bytes As Byte()) As T
            Try
                Using Stream As New MemoryStream(Bytes)
                    ' Any failure returns Nothing, which is the default value for value types.
                    ' That includes a null array, corrupt bytes, or a graph whose type does not
                    ' fit T.
                    Return DirectCast(New BinaryFormatter().Deserialize(Stream), T)
                End Using
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
