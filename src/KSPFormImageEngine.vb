' A designer component that keeps an image-editing state: a full-size working image in
' CurrentImage, a copy taken before each edit in UndoImage, and a display zoom factor. Colour
' effects redraw CurrentImage onto itself through a GDI+ ColorMatrix, while watermarking builds a
' new bitmap in which the pixels under a text or image mark are darkened, and that bitmap replaces
' CurrentImage. Every edit first clones CurrentImage into UndoImage and then returns a scaled copy
' from Zoom at the stored factor, so callers show the returned image while CurrentImage stays at
' full resolution. CurrentImage must be set before any effect, zoom or watermark call.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.ComponentModel.Design
<System.Drawing.ToolboxBitmap(GetType(KSPFormImageEngine), "ImageEngine.png")> _
Partial Public Class KSPFormImageEngine
    Inherits System.ComponentModel.Component

#Region " Component Designer generated code "

    ''' <summary>
    ''' Chains to the parameterless constructor, then registers with the designer container so that
    ''' the container disposes this component.
    ''' </summary>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The inner container is released only on an explicit Dispose, not from a finalizer.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Raised by both watermark paths once CurrentImage has been replaced, just before the zoomed
    ''' copy is returned.
    ''' </summary>
    Public Event WatermarkCompleted()
    ''' <summary>
    ''' Raised only on the success path of EffectImage; a failed effect returns the undo image
    ''' silently.
    ''' </summary>
    Public Event EffectComplete()

#End Region

