' Provides a dropdown editor that edits an integer property with the AlphaBar trackbar, capped at
' 175. GetEditControl creates the control and stores it in myControl, GetEditedValue reads the
' trackbar back, and hiding the control closes the dropdown.
Option Strict On
Option Explicit On 
Partial Public Class alphabarPropertyEditor
	Inherits PropertyEditorBase
	#Region "Instance Variables"
	Private WithEvents myControl As AlphaBar
	#End Region
	
	#Region "Overridden methods"
	Protected Overrides Function GetEditControl(ByVal PropertyName As String, ByVal CurrentValue As Object) As System.Windows.Forms.Control
		myControl = New AlphaBar
		myControl.Visible = True
		' Maximum is set before Value, so current values up to 175 are accepted; values outside
		' the trackbar's range make the Value assignment throw.
		myControl.TrackBar1.Maximum = 175
		myControl.TrackBar1.Value = CInt(CurrentValue)
		myControl.lbl1.Text = CStr(myControl.TrackBar1.Value)
		Return myControl
	End Function

	Protected Overrides Function GetEditedValue(ByVal EditControl As System.Windows.Forms.Control, ByVal PropertyName As String, ByVal OldValue As Object) As Object
        ' Keeps the old value if no control was built or the user canceled.
        If myControl Is Nothing OrElse myControl.IsCanceled Then
			Return OldValue
		End If

		Return myControl.TrackBar1.Value
	End Function
	#End Region
	
	#Region "Private methods"
	Private Sub myControl_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles myControl.VisibleChanged
		' Hiding the control is the signal to end editing.
		If Not myControl.Visible Then
			'* close dropdown window
			CloseDropDownWindow()
		End If
	End Sub
	#End Region
End Class
