' Provides a design-time drop-down editor that sets an alpha value with a trackbar, and a
' semi-transparent toolbar that works on a KSPFormImageBox. The editor builds an AlphaBar in
' GetEditControl, keeps it in a field, and reads the trackbar back in GetEditedValue unless
' editing was canceled; hiding the bar closes the drop-down. The toolbar keeps its owning image
' box and hands copy, paste, load and save to it. It rotates or flips the box's image in place and
' then repaints the box. Its background colour is applied with the alpha from iAlpha rather than
' the colour's own alpha.
Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design

Partial Public Class toolsalphaPropertyEditor
    Inherits PropertyEditorBase
    ''' <summary>
    ''' Shared by GetEditControl and GetEditedValue; WithEvents lets the VisibleChanged handler
    ''' below see the same instance.
    ''' </summary>
    Private WithEvents myControl As AlphaBar

    Protected Overrides Function GetEditControl(PropertyName As String, CurrentValue As Object) As System.Windows.Forms.Control
        myControl = New AlphaBar()
        myControl.Visible = True

        myControl.TrackBar1.Maximum = 255
        ' Maximum is set first so values up to 255 are accepted; CurrentValue is converted
        ' late-bound to Integer.
        myControl.TrackBar1.Value = CurrentValue
        myControl.lbl1.Text = myControl.TrackBar1.Value


        Return myControl
    End Function

    Protected Overrides Function GetEditedValue(EditControl As System.Windows.Forms.Control, PropertyName As String, OldValue As Object) As Object
        ' Both an unbuilt control and a canceled edit leave the property unchanged.
        If myControl Is Nothing Then Return OldValue
        If myControl.IsCanceled Then Return OldValue

        Return myControl.TrackBar1.Value
    End Function

    ''' <summary>
    ''' The AlphaBar ends editing by hiding itself, which closes the drop-down window.
    ''' </summary>
    Private Sub myControl_VisibleChanged(sender As Object, e As System.EventArgs) Handles myControl.VisibleChanged
        If myControl.Visible = False Then
            CloseDropDownWindow()
        End If
    End Sub

End Class

<System.ComponentModel.DesignTimeVisible(False)> Public Class KSPFormImageBoxTools
    Private pnParent As KSPFormImageBox
    ''' <summary>
    ''' Light gray whose alpha matches the default iAlpha of 120.
    ''' </summary>
    Private clBackColor As Color = Color.FromArgb(120, 200, 200, 200)
    Private iAlpha As Integer = 120

    Public Sub New(ByVal nParent As KSPFormImageBox)
        MyBase.New()
        Parent = nParent
        InitializeComponent()
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        Me.SetStyle(ControlStyles.UserPaint, True)

        GripStyle = ToolStripGripStyle.Hidden
        RenderMode = ToolStripRenderMode.System
        ' Control.BackColor rejects an alpha below 255 unless SupportsTransparentBackColor is set,
        ' so the SetStyle calls must come before this line.
        BackColor = clBackColor
    End Sub

    Public Property Parent As KSPFormImageBox
        Get
            Return pnParent
        End Get
        Set(value As KSPFormImageBox)
            pnParent = value
        End Set
    End Property

    Public Property tbBackColor As Color
        Get
            Return clBackColor
        End Get
        Set(c As Color)
            ' Only the RGB of c is used, with the current alpha: Color.Red with tbAlpha 120
            ' becomes ARGB(120, 255, 0, 0).
            BackColor = Color.FromArgb(tbAlpha, c.R, c.G, c.B)
            clBackColor = c
            Invalidate()
        End Set
    End Property

    Public Property tbAlpha As Integer
        Get
            Return iAlpha
        End Get
        Set(i As Integer)
            ' Color.FromArgb throws for i outside 0 to 255 before iAlpha changes, so the field and
            ' BackColor stay in step.
            BackColor = Color.FromArgb(i, tbBackColor.R, tbBackColor.G, tbBackColor.B)
            iAlpha = i
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        MyBase.OnMouseLeave(e)
        ' The toolbar hides itself as soon as the pointer leaves it.
        Hide()
    End Sub

    Private Function GetExtension(ByVal strPath As String) As String
        Dim strName As String = My.Computer.FileSystem.GetName(strPath)
        ' Keeps the text from the last dot on, for example "C:\pics\photo.PNG" gives the name
        ' "photo.PNG", the dot at index 5, and ".PNG".
        Return strName.Remove(0, strName.LastIndexOf("."))
    End Function

    Private Sub tCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tCopy.Click
        Parent.CopyToClipboard()
    End Sub

    Private Sub tPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tPaste.Click
        Parent.PasteFromClipboard()
    End Sub

    Private Sub tSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tSave.Click
        Dim dSaveImage As New SaveFileDialog
        With dSaveImage
            .Title = "Save Image As"
            .OverwritePrompt = True
            .AddExtension = True
            .Filter = "BMP|*.bmp|PNG|*.png|JPEG|*.jpeg|GIF|*.gif"
        End With

        Dim strPath, strExtension As String
        If dSaveImage.ShowDialog = System.Windows.Forms.DialogResult.Cancel Then Exit Sub

        strPath = dSaveImage.FileName
        strExtension = GetExtension(strPath)
        ' Compared in lower case, so ".PNG" matches; an extension not listed here saves nothing.
        Select Case strExtension.ToLower()
            Case ".bmp"
                Parent.SaveImageAs(strPath, Imaging.ImageFormat.Bmp)
            Case ".png"
                Parent.SaveImageAs(strPath, Imaging.ImageFormat.Png)
            Case ".jpeg", ".jpg"
                Parent.SaveImageAs(strPath, Imaging.ImageFormat.Jpeg)
            Case ".gif"
                Parent.SaveImageAs(strPath, Imaging.ImageFormat.Gif)
        End Select

    End Sub

    Private Sub tLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tLoad.Click
        Dim dLoadImage As New OpenFileDialog
        With dLoadImage
            .Title = "Load Image"
            .Filter = "All Supported Files|*.bmp;*.jpeg;*.jpg;*.png;*.gif|" & "BMP|*.bmp|PNG|*.png|JPEG|*.jpeg;*.jpg|GIF|*.gif"
        End With
        If dLoadImage.ShowDialog = System.Windows.Forms.DialogResult.Cancel Then Exit Sub

        Dim strPath As String = dLoadImage.FileName
        Parent.LoadImage(strPath)

    End Sub

    Private Sub tRot90_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tRot90.Click
        If Parent.Image Is Nothing Then Exit Sub
        Parent.Image.RotateFlip(RotateFlipType.Rotate90FlipNone)
        ' Only these two modes show the image at its own size, so the box is resized to the
        ' rotated image, e.g. 200x100 becomes 100x200.
        If pnParent.SizeMode = PictureBoxSizeMode.Normal Or pnParent.SizeMode = PictureBoxSizeMode.CenterImage Then
            pnParent.Width = pnParent.Image.Width
            pnParent.Height = pnParent.Image.Height
        End If
        Parent.Invalidate()
    End Sub

    Private Sub tFlipX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tFlipX.Click
        If Parent.Image Is Nothing Then Exit Sub
        ' RotateFlip changes the image object in place, so the box must be invalidated to show the
        ' result.
        Parent.Image.RotateFlip(RotateFlipType.RotateNoneFlipX)
        Parent.Invalidate()
    End Sub

    Private Sub tFlipY_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tFlipY.Click
        If Parent.Image Is Nothing Then Exit Sub
        Parent.Image.RotateFlip(RotateFlipType.RotateNoneFlipY)
        Parent.Invalidate()
    End Sub

End Class