#Region "Image Variables"

    Private iBlurProgress As Integer = 0

    Private imgMain As Image 'original picture
    Private imgRevertImage As Image
    Private imgUndoImage As Image
    ''' <summary>
    ''' The working image at full size: effects draw into it in place and watermarks replace it with
    ''' a new bitmap.
    ''' </summary>
    Private imgCurrentImage As Image
    ''' <summary>
    ''' Starts at 1, so an edit made before any zoom returns a same-size copy; only Zoom changes it.
    ''' </summary>
    Private dblZoomFactor As Double = 1
    Private szImageSize As Size 'current image size

#End Region

#Region "Modifiers"

    ''' <summary>
    ''' A value of 5 is the neutral point of BrightnessColorMatrix, where (5 - 5) * 0.2 gives no
    ''' offset.
    ''' </summary>
    Private iBrightness As Integer = 5

#End Region

#Region "Properties"

#Region "Image Properties"

    <BrowsableAttribute(False)> _
    Public ReadOnly Property BlurProgress() As Integer
        Get
            Return iBlurProgress
        End Get
    End Property

    <BrowsableAttribute(False)> _
    Public Property MainImage() As Image
        Get
            Return imgMain
        End Get
        Set(ByVal value As Image)
            imgMain = value
        End Set
    End Property

    <BrowsableAttribute(False)> _
    Public Property RevertImage() As Image
        Get
            Return imgRevertImage
        End Get
        Set(ByVal value As Image)
            imgRevertImage = value
        End Set
    End Property

    <BrowsableAttribute(False)> _
    Public Property UndoImage() As Image
        Get
            Return imgUndoImage
        End Get
        Set(ByVal value As Image)
            imgUndoImage = value
        End Set
    End Property

    <BrowsableAttribute(False)> _
    Public Property CurrentImage() As Image
        Get
            Return imgCurrentImage
        End Get
        Set(ByVal value As Image)
            imgCurrentImage = value
        End Set
    End Property

    <BrowsableAttribute(False)> _
    Public ReadOnly Property ZoomFactor() As Double
        Get
            Return dblZoomFactor
        End Get
    End Property

    <BrowsableAttribute(False)> _
    Private ReadOnly Property ImageSize() As Size
        Get
            Return szImageSize
        End Get
    End Property

#End Region

#Region "Modifier Properties"

    <BrowsableAttribute(False)> _
    Public ReadOnly Property Brightness() As Integer
        Get
            Return iBrightness
        End Get
    End Property


#End Region

#End Region

#Region "ColorMatrix"

    ''' <summary>
    ''' Builds an identity matrix whose fifth row adds a constant to each channel. GDI+ works in 0–1
    ''' colour units, so the /255 lets callers pass 0–255 steps: red = 51 adds 0.2, about 51 levels,
    ''' to red. Alpha defaults to 0, so transparency is unchanged.
    ''' </summary>
    Public Function TranslateImageColorMatrix(ByVal red As Single, ByVal green As Single, ByVal blue As Single, Optional ByVal alpha As Single = 0.0!) As ColorMatrix
        Dim red_cm, green_cm, blue_cm, alpha_cm As Single
        red_cm = red / 255
        green_cm = green / 255
        blue_cm = blue / 255
        alpha_cm = alpha / 255

        Dim cMatrix As New ColorMatrix(New Single()() {New Single() {1, 0, 0, 0, 0}, New Single() {0, 1, 0, _
                0, 0}, New Single() {0, 0, 1, 0, 0}, New Single() {0, 0, 0, 1, 0}, New Single() {red_cm, _
                green_cm, blue_cm, alpha_cm, 1}})

        Return cMatrix
    End Function

    ''' <summary>
    ''' GDI+ multiplies the row vector (R,G,B,A,1) by this matrix, so row i weights input channel i.
    ''' Each output channel becomes 0.299R + 0.587G + 0.114B; pure red (1,0,0) becomes grey 0.299 in
    ''' all three.
    ''' </summary>
    Public Function GrayscaleColorMatrix() As ColorMatrix

        Dim cMatrix As New ColorMatrix(New Single()() {New Single() {0.299, 0.299, 0.299, 0, 0}, New Single() {0.587, 0.587, 0.587, _
                0, 0}, New Single() {0.114, 0.114, 0.114, 0, 0}, New Single() {0, 0, 0, 1, 0}, New Single() {0, _
                0, 0, 0, 1}})

        Return cMatrix
    End Function

    ''' <summary>
    ''' A scale of -1 plus an offset of 1 in the fifth row maps each channel c to 1 - c, so 0.2
    ''' becomes 0.8; alpha keeps its scale of 1.
    ''' </summary>
    Public Function NegativeColorMatrix() As ColorMatrix
        Dim cMatrix As New ColorMatrix(New Single()() {New Single() {-1, 0, 0, 0, 0}, New Single() {0, -1, 0, _
                0, 0}, New Single() {0, 0, -1, 0, 0}, New Single() {0, 0, 0, 1, 0}, New Single() {1, 1, 1, 0, 1}})

        Return cMatrix
    End Function

    ''' <summary>
    ''' White (1,1,1) maps to R 1.351, G 1.203, B 0.937; the results above 1 are clipped to full
    ''' intensity, which gives the warm tint.
    ''' </summary>
    Public Function SepiaColorMatrix() As ColorMatrix
        Dim cMatrix As New ColorMatrix(New Single()() {New Single() {0.393, 0.349, 0.272, 0, 0}, New Single() {0.769, 0.686, 0.534, _
                0, 0}, New Single() {0.189, 0.168, 0.131, 0, 0}, New Single() {0, 0, 0, 1.0!, 0}, New Single() {0, _
                0, 0, 0, 1}})

        Return cMatrix
    End Function

    ''' <summary>
    ''' The offset is (v - 5) * 0.2 in 0–1 units: 5 is neutral, 6 adds 0.2 (about 51 levels), 10
    ''' adds 1.0 (white) and 0 subtracts 1.0 (black).
    ''' </summary>
    Public Function BrightnessColorMatrix(ByVal BrightnessValue As Integer) As ColorMatrix
        Dim bvalue As Single = (BrightnessValue - 5) * 0.2

        Dim cMatrix As New ColorMatrix(New Single()() {New Single() {1, 0, 0, 0, 0}, New Single() {0, 1, 0, _
                0, 0}, New Single() {0, 0, 1, 0, 0}, New Single() {0, 0, 0, 1.0!, 0}, New Single() {bvalue, bvalue, bvalue, 0, 1}})

        Return cMatrix

    End Function

#End Region

#Region "Effect"


    ''' <summary>
    ''' Applies any caller-built matrix in place. UndoImage is cloned first; on any exception (for
    ''' example Graphics.FromImage rejecting an indexed-pixel image) the clone is returned and
    ''' EffectComplete is not raised.
    ''' </summary>
    Public Function EffectImage(ByVal cMatrix As ColorMatrix) As Image

        UndoImage = CurrentImage.Clone

        Try
            ' A separate copy is the draw source, so that the pixels being read are not the ones
            ' being overwritten in CurrentImage.
            Dim bmpOriginal As New Bitmap(CurrentImage)
            Dim rect As New Rectangle(0, 0, CurrentImage.Width, CurrentImage.Height)
            Dim tempGraphics As Graphics = Graphics.FromImage(CurrentImage)

            Dim tempAttributes As New ImageAttributes()
            tempAttributes.SetColorMatrix(cMatrix)

            ' The destination rectangle and the source region both cover the whole image, so the
            ' draw is pixel for pixel with no scaling.
            tempGraphics.DrawImage(bmpOriginal, rect, 0, 0, CurrentImage.Width, CurrentImage.Height, GraphicsUnit.Pixel, tempAttributes)
            tempGraphics.Dispose()
            bmpOriginal.Dispose()
            tempAttributes.Dispose()

            ' The result is the zoomed display copy, not CurrentImage itself, which stays at full
            ' size.
            EffectImage = Zoom(ZoomFactor)
            RaiseEvent EffectComplete()
        Catch
            EffectImage = UndoImage
        End Try

    End Function

    ''' <summary>
    ''' The same steps as the matrix overload, with a built-in matrix chosen by mode. Any other mode
    ''' returns Nothing and leaves UndoImage and CurrentImage untouched, because the clone is taken
    ''' inside each case.
    ''' </summary>
    Public Function EffectImage(ByVal Mode As ImageMode) As Image

        Select Case Mode
            Case ImageMode.Grayscale

                UndoImage = CurrentImage.Clone

                Try
                    Dim bmpOriginal As New Bitmap(CurrentImage)
                    Dim rect As New Rectangle(0, 0, CurrentImage.Width, CurrentImage.Height)
                    Dim tempGraphics As Graphics = Graphics.FromImage(CurrentImage)

                    Dim tempAttributes As New ImageAttributes()
                    tempAttributes.SetColorMatrix(GrayscaleColorMatrix())

                    tempGraphics.DrawImage(bmpOriginal, rect, 0, 0, CurrentImage.Width, CurrentImage.Height, GraphicsUnit.Pixel, tempAttributes)
                    tempGraphics.Dispose()
                    bmpOriginal.Dispose()
                    tempAttributes.Dispose()

                    EffectImage = Zoom(ZoomFactor)
                    RaiseEvent EffectComplete()
                Catch
                    EffectImage = UndoImage
                End Try

            Case ImageMode.Negative

                UndoImage = CurrentImage.Clone

                Try
                    Dim bmpOriginal As New Bitmap(CurrentImage)
                    Dim rect As New Rectangle(0, 0, CurrentImage.Width, CurrentImage.Height)
                    Dim tempGraphics As Graphics = Graphics.FromImage(CurrentImage)

                    Dim tempAttributes As New ImageAttributes()
                    tempAttributes.SetColorMatrix(NegativeColorMatrix())

                    tempGraphics.DrawImage(bmpOriginal, rect, 0, 0, CurrentImage.Width, CurrentImage.Height, GraphicsUnit.Pixel, tempAttributes)
                    tempGraphics.Dispose()
                    bmpOriginal.Dispose()
                    tempAttributes.Dispose()

                    EffectImage = Zoom(ZoomFactor)
                    RaiseEvent EffectComplete()
                Catch
                    EffectImage = UndoImage
                End Try

            Case ImageMode.Sepia

                UndoImage = CurrentImage.Clone

                Try
                    Dim bmpOriginal As New Bitmap(CurrentImage)
                    Dim rect As New Rectangle(0, 0, CurrentImage.Width, CurrentImage.Height)
                    Dim tempGraphics As Graphics = Graphics.FromImage(CurrentImage)

                    Dim tempAttributes As New ImageAttributes()
                    tempAttributes.SetColorMatrix(SepiaColorMatrix())

                    tempGraphics.DrawImage(bmpOriginal, rect, 0, 0, CurrentImage.Width, CurrentImage.Height, GraphicsUnit.Pixel, tempAttributes)
                    tempGraphics.Dispose()
                    bmpOriginal.Dispose()
                    tempAttributes.Dispose()

                    EffectImage = Zoom(ZoomFactor)
                    RaiseEvent EffectComplete()
                Catch
                    EffectImage = UndoImage
                End Try

            Case Else
                EffectImage = Nothing
        End Select

    End Function


#End Region

#Region "Zoom"

    ''' <summary>
    ''' Draws CurrentImage at Factor times its size, e.g. 200x100 at 0.5 gives 100x50; CurrentImage
    ''' itself is left as it is.
    ''' </summary>
    Private Function Zoom(ByVal Factor As Double) As Image
        ' The factor is stored so that ZoomIn, ZoomOut and later edits work from the last zoom
        ' shown.
        dblZoomFactor = Factor
        ' CInt rounds half to even: 333 * 0.5 = 166.5 gives 166. A factor that rounds a side to 0
        ' or below makes the Bitmap constructor throw.
        szImageSize = New Size(CInt(CurrentImage.Width * Factor), CInt(CurrentImage.Height * Factor))

        Dim bmpZoom As New Bitmap(szImageSize.Width, szImageSize.Height)
        Dim tempGraphics As Graphics = Graphics.FromImage(bmpZoom)
        ' Bicubic interpolation smooths the image when it is enlarged or reduced.
        tempGraphics.InterpolationMode = InterpolationMode.HighQualityBicubic
        tempGraphics.DrawImage(CurrentImage, 0, 0, szImageSize.Width, szImageSize.Height)
        tempGraphics.Dispose()

        Return bmpZoom
    End Function

    ''' <summary>
    ''' Zoom in the image by a known value
    ''' </summary>
    Public Function ZoomIn(ByVal Value As Double) As Image
        ' Adds to the current factor, so 1 + 0.25 gives 1.25.
        Return Zoom(ZoomFactor + Value)
    End Function

    ''' <summary>
    ''' Zoom out the image by a known value
    ''' </summary>
    Public Function ZoomOut(ByVal Value As Double) As Image
        ' Subtracts from the current factor; going from 0.25 by 0.25 reaches 0, and Zoom then
        ' throws.
        Return Zoom(ZoomFactor - Value)
    End Function

    ''' <summary>
    ''' Zooms the image to deemed optimal size
    ''' </summary> 
    Public Function SetImage(ByVal ContainerSize As Size) As Image

        ' The tests run in order and the first match wins. For a 500x400 container: 800x600 fails
        ' the half-size test but is larger, giving 0.5; 100x80 doubled (200x160) fits, giving 2;
        ' 300x150 doubled is 600x300, too wide, so the fifth test (450 < 500, 300 < 400) gives
        ' 1.5.
        If (CurrentImage.Width / 2) > ContainerSize.Width Or (CurrentImage.Height / 2) > ContainerSize.Height Then
            Return Zoom(0.25)
        ElseIf CurrentImage.Width > ContainerSize.Width Or CurrentImage.Height > ContainerSize.Height Then
            Return Zoom(0.5)
        ElseIf (CurrentImage.Width * 2) < ContainerSize.Width And (CurrentImage.Height * 2) < ContainerSize.Height Then
            Return Zoom(2)
        ElseIf (CurrentImage.Width * 2) > ContainerSize.Width And (CurrentImage.Height * 2) > ContainerSize.Height Then
            ' Both doubled sides exceed the container, so the image is shown at its own size.
            Return Zoom(1)
        ElseIf CurrentImage.Width * 1.5 < ContainerSize.Width And (CurrentImage.Height * 2) < ContainerSize.Height Then
            Return Zoom(1.5)
        Else
            Return Zoom(1)
        End If

    End Function

