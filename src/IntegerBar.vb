''' <summary>
''' Shows tb1's value as a percentage in lbl1; btn1 and btn2 each hide it, setting IsCanceled to
''' False or True so that code reading the field afterwards can tell accept from cancel.
''' </summary>
<System.ComponentModel.DesignTimeVisible(False)> _
Public Class IntegerBar

    Public IsCanceled As Boolean = False

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub btn1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn1.Click
        IsCanceled = False
        Me.Hide()
    End Sub

    Private Sub btn2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn2.Click
        IsCanceled = True
        Me.Hide()
    End Sub


    Private Sub tb1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tb1.ValueChanged
        ' For a value of 25 the label reads "25%".
        lbl1.Text = tb1.Value & "%"
    End Sub
End Class
