Imports System.IO

''' <summary>
''' Each test gets a new engine from the field initializer and works on in-memory bitmaps. The one
''' temporary file is created and deleted by its own test.
''' </summary>
Public Class ImageEngineTests
    Private ReadOnly engine As New KSPFormImageEngine()

    ''' <summary>A w x h bitmap filled with (200, 100, 50), set as the engine's CurrentImage.</summary>
    Private Function SetCurrent(w As Integer, h As Integer) As Bitmap
        Dim bmp As New Bitmap(w, h)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.FromArgb(200, 100, 50))
        End Using
        ' The same bitmap object is returned, so a test can check that the engine keeps that
        ' instance and does not resize it.
        engine.CurrentImage = bmp
        Return bmp
    End Function

    Private Shared Function Rgb(img As Image, x As Integer, y As Integer) As Integer()
        ' The image must be a Bitmap, or the cast throws.
        Dim c As Color = CType(img, Bitmap).GetPixel(x, y)
        Return {c.R, c.G, c.B}
    End Function

    ''' <summary>
    ''' Negative inverts each channel of the fill colour (200, 100, 50): 255 - 200 = 55, 255 - 100 =
    ''' 155 and 255 - 50 = 205.
    ''' </summary>
    <Theory>
    <InlineData(ImageMode.GrayScale, 124, 124, 124)>
    <InlineData(ImageMode.Sepia, 164, 146, 114)>
    <InlineData(ImageMode.Negative, 55, 155, 205)>
    Public Sub EffectImageAppliesItsMatrixAndKeepsUndo(mode As ImageMode, r As Integer, g As Integer, b As Integer)
        SetCurrent(20, 10)
        ' Zoom steps add to a factor that starts at 1, so ZoomIn(1) gives a factor of 2.
        ' EffectImage then returns a 40x20 image, while CurrentImage keeps its 20x10 pixels for
        ' the colour checks.
        engine.ZoomIn(1)
        Dim completed As Integer
        AddHandler engine.EffectComplete, Sub() completed += 1

        Dim result As Image = engine.EffectImage(mode)

        Assert.Equal(1, completed)
        Assert.Equal({r, g, b}, Rgb(engine.CurrentImage, 5, 5))
        ' UndoImage keeps the colours from before the effect.
        Assert.Equal({200, 100, 50}, Rgb(engine.UndoImage, 5, 5))
        Assert.Equal(New Size(40, 20), result.Size)
    End Sub

    <Fact>
    Public Sub NeutralBrightnessLeavesPixels()
        SetCurrent(20, 10)
        Dim completed As Integer
        AddHandler engine.EffectComplete, Sub() completed += 1
        ' An argument of 5 leaves every channel unchanged, and EffectComplete still fires exactly
        ' once.
        engine.EffectImage(engine.BrightnessColorMatrix(5))
        Assert.Equal(1, completed)
        Assert.Equal({200, 100, 50}, Rgb(engine.CurrentImage, 5, 5))
    End Sub

    <Fact>
    Public Sub ZoomInAndOutScaleFromCurrentImage()
        Dim current As Bitmap = SetCurrent(200, 100)

        ' 1 + 0.5 = 1.5 scales 200x100 to 300x150. Then 1.5 - 1 = 0.5 gives 100x50. Each zoom
        ' returns a new image and leaves CurrentImage as it was.
        Assert.Equal(New Size(300, 150), engine.ZoomIn(0.5).Size)
        Assert.Equal(1.5, engine.ZoomFactor)
        Assert.Equal(New Size(100, 50), engine.ZoomOut(1).Size)
        Assert.Equal(0.5, engine.ZoomFactor)
        Assert.Same(current, engine.CurrentImage)
        Assert.Equal(New Size(200, 100), current.Size)
    End Sub

    <Theory>
    <InlineData(1000, 500, 0.25)>
    <InlineData(600, 200, 0.5)>
    <InlineData(150, 100, 2)>
    <InlineData(300, 200, 1)>
    Public Sub SetImageChoosesZoomForContainer(w As Integer, h As Integer, factor As Double)
        ' For a 400x300 container the expected pairs are: 1000x500 at 0.25 gives 250x125, 600x200
        ' at 0.5 gives 300x100, 150x100 at 2 gives 300x200, and 300x200 stays at 1.
        SetCurrent(w, h)
        Dim result As Image = engine.SetImage(New Size(400, 300))
        Assert.Equal(factor, engine.ZoomFactor)
        Assert.Equal(New Size(CInt(w * factor), CInt(h * factor)), result.Size)
    End Sub

    <Fact>
    Public Sub TextWatermarkDarkensOnlyItsCorner()
        SetCurrent(200, 100)
        engine.WatermarkType = KSPFormImageEngine.wWatermarkType.TextWatermark
        engine.WatermarkLocation = KSPFormImageEngine.wWatermarkLocation.BottomRight
        engine.WatermarkText = "MARK"
        Dim completed As Integer
        AddHandler engine.WatermarkCompleted, Sub() completed += 1

        Assert.NotNull(engine.ExecuteWatermarking())
        Assert.Equal(1, completed)

        Dim changed As New List(Of Point)
        ' Every pixel is scanned, and any pixel whose red channel has moved off 200 is recorded.
        For x As Integer = 0 To 199
            For y As Integer = 0 To 99
                If Rgb(engine.CurrentImage, x, y)(0) <> 200 Then changed.Add(New Point(x, y))
            Next
        Next
        Assert.NotEmpty(changed)
        ' All changes must fall in the bottom-right quarter of the 200x100 image, where x is at
        ' least 100 and y at least 50. Each changed pixel must also be darker in red.
        Assert.All(changed, Sub(p) Assert.True(p.X >= 100 AndAlso p.Y >= 50, p.ToString()))
        Assert.All(changed, Sub(p) Assert.True(Rgb(engine.CurrentImage, p.X, p.Y)(0) < 200))
    End Sub

    <Fact>
    Public Sub WatermarkErrorsAndEmptyText()
        SetCurrent(20, 10)
        Dim completed As Integer
        AddHandler engine.WatermarkCompleted, Sub() completed += 1
        engine.WatermarkType = KSPFormImageEngine.wWatermarkType.TextWatermark
        engine.WatermarkText = ""
        ' Empty watermark text makes ExecuteWatermarking return Nothing.
        Assert.Null(engine.ExecuteWatermarking())

        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".png")
        ' The 40x10 watermark is wider than the 20x10 current image.
        Using big As New Bitmap(40, 10)
            big.Save(file, Imaging.ImageFormat.Png)
        End Using
        engine.WatermarkType = KSPFormImageEngine.wWatermarkType.ImageWatermark
        engine.WatermarkImage = file
        ' xUnit's Assert.Throws needs exactly System.Exception, not a subclass. WatermarkCompleted
        ' must not fire for either failure.
        Assert.Throws(Of Exception)(Sub() engine.ExecuteWatermarking())
        Assert.Equal(0, completed)
        IO.File.Delete(file)
    End Sub
End Class
