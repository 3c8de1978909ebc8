Partial Class KSPFormNotifierForm
    Inherits System.Windows.Forms.Form

    Private Sub InitializeComponent()
        MyBase.SuspendLayout()
        Me.ClientSize = New System.Drawing.Size(400, 100)
        MyBase.TopMost = True
        MyBase.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        MyBase.Name = "KSpFormNotifier"
        MyBase.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        MyBase.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        MyBase.ResumeLayout(False)
    End Sub

End Class
