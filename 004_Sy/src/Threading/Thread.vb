Namespace Threading
    ''' <summary>
    ''' 线程
    ''' </summary>
    Public Class Thread
        Private ReadOnly Inner As System.Threading.Thread

        Public Sub New(Start As Action)
            ' The lambda adapts the Action to ThreadStart. The thread is a foreground thread, so
            ' it keeps the process alive until the action returns.
            Inner = New System.Threading.Thread(Sub() Start())
        End Sub

        Public Sub Start()
            ' A thread can be started only once; a second call throws ThreadStateException.
            Inner.Start()
        End Sub

        Public Shared Sub Sleep(Milliseconds As Integer)
            System.Threading.Thread.Sleep(Milliseconds)
        End Sub
    End Class
End Namespace
