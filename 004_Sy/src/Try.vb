''' <summary>
''' 重试
''' </summary>
Public NotInheritable Class [Try]

#Region "Sync Execute"

#Region "ReTry"
    ''' <summary>
    ''' 尝试执行委托
    ''' </summary>
    ''' <param name="Task">需要重试执行的任务</param>
    ''' <returns>返回非Nothing结果,则执行成功结束,否则返回Nothing,并重试次数达到5次</returns>
    Public Shared Function [Execute](Task As Func(Of Integer, Object)) As Object
        ' Five attempts, where any non-Nothing result counts as success.
        Return [Execute](Task, 5, DefaultTryCheckFunc)
    End Function

    ''' <summary>
    ''' 尝试执行委托
    ''' </summary>
    ''' <param name="Task">需要重试执行的任务</param>
    ''' <param name="MaxTryCount">最大重试次数</param>
    ''' <returns>返回非Nothing结果,则执行成功结束,否则返回Nothing,并重试次数达到<paramref name="MaxTryCount"/></returns>
    Public Shared Function [Execute](Task As Func(Of Integer, Object), MaxTryCount As UInt16) As Object
        Return [Execute](Task, MaxTryCount, DefaultTryCheckFunc)
    End Function

    ''' <summary>
    ''' 尝试执行委托
    ''' </summary>
    ''' <param name="Task">需要重试执行的任务</param>
    ''' <param name="CheckFunc">检测是否成功,返回TryResult.Success则表示成功,否则表示失败继续重试,直到达到最大重试次数</param>
    ''' <returns>返回最后一次执行的结果,最多重试5次</returns>
    Public Shared Function [Execute](Task As Func(Of Integer, Object), CheckFunc As Func(Of Object, TryResult)) As Object
        Return [Execute](Task, 5, CheckFunc)
    End Function

    ''' <summary>
    ''' 尝试执行委托
    ''' </summary>
    ''' <param name="Task">需要重试执行的任务</param>
    ''' <param name="MaxTryCount">最大重试次数</param>
    ''' <param name="CheckFunc">检测是否成功,返回TryResult.Success则表示成功,否则表示失败继续重试,直到达到最大重试次数<paramref name="MaxTryCount"/></param>
    ''' <returns>返回最后一次执行的结果,最多重试<paramref name="MaxTryCount"/>次</returns>
    Public Shared Function [Execute](Task As Func(Of Object), Optional MaxTryCount As UInt16 = 5, Optional CheckFunc As Func(Of Object, TryResult) = Nothing) As Object
        ' Wraps the parameterless task so it ignores the attempt number. A Nothing CheckFunc is
        ' replaced by DefaultTryCheckFunc in the overload below.
        Return [Execute](Function(TryCount) Task(), MaxTryCount, CheckFunc)
    End Function

    ''' <summary>
    ''' 尝试执行委托
    ''' </summary>
    ''' <param name="Task">需要重试执行的任务</param>
    ''' <param name="MaxTryCount">最大重试次数</param>
    ''' <param name="CheckFunc">检测是否成功,返回True则表示成功,否则表示失败继续重试,直到达到最大重试次数<paramref name="MaxTryCount"/></param>
    ''' <returns>返回最后一次执行的结果,最多重试<paramref name="MaxTryCount"/>次</returns>
    Public Shared Function [Execute](Task As Func(Of Integer, Object), MaxTryCount As UInt16, CheckFunc As Func(Of Object, Boolean)) As Object
        ' Maps the Boolean check to Success or ReTry. CheckFunc is invoked directly here, so it
        ' must not be Nothing.
        Return [Execute](Task, MaxTryCount, Function(o) If(CheckFunc.Invoke(o), TryResult.Success, TryResult.ReTry))
    End Function

    ''' <summary>
    ''' 尝试执行委托
    ''' </summary>
    ''' <param name="Task">需要重试执行的任务</param>
    ''' <param name="MaxTryCount">最大重试次数</param>
    ''' <param name="CheckFunc">检测是否成功,返回TryResult.Success则正常结束,返回ReTry则继续重试,直到达到最大重试次数<paramref name="MaxTryCount"/></param>
    ''' <returns>返回最后一次执行的结果</returns>
    Public Shared Function [Execute](Task As Func(Of Integer, Object), MaxTryCount As UInt16, CheckFunc As Func(Of Object, TryResult)) As Object
        ' The closure captures ReturnObj and overwrites it on every attempt, so the caller gets
        ' the last attempt's value even when every attempt failed.
        Dim ReturnObj As Object = Nothing
        If CheckFunc Is Nothing Then
            CheckFunc = DefaultTryCheckFunc
        End If
        ' Runs through the TryResult overload, so pauses come from DeafautDelayFun. Any check
        ' result other than ReTry stops retrying.
        Execute(Function(TryCount)
                    ReturnObj = Task(TryCount)
                    Return CheckFunc(ReturnObj)
                End Function, MaxTryCount)
        Return ReturnObj
    End Function

    ''' <summary>
    ''' Nothing means retry, so a task whose valid result is Nothing always uses up all its attempts
    ''' and returns Nothing.
    ''' </summary>
    Public Shared ReadOnly DefaultTryCheckFunc As Func(Of Object, TryResult) = Function(o) If(o Is Nothing, TryResult.ReTry, TryResult.Success)
#End Region


#Region "Bool Task"


    ''' <summary>
    ''' 尝试执行委托
    ''' </summary>
    ''' <param name="Task">需要重试执行的任务,返回True表示执行成功,否则达到最大重试次数</param>
    ''' <returns>执行成功返回True,否则返回False,并重试次数达到5次</returns>
    Public Shared Function Execute(Task As Func(Of Boolean)) As Boolean
        Return [Execute](Task, 5)
    End Function

    ''' <summary>
    ''' 尝试执行委托
    ''' </summary>
    ''' <param name="Task">需要重试执行的任务,返回True表示执行成功,否则达到最大重试次数</param>
    ''' <param name="MaxTryCount">最大重试次数</param>
    ''' <returns>执行成功返回True,否则返回False,并重试次数达到<paramref name="MaxTryCount"/></returns>
    Public Shared Function [Execute](Task As Func(Of Boolean), MaxTryCount As UInt16) As Boolean
        Return [Execute](Function(TryCount) Task(), MaxTryCount)
    End Function


    ''' <summary>
    ''' 尝试执行委托
    ''' </summary>
    ''' <param name="Task">需要重试执行的任务,返回True表示执行成功,否则达到最大重试次数</param>
    ''' <param name="MaxTryCount">最大重试次数</param>
    ''' <returns>执行成功返回True,否则返回False,并重试次数达到<paramref name="MaxTryCount"/></returns>
    Public Shared Function [Execute](Task As Func(Of Integer, Boolean), Optional MaxTryCount As UInt16 = 5) As Boolean
        ' The Boolean is boxed to use the object pipeline, and the check unboxes it. The last
        ' attempt's value is returned, so the result is True only if that attempt returned True.
        Return CBool([Execute](Function(TryCount) CObj(Task(TryCount)), MaxTryCount, Function(o) DirectCast(o, Boolean)))
    End Function


    ''' <summary>
    ''' 尝试执行委托
    ''' </summary>
    ''' <param name="Task">需要重试执行的任务,返回TryResult.Success表示执行成功,否则达到最大重试次数</param>
    ''' <param name="MaxTryCount">最大重试次数</param>
    ''' <returns>执行成功返回True,否则返回False,并重试次数达到<paramref name="MaxTryCount"/></returns>
    Public Shared Function [Execute](Task As Func(Of TryResult), Optional MaxTryCount As UInt16 = 5) As Boolean
        Return [Execute](Function(TryCount) Task(), MaxTryCount)
    End Function

    ''' <summary>
    ''' 尝试执行委托
    ''' </summary>
    ''' <param name="Task">需要重试执行的任务,返回True表示执行成功,否则达到最大重试次数</param>
    ''' <param name="MaxTryCount">最大重试次数</param>
    ''' <param name="TrackFun">每次重试前调用,参数为暂停时间和重试次数</param>
    ''' <returns>执行成功返回True,否则返回False,并重试次数达到<paramref name="MaxTryCount"/></returns>
    Public Shared Function [Execute](Task As Func(Of Boolean), Optional MaxTryCount As UInt16 = 5, Optional TrackFun As Action(Of Integer, Integer) = Nothing) As Boolean
        ' The pause function reads the current DeafautDelayFun, so TrackFun is told each pause and
        ' the number of attempts already made, before the pause happens.
        Return [Execute](Function(i) If(Task(), TryResult.Success, TryResult.ReTry), MaxTryCount,
                         Function(TryCount)
                             Dim SleepTime = DeafautDelayFun(TryCount)
                             TrackFun?.Invoke(SleepTime, TryCount)
                             Return SleepTime
                         End Function)
    End Function

    ''' <summary>
    ''' 尝试执行委托
    ''' </summary>
    ''' <param name="Task">需要重试执行的任务,返回True表示执行成功,否则达到最大重试次数</param>
    ''' <param name="TrackFun">每次重试前调用,参数为暂停时间和重试次数</param>
    ''' <returns>执行成功返回True,否则返回False,并重试次数达到5次</returns>
    Public Shared Function [Execute](Task As Func(Of Boolean), Optional TrackFun As Action(Of Integer, Integer) = Nothing) As Boolean
        Return [Execute](Task, 5, TrackFun)
    End Function

    ''' <summary>
    ''' 尝试执行委托
    ''' </summary>
    ''' <param name="Task">需要重试执行的任务,返回TryResult.Success表示执行成功,否则达到最大重试次数</param>
    ''' <param name="MaxTryCount">最大重试次数</param>
    ''' <returns>执行成功返回True,否则返回False,并重试次数达到<paramref name="MaxTryCount"/></returns>
    Public Shared Function [Execute](Task As Func(Of Integer, TryResult), Optional MaxTryCount As UInt16 = 5) As Boolean
        ' Uses whatever DeafautDelayFun holds at the moment of the call.
        Return [Execute](Task, MaxTryCount, DeafautDelayFun)
    End Function

    ''' <summary>
    ''' The pause before attempt n+1 is 100 * 4^n, so five attempts pause 400, 1600, 6400 and 25600,
    ''' 34000 in total. From n = 13 the value would exceed Int32, so it stays at Int32.MaxValue. The
    ''' field is shared and writable, so replacing it changes the default pauses everywhere.
    ''' </summary>
    Public Shared DeafautDelayFun As Func(Of Integer, Integer) = Function(TryCount) CInt(Math.Min(4 ^ TryCount * 100, Integer.MaxValue))
    ''' <summary>
    ''' 尝试执行委托
    ''' </summary>
    ''' <param name="Task">需要重试执行的任务,返回TryResult.Success表示执行成功,否则达到最大重试次数</param>
    ''' <param name="MaxTryCount">最大重试次数</param>
    ''' <param name="PauseOnRetry">重试前暂停时间</param>
    ''' <returns>执行成功返回True,否则返回False,并重试次数达到<paramref name="MaxTryCount"/></returns>
    Public Shared Function [Execute](Task As Func(Of Integer, TryResult), MaxTryCount As UInt16, PauseOnRetry As Func(Of Integer, Integer)) As Boolean
        ' The nonzero test skips the pause before the first attempt, and the pause function
        ' receives the number of attempts already made.
        Dim TryCount As UInt16 = 0
        Dim ReturnValue As TryResult
        ' The loop is tested at the bottom, so the task always runs at least once and a
        ' MaxTryCount of 0 behaves like 1.
        Do
            If TryCount Then
                Dim SleepTime = PauseOnRetry(TryCount)
                Sy.Threading.Thread.Sleep(SleepTime)
                Debug.Print($"SleepTime:{SleepTime}")
            End If
            ' Attempt numbers passed to the task start at 1.
            TryCount += 1
            ReturnValue = Task(TryCount)
        Loop While ReturnValue = TryResult.ReTry AndAlso TryCount < MaxTryCount
        ' Only Success yields True; any other stopping result, or running out of attempts, yields
        ' False.
        Return ReturnValue = TryResult.Success
    End Function
#End Region

#End Region


End Class
