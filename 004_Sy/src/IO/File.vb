Namespace IO
    ''' <summary>
    ''' 文件操作
    ''' </summary>
    Public NotInheritable Class File
        ''' <summary>
        ''' Returns False, without throwing, for a missing file, a directory, or an invalid path.
        ''' </summary>
        Public Shared Function Exists(Path As String) As Boolean
            Return System.IO.File.Exists(Path)
        End Function

        Public Shared Sub Delete(Path As String)
            ' Deleting a missing file does not throw, but a missing directory in the path does.
            System.IO.File.Delete(Path)
        End Sub

        Public Shared Sub Copy(Source As String, Dest As String, Overwrite As Boolean)
            ' When Overwrite is False, an existing Dest throws IOException.
            System.IO.File.Copy(Source, Dest, Overwrite)
        End Sub

        Public Shared Function ReadAllBytes(Path As String) As Byte()
            Return System.IO.File.ReadAllBytes(Path)
        End Function

        Public Shared Sub WriteAllBytes(Path As String, Bytes As Byte())
            System.IO.File.WriteAllBytes(Path, Bytes)
        End Sub

        Public Shared Function ReadAllText(Path As String) As String
            ' Detects the encoding from a byte-order mark and otherwise reads UTF-8.
            Return System.IO.File.ReadAllText(Path)
        End Function

        Public Shared Sub WriteAllText(Path As String, Text As String)
            ' Replaces any existing content and writes UTF-8 without a byte-order mark.
            System.IO.File.WriteAllText(Path, Text)
        End Sub

        Public Shared Sub AppendAllText(Path As String, Text As String, Encoding As System.Text.Encoding)
            ' Creates the file if it does not exist.
            System.IO.File.AppendAllText(Path, Text, Encoding)
        End Sub
    End Class
End Namespace
