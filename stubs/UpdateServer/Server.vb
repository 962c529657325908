' Stand-in for the update server, which can't be had: serves the releases under a folder, one subfolder per ServerDic.
' A release folder may hold "Update.list", lines "Version:x", "Rename:old>new", "Delete:path", "Open:path".
Imports System.IO
Imports System.Net
Imports Sy.Data
Imports Sy.Security
Imports Sy.Update.Common

Public Class Server
    Public Const ListName As String = "Update.list"
    Private ReadOnly Listener As New HttpListener
    Private ReadOnly Releases As String

    Public Sub New(Port As Integer, Releases As String)
        Me.Releases = Releases
        Listener.Prefixes.Add($"http://127.0.0.1:{Port}/")
    End Sub

    Public Sub Start()
        Listener.Start()
        Call New Threading.Thread(AddressOf Serve) With {.IsBackground = True}.Start()
    End Sub

    Public Sub [Stop]()
        Listener.Close()
    End Sub

    Private Sub Serve()
        Do
            Dim Ctx As HttpListenerContext
            Try
                Ctx = Listener.GetContext()
            Catch ex As Exception
                Return
            End Try
            Dim Reply As Byte() = Nothing
            Try
                Reply = Answer(New StreamReader(Ctx.Request.InputStream).ReadToEnd())
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
            If Reply Is Nothing Then Ctx.Response.StatusCode = 404 : Reply = {}
            Ctx.Response.ContentLength64 = Reply.Length
            Ctx.Response.OutputStream.Write(Reply, 0, Reply.Length)
            Ctx.Response.Close()
        Loop
    End Sub

    ''' <summary>
    ''' Body: "ServerDic:{dic},ExeVersion:{Dir|file ID|version},Over"; Nothing for an unknown release or file
    ''' </summary>
    Public Function Answer(Body As String) As Byte()
        Dim M = Text.RegularExpressions.Regex.Match(Body, "^ServerDic:(.*),ExeVersion:(.*),Over$")
        Dim Path = IO.Path.Combine(Releases, M.Groups(1).Value)
        If Not M.Success OrElse Not Directory.Exists(Path) Then Return Nothing
        Dim Dir = Build(Path)
        Dim X = M.Groups(2).Value
        If X = "Dir" Then Return BinObject.Serialize(Dir)
        Dim Found As Sy.Update.Common.File = Nothing
        Dir.Root.ForEachFiles(Function(f)
                                  If f.SyID = X Then Found = f
                                  Return Found Is Nothing
                              End Function)
        If Found IsNot Nothing Then Return IO.File.ReadAllBytes(IO.Path.Combine(Path, Found.FullPath(False)))
        Return Text.Encoding.UTF8.GetBytes(If(X = Dir.Version, "", $"Msg:发现新版本 {Dir.Version}"))
    End Function

    Private Function Build(Path As String) As ServerDirectory
        Dim Dir As New ServerDirectory With {.Root = Scan(Path, "", Nothing)}
        Dim List = IO.Path.Combine(Path, ListName)
        For Each L In If(IO.File.Exists(List), IO.File.ReadAllLines(List), {})
            Dim K = L.Split({":"c}, 2)
            If K.Length < 2 Then Continue For
            Dim V = K(1).Trim
            Select Case K(0).Trim
                Case "Version" : Dir.Version = V : Dir.HasVersionFile = True
                Case "Rename" : Dir.Root.Renames.Add(New Rename With {.Name = V.Split(">"c)(0), .NewName = V.Split(">"c)(1), .Parent = Dir.Root})
                Case "Delete" : Dir.Root.Deletes.Add(New Delete With {.Name = V, .Parent = Dir.Root})
                Case "Open" : Dir.Root.Opens.Add(New Open With {.Name = V, .Parent = Dir.Root})
            End Select
        Next
        Return Dir
    End Function

    Private Function Scan(Path As String, Name As String, Parent As Folder) As Folder
        Dim D As New Folder With {.Name = Name, .Parent = Parent}
        For Each F In Directory.GetFiles(Path).Where(Function(p) Parent IsNot Nothing OrElse IO.Path.GetFileName(p) <> ListName)
            Dim Bytes = IO.File.ReadAllBytes(F)
            D.Files.Add(New Sy.Update.Common.File With {.Name = IO.Path.GetFileName(F), .Length = Bytes.Length, .SyID = FileID.Calc(Bytes), .Parent = D})
        Next
        For Each S In Directory.GetDirectories(Path)
            D.Folders.Add(Scan(S, IO.Path.GetFileName(S), D))
        Next
        Return D
    End Function
End Class

Module Program
    ''' <summary>
    ''' UpdateServer.exe port releasesFolder
    ''' </summary>
    Sub Main(Args As String())
        Call New Server(CInt(Args(0)), Args(1)).Start()
        Console.WriteLine($"Update server on http://127.0.0.1:{Args(0)}/ serving {Args(1)}")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
