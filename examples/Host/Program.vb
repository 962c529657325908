''' <summary>
''' 最小的宿主程序: HostExample.exe 更新服务器地址
''' </summary>
Module Program
    Sub Main(Args As String())
        [Call].Server = Args(0)
        ' Sync mode finishes the check, prompt included, before the main form opens.
        [Call].CheckVersion([Call].CheckMode.Sync)
        Application.Run(New Form With {.Text = $"HostExample {[Call].ExeVersion}"})
    End Sub
End Module
