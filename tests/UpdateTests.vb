Imports System.IO
Imports Sy.Data
Imports C = Sy.Update.Common

Public Class UpdateTests
    ''' <summary>
    ''' Each item is "relative path=content"; folders are created as needed and the file is
    ''' overwritten.
    ''' </summary>
    Friend Shared Sub Put(Root As String, ParamArray Items As String())
        For Each It In Items
            Dim P = Path.Combine(Root, It.Split("="c)(0))
            Directory.CreateDirectory(Path.GetDirectoryName(P))
            File.WriteAllText(P, It.Split("="c)(1))
        Next
    End Sub

    ''' <summary>
    ''' 安装副本在 T/inst (Update.exe 在 T/inst/Update),发布在 T/rel/app
    ''' </summary>
    Friend Shared Function Setup(Jumper As Boolean) As String
        ' A random temp folder keeps each test's files apart.
        Dim T = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        ' Compared with the release, same.txt matches, changed.txt differs and sub/new.txt is
        ' missing. Update.list asks for version 2.0, renames old.txt and deletes gone.txt.
        Put(T, "inst/App.exe=exe1", "inst/same.txt=same", "inst/changed.txt=old", "inst/old.txt=r", "inst/gone.txt=g",
            "rel/app/App.exe=exe1", "rel/app/same.txt=same", "rel/app/changed.txt=new", "rel/app/sub/new.txt=n",
            "rel/app/Update.list=Version:2.0" & vbLf & "Rename:old.txt>renamed.txt" & vbLf & "Delete:gone.txt")
        ' With Jumper.exe present the updater logs "Copy Jump To ExePath Success"; without it the
        ' log holds "Failed".
        If Jumper Then Put(T, "inst/Update/Jumper.exe=jumper")
        Dim Bin = AppDomain.CurrentDomain.BaseDirectory
        Directory.CreateDirectory(Path.Combine(T, "inst", "Update"))
        ' The updater and its libraries come from the test's own output folder.
        For Each N In {"Update.exe", "SyLib.dll", "Newtonsoft.Json.dll"}
            File.Copy(Path.Combine(Bin, N), Path.Combine(T, "inst", "Update", N))
        Next
        Return T
    End Function

    Friend Shared Function Run(T As String, Port As Integer) As Process
        ' The single argument is server address, release folder and exe name joined by "|", and
        ' the updater runs under mono.
        Return Process.Start(New ProcessStartInfo("mono", $"""{Path.Combine(T, "inst", "Update", "Update.exe")}"" ""http://127.0.0.1:{Port}/|app|App.exe""") With {.UseShellExecute = False})
    End Function

    Friend Shared Function FreePort() As Integer
        ' Port 0 lets the system choose a free port; the listener is stopped at once so the caller
        ' can bind that port.
        Dim L As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        L.Start()
        FreePort = DirectCast(L.LocalEndpoint, Net.IPEndPoint).Port
        L.Stop()
    End Function

    ''' <summary>
    ''' Update 文件夹以外的文件及内容
    ''' </summary>
    Friend Shared Function Tree(Inst As String) As String
        ' Files under the Update folder are skipped. The rest are sorted and written as "relative
        ' path=content" with single spaces, and Substring drops the root and its separator, e.g.
        ' inst/sub/new.txt becomes "sub/new.txt=n".
        Return String.Join(" ", From F In Directory.GetFiles(Inst, "*", SearchOption.AllDirectories)
                                Where Not F.StartsWith(Path.Combine(Inst, "Update")) Order By F
                                Select F.Substring(Inst.Length + 1) & "=" & File.ReadAllText(F))
    End Function

    Private Shared Function Release(T As String, Dic As String) As C.ServerDirectory
        ' The server's Answer is called directly, without Start, with a request for folder Dic;
        ' its reply is deserialized into the release tree.
        Return BinObject.DeserializeSafety(Of C.ServerDirectory)(New UpdateServer.Server(FreePort, Path.Combine(T, "rel")).Answer($"ServerDic:{Dic},ExeVersion:Dir,Over"))
    End Function

    <Fact>
    Public Sub UpdatesInstalledCopy()
        Dim T = Setup(True), Port = FreePort()
        Dim S As New UpdateServer.Server(Port, Path.Combine(T, "rel"))
        S.Start()
        Dim P = Run(T, Port)
        Try
            Assert.True(P.WaitForExit(60000))
            Assert.Equal(0, P.ExitCode)
        Finally
            If Not P.HasExited Then P.Kill()
            S.Stop()
        End Try
        Dim I = Path.Combine(T, "inst"), U = Path.Combine(I, "Update")
        Assert.Equal("App.exe=exe1 changed.txt=new renamed.txt=r same.txt=same sub/new.txt=n", Tree(I))
        Assert.Equal("2.0", File.ReadAllText(Path.Combine(U, "Version.cfg")))
        ' Afterwards the Update folder also holds the run log and Version.cfg, and Jumper.exe is
        ' kept.
        Assert.Equal({"Jumper.exe", "Newtonsoft.Json.dll", "SyLib.dll", "Update.exe", "UpdateRuntime.Log", "Version.cfg"}, Directory.GetFiles(U).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        Dim Log = File.ReadAllText(Path.Combine(U, "UpdateRuntime.Log")), At = 0
        For Each M In {"Copy ExePath To OLDEXE Success", "Copy Jump To ExePath Success", "Deserialize ServerDirectory Success", "↑Check And DownLoad Completed↑",
                       "↑Rename Completed↑", "↑Delete Completed↑", "CreateOrExists:sub", "↑Folder Completed↑", "NonExists:same.txt", "↑File Completed↑",
                       "↑Open Completed↑", "↑DEL TMEP Completed↑", "Write ", "Update Completed"}
            ' Each search starts where the previous message was found, so the messages must appear
            ' in this order.
            At = Log.IndexOf(M, At)
            Assert.True(At >= 0, M)
        Next
        Assert.Contains("CopyFromOLDExe[App.exe]", Log)
        Assert.Contains("MoveSuccess:changed.txt", Log)
    End Sub

    <Fact>
    Public Sub FileCheckTempAndInvoke()
        Dim T = Setup(False), I = Path.Combine(T, "inst")
        Dim Root = Release(T, "app").Root, Fs As New List(Of C.File), Old As String = Nothing
        Root.SetRootPath(I)
        Root.ForEachFiles(Function(f)
                              f.SetCurPath(Path.Combine(I, "Update"))
                              Fs.Add(f)
                              Return True
                          End Function)
        Dim Same = Fs.Single(Function(f) f.Name = "same.txt"), Changed = Fs.Single(Function(f) f.Name = "changed.txt"), NewF = Fs.Single(Function(f) f.Name = "new.txt")
        ' Check takes Old by reference. The unchanged file passes, the changed one fails and sets
        ' Old to the installed file's FileID, and the missing new.txt fails and leaves Old as
        ' Nothing.
        Assert.True(Same.Check(Old))
        Assert.False(Changed.Check(Old))
        Assert.Equal(Sy.Security.FileID.Calc(Path.Combine(I, "changed.txt")), Old)
        Assert.False(NewF.Check(Old))
        Assert.Null(Old)
        ' Before any temp file exists, Invoke reports NonExists.
        Assert.False(Changed.TempExists)
        Assert.Equal(C.Result.NonExists, Changed.Invoke())
        File.WriteAllText(Changed.TempName, "ne")
        ' TempExists also checks the content: "ne" is rejected, while "new", the release's text,
        ' is accepted.
        Assert.False(Changed.TempExists)
        File.WriteAllText(Changed.TempName, "new")
        Assert.True(Changed.TempExists)
        ' Invoke puts the temp file in place, after which Check passes.
        Assert.Equal(C.Result.Success, Changed.Invoke())
        Assert.True(Changed.Check(Old))
        File.WriteAllText(NewF.TempName, "n")
        ' No folder step has created sub in the installed copy here; the full run does that
        ' ("CreateOrExists:sub") before its file step.
        Assert.Equal(C.Result.Fail, NewF.Invoke())
    End Sub

    <Fact>
    Public Sub MissingEntriesAndBadBytes()
        Dim T = Setup(False)
        ' Each entry names no.txt, which the installed copy lacks.
        Put(T, "rel/bad/Update.list=Rename:no.txt>x.txt" & vbLf & "Delete:no.txt" & vbLf & "Open:no.txt")
        Dim Root = Release(T, "bad").Root
        Root.SetRootPath(Path.Combine(T, "inst"))
        Assert.Equal(C.Result.NonExists, Root.Renames.Single.Invoke())
        Assert.Equal(C.Result.NonExists, Root.Deletes.Single.Invoke())
        Assert.Equal(C.Result.NonExists, Root.Opens.Single.Invoke())
        ' Bytes that are not a serialized tree give Nothing instead of an exception.
        Assert.Null(BinObject.DeserializeSafety(Of C.ServerDirectory)({1, 2, 3}))
    End Sub
End Class

Public Class UpdateDownTests
    ''' <summary>
    ''' 回复短于其 Content-Length 后断开的服务器
    ''' </summary>
    Private Shared Function ServeShort() As Net.HttpListener
        Dim L As New Net.HttpListener
        L.Prefixes.Add($"http://127.0.0.1:{UpdateTests.FreePort()}/")
        L.Start()
        System.Threading.Tasks.Task.Run(Sub()
                                            Try
                                                Do
                                                    Dim C = L.GetContext
                                                    C.Request.InputStream.CopyTo(Stream.Null)
                                                    ' Content-Length promises 100 bytes, but only 3 are
                                                    ' written before Abort drops the connection.
                                                    C.Response.ContentLength64 = 100
                                                    C.Response.OutputStream.Write({1, 2, 3}, 0, 3)
                                                    C.Response.Abort()
                                                Loop
                                            Catch
                                            End Try
                                        End Sub)
        Return L
    End Function

    ''' <summary>
    ''' 运行 Update.exe 直到 Exit Update、退出或100秒,返回其日志
    ''' </summary>
    Private Shared Function RunToExit(T As String, Port As Integer) As String
        Dim LogPath = Path.Combine(T, "inst", "Update", "UpdateRuntime.Log"), Log = ""
        Dim P = UpdateTests.Run(T, Port), Sw = Stopwatch.StartNew
        ' WaitForExit(500) both paces the polling and ends the loop when the updater exits; the
        ' log is reread every half second.
        Do Until Log.Contains("Exit Update") OrElse Sw.Elapsed.TotalSeconds > 100 OrElse P.WaitForExit(500)
            If File.Exists(LogPath) Then Log = File.ReadAllText(LogPath)
        Loop
        ' The updater may still be running after logging "Exit Update", so it is killed.
        If Not P.HasExited Then P.Kill()
        Return Log
    End Function

    ''' <summary>
    ''' 无Jumper.exe、服务器未开: 两处各重试5次(约34秒);同时另一副本的服务器回复不全,下载重试5次后失败
    ''' </summary>
    <Fact>
    Public Sub DownServerLeavesCopyAsItWas()
        Using Server = ServeShort()
            Dim T = UpdateTests.Setup(False), I = Path.Combine(T, "inst"), Before = UpdateTests.Tree(I)
            ' A second copy with Jumper.exe runs at the same time against the short-reply server,
            ' sharing the long wait.
            Dim Cut = System.Threading.Tasks.Task.Run(Function() RunToExit(UpdateTests.Setup(True), New Uri(Server.Prefixes.First).Port))
            ' The main copy points at a free port where nothing listens.
            Dim Log = RunToExit(T, UpdateTests.FreePort())
            Assert.Contains("Copy Jump To ExePath Failed", Log)
            Assert.Contains("ServerDir Is Null", Log)
            Assert.Equal(Before, UpdateTests.Tree(I))
            Assert.False(File.Exists(Path.Combine(I, "Update", "Version.cfg")))
            Assert.Contains("ServerDir Is Null", Cut.Result)
        End Using
    End Sub
End Class
