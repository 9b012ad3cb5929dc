Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Tutis.frmMain
            ' frmMain hides itself in its Load event, but the main form is shown once Load is over;
            ' it is hidden again as soon as it has been shown.
            AddHandler Me.MainForm.Shown, Sub() Me.MainForm.Visible = False
        End Sub
    End Class
End Namespace
