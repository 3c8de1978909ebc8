Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.Windows.Forms.Design
Imports System.Windows.Forms

''' <summary>
''' Subclasses supply the edit control. A Form is shown as a modal dialog, and any other control as
''' a drop-down.
''' </summary>
Public MustInherit Class PropertyEditorBase
    Inherits UITypeEditor

    'for holding the service object
    Protected IEditorService As IWindowsFormsEditorService
    Private WithEvents m_EditControl As Control
    Private m_EscapePressed As Boolean

    Protected MustOverride Function GetEditControl( _
        ByVal PropertyName As String, ByVal CurrentValue As Object) As _
        Control

    Protected MustOverride Function GetEditedValue(ByVal EditControl As _
        Control, ByVal PropertyName As String, ByVal OldValue As Object) As _
        Object


    Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
        Try
            ' Builds the control only to pick the style, unless an edit has made one: a grid asks
            ' again while the drop-down is open, and a new control would replace the one shown in
            ' the subclass. Any exception, such as a missing property descriptor, falls back to
            ' DropDown.
            Dim ctrl As Control = If(m_EditControl, GetEditControl(context.PropertyDescriptor.Name, context.PropertyDescriptor.GetValue(context.Instance)))
            If TypeOf ctrl Is Form Then
                Return UITypeEditorEditStyle.Modal
            End If
        Catch
        End Try
        Return UITypeEditorEditStyle.DropDown
    End Function


    Public Overrides Function EditValue(ByVal context As _
        System.ComponentModel.ITypeDescriptorContext, ByVal provider As _
        System.IServiceProvider, ByVal value As Object) As Object

        Try
            If Not (context Is Nothing) AndAlso Not (provider Is Nothing) Then
                'get the editor service
                IEditorService = provider.GetService( _
                    GetType(IWindowsFormsEditorService))

                If IEditorService IsNot Nothing Then
                    'get the name of the property to edit
                    Dim PropertyName As String = context.PropertyDescriptor.Name

                    'get the UI used to edit this value
                    m_EditControl = Me.GetEditControl( _
                        PropertyName, value)

                    If m_EditControl IsNot Nothing Then
                        ' Reset before each show so an Escape from an earlier edit does not cancel
                        ' this one.
                        Me.m_EscapePressed = False

                        If TypeOf m_EditControl Is Form Then
                            Me.IEditorService.ShowDialog( _
                                CType(m_EditControl, Form))
                        Else
                            'display the UI
                            Me.IEditorService.DropDownControl( _
                                m_EditControl)
                        End If

                        ' Escape keeps the original value without asking the subclass.
                        If Me.m_EscapePressed Then
                            Return value
                        Else
                            'return the new value
                            Return Me.GetEditedValue(m_EditControl, _
                               PropertyName, value)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception

        End Try

        ' Reached when the context, provider, service or control is missing, or on any exception.
        Return MyBase.EditValue(context, provider, value)

    End Function

    Public Function GetIWindowsFormsEditorService() As IWindowsFormsEditorService
        Return Me.IEditorService
    End Function

    ''' <summary>
    ''' Lets the edit control end the drop-down itself; does nothing until EditValue has obtained
    ''' the service. A control placed in a drop-down that is not shown yet reads as hidden too, so
    ''' only a control that hides itself in a shown drop-down closes it.
    ''' </summary>
    Public Sub CloseDropDownWindow()
        If Me.IEditorService IsNot Nothing AndAlso m_EditControl IsNot Nothing AndAlso _
            m_EditControl.Parent IsNot Nothing AndAlso m_EditControl.Parent.Visible Then
            IEditorService.CloseDropDown()
        End If
    End Sub

    ''' <summary>
    ''' Only key presses seen by the edit control itself are caught here.
    ''' </summary>
    Private Sub m_EditControl_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles m_EditControl.PreviewKeyDown
        If e.KeyCode = Keys.Escape Then
            Me.m_EscapePressed = True
        End If
    End Sub
End Class
