Namespace Form
    ''' <summary>
    ''' 自定义按钮的模态消息框
    ''' </summary>
    Public Class MsgBox
        ''' <summary>
        ''' 每个按钮一个文字;点击执行同序号的动作并关闭,其他方式关闭不执行
        ''' </summary>
        Public Shared Sub Show(Text As String, ButtonTexts As String(), Title As String, Owner As IWin32Window, Actions As Action())
            ' Set only by a button click. Closing by the title bar or Esc leaves it Nothing, so no
            ' action runs.
            Dim Clicked As Action = Nothing
            ' The width grows with the number of buttons: 4 buttons give 12 + 90 * 4 = 372, which
            ' is above the 320 minimum.
            Using Dialog As New System.Windows.Forms.Form With {.Text = Title, .FormBorderStyle = FormBorderStyle.FixedDialog, .MaximizeBox = False, .MinimizeBox = False,
                                                                 .StartPosition = FormStartPosition.CenterParent, .ShowInTaskbar = False, .ClientSize = New Size(Math.Max(320, 12 + 90 * ButtonTexts.Length), 110)}
                Dialog.Controls.Add(New Label With {.Text = Text, .Location = New Point(12, 12), .Size = New Size(Dialog.ClientSize.Width - 24, 56)})
                For i = 0 To ButtonTexts.Length - 1
                    ' A per-iteration copy, so each lambda keeps its own index instead of sharing
                    ' the loop variable.
                    Dim Index = i
                    Dim Button As New Button With {.Text = ButtonTexts(i), .Location = New Point(12 + 90 * i, 74), .Width = 80}
                    AddHandler Button.Click, Sub()
                                                 ' Actions needs at least as many entries as
                                                 ' ButtonTexts, or clicking a later button throws
                                                 ' IndexOutOfRangeException.
                                                 Clicked = Actions(Index)
                                                 Dialog.Close()
                                             End Sub
                    Dialog.Controls.Add(Button)
                Next
                Dialog.ShowDialog(Owner)
            End Using
            ' Runs after the dialog is closed and disposed, so the action can open another window
            ' without this one still on screen.
            Clicked?.Invoke()
        End Sub
    End Class
End Namespace
