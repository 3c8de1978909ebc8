' Extends PictureBox with loading, saving, clipboard copy and paste, rotation, flipping and
' size-mode commands, offered either through the cms1 context menu or through an embedded
' KSPFormImageBoxTools toolbar shown on hover. ToolBar and ImageContextMenu exclude each other,
' because turning either one on turns the other off. Each of the four public image operations
' catches its own failure, returns a Boolean and then raises its event whether it succeeded or
' not. LoadImage also records file details in string fields, which the read-only Image* properties
' expose.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Design

<DefaultEvent("ImageLoaded"), ToolboxBitmap(GetType(KSPFormImageBox), "ImageBox.png")> _
Public Class KSPFormImageBox
    Inherits PictureBox


    ''' <summary>
    ''' These events are raised after the matching operation even when it failed. Handlers get no
    ''' success flag, so they must use the method's return value.
    ''' </summary>
    Public Event ImageCopied()
    Public Event ImagePasted()
    Public Event ImageLoaded()
    Public Event ImageSaved()

    Private WithEvents tmTick As New Timer

    ''' <summary>
    ''' Receives this control in its constructor and is added to Controls in New. ToolBarAlpha and
    ''' ToolBarColor push their values into its tbAlpha and tbBackColor.
    ''' </summary>
    Private tTools As New KSPFormImageBoxTools(Me)
    ''' <summary>
    ''' True while the pointer was last seen inside rcHoverZone. OnMouseLeave reads it to decide
    ''' whether to hide the toolbar.
    ''' </summary>
    Private bMouseOn As Boolean = False
    Private bShowMenu As Boolean = True
    Private bVisible As Boolean = False
    Private bShowContext As Boolean = False
    Private bAutoOrientation As Boolean = True
    ''' <summary>
    ''' The default of 120 matches the alpha component of clToolbarColor below.
    ''' </summary>
    Private clAlpha As Integer = 120
    Private clToolbarColor As Color = Color.FromArgb(120, 200, 200, 200)
    Private bShowSize As Boolean = True

    Private strLocation As String
    Private strImgName As String
    ''' <summary>
    ''' Starts as "0", while the other detail strings start as Nothing. After a successful load it
    ''' holds text such as "Size: 20480".
    ''' </summary>
    Private strImgSize As String = "0"
    Private strCreated As String
    Private strPath As String
    Private strType As String


    Public Sub New()
        ' UserPaint, AllPaintingInWmPaint and OptimizedDoubleBuffer together give double-buffered
        ' painting. ResizeRedraw repaints on every resize, and SupportsTransparentBackColor lets
        ' BackColor carry alpha.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        InitializeComponent()
        ' Normal is one of the two modes in which the rotate handlers resize the control to the
        ' image.
        Me.SizeMode = PictureBoxSizeMode.Normal
        Me.Controls.Add(tTools)
    End Sub

    Private ReadOnly Property rcHoverZone() As Rectangle
        Get
            ' With Padding 0, Width 300 and Height 200, this gives Rectangle(10, 0, 280, 190). The
            ' zone covers x 10 to 289 and y 0 to 189, leaving 10-pixel bands at the sides and the
            ' bottom.
            Return New Rectangle(Me.Padding.Left + 10, Me.Padding.Top, Me.Width - 20, Me.Height - 10)
        End Get
    End Property

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(e)
        ' Hover handling runs only when the toolbar is enabled and not pinned. A pinned toolbar is
        ' never hidden by mouse movement.
        If ToolBar = True AndAlso KeepToolBarVisible = False Then
            If rcHoverZone.Contains(e.X, e.Y) Then
                tTools.Show()
                bMouseOn = True
            Else
                tTools.Hide()
                bMouseOn = False
            End If
        End If
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        MyBase.OnMouseLeave(e)
        ' Moving the pointer onto the child toolbar also raises MouseLeave here. Because bMouseOn
        ' is still True from the last move inside the zone, the toolbar then stays shown.
        If KeepToolBarVisible = False Then
            If bMouseOn = False Then
                tTools.Hide()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Function to Save Image
    ''' </summary>
    ''' <param name="imgFilename">String Filename to Save As</param>
    ''' <param name="imgFormat">The Image Format to Save As</param>
    ''' <returns>True if image has been saved,False if Failed</returns>
    Public Function SaveImageAs(ByVal imgFilename As String, ByVal imgFormat As System.Drawing.Imaging.ImageFormat) As Boolean
        Try
            ' With no image, this line throws and the catch returns False. A path or format error
            ' is handled the same way.
            Image.Save(imgFilename, imgFormat)
            SaveImageAs = True
        Catch
            SaveImageAs = False
        End Try
        ' Raised on both success and failure.
        RaiseEvent ImageSaved()
    End Function
    ''' <summary>
    ''' Function to Copy Image to Clipboard
    ''' </summary>
    ''' <returns>True if Successfully Copied to Clipboard,False if Failed</returns>
    Public Function CopyToClipboard() As Boolean
        Try
            ' With Image set to Nothing, SetImage throws and the method returns False. A busy
            ' clipboard also ends in the catch.
            Clipboard.SetImage(Image)
            CopyToClipboard = True
        Catch ex As Exception
            CopyToClipboard = False
        End Try
        RaiseEvent ImageCopied()
    End Function
    ''' <summary>
    ''' Function to Paste Image From Clipboard
    ''' </summary>
    ''' <returns>True if Successfully Paste an Image from the Clipboard,False if Failed</returns>
    Public Function PasteFromClipboard() As Boolean
        Try
            ' With no image on the clipboard, GetImage returns Nothing. The box then keeps its
            ' image and False is returned.
            Dim imgPasted As Image = Clipboard.GetImage
            If imgPasted IsNot Nothing Then Me.Image = imgPasted
            PasteFromClipboard = imgPasted IsNot Nothing
        Catch ex As Exception
            PasteFromClipboard = False
        End Try
        ' Raised even when nothing was pasted. A paste leaves ImageName, ImageLocation and the
        ' other file details unchanged.
        RaiseEvent ImagePasted()
    End Function
    ''' <summary>
    ''' Function to Load Image
    ''' </summary>
    ''' <param name="imgPath">String Path of the Image to Load</param>
    ''' <returns>True if Image is Successfully Loaded</returns>
    Public Function LoadImage(ByVal imgPath As String) As Boolean
        Try
            ' Image.FromFile keeps the file open for as long as the image is alive.
            Me.Image = Image.FromFile(imgPath)
            ' The image and location are set before the file details are read. If a later line
            ' throws, Me.Image already shows the new picture even though False is returned.
            strLocation = imgPath
            LoadImage = True

            strImgName = My.Computer.FileSystem.GetFileInfo(imgPath).Name
            ' Length is in bytes. CStr formats CreationTime in the current culture.
            strImgSize = "Size: " & CStr(My.Computer.FileSystem.GetFileInfo(imgPath).Length)
            strCreated = "Created: " & CStr(My.Computer.FileSystem.GetFileInfo(imgPath).CreationTime)
            strPath = "Location: " & imgPath
            ' Extension keeps its dot, giving for example "Type: .png Image".
            strType = "Type: " & My.Computer.FileSystem.GetFileInfo(imgPath).Extension & " Image"
        Catch ex As Exception
            LoadImage = False
        End Try
        RaiseEvent ImageLoaded()
    End Function
    <Description("Should the Image Menu Bar be Active,Context Menu will not be Active"), Category("Options")> _
    Public Property ToolBar() As Boolean
        Get
            Return bShowMenu
        End Get
        Set(ByVal value As Boolean)
            ' Enabling clears ImageContextMenu. The toolbar then stays hidden until the pointer
            ' enters rcHoverZone.
            If value = True Then
                ImageContextMenu = False
                tTools.Visible = True
                tTools.Hide()
            ElseIf value = False Then
                ' Turning the toolbar off does not turn the context menu back on, so the control
                ' can end up with neither.
                tTools.Visible = False
            End If
            ' There is no loop between the setters. ImageContextMenu = False never touches
            ' ToolBar, and ToolBar = False never touches ImageContextMenu.
            bShowMenu = value
            Me.Invalidate()
        End Set
    End Property
    <Description("If True, then the ToolBar will not automatically hide"), Category("Options")> _
    Public Property KeepToolBarVisible() As Boolean
        Get
            Return bVisible
        End Get
        Set(ByVal value As Boolean)
            ' Both branches make the toolbar a visible child and turn off the context menu, and
            ' False also hides it until the next hover. Neither branch changes bShowMenu, so hover
            ' showing still depends on ToolBar.
            bVisible = value
            If value = True Then
                ImageContextMenu = False
                tTools.Visible = True
            Else
                ImageContextMenu = False
                tTools.Visible = True
                tTools.Hide()
            End If
            Me.Invalidate()
        End Set
    End Property
    <Description("Should the Image Context Menu be Active,Menu Bar will not be Active"), Category("Options")> _
    Public Property ImageContextMenu() As Boolean
        Get
            Return bShowContext
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                ToolBar = False
                ' Turning this on sets ToolBar to False first, which hides tTools. Turning it off
                ' removes any context menu from the control.
                Me.ContextMenuStrip = cms1
            ElseIf value = False Then
                Me.ContextMenuStrip = Nothing
            End If
            bShowContext = value
            Me.Invalidate()
        End Set
    End Property
    <Description("Should the ImageBox be sized according to the image orientation automatically"), Category("Options")> _
    Public Property AutoOrientation() As Boolean
        Get
            Return bAutoOrientation
        End Get
        Set(ByVal value As Boolean)
            ' Only the 90° and 270° rotation handlers read this value.
            bAutoOrientation = value
            Me.Invalidate()
        End Set
    End Property
    <Description("The Alpha Value of the Toolbar Color"), Category("Options"), Editor(GetType(coloralphaPropertyEditor), GetType(UITypeEditor))> _
    Public Property ToolBarAlpha() As Integer
        Get
            Return clAlpha
        End Get
        Set(ByVal value As Integer)
            ' Out-of-range values are clamped rather than rejected, so 300 becomes 255 and -5
            ' becomes 0.
            If value < 0 Then
                value = 0
            ElseIf value > 255 Then
                value = 255
            End If
            clAlpha = value
            tTools.tbAlpha = value
            Me.Invalidate()
        End Set
    End Property
    <Description("The Color of the Tool Bar"), Category("Options")> _
    Public Property ToolBarColor() As Color
        Get
            Return clToolbarColor
        End Get
        Set(ByVal value As Color)
            ' Transparent is swapped for White and clAlpha is zeroed. Only the field changes here:
            ' tTools.tbAlpha keeps its old value until ToolBarAlpha is set.
            If value = Color.Transparent Then
                value = Color.White
                clAlpha = 0
            End If
            clToolbarColor = value
            tTools.tbBackColor = value
            Me.Invalidate()
        End Set
    End Property
    <Description("Should the SizeMode options be Visible in the ImageContextMenu"), Category("Options")> _
    Public Property ShowSizeMode() As Boolean
        Get
            Return bShowSize
        End Get
        Set(ByVal value As Boolean)
            ' cms1_Opening reads this value each time the menu opens, so no repaint is needed.
            bShowSize = value
        End Set
    End Property
    <Browsable(False)> _
    Public ReadOnly Property ImageLocation() As String
        Get
            ' Holds the raw path from the last successful LoadImage, and Nothing before one.
            ' ImagePath holds the same path with a "Location: " prefix.
            Return strLocation
        End Get
    End Property
    <Browsable(False)> _
    Public ReadOnly Property ImageName() As String
        Get
            Return strImgName
        End Get
    End Property
    <Browsable(False)> _
    Public ReadOnly Property ImageSize() As String
        Get
            Return strImgSize
        End Get
    End Property
    <Browsable(False)> _
    Public ReadOnly Property ImageCreated() As String
        Get
            Return strCreated
        End Get
    End Property
    <Browsable(False)> _
    Public ReadOnly Property ImagePath() As String
        Get
            Return strPath
        End Get
    End Property
    <Browsable(False)> _
    Public ReadOnly Property ImageType() As String
        Get
            Return strType
        End Get
    End Property

    Private Sub Copy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsCopy.Click
        CopyToClipboard()
    End Sub
    Private Sub Paste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsPaste.Click
        PasteFromClipboard()
    End Sub
    Private Sub SaveAs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsSaveAs.Click
        Dim SaveDialog As New SaveFileDialog
        With SaveDialog
            .Title = "Save Image As"
            .OverwritePrompt = True
            .AddExtension = True
            ' When the user types a name without an extension, AddExtension appends the extension
            ' of the chosen filter entry.
            .Filter = "BMP|*.bmp|PNG|*.png|JPEG|*.jpeg|GIF|*.gif"
        End With
        If SaveDialog.ShowDialog = System.Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If
        Dim fileName As String = SaveDialog.FileName
        ' For "C:\pics\photo.backup.png", GetExtension returns ".png". Only the last dot counts.
        Dim extension As String = GetExtension(fileName)
        ' Matching ignores case. Only these extensions lead to a save and an ImageSaved event.
        Select Case extension.ToLower()
            Case ".bmp"
                SaveImageAs(fileName, System.Drawing.Imaging.ImageFormat.Bmp)
            Case ".png"
                SaveImageAs(fileName, System.Drawing.Imaging.ImageFormat.Png)
            Case ".jpeg", ".jpg"
                SaveImageAs(fileName, System.Drawing.Imaging.ImageFormat.Jpeg)
            Case ".gif"
                SaveImageAs(fileName, System.Drawing.Imaging.ImageFormat.Gif)
        End Select
    End Sub
    Private Sub Load_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsLoad.Click
        Dim LoadDialog As New OpenFileDialog
        With LoadDialog
            .Title = "Load Image"
            .Filter = "BMP|*.bmp|PNG|*.png|JPEG|*.jpeg|GIF|*.gif"
        End With
        If LoadDialog.ShowDialog = System.Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If
        Dim fileName As String = LoadDialog.FileName
        ' The Boolean result is ignored here. ImageLoaded is still raised by LoadImage.
        LoadImage(fileName)
    End Sub
    Private Sub cmsrot90_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsRot90.Click
        If Me.Image Is Nothing Then Exit Sub
        ' RotateFlip changes the Image object itself, so every other reference to that image sees
        ' the rotation too.
        Me.Image.RotateFlip(RotateFlipType.Rotate90FlipNone)
        If Me.AutoOrientation = True Then
            ' Only these two modes draw at the image's pixel size, so the control is fitted to the
            ' image. A 400×300 image becomes 300×400 after rotation, and the control follows.
            If Me.SizeMode = PictureBoxSizeMode.Normal Or Me.SizeMode = PictureBoxSizeMode.CenterImage Then
                Me.Width = Me.Image.Width
                Me.Height = Me.Image.Height
            End If
        End If
        Me.Invalidate()
    End Sub
    Private Sub cmsrot180_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsRot180.Click
        If Me.Image Is Nothing Then Exit Sub
        Me.Image.RotateFlip(RotateFlipType.Rotate180FlipNone)
        ' Unlike the 90° and 270° handlers, this one does not check AutoOrientation. A half-turn
        ' leaves the width and height as they were anyway.
        If Me.SizeMode = PictureBoxSizeMode.Normal Or Me.SizeMode = PictureBoxSizeMode.CenterImage Then
            Me.Width = Me.Image.Width
            Me.Height = Me.Image.Height
        End If
        Me.Invalidate()
    End Sub
    Private Sub cmsrot270_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsRot270.Click
        If Me.Image Is Nothing Then Exit Sub
        Me.Image.RotateFlip(RotateFlipType.Rotate270FlipNone)
        If Me.AutoOrientation = True AndAlso (Me.SizeMode = PictureBoxSizeMode.Normal Or Me.SizeMode = PictureBoxSizeMode.CenterImage) Then
            Me.Width = Me.Image.Width
            Me.Height = Me.Image.Height
        End If
        Me.Invalidate()
    End Sub
    Private Sub FlipX_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsFlipx.Click
        If Me.Image Is Nothing Then Exit Sub
        Me.Image.RotateFlip(RotateFlipType.RotateNoneFlipX)
        Me.Invalidate()
    End Sub
    Private Sub FlipY_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsFlipy.Click
        If Me.Image Is Nothing Then Exit Sub
        ' Rotating 180° and then flipping on X gives the same result as a vertical flip.
        Me.Image.RotateFlip(RotateFlipType.Rotate180FlipX)
        Me.Invalidate()
    End Sub
    Private Sub cmbSize_Select(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSize.SelectedIndexChanged
        ' Matches the combo's display text exactly. Any other text leaves SizeMode unchanged.
        Select Case CStr(cmbSize.SelectedItem)
            Case "None"
                Me.SizeMode = PictureBoxSizeMode.Normal
            Case "Stretch Image"
                Me.SizeMode = PictureBoxSizeMode.StretchImage
            Case "Center Image"
                Me.SizeMode = PictureBoxSizeMode.CenterImage
            Case "Zoom Image"
                Me.SizeMode = PictureBoxSizeMode.Zoom
            Case "AutoSize"
                Me.SizeMode = PictureBoxSizeMode.AutoSize
        End Select
    End Sub
    Private Sub cms1_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cms1.Opening
        ' Runs each time cms1 opens, so a change to ShowSizeMode takes effect the next time the
        ' menu is shown.
        If ShowSizeMode = False Then
            ToolStripSeparator4.Visible = False
            cmbSize.Visible = False
        ElseIf ShowSizeMode = True Then
            ToolStripSeparator4.Visible = True
            cmbSize.Visible = True
        End If
    End Sub
    Private Function GetExtension(ByVal strPath As String) As String
        Dim strFile As String = My.Computer.FileSystem.GetName(strPath)
        ' Removes everything before the last dot. For "photo.backup.png", LastIndexOf gives 12 and
        ' ".png" remains.
        Return strFile.Remove(0, strFile.LastIndexOf("."))
    End Function
End Class
