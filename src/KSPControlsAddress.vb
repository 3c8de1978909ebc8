' Controls how colour properties appear and are edited in a property grid. Each converter handles
' conversion to string itself and leaves other targets to ExpandableObjectConverter, so the values
' can still expand to show their members. KSPFormColorCollection attaches its converter and editor
' through attributes. The editor remembers the form it creates, so a second edit is not started
' while that form is visible.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design
Imports System.Drawing.Design

Public Class KSPFormAlphaColorTypeConverter
    Inherits ExpandableObjectConverter

    Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destType As System.Type) As Boolean
        If destType Is GetType(System.String) Then
            Return True
        End If

        Return MyBase.CanConvertTo(context, destType)
    End Function

    Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destType As System.Type) As Object
        If destType Is GetType(System.String) Then
            ' Every value shows the same fixed text, whatever its colour.
            Return "My color"
        End If

        Return MyBase.ConvertTo(context, culture, value, destType)
    End Function
End Class


Public Class KSPFormColorCollectionConverter
    Inherits ExpandableObjectConverter

    Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destType As System.Type) As Boolean
        If destType Is GetType(System.String) Then
            Return True
        End If

        Return MyBase.CanConvertTo(context, destType)
    End Function

    Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destType As System.Type) As Object
        If destType Is GetType(System.String) Then

            ' Shows the item count, so a collection holding three colors reads "3 colors". The
            ' value must be a KSPFormColorCollection for the cast to succeed.
            Return CStr(CType(value, KSPFormColorCollection).Count) & " colors"

        End If

        Return MyBase.ConvertTo(context, culture, value, destType)
    End Function
End Class

<TypeConverter(GetType(KSPFormColorCollectionConverter)), Editor(GetType(KSPFormColorCollectionEditor), GetType(UITypeEditor))> _
Public Class KSPFormColorCollection
    Inherits System.Collections.ObjectModel.Collection(Of Color)
End Class

Friend Class KSPFormColorCollectionEditor
    Inherits CollectionEditor
    ''' <summary>
    ''' Set by CreateCollectionForm and read by EditValue to detect an editing form that is still
    ''' open.
    ''' </summary>
    Private cfForm As CollectionEditor.CollectionForm
    Public Sub New(ByVal Type As System.Type)
        MyBase.New(Type)
    End Sub

    Protected Overrides Function CreateCollectionForm() As CollectionEditor.CollectionForm
        cfForm = MyBase.CreateCollectionForm
        Return cfForm
    End Function

    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
        ' While the earlier form is still showing, the value is returned unchanged instead of
        ' opening another editor.
        If Not cfForm Is Nothing AndAlso cfForm.Visible Then
            Return value
        Else
            Return MyBase.EditValue(context, provider, value)
        End If
    End Function


End Class