#End Region

#Region "Watermark"

    Public Enum wWatermarkType
        TextWatermark
        ImageWatermark
    End Enum

    Public Enum wWatermarkLocation
        TopLeft
        TopCenter
        TopRight
        MiddleLeft
        MiddleCenter
        MiddleRight
        BottomLeft
        BottomCenter
        BottomRight
    End Enum

#Region "Text Watermark"

    Private wtWatermarkType As wWatermarkType
    Private wlWatermarkLocation As wWatermarkLocation
    Private sWatermarkText As String
    ''' <summary>
    ''' Font used when no WatermarkFont has been assigned.
    ''' </summary>
    Private fWatermarkFont As New Font("Arial", 8.25)
    Private sOriginalFileName As String

    Public Property WatermarkType() As wWatermarkType
        Get
            Return wtWatermarkType
        End Get
        Set(ByVal value As wWatermarkType)
            wtWatermarkType = value
        End Set
    End Property

    Public Property WatermarkLocation() As wWatermarkLocation
        Get
            Return wlWatermarkLocation
        End Get
        Set(ByVal value As wWatermarkLocation)
            wlWatermarkLocation = value
        End Set
    End Property

    Public Property WatermarkText() As String
        Get
            Return sWatermarkText
        End Get
        Set(ByVal value As String)
            sWatermarkText = value
        End Set
    End Property

    Public Property WatermarkFont() As Font
        Get
            Return fWatermarkFont
        End Get
        Set(ByVal value As Font)
            fWatermarkFont = value
        End Set
    End Property

    ''' <summary>
    ''' Renders the text black on a transparent bitmap just large enough for it, then lets
    ''' AddWatermark darken the image under the glyphs. The size is measured from the WatermarkText
    ''' property while WatermarkLabel is drawn; ExecuteWatermarking passes the same string for both.
    ''' </summary>
    Private Function ExecuteTextWatermark(ByVal WatermarkLabel As String, ByVal WatermarkFont As Font, ByVal Location As wWatermarkLocation) As Bitmap

        ' VB string equality treats Nothing as "", so null text also returns Nothing and leaves
        ' CurrentImage unchanged.
        If WatermarkLabel = "" Then Return Nothing

        Dim bm_dest As New Bitmap(CurrentImage)
        Dim gr_dest As Graphics
        ' This 1x1 bitmap only supplies a Graphics for MeasureString; it is replaced on the next
        ' line by one of the measured size, rounded up.
        Dim bm_source As New Bitmap(1, 1)
        gr_dest = Graphics.FromImage(bm_source)
        bm_source = New Bitmap(CInt(Math.Ceiling(gr_dest.MeasureString(WatermarkText, WatermarkFont).Width)), _
                               CInt(Math.Ceiling(gr_dest.MeasureString(WatermarkText, WatermarkFont).Height)))
        gr_dest.Dispose()
        gr_dest = Graphics.FromImage(bm_source)
        ' Without antialiasing, glyph pixels are fully opaque and the background keeps alpha 0,
        ' which is what AddWatermark tests pixel by pixel.
        gr_dest.TextRenderingHint = Drawing.Text.TextRenderingHint.SingleBitPerPixelGridFit
        gr_dest.DrawString(WatermarkLabel, WatermarkFont, Brushes.Black, 0.0!, 0.0!)

        ' AddWatermark throws when the text is wider or taller than the image; nothing here
        ' catches it, so it reaches the caller after UndoImage has already been updated.
        CurrentImage = AddWatermark(bm_dest, bm_source, Location)
        gr_dest.Dispose()
        bm_source.Dispose()
        bm_dest.Dispose()
        bm_dest = Nothing
        bm_source = Nothing
        gr_dest = Nothing

        RaiseEvent WatermarkCompleted()
        Return Zoom(ZoomFactor)

    End Function

