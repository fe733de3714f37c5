' The progress window, shown while a long task runs.
Public Class JK_Progress
    Inherits Form

    ''' <summary>
    ''' The marquee bar moves without a value, so no step count is needed.
    ''' </summary>
    Public ProgressBar1 As New ProgressBar With {.Dock = DockStyle.Fill, .Style = ProgressBarStyle.Marquee}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        ' With Manual, the Location that JK_Progres_Pokaz_Center_Form sets is the one used.
        StartPosition = FormStartPosition.Manual
        ShowInTaskbar = False
        TopMost = True
        Size = New Size(300, 30)
        Controls.Add(ProgressBar1)
    End Sub
End Class

Public Module module_jk_progres

    Public Sub JK_Progres_Pokaz_Center_Form(_Form As Form, _Progres As JK_Progress)
        ' Centres on the form in screen coordinates: a form at Left 100, Width 800 gives 100 +
        ' (800 - 300) \ 2 = 350.
        _Progres.Location = New Point(_Form.Left + (_Form.Width - _Progres.Width) \ 2, _Form.Top + (_Form.Height - _Progres.Height) \ 2)
        _Progres.Show()
        ' Refresh paints the window at once, before the caller's work holds up the UI thread.
        _Progres.Refresh()
    End Sub

    Public Sub JK_Progres_Ukryj(_Progres As JK_Progress)
        _Progres.Hide()
    End Sub
End Module
