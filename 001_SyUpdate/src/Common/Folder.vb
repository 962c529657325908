Namespace Sy.Update.Common
    ''' <summary>
    ''' 目录,根目录的Name为""
    ''' </summary>
    <Serializable>
    Public Class Folder
        Inherits Item
        ''' <summary>
        ''' Read only on the root: FullPath takes RootPath from the folder that has no Parent.
        ''' </summary>
        Public RootPath As String
        ''' <summary>
        ''' FullPath walks Parent links, so each child added here needs its Parent set to this
        ''' folder.
        ''' </summary>
        Public ReadOnly Folders As New List(Of Folder)
        Public ReadOnly Files As New List(Of File)
        Public ReadOnly Renames As New List(Of Rename)
        Public ReadOnly Deletes As New List(Of Delete)
        Public ReadOnly Opens As New List(Of Open)

        Public Sub SetRootPath(Path As String)
            RootPath = Path
        End Sub

        Public Overrides Function Invoke() As Result
            ' Exists is passed as True, so this never returns NonExists; CreateDirectory also
            ' succeeds when the directory is already there.
            Return Run(True, Sub() System.IO.Directory.CreateDirectory(FullPath))
        End Function

        ''' <summary>
        ''' 每项都返回True时为True,SubFolder为True时包含子目录
        ''' </summary>
        Private Function ForEach(Of T)(Items As Func(Of Folder, IEnumerable(Of T)), Func As Func(Of T, Boolean), SubFolder As Boolean) As Boolean
            ' Goes depth first: this folder's own items, then each subfolder. All stops at the
            ' first False, so Func is not called for any later item. An empty tree yields True.
            Return Items(Me).All(Func) AndAlso (Not SubFolder OrElse Folders.All(Function(d) d.ForEach(Items, Func, True)))
        End Function

        Public Function ForEachFiles(Func As Func(Of File, Boolean), Optional SubFolder As Boolean = True) As Boolean
            Return ForEach(Function(d) d.Files, Func, SubFolder)
        End Function

        Public Function ForEachRenames(Func As Func(Of Rename, Boolean), Optional SubFolder As Boolean = True) As Boolean
            Return ForEach(Function(d) d.Renames, Func, SubFolder)
        End Function

        Public Function ForEachDeletes(Func As Func(Of Delete, Boolean), Optional SubFolder As Boolean = True) As Boolean
            Return ForEach(Function(d) d.Deletes, Func, SubFolder)
        End Function

        Public Function ForEachFolders(Func As Func(Of Folder, Boolean), Optional SubFolder As Boolean = True) As Boolean
            ' Each level supplies its own Folders, so with SubFolder every folder below the root
            ' is visited once, but the root itself is not.
            Return ForEach(Function(d) d.Folders, Func, SubFolder)
        End Function

        Public Function ForEachOpens(Func As Func(Of Open, Boolean), Optional SubFolder As Boolean = True) As Boolean
            Return ForEach(Function(d) d.Opens, Func, SubFolder)
        End Function
    End Class

    ''' <summary>
    ''' 发布的文件,先下载到CurPath下的临时文件
    ''' </summary>
    <Serializable>
    Public Class File
        Inherits Item
        Public Length As Integer
        Public SyID As String
        ''' <summary>
        ''' Has to be set through SetCurPath before TempName is read; otherwise Path.Combine
        ''' receives Nothing and throws.
        ''' </summary>
        Private CurPath As String

        Public Sub SetCurPath(Path As String)
            CurPath = Path
        End Sub

        Public ReadOnly Property TempName As String
            Get
                ' The relative path is escaped into one flat name, e.g. "bin\a.dll" becomes
                ' "bin%5Ca.dll.tmp", so every temp file sits directly in CurPath.
                Return System.IO.Path.Combine(CurPath, Uri.EscapeDataString(FullPath(False)) & ".tmp")
            End Get
        End Property

        ''' <summary>
        ''' 临时文件存在且内容完整
        ''' </summary>
        Public Function TempExists() As Boolean
            ' FileID.Calc returns Nothing for a missing temp, and SyID.Equals(Nothing) is False,
            ' so a missing file and a partial download both count as not present.
            Return SyID.Equals(Security.FileID.Calc(TempName))
        End Function

        ''' <summary>
        ''' 已安装的文件与发布的相同时为True,OldName为已安装文件的ID
        ''' </summary>
        Public Function Check(ByRef OldName As String) As Boolean
            ' OldName is Nothing when nothing is installed, which makes Check False, so the file
            ' is treated as needing an install.
            OldName = Security.FileID.Calc(FullPath)
            Return SyID.Equals(OldName)
        End Function

        Public Overrides Function Invoke() As Result
            ' Returns NonExists when the temp file is missing. Copy overwrites the installed file
            ' and leaves the temp in place. A copy that throws, e.g. on a locked target, becomes
            ' Fail.
            Return Run(System.IO.File.Exists(TempName), Sub() System.IO.File.Copy(TempName, FullPath, True))
        End Function
    End Class
End Namespace
