Namespace Drawing
    ''' <summary>
    ''' 控件线程调用
    ''' </summary>
    Public Module Mod_Control
        ''' <summary>
        ''' 控件已释放时不再调用
        ''' </summary>
        Public Sub BeginInvokEx(Control As Control, Action As Action)
            ' Skips controls that are already disposed, where BeginInvoke would throw. Otherwise
            ' the action is queued to the control's UI thread and this call returns at once.
            If Not Control.IsDisposed Then Control.BeginInvoke(Action)
        End Sub
    End Module
End Namespace
