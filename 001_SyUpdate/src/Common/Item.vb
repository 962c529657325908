Namespace Sy.Update.Common
    ''' <summary>
    ''' 操作结果
    ''' </summary>
    Public Enum Result
        Success
        NonExists
        Fail
    End Enum

    ''' <summary>
    ''' 服务器目录
    ''' </summary>
    <Serializable>
    Public Class ServerDirectory
        Public Root As Folder
        Public Version As String
        Public HasVersionFile As Boolean
    End Class

    ''' <summary>
    ''' 目录树中的一项,Name相对于Parent
    ''' </summary>
    <Serializable>
    Public MustInherit Class Item
        Public Name As String
        ''' <summary>
        ''' Nothing only for the root. In that case FullPath casts Me to Folder, so any other item
        ''' without a Parent throws InvalidCastException.
        ''' </summary>
        Public Parent As Folder

        ''' <summary>
        ''' Full为False时返回相对路径
        ''' </summary>
        Public Function FullPath(Optional Full As Boolean = True) As String
            ' Recurses up to the root. Example: RootPath "C:\App", folder "bin", file "a.dll"
            ' gives "C:\App\bin\a.dll". With Full False the root contributes "", and
            ' Path.Combine("", "bin") is "bin", giving "bin\a.dll".
            Return If(Parent Is Nothing, If(Full, DirectCast(Me, Folder).RootPath, ""), System.IO.Path.Combine(Parent.FullPath(Full), Name))
        End Function

        Public MustOverride Function Invoke() As Result

        ''' <summary>
        ''' 不存在返回NonExists,出错返回Fail
        ''' </summary>
        Protected Function Run(Exists As Boolean, Act As Action) As Result
            ' Checked before Act so callers can tell a missing target apart from a failed action.
            If Not Exists Then Return Result.NonExists
            Try
                Act()
                Return Result.Success
            Catch ex As Exception
                ' Every exception from Act is turned into Fail and its details are discarded.
                Return Result.Fail
            End Try
        End Function

        Public Overrides Function ToString() As String
            Return FullPath(False)
        End Function
    End Class

    <Serializable>
    Public Class Rename
        Inherits Item
        Public NewName As String

        Public Overrides Function Invoke() As Result
            ' NewName is a bare name inside the same folder. If a file by that name already
            ' exists, Move throws and the result is Fail.
            Return Run(System.IO.File.Exists(FullPath), Sub() System.IO.File.Move(FullPath, System.IO.Path.Combine(Parent.FullPath, NewName)))
        End Function

        Public Overrides Function ToString() As String
            Return $"{FullPath(False)} -> {NewName}"
        End Function
    End Class

    <Serializable>
    Public Class Delete
        Inherits Item

        Public Overrides Function Invoke() As Result
            Return Run(System.IO.File.Exists(FullPath), Sub() System.IO.File.Delete(FullPath))
        End Function
    End Class

    <Serializable>
    Public Class Open
        Inherits Item

        Public Overrides Function Invoke() As Result
            ' Process.Start opens or runs the file and returns without waiting for it to finish.
            Return Run(System.IO.File.Exists(FullPath), Sub() Process.Start(FullPath))
        End Function
    End Class
End Namespace
