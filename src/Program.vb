Module Program
    ' ShowDialog, so that the Close in screeneffect_main, run from the form's Load handler, hides the form
    ' and ends the program.
    Sub Main()
        ScreenSaverForm.ShowDialog()
    End Sub
End Module
