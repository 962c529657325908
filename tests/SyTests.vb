Imports Sy.Text

Public Class SyTests
    <Fact>
    Public Sub RetryRunsUntilSuccess()
        Dim Attempts As New List(Of Integer)
        Dim Pauses As New List(Of Integer)
        Dim Result = [Try].Execute(Function(n)
                                       Attempts.Add(n)
                                       Return If(n < 3, TryResult.ReTry, TryResult.Success)
                                   End Function, 5, Function(n)
                                                        Pauses.Add(n)
                                                        Return 0
                                                    End Function)
        Assert.True(Result)
        Assert.Equal({1, 2, 3}, Attempts)
        Assert.Equal({1, 2}, Pauses)
    End Sub
End Class
