''' <summary>
''' 示例: Example.exe http://127.0.0.1:port/ session
''' 上传两个客户、一个重复的和一个邮箱非法的,再导出
''' </summary>
Module Program
    ''' <summary>
    ''' Fields sent for one upload; it carries no Id, which the ErpServer program assigns on
    ''' success.
    ''' </summary>
    Class ClientInfo
        Inherits JsonObject
        Public Name, Email, Phone As String
        Public Source As ClientSource
    End Class

    Class ExportRequest
        Inherits JsonObject
        Public Ids As Integer()
    End Class

    Class UploadApi
        Inherits AbsApi
        ''' <summary>
        ''' Collects the ids of successful uploads in order; one instance serves every upload, so
        ''' the whole list reaches Export.
        ''' </summary>
        Public ReadOnly Ids As New List(Of Integer)

        Public Overrides ReadOnly Property Action As String = "Upload"

        Public Overrides Function DealSuccess(Result As Integer, Data As String, Log As LogSub) As TryResult
            ' Data is converted implicitly to Integer, so a non-numeric reply throws
            ' InvalidCastException.
            Ids.Add(Data)
            Log($"上传成功 id={Data}")
            Return TryResult.Success
        End Function

        Public Overrides Function Deal(Result As Integer, Data As String, Log As LogSub) As TryResult
            ' The raw result code is cast to Upload.Results to log its description.
            Log(CType(Result, Upload.Results).GetDescription())
            Return TryResult.Fail
        End Function
    End Class

    Class ExportApi
        Inherits AbsApi

        Public Overrides ReadOnly Property Action As String = "Export"

        Public Overrides Function DealSuccess(Result As Integer, Data As String, Log As LogSub) As TryResult
            Log($"导出: {Data}")
            Return TryResult.Success
        End Function

        Public Overrides Function Deal(Result As Integer, Data As String, Log As LogSub) As TryResult
            Log($"{CType(Result, Export.Results).GetDescription()}: {Data}")
            Return TryResult.Fail
        End Function
    End Class

    Sub Main(args As String())
        ' args(0) is the server address and args(1) the session; fewer arguments throw
        ' IndexOutOfRangeException.
        Mod_UserInfo.LoginAddress = args(0)
        Mod_UserInfo.LoginSession = args(1)
        Dim Log As LogSub = AddressOf Console.WriteLine
        Dim Upload As New UploadApi
        ' Against the ErpServer program here, the first two get ids 1 and 2, the third matches the
        ' first's email and is refused as ClientExist, and the fourth, lacking @, fails with
        ' EmailError, so Ids ends as {1, 2}.
        For Each Info In {
            New ClientInfo With {.Name = "张三", .Email = "zhang@example.com", .Phone = "13800000001", .Source = ClientSource.DataMarketing},
            New ClientInfo With {.Name = "李四", .Email = "li@example.com", .Phone = "13800000002", .Source = ClientSource.ExternalImport},
            New ClientInfo With {.Name = "张三", .Email = "zhang@example.com", .Phone = "13800000001", .Source = ClientSource.DataMarketing},
            New ClientInfo With {.Name = "王五", .Email = "wang.example.com", .Phone = "13800000003", .Source = ClientSource.GlobalType}}
            Core.Instance.Invoke(Upload, Info, Log)
        Next
        Core.Instance.Invoke(New ExportApi, New ExportRequest With {.Ids = Upload.Ids.ToArray()}, Log)
    End Sub
End Module
