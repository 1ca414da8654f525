Public Class ScreenSaverForm

    Private Sub ScreenSaverForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Width = Screen.PrimaryScreen.Bounds.Width
        Me.Height = Screen.PrimaryScreen.Bounds.Height
        Cursor.Hide()
        ' Load runs before the form is first shown, so it is shown here for the frames to appear.
        Me.Show()
        ' The whole animation runs here and returns only after the mouse moves.
        Dim sc As New screeneffect_main
        sc.Main()
    End Sub

End Class
