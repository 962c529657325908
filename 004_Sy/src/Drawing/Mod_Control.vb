Imports System.Runtime.CompilerServices

Namespace Drawing
    ''' <summary>
    ''' 控件线程调用
    ''' </summary>
    Public Module Mod_Control
        <Extension>
        Public Sub Invoke(Control As Control, Action As Action)
            Control.Invoke(Action)
        End Sub

        <Extension>
        Public Sub BeginInvoke(Control As Control, Action As Action)
            Control.BeginInvoke(Action)
        End Sub

        ''' <summary>
        ''' 控件已释放时不再调用
        ''' </summary>
        Public Sub BeginInvokEx(Control As Control, Action As Action)
            If Not Control.IsDisposed Then Control.BeginInvoke(Action)
        End Sub
    End Module
End Namespace
