' Lets a property value from 0 to 255 be picked on a track bar shown in a drop-down editor.
' GetEditControl builds a new AlphaBar into the shared myControl field. Either button sets
' IsCanceled and hides the bar, which closes the drop-down. GetEditedValue then reads myControl
' for the result.
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.Resources
Public Class coloralphaPropertyEditor
    Inherits PropertyEditorBase
    WithEvents myControl As AlphaBar
    Protected Overrides Function GetEditControl(ByVal PropertyName As String, ByVal CurrentValue As Object) As System.Windows.Forms.Control
        myControl = New AlphaBar
        myControl.Visible = True
        ' Raised before Value is set because a TrackBar starts with Maximum 10, so a current value
        ' such as 200 would be out of range and throw.
        myControl.TrackBar1.Maximum = 255

        myControl.TrackBar1.Value = CInt(CurrentValue)
        ' Set here because ValueChanged does not fire when the value stays at the default 0.
        myControl.lbl1.Text = CStr(myControl.TrackBar1.Value)
        GetEditControl = myControl

    End Function
    Protected Overrides Function GetEditedValue(ByVal EditControl As System.Windows.Forms.Control, ByVal PropertyName As String, ByVal OldValue As Object) As Object
        If Not myControl Is Nothing Then
            If myControl.IsCanceled Then
                Return OldValue
            Else
                Return myControl.TrackBar1.Value
            End If

        Else
            Return OldValue

        End If

    End Function
    Private Sub myControl_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles myControl.VisibleChanged
        If myControl.Visible = False Then
            CloseDropDownWindow()
        End If

    End Sub


End Class

Public Class AlphaBar
    Public IsCanceled As Boolean = False

    Private Sub TrackBar1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBar1.ValueChanged
        lbl1.Text = CStr(TrackBar1.Value)
    End Sub

    Private Sub btn1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn1.Click
        IsCanceled = False
        Me.Hide()
    End Sub

    Private Sub btn2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn2.Click
        IsCanceled = True
        Me.Hide()
    End Sub
End Class
