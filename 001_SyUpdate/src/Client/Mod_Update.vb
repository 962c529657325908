Imports Sy.Data
Imports Sy.Net.Mod_HTTP
Imports Sy.Text
Imports Sy.Update.Common
Imports Sy.Drawing.Mod_Control
Imports Sy.Threading
Imports Sy.Net
Imports Sy.Security

Namespace Sy.Update.Client
''' <summary>
''' Runs a self-update of an installed program from a background thread and reports progress through
''' two progress controls and a title label. The host first passes in the controls through InitUI.
''' It sets the path fields and calls Init, then calls Start. Update backs up the installed
''' executable and puts Jumper.exe in its place. It then fetches a ServerDirectory, downloads every
''' changed file to a temp name and works through the rename, delete, folder, file-move and open
''' phases in that order. Any failing phase stops the run. After the finish steps it ends the
''' process.
''' </summary>
Module Mod_Update

    '服务器地址(包含版本文件和更新包)
    Public Server As String
    ''' <summary>
    ''' Server is the URL every request is posted to, while ServerDic is embedded in each request
    ''' body to pick the server-side directory.
    ''' </summary>
    Public ServerDic As String

    ''' <summary>
    ''' Folder the updater runs from; OLDEXE, Jumper.exe, the log, the version file and the files'
    ''' current path are all resolved against it, and its parent folder becomes ExePath.
    ''' </summary>
    Public CurPath As String

    ''' <summary>
    ''' File removed in the finish steps once an update has fully succeeded.
    ''' </summary>
    Public ConfigPath As String

    '安装路径
    Public ExeName As String
    ''' <summary>
    ''' Set by Update to the parent folder of CurPath, not by the host.
    ''' </summary>
    Public ExePath As String

    ''' <summary>
    ''' Update writes download progress to UIDown and move progress to UIDeploy; UITitle and UIExit
    ''' are changed through Invoke because Update runs on UpdateThread.
    ''' </summary>
    Public UIDown As Ctl_Progress
    Public UIDeploy As Ctl_Progress
    Public UITitle As Label
    Public UIExit As Button

    Private Const LogName As String = "UpdateRuntime.Log"
    ''' <summary>
    ''' Filled in by Init; Log writes to it, so Init must run before anything is logged.
    ''' </summary>
    Public LogPath As String

    Private Const VersionName As String = "Version.cfg"
    ''' <summary>
    ''' Written with the server's version after success, or deleted when the directory carries no
    ''' version file.
    ''' </summary>
    Public VersionPath As String

    ''' <summary>
    ''' Each message is appended as one timestamped line, so the file grows across calls until
    ''' Update deletes it at its start.
    ''' </summary>
    Public Log As New LogSub(
        Sub(m As String)
            IO.File.AppendAllText(LogPath, $"{DataTimeFormat.Default(Nothing)} {m}{Environment.NewLine}", Encoding.Default)
        End Sub)

    ''' <summary>
    ''' Runs Update off the UI thread; a .NET Thread object can be started only once, so Start works
    ''' once per process.
    ''' </summary>
    Private ReadOnly _
        UpdateThread As New Thread(
            Sub()
                Log("Begin Update")
                Update()
                Log("Exit Update")
            End Sub)


    ''' <summary>
    ''' Stores the controls in the module fields before the private overload resets them, so it must
    ''' run before Start or Update would touch null fields.
    ''' </summary>
    Public Sub InitUI(Lab_Title As Label,
                      Ctl_Down As Ctl_Progress,
                      Ctl_Deploy As Ctl_Progress,
                      Btn_Exit As Button)
        UITitle = Lab_Title
        UIDown = Ctl_Down
        UIDeploy = Ctl_Deploy
        UIExit = Btn_Exit
        InitUI()
    End Sub

    ''' <summary>
    ''' Puts both progress controls back to an empty 0% state; Adapter(True) is called after the
    ''' values are set so the controls pick up the new data.
    ''' </summary>
    Private Sub InitUI()
        UIDown.ShowData.LogoVisible.Value = False
        UIDown.ShowData.Title.Value = "初始化"
        UIDown.ShowData.ProgressText.Value = ""
        UIDown.ShowData.Speed.Value = ""
        UIDown.ShowData.ProgressValue.Value = 0.0F
        UIDown.Adapter(True)
        UIDeploy.ShowData.LogoVisible.Value = False
        UIDeploy.ShowData.Title.Value = "正在安装"
        UIDeploy.ShowData.ProgressText.Value = ""
        UIDeploy.ShowData.Speed.Value = ""
        UIDeploy.ShowData.ProgressValue.Value = 0.0F
        UIDeploy.Adapter(True)
    End Sub

    ''' <summary>
    ''' Builds the log and version paths from CurPath, so CurPath must already be assigned.
    ''' </summary>
    Public Sub Init()
        LogPath = System.IO.Path.Combine(CurPath, LogName)
        VersionPath = System.IO.Path.Combine(CurPath, VersionName)
    End Sub

    Public Sub [Start]()
        UpdateThread.Start()
    End Sub

    ''' <summary>
    ''' Runs the whole update; each failure sets a failure title and returns early, and only full
    ''' success reaches Environment.Exit.
    ''' </summary>
    Public Sub Update()
        Try
            ' Clears the previous run's log so the file holds only this run's messages.
            If IO.File.Exists(LogPath) Then IO.File.Delete(LogPath)
        Catch ex As Exception
            Log($"DeleteOldLog Fail:{ex.Message}")
        End Try
        ' Backup copy of the installed executable, kept in the updater folder under a fixed name
        ' with no extension.
        Dim OldExePath As String = System.IO.Path.Combine(CurPath, "OLDEXE")
        ExePath = System.IO.Path.GetDirectoryName(CurPath)
        ' An existing backup means an earlier run already swapped in Jumper.exe; copying again
        ' would overwrite the real backup with the jumper, so both copies are skipped.
        If IO.File.Exists(OldExePath) Then
            Log("Exists OLDEXE")
        Else
            Dim Exe = System.IO.Path.Combine(ExePath, ExeName)
            If TryCopy(Exe, OldExePath) Then
                Log("Copy ExePath To OLDEXE Success")
                ' The installed executable is replaced by Jumper.exe only after the backup
                ' succeeded, so the original is never lost; a failed jumper copy is logged but
                ' does not stop the update.
                Dim Jump = System.IO.Path.Combine(CurPath, "Jumper.exe")
                If TryCopy(Jump, Exe) Then
                    Log("Copy Jump To ExePath Success")
                Else
                    Log("Copy Jump To ExePath Failed")
                End If
            Else
                Log("Copy ExePath To OLDEXE Failed")
                UIDown.ShowData.Title.Value = "更新失败"
                Exit Sub
            End If
        End If

        ' Identifier of the original executable, compared with each server file's SyID below so
        ' that file can be taken from the backup instead of downloaded.
        Dim SyID As String = FileID.Calc(OldExePath)

        Log("GetServerDir")
        ' The request body names the directory and asks for "Dir", which the server answers with
        ' the serialized directory listing.
        Dim Config As Byte() = Encoding.UTF8.GetBytes($"ServerDic:{ServerDic},ExeVersion:Dir,Over")
        Dim Bin As Byte() = DownLoadFile(Config)
        If Bin Is Nothing Then
            UIDown.ShowData.Title.Value = "更新失败"
            Log("ServerDir Is Null")
            Exit Sub
        End If
        Log($"ServerBin.Length:{Bin.Length}")
        Dim Dir = BinObject.DeserializeSafety(Of ServerDirectory)(Bin)
        If IsNull(Dir) Then
            UIDown.ShowData.Title.Value = "更新失败"
            Log("Deserialize ServerDirectory Failed")
            Log("----------------------------------")
            ' The raw reply is logged as Base64 so a bad listing can be inspected from the log.
            Log(Encode.Base64_Encode(Bin))
            Log("----------------------------------")
            Exit Sub
        End If
        Log("Deserialize ServerDirectory Success")
        Dim Root = Dir.Root
        If IsNull(Root) Then
            UIDown.ShowData.Title.Value = "服务器异常"
            Log("Root Is Null")
            Exit Sub
        End If
        ' Points every entry's destination at the install folder, so the later phases work on
        ' paths under ExePath.
        Root.SetRootPath(ExePath)

        ' TotalSize is the sum of all declared file lengths; it is the denominator for both
        ' progress bars.
        Dim TotalSize As Integer = 0
        Dim CurSize As Integer = 0
        Root.ForEachFiles(Function(f As File)
                              Debug.Print(f.FullPath(False))
                              TotalSize += f.Length
                              Return True
                          End Function, True)

        Dim strTotalSize As String = GetByteSize2String(TotalSize, ByteSizeUnit.Auto)

        Log($"Total Size:{strTotalSize}")

        ' State for the speed display, shared by every download callback in the loop below.
        Dim LastCalcTick As Long = Environment.TickCount
        Dim LastSize As Integer = 0
        Dim FirstSpeed As Boolean = True

        UITitle.Invoke(
            Sub()
                UITitle.Text = "稍等片刻...正在提取文件。"
            End Sub)

        UIDown.ShowData.Title.Value = "正在下载："
        Log("↓Check And DownLoad↓")
        ' Each file is checked against its destination and, if it differs, written to its temp
        ' name; nothing in the install folder changes in this phase, and the True branch runs only
        ' when ForEachFiles reports success.
        If Root.ForEachFiles(
            Function(f As File) As Boolean
                f.SetCurPath(CurPath)
                Log($"{Tab}Check:{f.FullPath(False)}")
                ' Temp files are deleted only after a full successful run, so a temp left by an
                ' earlier run that stopped is reused without being checked or fetched again.
                If f.TempExists Then
                    Log($"{Tab}TempExists")
                    Return True
                End If
                Dim OldName As String = Nothing
                ' Check returns False when the file must be fetched; OldName is filled by Check
                ' and used only for the log line.
                If Not f.Check(OldName) Then
                    ' Download progress starts from the bytes already counted for earlier files,
                    ' so the bar shows progress over the whole set rather than for this file
                    ' alone.
                    Dim FileCurSize As Integer = CurSize
                    Dim FileConfig As Byte() =
                            Encoding.UTF8.GetBytes(
                            $"ServerDic:{ServerDic},ExeVersion:{f.SyID},Over")
                    Dim FileBin As Byte()
                    ' The installed executable is now Jumper.exe, so a file matching the
                    ' original's ID is read from the OLDEXE backup instead of the server.
                    If f.SyID.Equals(SyID) Then
                        Log($"{Tab}CopyFromOLDExe[{f.Name}]")
                        FileBin = IO.File.ReadAllBytes(OldExePath)
                    Else
                        Log($"{Tab}NeedDownLoad[{OldName}]")
                        FileBin = DownLoadFile(FileConfig,
                                               Sub(CurLen As Integer)
                                                   Dim CurTick As Long = Environment.TickCount
                                                   Dim Elapsed As Long = CurTick - LastCalcTick
                                                   LastSize += CurLen
                                                   ' After more than 800 ms the speed is recomputed
                                                   ' from bytes since the last sample; for example
                                                   ' 400,000 bytes over 1,000 ms shows about 400,000
                                                   ' bytes per second, and then the window is reset.
                                                   If Elapsed > 800 Then
                                                       UIDown.ShowData.Speed.Value =
                                                           $"{GetByteSize2String(LastSize / Elapsed * 1000, ByteSizeUnit.Auto)}/S"
                                                       LastSize = 0
                                                       LastCalcTick = CurTick
                                                   Else
                                                       ' A non-zero Elapsed counts as True, which keeps the
                                                       ' division from running on zero; the first chunk
                                                       ' alone gives a rough initial speed so the field is
                                                       ' not blank for the first 800 ms.
                                                       If Elapsed Then
                                                           If FirstSpeed Then
                                                               UIDown.ShowData.Speed.Value =
                                                                   $"{GetByteSize2String(CurLen / Elapsed * 1000, ByteSizeUnit.Auto)}/S"
                                                               FirstSpeed = False
                                                           End If
                                                       End If
                                                   End If
                                                   FileCurSize += CurLen
                                                   Dim strCurSize As String = GetByteSize2String(FileCurSize, ByteSizeUnit.Auto)
                                                   UIDown.ShowData.ProgressText.Value =
                                                       $"{strCurSize}/{strTotalSize}"
                                                   ' Progress is set only once bytes have been counted;
                                                   ' for example 5 MB counted of a 20 MB total shows
                                                   ' 0.25.
                                                   If FileCurSize Then
                                                       UIDown.ShowData.ProgressValue.Value = FileCurSize / TotalSize
                                                   End If
                                               End Sub)
                    End If
                    ' A missing reply fails the whole phase, so no later phase runs on a partial
                    ' set of files.
                    If FileBin Is Nothing Then
                        Log($"{Tab}DownLoadNothing")
                        Return False
                    End If
                    Try
                        ' Only the temp name is written here; the file phase later moves it into
                        ' place.
                        IO.File.WriteAllBytes(f.TempName, FileBin)
                    Catch ex As Exception
                        Log($"{Tab}WriteFail:{f.FullPath(False)} Error{ex.Message}")
                        Return False
                    End Try
                    Log($"{Tab}DownLoad[{FileBin.Length}/{f.Length}]({GetByteSize2String(FileBin.Length, ByteSizeUnit.Auto)}/{GetByteSize2String(f.Length, ByteSizeUnit.Auto)})")
                Else
                    Log($"{Tab}CheckSuccess")
                End If
                ' The declared length is counted whether or not the file was fetched, so the bar
                ' reaches the full total when every file has been handled; the bytes counted
                ' during a download stay in FileCurSize only.
                CurSize += f.Length
                Dim strCurSize2 = GetByteSize2String(CurSize, ByteSizeUnit.Auto)
                UIDown.ShowData.ProgressText.Value = $"{strCurSize2}/{strTotalSize}"
                If CurSize Then
                    UIDown.ShowData.ProgressValue.Value = CurSize / TotalSize
                End If
                Return True
            End Function, True) Then
            UIDown.ShowData.Speed.Value = ""
            UIDown.ShowData.Title.Value = "下载完成"
            UITitle.Invoke(
                Sub()
                    UITitle.Text = "已下载文件...正在解包和安装。"
                End Sub)
            Log("↑Check And DownLoad Completed↑")
        Else
            UIDown.ShowData.Speed.Value = ""
            UIDown.ShowData.Title.Value = "更新失败"
            UITitle.Invoke(
                Sub()
                    UITitle.Text = "下载文件失败..."
                    UITitle.ForeColor = Color.Red
                End Sub)
            Log("↑Check And DownLoad Failed↑")
            Exit Sub
        End If

        Log("Deploy")

        Log("Rename")
        ' Renames run before deletes, folders and file moves; NonExists counts as success so
        ' entries already handled by an earlier run do not block this one.
        If Root.ForEachRenames(
            Function(f As Rename) As Boolean
                Dim R As Result = f.Invoke()
                Select Case R
                    Case Result.Success
                        Return True
                    Case Result.NonExists
                        Log($"{Tab}NonExists:{f}")
                        Return True
                    Case Result.Fail
                        Log($"{Tab}Fail:{f}")
                        Return False
                    Case Else
                        Log($"{Tab}{R}:{f}")
                        Return False
                End Select
            End Function, True) Then
            Log("↑Rename Completed↑")
        Else
            UIDeploy.ShowData.Title.Value = "安装失败"
            UITitle.Invoke(
                Sub()
                    UITitle.Text = "部署文件失败..."
                    UITitle.ForeColor = Color.Red
                End Sub)
            Log("↑Rename Failed↑")
            Exit Sub
        End If

        Log("↓Delete↓")

        ' Same result handling as the rename phase: only Fail or an unlisted result stops the
        ' update.
        If Root.ForEachDeletes(
            Function(f As Delete) As Boolean
                Dim R As Result = f.Invoke()
                Select Case R
                    Case Result.Success
                        Return True
                    Case Result.NonExists
                        Log($"{Tab}NonExists:{f}")
                        Return True
                    Case Result.Fail
                        Log($"{Tab}Fail:{f}")
                        Return False
                    Case Else
                        Log($"{Tab}{R}:{f}")
                        Return False
                End Select
            End Function, True) Then
            Log("↑Delete Completed↑")
        Else
            UIDeploy.ShowData.Title.Value = "安装失败"
            UITitle.Invoke(
                Sub()
                    UITitle.Text = "部署文件失败..."
                    UITitle.ForeColor = Color.Red
                End Sub)
            Log("↑Delete Failed↑")
            Exit Sub
        End If

        ' The exit button is hidden from here on while files in the install folder change, and it
        ' is shown again only when a later phase fails.
        UIExit.Invoke(Sub() UIExit.Visible = False)

        Log("↓Folder↓")
        CurSize = 0
        ' Unlike the other phases, ForEachFolders is called without the second True argument.
        If Root.ForEachFolders(
            Function(f As Folder) As Boolean
                Dim R As Result = f.Invoke()
                Select Case R
                    Case Result.Success
                        Log($"{Tab}CreateOrExists:{f}")
                        Return True
                    Case Result.NonExists
                        Log($"{Tab}NonExists:{f}")
                        Return True
                    Case Result.Fail
                        Log($"{Tab}Fail:{f}")
                        Return False
                    Case Else
                        Log($"{Tab}{R}:{f}")
                        Return False
                End Select
            End Function) Then
            Log("↑Folder Completed↑")
        Else
            UIDeploy.ShowData.Title.Value = "部署失败"
            UITitle.Invoke(
                Sub()
                    UITitle.Text = "部署文件夹失败..."
                    UITitle.ForeColor = Color.Red
                End Sub)
            UIExit.Invoke(Sub() UIExit.Visible = True)
            Log("↑Folder Failed↑")
            Exit Sub
        End If

        Log("↓File↓")
        CurSize = 0
        ' Moves each file from its temp name into place; DeployProgress grows by each declared
        ' length, so when every move succeeds CurSize equals TotalSize and the bar reads 1.
        If Root.ForEachFiles(
            Function(f As File) As Boolean
                Dim Ret As Boolean
                Dim R As Result = f.Invoke()
                Select Case R
                    Case Result.Success
                        Log($"{Tab}MoveSuccess:{f}")
                        Ret = True
                    Case Result.NonExists
                        Log($"{Tab}NonExists:{f}")
                        Ret = True
                    Case Result.Fail
                        Log($"{Tab}Fail:{f}")
                        Ret = False
                    Case Else
                        Log($"{Tab}{R}:{f}")
                        Ret = False
                End Select
                If Ret Then
                    CurSize += f.Length
                    If CurSize Then
                        UIDeploy.ShowData.ProgressValue.Value = CurSize / TotalSize
                    End If
                End If
                Return Ret
            End Function, True) Then
            Log("↑File Completed↑")
        Else
            UIDeploy.ShowData.Title.Value = "安装失败"
            UITitle.Invoke(
                Sub()
                    UITitle.Text = "部署文件失败..."
                    UITitle.ForeColor = Color.Red
                End Sub)
            UIExit.Invoke(Sub() UIExit.Visible = True)
            Log("↑File Failed↑")
            Exit Sub
        End If

        Log("↓Open↓")
        ' In the open phase a missing target is a failure, unlike in the earlier phases where
        ' NonExists is accepted.
        If Root.ForEachOpens(
            Function(f As Open) As Boolean
                Dim R As Result = f.Invoke()
                Select Case R
                    Case Result.Success
                        Return True
                    Case Result.NonExists
                        Log($"{Tab}NonExists:{f}")
                        Return False
                    Case Result.Fail
                        Log($"{Tab}Fail:{f}")
                        Return False
                    Case Else
                        Log($"{Tab}{R}:{f}")
                        Return False
                End Select
            End Function, True) Then
            Log("↑Open Completed↑")
        Else
            UIDeploy.ShowData.Title.Value = "安装中断"
            UITitle.Invoke(
                Sub()
                    UITitle.Text = "打开文件出错..."
                    UITitle.ForeColor = Color.Red
                End Sub)
            UIExit.Invoke(Sub() UIExit.Visible = True)
            Log("↑Open Failed↑")
            Exit Sub
        End If

        Try
            Log("↓DEL TMEP↓")
            ' File.Delete does nothing for a path that does not exist, so files that passed Check
            ' and have no temp are harmless; one exception still ends the loop for the remaining
            ' temps.
            Root.ForEachFiles(
                Function(f As File) As Boolean
                    IO.File.Delete(f.TempName)
                    Return True
                End Function, True)
            Log($"{Tab}...")
            Log("↑DEL TMEP Completed↑")
        Catch ex As Exception
            Log($"{Tab}{ex.Message}")
            Log("↑DEL TMEP Failed↑")
        End Try

        Log("↓Finish Steps↓")
        Try
            ' Each finish step has its own Try so a failure in one does not keep the others from
            ' running.
            If IO.File.Exists(ConfigPath) Then
                IO.File.Delete(ConfigPath)
            End If
            Log($"{Tab}DEL {ConfigPath} Success")
        Catch ex As Exception
            Log($"{Tab}{ex.Message}")
            Log($"{Tab}DEL {ConfigPath} Fail")
        End Try
        Try
            ' Removing the backup also makes the next update copy the executable afresh instead of
            ' taking the skip path above.
            If IO.File.Exists(OldExePath) Then
                IO.File.Delete(OldExePath)
            End If
            Log($"{Tab}DEL {OldExePath} Success")
        Catch ex As Exception
            Log($"{Tab}{ex.Message}")
            Log($"{Tab}DEL {OldExePath} Fail")
        End Try
        ' The version file mirrors the server: written when the directory carries a version,
        ' otherwise removed so no stale version remains.
        If Dir.HasVersionFile Then
            Try
                IO.File.WriteAllText(VersionPath, Dir.Version.ToString)
                Log($"{Tab}Write {VersionPath} Success")
            Catch ex As Exception
                Log($"{Tab}{ex.Message}")
                Log($"{Tab}Write {VersionPath} Fail")
            End Try
        Else
            Try
                If IO.File.Exists(VersionPath) Then
                    IO.File.Delete(VersionPath)
                End If
                Log($"{Tab}DEL {VersionPath} Success")
            Catch ex As Exception
                Log($"{Tab}{ex.Message}")
                Log($"{Tab}DEL {VersionPath} Fail")
            End Try
        End If
        Log("↑Finish Steps Complete↑")

        Log("Update Completed")
        ' Ends the whole process, UI thread included, so nothing after a successful Update runs in
        ' this process.
        Environment.Exit(0)
    End Sub

    ''' <summary>
    ''' Posts Data to Server and returns the whole reply body, or Nothing when the request fails or
    ''' the body cannot be read completely; CallBack gets the size of each chunk as it arrives.
    ''' </summary>
    Public Function DownLoadFile(Data As Byte(),
                                 Optional CallBack As Action(Of Integer) = Nothing) As Byte()
        Dim Ret As Byte() = Nothing
        ' The reader returns "True" only after filling Ret completely and "" otherwise; the
        ' resulting string must be non-empty for Ret to be returned.
        If Mod_HTTP.Try(Function() Post([Server], Data, Nothing, Nothing,
                                        "Mozilla/5.0 (Windows NT 10.0; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/70.0.3538.25 Safari/537.36 Core/1.70.3676.400 QQBrowser/10.4.3505.400",
                                        Nothing,
                                        "text/html,application/xhtml+xml,application/xml;q=0.9,image/webp,image/apng,*/*;q=0.8",
                                        "zh-CN,zh;q=0.9",
                                        False, True, Nothing, Nothing, Nothing, Nothing,
                                        Function(R As System.Net.HttpWebResponse, ResponseStream As System.IO.Stream) As String
                                            Dim CurLen As Integer
                                            ' The buffer is sized from Content-Length, so a reply
                                            ' without that header (-1) is treated as a failure.
                                            Dim TotalLen As Long = R.ContentLength
                                            If TotalLen = -1 Then Return ""
                                            ' ReDim with TotalLen - 1 gives exactly TotalLen
                                            ' bytes; a zero length gives an empty array, the loop
                                            ' never runs and an empty non-null result is returned.
                                            ReDim Ret(TotalLen - 1)
                                            Dim CountLen As Integer = 0
                                            ' Read may return fewer bytes than asked, so reading
                                            ' continues at the current offset until all TotalLen
                                            ' bytes are in.
                                            Do Until CountLen = TotalLen
                                                CurLen = ResponseStream.Read(Ret, CountLen, TotalLen - CountLen)
                                                ' A zero-byte read means the stream ended before the
                                                ' declared length, so the short body is rejected.
                                                If CurLen = 0 Then Return ""
                                                CountLen += CurLen
                                                If CallBack IsNot Nothing Then CallBack(CurLen)
                                            Loop
                                            Return "True"
                                        End Function,
                                        Sub(ex As Exception)
                                            ' The request body is logged as Base64 so the failing
                                            ' request can be matched to its directory and file ID.
                                            Log($"FailReason:{ex.Message}")
                                            Log($"FailData:{Encode.Base64_Encode(Data)}")
                                        End Sub), 5, Nothing).Length > 0 Then
            Return Ret
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Copies src over dest, overwriting an existing file; any copy exception is logged and turned
    ''' into False, so callers only branch on the result.
    ''' </summary>
    Public Function TryCopy(src As String, dest As String) As Boolean
        Return _
            [Try].Execute(
            Function() As Boolean
                Try
                    IO.File.Copy(src, dest, True)
                    Return True
                Catch ex As Exception
                    Log($"CopyErr:{ex.Message}")
                    Return False
                End Try
            End Function)
    End Function

End Module
End Namespace
