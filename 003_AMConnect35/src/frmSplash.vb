Public Class frmSplash

    'Module/design files of this project
    'frmSplash
    '-frmSplash.vb
    '-frmSplash.Designer.vb

    Private Sub frmSplash_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblTitle.Text = My.Application.Info.Title
        lblVersion.Text = "v" & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString
        ' Counted from the program's start, so the splash has closed before Main's three-second
        ' pause ends: Main's thread cannot close a dialog on this thread.
        tmrClose.Interval = CInt(Math.Min(3000, Math.Max(1, 3000 - (Now - Process.GetCurrentProcess().StartTime).TotalMilliseconds)))
        tmrClose.Enabled = True
    End Sub

    Private Sub tmrClose_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrClose.Tick
        tmrClose.Enabled = False
        Me.Close()
    End Sub
End Class