#End Region

#Region "Image Watermark"

    Private sWatermarkFileName As String

    Public Property WatermarkImage() As String
        Get
            Return sWatermarkFileName
        End Get
        Set(ByVal value As String)
            sWatermarkFileName = value
        End Set
    End Property

    ''' <summary>
    ''' Only a Nothing file name is skipped; a missing or unreadable file makes the Bitmap
    ''' constructor throw. The mark's colours are not copied, because only their brightness is used.
    ''' </summary>
    Private Function ExecuteImageWatermark(ByVal WatermarkImageFileName As String, ByVal Location As wWatermarkLocation) As Bitmap

        If WatermarkImageFileName Is Nothing Then Return Nothing

        Dim bm_dest As New Bitmap(CurrentImage)
        Dim bm_source As New Bitmap(WatermarkImageFileName)

        CurrentImage = AddWatermark(bm_dest, bm_source, Location)
        bm_dest.Dispose()
        bm_dest = Nothing
        bm_source.Dispose()
        bm_source = Nothing

        RaiseEvent WatermarkCompleted()
        Return Zoom(ZoomFactor)

    End Function


#End Region

#Region "Common Watermark"

    ''' <summary>
    ''' Requires the mark to fit inside the image. The mark is drawn at its placement onto a
    ''' transparent canvas the size of the image; then, inside the mark's rectangle, every pixel the
    ''' mark covered has the image's RGB scaled down. A new bitmap is returned and the caller
    ''' disposes both inputs.
    ''' </summary>
    Private Function AddWatermark(ByVal OriginalImage As Bitmap, ByVal WatermarkImage As Bitmap, ByVal Location As wWatermarkLocation) As Bitmap

        If (WatermarkImage.Width > OriginalImage.Width) Or (WatermarkImage.Height > OriginalImage.Height) Then
            Throw New Exception("The watermark must be smaller than the original image.")
        End If

        Dim X, Y, x2, y2 As Integer

        Dim pixelColor, bgColor As Color

        Dim new_dest_im As New Bitmap(OriginalImage)
        Dim new_source_im As New Bitmap(new_dest_im.Width, new_dest_im.Height)
        Dim gr_dest_constr As Graphics
        gr_dest_constr = Graphics.FromImage(new_source_im)

        Dim Width, Height As Integer
        Width = WatermarkImage.Width
        Height = WatermarkImage.Height

        Select Case Location
            Case wWatermarkLocation.TopLeft
                X = 0
                Y = 0
            Case wWatermarkLocation.TopCenter
                ' Centring uses the rounded half difference: a 401-wide image with a 100-wide mark
                ' gives 200.5 - 50 = 150.5, which rounds to 150.
                X = Math.Max(CInt(new_dest_im.Width / 2 - Width / 2), 0)
                Y = 0
            Case wWatermarkLocation.TopRight
                X = Math.Max(new_dest_im.Width - Width, 0)
                Y = 0
            Case wWatermarkLocation.MiddleLeft
                X = 0
                Y = Math.Max(CInt(new_dest_im.Height / 2 - Height / 2), 0)
            Case wWatermarkLocation.MiddleCenter
                X = Math.Max(CInt(new_dest_im.Width / 2 - Width / 2), 0)
                Y = Math.Max(CInt(new_dest_im.Height / 2 - Height / 2), 0)
            Case wWatermarkLocation.MiddleRight
                X = Math.Max(new_dest_im.Width - Width, 0)
                Y = Math.Max(CInt(new_dest_im.Height / 2 - Height / 2), 0)
            Case wWatermarkLocation.BottomLeft
                X = 0
                Y = Math.Max(new_dest_im.Height - Height, 0)
            Case wWatermarkLocation.BottomCenter
                X = Math.Max(CInt(new_dest_im.Width / 2 - Width / 2), 0)
                Y = Math.Max(new_dest_im.Height - Height, 0)
            Case wWatermarkLocation.BottomRight
                X = Math.Max(new_dest_im.Width - Width, 0)
                Y = Math.Max(new_dest_im.Height - Height, 0)
        End Select

        ' Moves the placement one pixel up and left, clamped at 0. Because the mark fits, x2 = X +
        ' Width - 1 stays at or below Width - 1 of the image: for TopRight with 400 and 100, X
        ' becomes 299 and x2 becomes 398.
        X = Math.Max(X - 1, 0)
        Y = Math.Max(Y - 1, 0)

        x2 = X + Width - 1
        y2 = Y + Height - 1

        gr_dest_constr.DrawImage(WatermarkImage, X, Y)

        Dim x3, y3 As Integer

        For x3 = X To x2
            For y3 = Y To y2
                bgColor = new_source_im.GetPixel(x3, y3)
                ' Only pixels the mark drew are changed; the transparent parts of the canvas, such
                ' as the background around text, leave the image untouched.
                If bgColor.A > 0 Then
                    pixelColor = new_dest_im.GetPixel(x3, y3)
                    ' tf = 1 - (1 - brightness) * 0.25, so a black mark pixel leaves 75% (an R of
                    ' 200 becomes 150) and a white one leaves the pixel unchanged.
                    Dim tf As Single = 1 - CSng((1 - bgColor.GetBrightness()) * 0.25)
                    ' The Single products are converted to Integer by rounding; tf is at most 1,
                    ' so they stay within 0–255, and the original alpha is kept.
                    new_dest_im.SetPixel(x3, y3, Color.FromArgb(pixelColor.A, _
                                                                pixelColor.R * tf, _
                                                                pixelColor.G * tf, _
                                                                pixelColor.B * tf))

                End If
            Next
        Next

        WatermarkImage = Nothing
        OriginalImage = Nothing
        gr_dest_constr.Dispose()
        new_source_im.Dispose()
        new_source_im = Nothing
        gr_dest_constr = Nothing

        Return new_dest_im

    End Function

#End Region

    ''' <summary>
    ''' Clones UndoImage before dispatching, so even an empty-text or Nothing-file call that returns
    ''' Nothing overwrites the undo copy. A type outside the two cases returns a new 1x1 bitmap, and
    ''' the success paths return the zoomed display copy.
    ''' </summary>
    Public Function ExecuteWatermarking() As Bitmap

        UndoImage = CurrentImage.Clone

        Select Case WatermarkType
            Case wWatermarkType.TextWatermark
                Return ExecuteTextWatermark(WatermarkText, WatermarkFont, WatermarkLocation)

            Case wWatermarkType.ImageWatermark
                Return ExecuteImageWatermark(WatermarkImage, WatermarkLocation)

        End Select

        Return New Bitmap(1, 1)

    End Function

#End Region

End Class
