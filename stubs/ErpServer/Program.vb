''' <summary>
''' Stand-in for the ERP server, which can't be had: ErpServer.exe port session
''' </summary>
Module Program
    Sub Main(args As String())
        Call New Server().Start(CInt(args(0)), args(1))
        Console.WriteLine($"ERP stand-in listening on http://127.0.0.1:{args(0)}/")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
