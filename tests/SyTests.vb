Imports Sy.Text
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The assembly attribute above runs the tests one at a time, because they change shared static
''' settings such as [Try].DeafautDelayFun, the UI culture and the login address.
''' </summary>
Public Class SyTests
    <Fact>
    Public Sub RetryRunsUntilSuccess()
        Dim Attempts As New List(Of Integer)
        Dim Pauses As New List(Of Integer)
        ' Trace: attempts 1 and 2 return ReTry, and each is followed by a pause for that attempt
        ' number. Attempt 3 succeeds, so no pause follows and Execute returns True.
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

    ''' <summary>
    ''' Only ReTry repeats: with a limit of 4 it runs four times and ends False. Success, Fail and
    ''' Error stop after one call.
    ''' </summary>
    <Theory>
    <InlineData(TryResult.Success, True, 1)>
    <InlineData(TryResult.Fail, False, 1)>
    <InlineData(TryResult.Error, False, 1)>
    <InlineData(TryResult.ReTry, False, 4)>
    Public Sub RetryOnlyRetriesOnReTry(Answer As TryResult, Expected As Boolean, Count As Integer)
        Dim Calls = 0
        Assert.Equal(Expected, [Try].Execute(Function(n)
                                                 Calls += 1
                                                 Return Answer
                                             End Function, 4, Function(n) 0))
        Assert.Equal(Count, Calls)
    End Sub

    <Fact>
    Public Sub RetryObjectTaskReturnsLastValueAndTellsPauses()
        Dim Saved = [Try].DeafautDelayFun
        ' Pauses become 10 after attempt 1 and 20 after attempt 2; the previous function is put
        ' back in Finally.
        [Try].DeafautDelayFun = Function(n) n * 10
        Try
            ' The object overload retries while the result is Nothing, so attempts 1 and 2 give
            ' Nothing and attempt 3 returns "x3".
            Assert.Equal("x3", [Try].Execute(Function(n As Integer) If(n < 3, Nothing, CObj("x" & n))))
            Assert.Null([Try].Execute(Function(n As Integer) CObj(Nothing), CUShort(2)))
            Dim Told As New List(Of String)
            ' Three False attempts tell the callback about two pauses, none after the last
            ' attempt, and Execute returns False.
            Assert.False([Try].Execute(Function() False, 3, Sub(Pause, n) Told.Add($"{Pause}/{n}")))
            Assert.Equal({"10/1", "20/2"}, Told)
        Finally
            [Try].DeafautDelayFun = Saved
        End Try
    End Sub

    <Fact>
    Public Sub CommonRegMatches()
        Assert.True(CommonReg.ContainChinese.IsMatch("a中b"))
        Assert.True(CommonReg.AllChinese.IsMatch("中文"))
        Assert.False(CommonReg.AllChinese.IsMatch("中a"))
        Assert.False(CommonReg.AllNumber.IsMatch(""))
        ' Every non-digit is removed: "a1-b22" loses a, - and b.
        Assert.Equal("122", CommonReg.NotNumber.Replace("a1-b22", ""))
        Assert.True(CommonReg.IPNumber.IsMatch("192.168.0.255"))
        Assert.False(CommonReg.IPNumber.IsMatch("256.1.1.1"))
    End Sub

    Private Shared Function Lines(Text As String) As String()
        ' RemoveTag puts text pieces on separate lines. Splitting on CRLF or LF and dropping empty
        ' entries makes the comparisons independent of line endings and blank lines.
        Return Text.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    <Fact>
    Public Sub RemoveTagKeepsText()
        Assert.Equal({"a", "x", "cd"}, Lines(Html.RemoveTag("a<b>x</b>cd<script>s()</script>")))
        Assert.Equal({"Total", "5"}, Lines(Html.RemoveTag("<b>Total</b>5")))
        Assert.Equal({"Price", "9", "!"}, Lines(Html.RemoveTag("<td>Price</td><td>9</td>!")))
        Assert.Equal({"5"}, Lines(Html.RemoveTag("5")))
    End Sub

    <Fact>
    Public Sub RemoveTagPresetsAndReservedTags()
        Const Page = "<p>t<table><tr><td>1</td></tr></table><a href=x>l</a><style>s</style>e</p>"
        Assert.Equal({"t", "1", "l", "e"}, Lines(Html.RemoveTag(Page)))
        Assert.Equal({"t", "l", "s", "e"}, Lines(Html.RemoveTag(Page, Html.RemoveType.Table)))
        Assert.Equal({"t", "1", "e"}, Lines(Html.RemoveTag(Page, Html.RemoveType.DefaultWithA)))
        ' Removing a, table and style while reserving a keeps the link's markup as it was and
        ' drops the table and style content.
        Assert.Equal({"t", "<a href=x>l</a>", "e"}, Lines(Html.RemoveTag(Page, {"a", "table", "style"}, {"a"})))
        Assert.Empty(Lines(Html.RemoveTag(Page, Html.RemoveType.ALL)))
    End Sub

    <Fact>
    Public Sub RemoveTagFindsUpperCaseClosingTag()
        Assert.Equal({"a", "bc"}, Lines(Html.RemoveTag("a<SCRIPT>x</SCRIPT>bc")))
    End Sub
End Class
