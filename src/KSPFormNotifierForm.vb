' Paints a notification popup whose text, colours, fonts, image and layout settings are all read
' from the KSPFormNotifier passed to the constructor. Mouse movement updates two hover flags and
' forces a repaint, so Paint can draw the hover state and set the cursor. Paint also measures the
' title font height into a field. The rcText and rcClose rectangles read that field, so
' hit-testing uses the height from the last paint, which is zero before the first one. On mouse
' release the same rectangles are hit-tested to raise CloseClick or LinkClick.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Windows
Imports ZalraLor.KSPFormNotifier

''' <summary>
''' Hidden from design-time surfaces; it is built in code around an existing KSPFormNotifier.
''' </summary>
<System.ComponentModel.DesignTimeVisible(False)> Public Class KSPFormNotifierForm
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' True while the cursor is over rcClose. It is updated only when the close button is enabled,
    ''' and Paint uses it to draw the hover background.
    ''' </summary>
    Private bMouseOnClose As Boolean = False
    ''' <summary>
    ''' True while the cursor is anywhere over rcText. Paint then draws the message in
    ''' LinkHoverColor and shows the hand cursor.
    ''' </summary>
    Private bMouseOnLink As Boolean = False
    ''' <summary>
    ''' Height of the letter "A" in TitleFont, written by Paint and read by rcText to push the
    ''' message below the title line.
    ''' </summary>
    Private iHeightOfTitle As Integer
    ''' <summary>
    ''' Every paint and mouse handler reads Parent without a null check, so a valid notifier must be
    ''' supplied before the form is shown.
    ''' </summary>
    Public Sub New(ByVal Parent As KSPFormNotifier)
        MyBase.New()
        InitializeComponent()
        pParent = Parent

        ' Double buffering avoids flicker, because MouseMove invalidates the whole form on each
        ' move. ResizeRedraw makes the proportional layout repaint when the size changes.
        SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        SetStyle(ControlStyles.ResizeRedraw, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)

        ' Keeps the popup out of the taskbar.
        Me.ShowInTaskbar = False

    End Sub

    ''' <summary>
    ''' Both events carry no arguments and are raised from MouseUp.
    ''' </summary>
    Public Event LinkClick()
    Public Event CloseClick()

    ''' <summary>
    ''' Backing field for the notifier that supplies every style and content value used in drawing.
    ''' </summary>
    Private pParent As KSPFormNotifier
    Public Property Parent() As KSPFormNotifier
        Get
            Return pParent
        End Get
        Set(ByVal Value As KSPFormNotifier)
            pParent = Value
        End Set
    End Property

    ''' <summary>
    ''' Colours for the frame gradient drawn for styles other than None and FixedSingle: StyleColor1
    ''' at the top and bottom edges, StyleColor2 in the middle.
    ''' </summary>
    Private clStyle1 As Color
    Private clStyle2 As Color

    Public Property StyleColor1() As Color
        Get
            Return clStyle1
        End Get
        Set(ByVal Value As Color)
            clStyle1 = Value
        End Set
    End Property
    Public Property StyleColor2() As Color
        Get
            Return clStyle2
        End Get
        Set(ByVal Value As Color)
            clStyle2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Message area used both to draw the text and to hit-test the link. It depends on
    ''' iHeightOfTitle, so its size changes after the first paint.
    ''' </summary>
    Private ReadOnly Property rcText() As RectangleF
        Get
            If Not Parent.Image Is Nothing Then
                ' Since = binds tighter than Not and Not tighter than Or, this test holds for
                ' every style except None, FixedSingle included. Those styles get an extra 5-pixel
                ' inset on each side.
                If Not Parent.Style = nStyle.None Or Parent.Style = nStyle.FixedSingle Then
                    Return New RectangleF( _
                                    (Parent.ImagePosition.X + Parent.ImageSize.Width) + Parent.TextPadding.Left + 5, _
                                    Parent.TextPadding.Top + Parent.TextPadding.Top + iHeightOfTitle + 5, _
                                    (Me.Width - Parent.ImageSize.Width) - Parent.ImagePosition.X - 16 - 5 - Parent.TextPadding.Left - Parent.TextPadding.Right - 5, _
                                    ((Me.Height - Parent.SlintHeight) - Parent.TextPadding.Top - Parent.TextPadding.Top - Parent.TextPadding.Bottom - iHeightOfTitle - 1 - 5))
                Else
                    ' With an image, the text starts after the image's right edge plus the left
                    ' padding plus 5.
                    Return New RectangleF( _
                                      (Parent.ImagePosition.X + Parent.ImageSize.Width) + Parent.TextPadding.Left + 5, _
                                      Parent.TextPadding.Top + Parent.TextPadding.Top + iHeightOfTitle + Parent.SlintHeight, _
                                      (Me.Width - Parent.ImageSize.Width) - Parent.ImagePosition.X - 16 - 5 - Parent.TextPadding.Left - Parent.TextPadding.Right, _
                                      ((Me.Height - Parent.SlintHeight) - Parent.TextPadding.Top - Parent.TextPadding.Top - Parent.TextPadding.Bottom - iHeightOfTitle - 1))
                End If
            Else
                If Not Parent.Style = nStyle.None Or Parent.Style = nStyle.FixedSingle Then
                    Return New RectangleF(Parent.TextPadding.Left + 5, _
                                        Parent.TextPadding.Top + Parent.TextPadding.Top + iHeightOfTitle + 5, _
                                        (Me.Width - 16 - 5) - Parent.TextPadding.Left - Parent.TextPadding.Right - 5, _
                                        ((Me.Height - Parent.SlintHeight) - Parent.TextPadding.Top - Parent.TextPadding.Top - Parent.TextPadding.Bottom - iHeightOfTitle - 1 - 5))
                Else
                    ' Example with no image and style None: for Width 300, Height 120, TextPadding
                    ' 5 on every side, SlintHeight 20 and title height 15, this gives x 5, y
                    ' 5+5+15+20 = 45, width 300-16-5-5-5 = 269 and height 120-20-5-5-5-15-1 = 69.
                    ' Top padding is counted twice, once above the title and once between title
                    ' and message.
                    Return New RectangleF(Parent.TextPadding.Left, _
                                        Parent.TextPadding.Top + Parent.TextPadding.Top + iHeightOfTitle + Parent.SlintHeight, _
                                        (Me.Width - 16 - 5) - Parent.TextPadding.Left - Parent.TextPadding.Right, _
                                        ((Me.Height - Parent.SlintHeight) - Parent.TextPadding.Top - Parent.TextPadding.Top - Parent.TextPadding.Bottom - iHeightOfTitle - 1))
                End If
            End If

        End Get
    End Property
    ''' <summary>
    ''' Both branches together cover every style, so a rectangle is returned for each one.
    ''' </summary>
    Private ReadOnly Property rcClose() As Rectangle
        Get
            If Not Parent.Style = nStyle.None Or Parent.Style = nStyle.FixedSingle Then
                ' For any style other than None: with Width 300 the box spans x 277 to 293 at y 6,
                ' inside the 5-pixel frame.
                Return New Rectangle((Me.Width - 5) - 12 - 6, 6, 16, 16)
            ElseIf Parent.Style = nStyle.FixedSingle Or Parent.Style = nStyle.None Then
                ' For None: with Width 300 the box spans x 279 to 295, placed 12 pixels below the
                ' title band. Width - 16 - 5 is the same reserve that rcText subtracts from the
                ' message width.
                Return New Rectangle((Me.Width - 5) - 16, 12 + Parent.SlintHeight, 16, 16)
            End If
        End Get
    End Property

    ''' <summary>
    ''' The close flag is left untouched when the close button is off, so it keeps its last value.
    ''' </summary>
    Private Sub KSPFormNotifierForm_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        If Parent.CloseButton = True Then
            If rcClose.Contains(e.X, e.Y) = True Then
                Me.bMouseOnClose = True
            Else
                Me.bMouseOnClose = False
            End If
        End If
        If rcText.Contains(e.X, e.Y) = True Then
            Me.bMouseOnLink = True
        Else
            Me.bMouseOnLink = False
        End If
        ' Repaints on every move, even when neither flag changed.
        Me.Invalidate()
    End Sub
    ''' <summary>
    ''' The two checks are independent, so both events fire if the release point lies in both
    ''' rectangles.
    ''' </summary>
    Private Sub KSPFormNotifierForm_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        If Parent.CloseButton = True AndAlso rcClose.Contains(e.X, e.Y) = True Then
            RaiseEvent CloseClick()
        End If
        If rcText.Contains(e.X, e.Y) = True Then
            RaiseEvent LinkClick()
        End If
    End Sub
    ''' <summary>
    ''' Drawing order matters: background first, then frame or title band, close button, image,
    ''' message and title, so later items sit on top.
    ''' </summary>
    Private Sub KSPFormNotifierForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        'Position ================================================
        Dim rcBounds As New Rectangle(0, 0, Width, Height)
        Dim rcBorder As Rectangle
        Dim rcTitle As New Rectangle(0, 0, Width, Parent.SlintHeight)
        ' The glass highlight covers the top of the title band. Its height is SlintHeight / 2.2
        ' converted to an integer, so 22 gives 10.
        Dim rcGlass As New Rectangle(0, 0, Width, Parent.SlintHeight / 2.2)
        Dim rcAnimate As Rectangle
        Dim rcSystemAnimate As Rectangle
        Dim SolidClient As Drawing.Brush
        Dim nTextPadd As Integer
        'Brush =========================================================================
        Dim GlassBrush As Drawing.Brush
        Dim TitleBrush As Drawing.Brush


        ' Inset by the form's Padding. The -1 keeps DrawRectangle's right and bottom edges, which
        ' land at x + width and y + height, inside the form.
        rcBorder = New Rectangle(Me.Padding.Left, Me.Padding.Top, Me.Width - Me.Padding.Left - Me.Padding.Right - 1, Me.Height - Me.Padding.Top - Me.Padding.Bottom - 1)

        ' Client area inside the 5-pixel gradient frame drawn for framed styles.
        rcAnimate = New Rectangle(rcBounds.X + 5, rcBounds.Y + 5, rcBounds.Width - 10, rcBounds.Height - 10)
        rcSystemAnimate = New Rectangle(rcBounds.X, rcBounds.Y, rcBounds.Width, rcBounds.Height)

        e.Graphics.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        e.Graphics.CompositingMode = Drawing2D.CompositingMode.SourceOver
        e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        e.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit

        'Brush --------------------------------------------------------------
        TitleBrush = New Drawing2D.LinearGradientBrush( _
                                rcTitle, _
                                Parent.SlintColor1, _
                                Parent.SlintColor2, _
                                Drawing2D.LinearGradientMode.Vertical)

        ' Translucent white gradient that gives the title band a glossy upper part.
        GlassBrush = New Drawing2D.LinearGradientBrush( _
                                rcGlass, _
                                Color.FromArgb(120, 255, 255, 255), _
                                Color.FromArgb(90, 255, 255, 255), _
                                Drawing2D.LinearGradientMode.Vertical)

        ' ClientGradientColor1 alone fills the client when the gradient is off.
        If Parent.ClientGradient = True Then
            SolidClient = New Drawing.Drawing2D.LinearGradientBrush( _
                                rcBounds, Parent.ClientGradientColor1, Parent.ClientGradientColor2, Parent.ClientGradientMode)
        Else
            SolidClient = New System.Drawing.SolidBrush(Parent.ClientGradientColor1)
        End If


        Dim painter As System.Drawing.Graphics = e.Graphics
        ' None draws a title band with optional glass; FixedSingle draws just the fill and border;
        ' any other style draws the gradient frame.
        If Parent.Style = nStyle.None Then
            painter.FillRectangle(SolidClient, rcBounds)
            painter.FillRectangle(TitleBrush, rcTitle)
            If Parent.SlintGlassEffect = True Then
                painter.FillRectangle(GlassBrush, rcGlass)
            End If
            painter.DrawRectangle(New System.Drawing.Pen(Parent.BorderColor), rcBorder)
            If Parent.CloseButton = True Then
                ' The hover background, its white upper highlight and its border appear only while
                ' the cursor is over the button. The X is drawn regardless.
                If Me.bMouseOnClose = True Then 'Draw hover button
                    painter.FillRectangle(New System.Drawing.SolidBrush(Parent.ButtonHoverColor), rcClose)
                    painter.FillRectangle(New SolidBrush(Color.FromArgb(100, 255, 255, 255)), New Rectangle(rcClose.X, rcClose.Y, rcClose.Width, rcClose.Height / 2.2))
                    painter.DrawRectangle(New System.Drawing.Pen(Parent.ButtonBorderColor), rcClose)
                End If
                ' Two 2-pixel diagonals inset 4 pixels from the button corners form the X, drawn
                ' in MessageColor.
                painter.DrawLine(New System.Drawing.Pen(Parent.MessageColor, 2), rcClose.Left + 4, rcClose.Top + 4, rcClose.Right - 4, rcClose.Bottom - 4)
                painter.DrawLine(New System.Drawing.Pen(Parent.MessageColor, 2), rcClose.Left + 4, rcClose.Bottom - 4, rcClose.Right - 4, rcClose.Top + 4)
            End If

        ElseIf Parent.Style = nStyle.FixedSingle Then
            painter.FillRectangle(SolidClient, rcBounds)
            painter.DrawRectangle(New System.Drawing.Pen(Parent.BorderColor), rcBorder)
            If Parent.CloseButton = True Then
                If Me.bMouseOnClose = True Then 'Draw hover button
                    painter.FillRectangle(New System.Drawing.SolidBrush(Parent.ButtonHoverColor), rcClose)
                    painter.FillRectangle(New SolidBrush(Color.FromArgb(100, 255, 255, 255)), New Rectangle(rcClose.X, rcClose.Y, rcClose.Width, rcClose.Height / 2.2))
                    painter.DrawRectangle(New System.Drawing.Pen(Parent.ButtonBorderColor), rcClose)
                End If
                painter.DrawLine(New System.Drawing.Pen(Parent.MessageColor, 2), rcClose.Left + 4, rcClose.Top + 4, rcClose.Right - 4, rcClose.Bottom - 4)
                painter.DrawLine(New System.Drawing.Pen(Parent.MessageColor, 2), rcClose.Left + 4, rcClose.Bottom - 4, rcClose.Right - 4, rcClose.Top + 4)
            End If
        ElseIf Not Parent.Style = nStyle.None Or Parent.Style = nStyle.FixedSingle Then
            'Brush Style ============================================================
            Dim stylebrushAnimate As Drawing.Brush
            Dim Gradient As Drawing2D.LinearGradientBrush

            ' Created with placeholder white so InterpolationColors can then supply the real
            ' three-stop blend.
            stylebrushAnimate = New Drawing.Drawing2D.LinearGradientBrush(rcSystemAnimate, System.Drawing.Color.White, System.Drawing.Color.White, Drawing.Drawing2D.LinearGradientMode.Vertical)
            ' Same object viewed as LinearGradientBrush to reach InterpolationColors. Clearing
            ' this variable afterwards leaves the brush itself in use.
            Gradient = stylebrushAnimate

            Dim blend1 As Drawing2D.ColorBlend = New Drawing2D.ColorBlend(3)
            blend1.Positions(0) = 0.0F
            blend1.Colors(0) = Me.StyleColor1
            blend1.Positions(1) = 0.5F
            blend1.Colors(1) = Me.StyleColor2
            blend1.Positions(2) = 1.0F
            blend1.Colors(2) = Me.StyleColor1

            Gradient.InterpolationColors = blend1
            Gradient = Nothing
            painter.FillRectangle(stylebrushAnimate, rcSystemAnimate)
            ' Translucent white highlight over the upper half of the frame, inset 1 pixel on each
            ' side.
            painter.FillRectangle(New Drawing.Drawing2D.LinearGradientBrush( _
            New Rectangle(rcSystemAnimate.X + 1, rcSystemAnimate.Y, rcSystemAnimate.Width - 2, rcSystemAnimate.Height / 2), _
            Color.FromArgb(35, 255, 255, 255), _
            Color.FromArgb(80, 255, 255, 255), _
            Drawing.Drawing2D.LinearGradientMode.Vertical), New Rectangle(rcSystemAnimate.X + 1, rcSystemAnimate.Y, rcSystemAnimate.Width - 2, rcSystemAnimate.Height / 2))

            ' Covers all of the frame gradient except a 5-pixel border.
            painter.FillRectangle(SolidClient, rcAnimate)

            'Drawing Region Border
            Dim clientEdgeBrush As Drawing.Brush
            ' Vertical blend from faint to darker black at mid-height, used for 3-pixel shadows
            ' along the left and right inner edges of the client.
            clientEdgeBrush = New Drawing.Drawing2D.LinearGradientBrush(New Rectangle(rcAnimate.X, rcAnimate.Y, 2, rcAnimate.Height), System.Drawing.Color.White, System.Drawing.Color.White, Drawing.Drawing2D.LinearGradientMode.Vertical)
            Dim clientEdgeGradient As Drawing2D.LinearGradientBrush
            clientEdgeGradient = clientEdgeBrush

            Dim blend3 As Drawing2D.ColorBlend = New Drawing2D.ColorBlend(3)
            blend3.Positions(0) = 0.0F
            blend3.Colors(0) = Color.FromArgb(20, 0, 0, 0)
            blend3.Positions(1) = 0.5F
            blend3.Colors(1) = Color.FromArgb(120, 0, 0, 0)
            blend3.Positions(2) = 1.0F
            blend3.Colors(2) = Color.FromArgb(20, 0, 0, 0)

            clientEdgeGradient.InterpolationColors = blend3
            clientEdgeGradient = Nothing
            painter.FillRectangle(clientEdgeBrush, New Rectangle(rcAnimate.X, rcAnimate.Y, 3, rcAnimate.Height))
            painter.FillRectangle(clientEdgeBrush, New Rectangle(rcAnimate.X + rcAnimate.Width - 3, rcAnimate.Y, 3, rcAnimate.Height))
            ' 2-pixel dark line along the top inner edge of the client.
            painter.DrawLine(New System.Drawing.Pen(System.Drawing.Color.FromArgb(150, 0, 0, 0), 2), rcAnimate.X, rcAnimate.Y, rcAnimate.X + rcAnimate.Width, rcAnimate.Y)

            If Parent.CloseButton = True Then
                If Me.bMouseOnClose = True Then 'Draw hover button
                    painter.FillRectangle(New System.Drawing.SolidBrush(Parent.ButtonHoverColor), rcClose)
                    painter.FillRectangle(New SolidBrush(Color.FromArgb(100, 255, 255, 255)), New Rectangle(rcClose.X, rcClose.Y, rcClose.Width, rcClose.Height / 2.2))
                    painter.DrawRectangle(New System.Drawing.Pen(Parent.ButtonBorderColor), rcClose)
                End If
                painter.DrawLine(New System.Drawing.Pen(Parent.MessageColor, 2), rcClose.Left + 4, rcClose.Top + 4, rcClose.Right - 4, rcClose.Bottom - 4)
                painter.DrawLine(New System.Drawing.Pen(Parent.MessageColor, 2), rcClose.Left + 4, rcClose.Bottom - 4, rcClose.Right - 4, rcClose.Top + 4)
            End If
        End If

        If Not Parent.Image Is Nothing Then
            If Not Parent.Style = nStyle.None Or Parent.Style = nStyle.FixedSingle Then
                ' For framed styles the image is shifted by 5 and also drawn 5 pixels larger in
                ' each dimension.
                painter.DrawImage(Parent.Image, Parent.ImagePosition.X + 5, Parent.ImagePosition.Y + 5, Parent.ImageSize.Width + 5, Parent.ImageSize.Height + 5)
            Else
                painter.DrawImage(Parent.Image, Parent.ImagePosition.X, Parent.ImagePosition.Y, Parent.ImageSize.Width, Parent.ImageSize.Height)
            End If
        End If
        ' Measured each paint, before rcText is read below, so the message drawn in this pass
        ' matches the current title font.
        Me.iHeightOfTitle = painter.MeasureString("A", Parent.TitleFont).Height

        ' Horizontal start of the title: past the image when there is one, otherwise the left text
        ' padding.
        If Not Parent.Image Is Nothing Then
            nTextPadd = (Parent.ImagePosition.X + Parent.ImageSize.Width) + Parent.TextPadding.Left
        Else
            nTextPadd = Parent.TextPadding.Left
        End If
        ' The cursor is set here rather than in MouseMove, so it changes on the repaint that
        ' MouseMove triggers.
        If Me.bMouseOnLink = True Then
            Me.Cursor = Cursors.Hand
            painter.DrawString(Parent.MessageText, Parent.MessageFont, New System.Drawing.SolidBrush(Parent.LinkHoverColor), Me.rcText)
        Else
            Me.Cursor = Cursors.Default
            painter.DrawString(Parent.MessageText, Parent.MessageFont, New System.Drawing.SolidBrush(Parent.MessageColor), Me.rcText)

        End If
        ' Same Style test as rcText, so the title's 5-pixel shift matches the message rectangle's.
        If Not Parent.Style = nStyle.None Or Parent.Style = nStyle.FixedSingle Then
            painter.DrawString(Parent.TitleText, Parent.TitleFont, New System.Drawing.SolidBrush(Parent.TitleColor), nTextPadd + 5, Parent.TextPadding.Top + 5)
        Else
            painter.DrawString(Parent.TitleText, Parent.TitleFont, New System.Drawing.SolidBrush(Parent.TitleColor), nTextPadd, Parent.TextPadding.Top + Parent.SlintHeight)
        End If
        ' Only these three brushes are disposed here; the brushes and pens created inline above
        ' are not.
        TitleBrush.Dispose()
        GlassBrush.Dispose()
        SolidClient.Dispose()
        painter = Nothing
    End Sub
End Class
