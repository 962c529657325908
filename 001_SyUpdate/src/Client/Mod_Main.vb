Namespace Sy.Update.Client
    Module Mod_Main
        ''' <summary>
        ''' 参数: "Server|ServerDic|ExeName"
        ''' </summary>
        Sub Main(Args As String())
            ' Args(0) must have three parts separated by '|'. Missing arguments or fewer parts
            ' throw before any window is shown, and extra parts are ignored.
            Dim A = Args(0).Split("|"c)
            Server = A(0)
            ServerDic = A(1)
            ExeName = A(2)
            CurPath = System.IO.Path.GetDirectoryName(Application.ExecutablePath)
            Init()
            Dim Lab_Title As New Label With {.Text = "正在检查更新...", .Bounds = New Rectangle(12, 12, 360, 20)}
            Dim Ctl_Down As New Ctl_Progress With {.Location = New Point(12, 40)}
            Dim Ctl_Deploy As New Ctl_Progress With {.Location = New Point(12, 100)}
            Dim Btn_Exit As New Button With {.Text = "退出", .Bounds = New Rectangle(297, 162, 75, 25)}
            ' Environment.Exit ends the whole process at once, including any update work in
            ' progress, not just this form.
            AddHandler Btn_Exit.Click, Sub() Environment.Exit(0)
            Dim Frm As New Form With {.Text = "更新", .ClientSize = New Size(384, 200), .FormBorderStyle = FormBorderStyle.FixedSingle, .MaximizeBox = False, .StartPosition = FormStartPosition.CenterScreen}
            Frm.Controls.AddRange({Lab_Title, Ctl_Down, Ctl_Deploy, Btn_Exit})
            InitUI(Lab_Title, Ctl_Down, Ctl_Deploy, Btn_Exit)
            ' Start runs only after the form is first shown, so both progress controls already
            ' have handles and their Changed updates are not dropped.
            AddHandler Frm.Shown, Sub() Start()
            Application.Run(Frm)
        End Sub
    End Module
End Namespace
