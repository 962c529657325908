Imports System.Security.Cryptography

Namespace Security
    ''' <summary>
    ''' 文件内容标识
    ''' </summary>
    Public NotInheritable Class FileID
        ''' <summary>
        ''' 文件不存在返回Nothing
        ''' </summary>
        Public Shared Function Calc(Path As String) As String
            ' Reads the whole file into memory. Returning Nothing for a missing file makes
            ' comparisons against a stored ID come out False.
            Return If(System.IO.File.Exists(Path), Calc(System.IO.File.ReadAllBytes(Path)), Nothing)
        End Function

        Public Shared Function Calc(Bytes As Byte()) As String
            Using Hasher = MD5.Create()
                ' Returns the MD5 hash as 32 uppercase hex characters with no separators, so
                ' Equals against an ID in another case returns False.
                Return BitConverter.ToString(Hasher.ComputeHash(Bytes)).Replace("-", "")
            End Using
        End Function
    End Class
End Namespace
