Imports System.Runtime.CompilerServices

''' <summary>
''' 全局函数
''' </summary>
Public Module Mod_GlobalFunction
    ''' <summary>
    ''' 制表符
    ''' </summary>
    Public Const Tab As String = vbTab

    ''' <summary>
    ''' 程序所在目录
    ''' </summary>
    Public ReadOnly Property AppPath As String = AppDomain.CurrentDomain.BaseDirectory

    Public Function IsNull(obj As Object) As Boolean
        ' DBNull counts as null, so values read from a database test the same as Nothing.
        Return obj Is Nothing OrElse TypeOf obj Is DBNull
    End Function

    Public Function IsNullOrEmpty(str As String) As Boolean
        Return String.IsNullOrEmpty(str)
    End Function

    Public Function IsNotWhiteSpace(str As String) As Boolean
        ' True only when there is at least one non-whitespace character; both Nothing and "  "
        ' give False.
        Return Not String.IsNullOrWhiteSpace(str)
    End Function

    ''' <summary>
    ''' Unix时间戳(秒)
    ''' </summary>
    Public Function GetTimeStamp() As Long
        ' Seconds since 1970 in UTC, so the local time zone has no effect.
        Return DateTimeOffset.UtcNow.ToUnixTimeSeconds()
    End Function

    ''' <summary>
    ''' 空操作,仅接收参数
    ''' </summary>
    Public Sub Nop(ParamArray args As Object())
    End Sub

    ''' <summary>
    ''' 字节大小转文本
    ''' </summary>
    Public Function GetByteSize2String(Size As Double, Unit As ByteSizeUnit) As String
        ' The enum value is used as a power of 1024: B=0, KB=1, MB=2, GB=3, TB=4.
        Dim Index As Integer = Unit
        If Unit = ByteSizeUnit.Auto Then
            Index = 0
            ' Example: 1536 becomes 1.5 with Index 1, giving "1.5KB". The loop stops at TB, so
            ' very large sizes are still shown in TB.
            Do While Math.Abs(Size) >= 1024 AndAlso Index < ByteSizeUnit.TB
                Size /= 1024
                Index += 1
            Loop
        Else
            ' A fixed unit divides once, e.g. MB on 3145728 gives 3145728 / 1024^2 = 3, which
            ' yields "3MB".
            Size /= 1024 ^ Index
        End If
        ' Keeps up to two decimals, drops trailing zeros, and appends the unit name with no space.
        Return $"{Size:0.##}{CType(Index, ByteSizeUnit)}"
    End Function

    ''' <summary>
    ''' 第一个标记之后的文本
    ''' </summary>
    <Extension>
    Public Function After(str As String, Marker As String) As String
        Dim Index = str.IndexOf(Marker, StringComparison.Ordinal)
        ' Returns "" when the marker is missing. An empty Marker matches at index 0, so the whole
        ' string comes back.
        Return If(Index = -1, "", str.Substring(Index + Marker.Length))
    End Function

    ''' <summary>
    ''' 是否以其中任意一个结尾
    ''' </summary>
    <Extension>
    Public Function EndsWith(str As String, Suffixes As String(), Comparison As StringComparison) As Boolean
        ' An empty Suffixes array gives False.
        Return Suffixes.Any(Function(s) str.EndsWith(s, Comparison))
    End Function
End Module

Public Enum ByteSizeUnit
    ''' <summary>
    ''' Auto is -1 so that B through TB keep the values 0 through 4 used as exponents.
    ''' </summary>
    Auto = -1
    B
    KB
    MB
    GB
    TB
End Enum
