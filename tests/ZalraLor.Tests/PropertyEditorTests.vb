Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Reflection
Imports System.Windows.Forms.Design

Public Class PropertyEditorTests

    ''' <summary>
    ''' A property grid's side of EditValue: the context, the service provider and the editor
    ''' service, whose DropDownControl does what the user does in the drop-down.
    ''' </summary>
    Private Class GridHost
        Implements ITypeDescriptorContext, IWindowsFormsEditorService

        ''' <summary>
        ''' Editor lets DropDownControl call GetEditStyle again while the edit is still in progress.
        ''' </summary>
        Public Editor As UITypeEditor
        ''' <summary>
        ''' The value is "OK", "Cancel" or "Escape". Any value other than OK or Escape clicks btn2.
        ''' </summary>
        Public UserAction As String
        Public SliderValue As Integer
        Public Shown As Control
        Public Closed As Boolean
        Public Dialogs As Integer

        Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
            ' The host serves only the editor service, which is itself. Any other service request
            ' gets Nothing.
            If serviceType Is GetType(IWindowsFormsEditorService) Then Return Me
            Return Nothing
        End Function

        Public Sub DropDownControl(control As Control) Implements IWindowsFormsEditorService.DropDownControl
            Shown = control
            Using dropDown As New Form()
                dropDown.Controls.Add(control)
                ' CloseDropDown must not have been called before the drop-down is shown.
                Assert.False(Closed, "closed before the drop-down was shown")
                dropDown.Show()
                ' A grid repainting its row asks the editor for its style again.
                Editor.GetEditStyle(Me)
                ' This assumes the last child of the editor's control is its TrackBar.
                CType(control.Controls(control.Controls.Count - 1), TrackBar).Value = SliderValue
                If UserAction = "Escape" Then
                    ' The Escape path raises PreviewKeyDown on the editor's control and then
                    ' closes the drop-down, as a grid would.
                    GetType(Control).GetMethod("OnPreviewKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).
                        Invoke(control, {New PreviewKeyDownEventArgs(Keys.Escape)})
                    CloseDropDown()
                Else
                    ' btn1 stands for OK and btn2 for Cancel.
                    CType(control.Controls.Find(If(UserAction = "OK", "btn1", "btn2"), False)(0), Button).PerformClick()
                End If
                ' The control is removed before the Using block disposes the form, since disposing
                ' a form disposes its child controls. Later tests still read Shown.
                dropDown.Controls.Remove(control)
            End Using
        End Sub

        Public Sub CloseDropDown() Implements IWindowsFormsEditorService.CloseDropDown
            Closed = True
        End Sub

        Public Function ShowDialog(dialog As Form) As DialogResult Implements IWindowsFormsEditorService.ShowDialog
            Dialogs += 1
            ' Each dialog is counted and answered with Cancel without being shown.
            Return DialogResult.Cancel
        End Function

        Public ReadOnly Property PropertyDescriptor As PropertyDescriptor Implements ITypeDescriptorContext.PropertyDescriptor
            Get
                ' The context describes KSPFormImageBox.ToolBarAlpha as the property being edited.
                Return TypeDescriptor.GetProperties(GetType(KSPFormImageBox))("ToolBarAlpha")
            End Get
        End Property

        Public ReadOnly Property Container As IContainer Implements ITypeDescriptorContext.Container
        Public ReadOnly Property Instance As Object = New KSPFormImageBox() Implements ITypeDescriptorContext.Instance

        Public Function OnComponentChanging() As Boolean Implements ITypeDescriptorContext.OnComponentChanging
            Return True
        End Function

        Public Sub OnComponentChanged() Implements ITypeDescriptorContext.OnComponentChanged
        End Sub
    End Class

    <Theory>
    <InlineData(GetType(coloralphaPropertyEditor))>
    <InlineData(GetType(alphabarPropertyEditor))>
    <InlineData(GetType(toolsalphaPropertyEditor))>
    <InlineData(GetType(sheenPropertyEditor))>
    <InlineData(GetType(fadedSegmentPropertyEditor))>
    <InlineData(GetType(integerbarPropertyEditor))>
    Public Sub OkReturnsTheSliderAndCancelOrEscapeTheOldValue(editorType As Type)
        Dim editor As PropertyEditorBase = CType(Activator.CreateInstance(editorType), PropertyEditorBase)
        For Each action As String In {"OK", "Cancel", "Escape"}
            Dim host As New GridHost With {.Editor = editor, .UserAction = action, .SliderValue = 42}
            ' The start value is 35 and the slider is set to 42. OK must return 42, Cancel and
            ' Escape must return 35, and every path must end with the drop-down closed.
            Dim result As Object = editor.EditValue(host, host, 35)
            Assert.Equal(If(action = "OK", 42, 35), result)
            Assert.True(host.Closed, action)
        Next
        Assert.Equal(UITypeEditorEditStyle.DropDown, editor.GetEditStyle(New GridHost()))
        ' With no context and no provider, the value comes back unchanged.
        Assert.Equal(35, editor.EditValue(Nothing, Nothing, 35))
    End Sub

    <Fact>
    Public Sub IntegerBarShowsThePercentage()
        Dim host As New GridHost With {.Editor = New integerbarPropertyEditor(), .UserAction = "Cancel", .SliderValue = 35}
        host.Editor.EditValue(host, host, 35)
        ' lbl1 shows the value followed by a percent sign.
        Assert.Equal("35%", host.Shown.Controls.Find("lbl1", False)(0).Text)
    End Sub

    <Fact>
    Public Sub ConvertersShowTheirText()
        Dim colors As New KSPFormColorCollection() From {Color.Red, Color.Green, Color.Blue}
        ' The collection's converter reports the item count as text.
        Assert.Equal("3 colors", TypeDescriptor.GetConverter(colors).ConvertToString(colors))
        ' This converter shows fixed text whatever the colour is.
        Assert.Equal("My color", New KSPFormAlphaColorTypeConverter().ConvertToString(Color.Red))
    End Sub

    <Fact>
    Public Sub CollectionEditorOpensItsFormOnce()
        Dim colors As New KSPFormColorCollection() From {Color.Red}
        ' The editor is found through the collection's type attributes. Editing must open its form
        ' once through ShowDialog.
        Dim editor As UITypeEditor = CType(TypeDescriptor.GetEditor(colors, GetType(UITypeEditor)), UITypeEditor)
        Dim host As New GridHost()
        editor.EditValue(host, host, colors)
        Assert.Equal(1, host.Dialogs)
    End Sub
End Class
