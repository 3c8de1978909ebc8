Imports System.Drawing.Imaging
Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test gets a new instance, so a fresh form, a fresh KSPFormImageBox hosted on it and a
''' temporary folder named by a new Guid; Dispose removes the form and the folder after every test.
''' With parallelization off for the assembly, tests that use the process-wide clipboard and
''' Application.OpenForms run one at a time.
''' </summary>
Public Class ImageBoxTests
    Implements IDisposable

    Private ReadOnly form As New Form()
    Private ReadOnly box As New KSPFormImageBox()
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())

    Public Sub New()
        Directory.CreateDirectory(folder)
        form.Controls.Add(box)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        ' The recursive delete also removes every BMP, PNG and JPG that a test saved into the
        ' folder, not only the source PNGs.
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>Writes a w x h PNG with one red pixel at (1, 1) and returns its path.</summary>
    Private Function WritePng(w As Integer, h As Integer) As String
        ' A new Guid per call lets one test write several source images without any name clash.
        Dim file As String = Path.Combine(folder, Guid.NewGuid().ToString() & ".png")
        Using bmp As New Bitmap(w, h)
            ' Precondition: w and h must both be at least 2, or SetPixel throws. The single red
            ' pixel is the marker that the rotate and flip tests follow.
            bmp.SetPixel(1, 1, Color.Red)
            bmp.Save(file, ImageFormat.Png)
        End Using
        Return file
    End Function

    Private Function MenuItem(name As String) As ToolStripItem
        ' Setting ImageContextMenu first makes sure ContextMenuStrip exists. The rotate and flip
        ' entries are in the drop-down of the cmsOrientation item, not at the menu's top level.
        box.ImageContextMenu = True
        Return CType(box.ContextMenuStrip.Items("cmsOrientation"), ToolStripMenuItem).DropDownItems(name)
    End Function

    Private Function ToolButton(name As String) As ToolStripItem
        ' This relies on the tool strip being the box's first child control.
        Return CType(box.Controls(0), ToolStrip).Items(name)
    End Function

    <Fact>
    Public Sub LoadImageFillsDetailsAndRaisesImageLoaded()
        Dim loaded As Integer = 0
        AddHandler box.ImageLoaded, Sub() loaded += 1
        Dim file As String = WritePng(30, 20)

        Assert.True(box.LoadImage(file))
        Assert.Equal(New Size(30, 20), box.Image.Size)
        Assert.Equal(Path.GetFileName(file), box.ImageName)
        ' ImageSize is the text "Size: " followed by the file's length in bytes, not the pixel
        ' dimensions.
        Assert.Equal("Size: " & New FileInfo(file).Length, box.ImageSize)
        Assert.Contains(".png", box.ImageType)
        Assert.Equal(1, loaded)

        ' A failed load still raises ImageLoaded, so the count goes from 1 to 2 while LoadImage
        ' returns False.
        Assert.False(box.LoadImage(Path.Combine(folder, "missing.png")))
        Assert.Equal(2, loaded)
    End Sub

    <Fact>
    Public Sub SaveImageAsWritesEachFormatAndFailsWithoutImage()
        ' With no image loaded, SaveImageAs returns False instead of writing a file.
        Assert.False(box.SaveImageAs(Path.Combine(folder, "none.png"), ImageFormat.Png))

        box.LoadImage(WritePng(30, 20))
        For Each pair In {Tuple.Create("a.bmp", ImageFormat.Bmp), Tuple.Create("a.png", ImageFormat.Png)}
            Dim file As String = Path.Combine(folder, pair.Item1)
            Assert.True(box.SaveImageAs(file, pair.Item2))
            ' Reading the file back inside Using releases the file handle before Dispose deletes
            ' the folder.
            Using back As Image = Image.FromFile(file)
                Assert.Equal(New Size(30, 20), back.Size)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub CopyThenPasteOfTextKeepsTheImageAndRaisesImagePasted()
        Dim pasted As Boolean = False
        AddHandler box.ImagePasted, Sub() pasted = True
        box.LoadImage(WritePng(30, 20))

        Assert.True(box.CopyToClipboard())
        ' Text on the clipboard leaves no image to paste. PasteFromClipboard returns False but
        ' still raises ImagePasted, and the loaded 30x20 image stays in place.
        Clipboard.SetText("words")
        Assert.False(box.PasteFromClipboard())
        Assert.Equal(New Size(30, 20), box.Image.Size)
        Assert.True(pasted)
    End Sub

    ''' <summary>
    ''' Types fileName into the next file dialog and presses Save, through the controls of Mono's
    ''' own dialog form.
    ''' </summary>
    Private Shared Sub AnswerDialogWith(fileName As String)
        ' A Windows Forms timer ticks only while a message loop runs. The tick therefore comes
        ' after the click below has opened the modal dialog and that dialog is pumping messages.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                ' Disposing the timer on its first tick stops it, so the dialog is answered only
                ' once.
                timer.Dispose()
                ' The save dialog is taken to be the most recently opened form.
                Dim dialog As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                ' The file name goes into the first combo box whose text is empty.
                dialog.Controls.OfType(Of ComboBox).First(Function(c) c.Text = "").Text = fileName
                dialog.Controls.OfType(Of Button).First(Function(b) b.Text = "Save").PerformClick()
            End Sub
        timer.Start()
    End Sub

    <Theory>
    <InlineData("menu")>
    <InlineData("toolbar")>
    Public Sub SaveDialogSavesUpperCaseAndJpgNames(surface As String)
        box.LoadImage(WritePng(30, 20))
        For Each pair In {Tuple.Create("A.PNG", ImageFormat.Png), Tuple.Create("b.jpg", ImageFormat.Jpeg)}
            Dim file As String = Path.Combine(folder, pair.Item1)
            AnswerDialogWith(file)
            ' Both surfaces must reach the same save path: the menu path first enables the context
            ' menu and clicks cmsSaveAs, and the toolbar path clicks tSave.
            If surface = "menu" Then box.ImageContextMenu = True : box.ContextMenuStrip.Items("cmsSaveAs").PerformClick() Else ToolButton("tSave").PerformClick()
            Using back As Image = Image.FromFile(file)
                ' Comparing RawFormat GUIDs checks that the format comes from the extension. The
                ' upper-case "A.PNG" must give Png and "b.jpg" must give Jpeg.
                Assert.Equal(pair.Item2.Guid, back.RawFormat.Guid)
            End Using
        Next
    End Sub

    <Theory>
    <InlineData("menu")>
    <InlineData("toolbar")>
    Public Sub RotateAndFlipTurnTheImage(surface As String)
        box.LoadImage(WritePng(30, 20))
        Dim find As Func(Of String, ToolStripItem) = AddressOf ToolButton
        ' The lookup is picked per surface, so one body runs the same clicks through the toolbar
        ' or through the context menu's orientation drop-down.
        If surface = "menu" Then find = AddressOf MenuItem
        Dim names As String() = If(surface = "menu", {"cmsRot90", "cmsFlipx", "cmsFlipy"}, {"tRot90", "tFlipX", "tFlipY"})

        find(names(0)).PerformClick()
        ' A 90-degree turn swaps the sides: 30x20 becomes 20x30. The box itself must resize to
        ' match.
        Assert.Equal(New Size(20, 30), box.Image.Size)
        Assert.Equal(New Size(20, 30), box.Size)
        ' The marked pixel (1, 1) of the 30x20 image is at (18, 1) after a clockwise turn.
        Assert.Equal(Color.Red.ToArgb(), CType(box.Image, Bitmap).GetPixel(18, 1).ToArgb())

        ' Flip X mirrors across the 20-pixel width: x goes from 18 to 20 - 1 - 18 = 1, so the
        ' marker is back at (1, 1).
        find(names(1)).PerformClick()
        Assert.Equal(Color.Red.ToArgb(), CType(box.Image, Bitmap).GetPixel(1, 1).ToArgb())
        ' Flip Y mirrors across the 30-pixel height: y goes from 1 to 30 - 1 - 1 = 28.
        find(names(2)).PerformClick()
        Assert.Equal(Color.Red.ToArgb(), CType(box.Image, Bitmap).GetPixel(1, 28).ToArgb())
    End Sub

    <Fact>
    Public Sub RotateAndFlipWithoutAnImageDoNothing()
        For Each name As String In {"tRot90", "tFlipX", "tFlipY"}
            ToolButton(name).PerformClick()
        Next
        ' The menu also offers 180 and 270 degrees, which the toolbar lacks. Every command is
        ' clicked with no image, and none may create an image or throw.
        For Each name As String In {"cmsRot90", "cmsRot180", "cmsRot270", "cmsFlipx", "cmsFlipy"}
            MenuItem(name).PerformClick()
        Next
        Assert.Null(box.Image)
    End Sub

    <Fact>
    Public Sub SizeModeMenuSetsTheMatchingMode()
        box.ImageContextMenu = True
        Dim combo As ToolStripComboBox = CType(box.ContextMenuStrip.Items("cmbSize"), ToolStripComboBox)
        Dim expected As PictureBoxSizeMode() = {PictureBoxSizeMode.Normal, PictureBoxSizeMode.StretchImage,
            PictureBoxSizeMode.CenterImage, PictureBoxSizeMode.Zoom, PictureBoxSizeMode.AutoSize}
        ' Walking from the last index down to 0 makes each assignment a real change of index, so
        ' the change handler fires even if the combo already starts at index 0.
        For i As Integer = expected.Length - 1 To 0 Step -1
            combo.SelectedIndex = i
            Assert.Equal(expected(i), box.SizeMode)
        Next
    End Sub

    <Fact>
    Public Sub CommandSurfacesExcludeEachOtherAndToolbarColoursClamp()
        box.ImageContextMenu = True
        Assert.NotNull(box.ContextMenuStrip)
        Assert.False(box.ToolBar)

        ' Only one command surface is active at a time. Turning the toolbar on switches the
        ' context menu off and clears ContextMenuStrip.
        box.ToolBar = True
        Assert.False(box.ImageContextMenu)
        Assert.Null(box.ContextMenuStrip)

        ' ToolBarAlpha is clamped to the range 0 to 255: 300 is stored as 255 and -5 as 0.
        box.ToolBarAlpha = 300
        Assert.Equal(255, box.ToolBarAlpha)
        box.ToolBarAlpha = -5
        Assert.Equal(0, box.ToolBarAlpha)

        box.ToolBarAlpha = 120
        ' Assigning Transparent stores White instead and forces the alpha to 0, which overrides
        ' the 120 set just before.
        box.ToolBarColor = Color.Transparent
        Assert.Equal(Color.White, box.ToolBarColor)
        Assert.Equal(0, box.ToolBarAlpha)
    End Sub
End Class
