Namespace Sy.Update.Client
    ''' <summary>
    ''' 进度控件
    ''' </summary>
    Public Class Ctl_Progress
        Inherits UserControl

        ''' <summary>
        ''' 可在任意线程设置的值
        ''' </summary>
        Public Class Field(Of T)
            ''' <summary>
            ''' Backing value for Value; the setter does no locking or thread marshaling, so the
            ''' owner must move any UI work onto the UI thread itself.
            ''' </summary>
            Private _Value As T
            Public Event Changed()
            Public Property Value As T
                Get
                    Return _Value
                End Get
                Set(v As T)
                    _Value = v
                    ' Raised on every set, even when the value is unchanged, and handlers run
                    ' synchronously on whichever thread did the set.
                    RaiseEvent Changed()
                End Set
            End Property
        End Class

        Public Class Data
            Public ReadOnly LogoVisible As New Field(Of Boolean)
            Public ReadOnly Title As New Field(Of String)
            Public ReadOnly ProgressText As New Field(Of String)
            Public ReadOnly Speed As New Field(Of String)
            Public ReadOnly ProgressValue As New Field(Of Single)
        End Class

        ''' <summary>
        ''' The model that callers write from any thread; the control reads it only in ShowValues.
        ''' </summary>
        Public ReadOnly ShowData As New Data
        Private ReadOnly Logo As New PictureBox With {.Image = SystemIcons.Application.ToBitmap, .SizeMode = PictureBoxSizeMode.Zoom, .Bounds = New Rectangle(0, 0, 32, 32)}
        Private ReadOnly Lab_Title As New Label With {.Bounds = New Rectangle(36, 0, 200, 16)}
        Private ReadOnly Lab_Speed As New Label With {.Bounds = New Rectangle(236, 0, 120, 16), .TextAlign = ContentAlignment.TopRight}
        ''' <summary>
        ''' Maximum 1000 lets a fraction from 0 to 1 be shown in steps of a tenth of a percent.
        ''' </summary>
        Private ReadOnly Bar As New ProgressBar With {.Bounds = New Rectangle(36, 18, 320, 16), .Maximum = 1000}
        Private ReadOnly Lab_Text As New Label With {.Bounds = New Rectangle(36, 36, 320, 16)}
        ''' <summary>
        ''' While False, changes to ShowData are ignored and the labels keep their old text.
        ''' </summary>
        Private Adapted As Boolean

        Public Sub New()
            Size = New Size(360, 54)
            Controls.AddRange({Logo, Lab_Title, Lab_Speed, Bar, Lab_Text})
            ' Every field routes to the same Changed handler, so any single change redraws all
            ' five child controls.
            For Each v In {ShowData.Title, ShowData.ProgressText, ShowData.Speed}
                AddHandler v.Changed, AddressOf Changed
            Next
            AddHandler ShowData.LogoVisible.Changed, AddressOf Changed
            AddHandler ShowData.ProgressValue.Changed, AddressOf Changed
        End Sub

        ''' <summary>
        ''' 显示ShowData,并在值改变时跟随显示
        ''' </summary>
        Public Sub Adapter(Enable As Boolean)
            Adapted = Enable
            ' ShowValues sets control properties directly, so Adapter(True) must be called on the
            ' UI thread.
            If Enable Then ShowValues()
        End Sub

        Private Sub Changed()
            ' A change made before the handle exists is dropped, not queued; it shows up only on
            ' the next ShowValues. Each set queues its own BeginInvoke, so a burst of sets queues
            ' a burst of redraws.
            If Adapted AndAlso IsHandleCreated Then Drawing.BeginInvokEx(Me, AddressOf ShowValues)
        End Sub

        Private Sub ShowValues()
            With ShowData
                Logo.Visible = .LogoVisible.Value
                Lab_Title.Text = .Title.Value
                Lab_Text.Text = .ProgressText.Value
                Lab_Speed.Text = .Speed.Value
                ' Example: 0.4567 * 1000 = 456.7, and CInt rounds it to 457. Values below 0 or
                ' above 1 clamp to 0 or 1000, because ProgressBar throws on values outside its
                ' range.
                Bar.Value = Math.Max(0, Math.Min(1000, CInt(.ProgressValue.Value * 1000)))
            End With
        End Sub
    End Class
End Namespace
