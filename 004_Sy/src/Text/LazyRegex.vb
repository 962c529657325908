Imports System.Text.RegularExpressions

Namespace Text
    ''' <summary>
    ''' 首次使用时才构建的正则
    ''' </summary>
    Public Class LazyRegex
        Inherits Lazy(Of Regex)

        Public Sub New(Pattern As String)
            ' Lazy's default mode is thread-safe, so the Regex is built once even under concurrent
            ' first use. An invalid pattern throws on the first Value, not here.
            MyBase.New(Function() New Regex(Pattern))
        End Sub
    End Class
End Namespace
