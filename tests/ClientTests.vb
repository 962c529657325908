''' <summary>
''' Exercises Client.Core.Instance.Invoke against HTTP servers on a free loopback port; Listen also
''' writes that port into Client.Mod_UserInfo.LoginAddress, so it must run before any server starts.
''' Api handles success replies by logging the data and returning Success. It handles other codes by
''' logging "Result:Data" and returning ReTry. Run passes an Api and a JSON body to Invoke, then
''' returns the result with every log line joined by "|". One test goes through ErpServer.Server,
''' and the theory serves one fixed body per case to check routing and localized messages.
''' </summary>
Public Class ClientTests
    Private Class Api
        Inherits Client.AbsApi
        Public Overrides ReadOnly Property Action As String

        Sub New(Action As String)
            Me.Action = Action
        End Sub

        Public Overrides Function DealSuccess(Result As Integer, Data As String, Log As Sy.Data.LogSub) As TryResult
            Log(Data)
            Return TryResult.Success
        End Function

        Public Overrides Function Deal(Result As Integer, Data As String, Log As Sy.Data.LogSub) As TryResult
            Log($"{Result}:{Data}")
            Return TryResult.ReTry
        End Function
    End Class

    Private Class ExportRequest
        Inherits Sy.Data.JsonObject
        Public Ids As Integer()
    End Class

    ''' <summary>
    ''' 空闲端口,并设为登录地址
    ''' </summary>
    Private Shared Function Listen() As Integer
        ' Assigning to the function name sets the return value; an HttpListener prefix needs the
        ' trailing slash.
        Listen = UpdateTests.FreePort()
        Client.Mod_UserInfo.LoginAddress = $"http://127.0.0.1:{Listen}/"
    End Function

    Private Shared Function Run(Action As String, Json As Sy.Data.JsonObject) As (TryResult, String)
        Dim Logs As New List(Of String)
        Dim Result = Client.Core.Instance.Invoke(New Api(Action), Json, AddressOf Logs.Add)
        ' Two log lines "a" and "b" give "a|b"; no log lines give an empty string.
        Return (Result, String.Join("|", Logs))
    End Function

    <Fact>
    Public Sub InvokeStoresAndReturnsClients()
        Dim Server As New ErpServer.Server
        Server.Start(Listen(), "s1")
        Client.Mod_UserInfo.LoginSession = "s1"
        Try
            Assert.Equal((TryResult.Success, "1"), Run("Upload", New ErpServer.ClientInfo With {.Name = "A", .Email = "a@b.cn", .Phone = "12"}))
            Dim Reply = Run("Export", New ExportRequest With {.Ids = {1}})
            Assert.Equal(TryResult.Success, Reply.Item1)
            ' Exporting id 1 finds the client uploaded just before, so this step relies on Upload
            ' running first.
            Assert.Contains("a@b.cn", Reply.Item2)
        Finally
            Server.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' A Code 1003 reply whose Data is only a space is expected to log nothing at all.
    ''' </summary>
    <Theory>
    <InlineData("{""Code"":1000,""Data"":""d""}", "zh-CN", TryResult.Success, "d")>
    <InlineData("{""Code"":1004}", "zh-CN", TryResult.Fail, "用户未登陆")>
    <InlineData("{""Code"":1004}", "en-US", TryResult.Fail, "User not logged in")>
    <InlineData("{""Code"":1003,""Data"":""Name""}", "zh-CN", TryResult.Fail, "参数有误==>Name")>
    <InlineData("{""Code"":1003,""Data"":"" ""}", "zh-CN", TryResult.Fail, "")>
    <InlineData("{""Code"":10001,""Data"":""d""}", "zh-CN", TryResult.ReTry, "10001:d")>
    <InlineData("<html>", "zh-CN", TryResult.Error, "服务器出现异常:[x]")>
    <InlineData("", "zh-CN", TryResult.Error, "网络或服务器出现异常")>
    Public Sub RepliesAreRouted(Body As String, Culture As String, Result As TryResult, Log As String)
        Listen()
        Dim L As New System.Net.HttpListener, UI = Globalization.CultureInfo.CurrentUICulture
        L.Prefixes.Add(Client.Mod_UserInfo.LoginAddress)
        L.Start()
        Dim Serve = System.Threading.Tasks.Task.Run(
            Sub()
                Dim C = L.GetContext(), Bytes = System.Text.Encoding.UTF8.GetBytes(Body)
                C.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
                C.Response.Close()
            End Sub)
        ' The expected Code 1004 message is Chinese or English depending on this culture; the
        ' saved culture is put back in Finally.
        Globalization.CultureInfo.CurrentUICulture = New Globalization.CultureInfo(Culture)
        Try
            Assert.Equal((Result, Log), Run("x", Nothing))
        Finally
            Globalization.CultureInfo.CurrentUICulture = UI
            ' Waiting on the serving task lets its single request finish before the listener
            ' closes.
            Serve.Wait()
            L.Close()
        End Try
    End Sub
End Class
