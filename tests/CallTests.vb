Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' Runs HostExample.exe in its own application domain against an UpdateServer.Server serving a
''' temporary release folder, then checks which windows appeared and what the update step left on
''' disk. RunHost lays out the folder with UpdateTests helpers, optionally adds Update/Version.cfg,
''' starts the server, installs Watch in the domain and then executes the host. Watch polls the last
''' open form on a background thread, appends its text and control texts to the domain data "Shown",
''' and dismisses it. The optional After callback runs in the same domain after the host exits.
''' </summary>
Public Class CallTests
    ''' <summary>
    ''' 宿主示例在 T,发布在 T/rel/hostexample;在独立的应用程序域中运行宿主,返回所显示的窗口
    ''' </summary>
    Private Shared Function RunHost(Optional VersionCfg As String = Nothing, Optional After As CrossAppDomainDelegate = Nothing) As (String, String)
        Dim T = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()), Port = UpdateTests.FreePort()
        UpdateTests.Put(T, "rel/hostexample/a.txt=a", "rel/hostexample/Update.list=Version:2.0")
        If VersionCfg IsNot Nothing Then UpdateTests.Put(T, "Update/Version.cfg=" & VersionCfg, "Update/old.txt=old")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "HostExample.exe"), Path.Combine(T, "HostExample.exe"))
        Dim S As New UpdateServer.Server(Port, Path.Combine(T, "rel"))
        S.Start()
        Dim Domain = AppDomain.CreateDomain("host", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            ' Watch is started first because ExecuteAssembly blocks until the host's Main returns,
            ' and that needs its forms closed.
            Domain.DoCallBack(AddressOf Watch)
            Domain.ExecuteAssembly(Path.Combine(T, "HostExample.exe"), {$"http://127.0.0.1:{Port}/"})
            If After IsNot Nothing Then Domain.DoCallBack(After)
            Return (CStr(Domain.GetData("Shown")), T)
        Finally
            S.Stop()
            AppDomain.Unload(Domain)
        End Try
    End Function

    ''' <summary>
    ''' 记录每个窗口的文字;提示框点"继续使用旧版",宿主窗口关闭
    ''' </summary>
    Private Shared Sub Watch()
        Call New System.Threading.Thread(
            Sub()
                Dim Shown As New List(Of String)
                Do
                    System.Threading.Thread.Sleep(200)
                    Dim F = Application.OpenForms.Cast(Of Form).LastOrDefault()
                    If F Is Nothing OrElse Not F.IsHandleCreated Then Continue Do
                    F.Invoke(Sub()
                                 Shown.Add(String.Join("|", {F.Text}.Concat(From C As Control In F.Controls Select C.Text)))
                                 AppDomain.CurrentDomain.SetData("Shown", String.Join(" / ", Shown))
                                 Dim Keep = F.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text = "继续使用旧版")
                                 ' Closing the host form ends its Application.Run, which lets
                                 ' ExecuteAssembly return.
                                 If Keep Is Nothing Then F.Close() Else Keep.PerformClick()
                             End Sub)
                Loop Until If(Shown.LastOrDefault(), "").StartsWith("HostExample")
            End Sub) With {.IsBackground = True}.Start()
    End Sub

    <Fact>
    Public Sub CheckVersionShowsServerMessage()
        Dim R = RunHost()
        ' Without Version.cfg the server's new-version message appears first, with its text and
        ' two buttons joined by |, and then the host form.
        Assert.Equal("提示|发现新版本 2.0|更新|继续使用旧版 / HostExample 1.0.0.0", R.Item1)
        Assert.False(Directory.Exists(Path.Combine(R.Item2, "Update")))
    End Sub

    <Fact>
    Public Sub VersionCfgIsSentAndSameVersionShowsNothing()
        Assert.Equal("HostExample 2.0", RunHost("2.0").Item1)
    End Sub

    Private Shared Sub Export()
        Sy.Update.Call.Export()
    End Sub

    <Fact>
    Public Sub ExportWritesTheBuiltUpdater()
        Dim Dir = Path.Combine(RunHost("1.0", AddressOf Export).Item2, "Update")
        ' Goes four levels up from the test output to the SyUpdate project's net48 Debug build,
        ' which must exist for this test.
        Dim Built = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "001_SyUpdate", "src", "bin", "Debug", "net48")
        Dim Names = Function(D As String) String.Join(" ", From P In Directory.GetFiles(D) Order By P Select Path.GetFileName(P))
        Assert.Equal(Names(Built), Names(Dir))
        Assert.All(Directory.GetFiles(Built), Sub(P) Assert.Equal(File.ReadAllBytes(P), File.ReadAllBytes(Path.Combine(Dir, Path.GetFileName(P)))))
    End Sub
End Class
