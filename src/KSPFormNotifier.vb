' Shows a notification form in the bottom-right corner of the primary screen's working area and
' hides it again after a delay, optionally sliding, fading or both. Show sizes the form, sets both
' timer intervals and applies a preset colour style. It then either starts tmAnimation to bring
' the form in, or shows the form in place and starts tmWait. When the in-animation finishes it
' starts tmWait; when tmWait ticks it either restarts tmAnimation for the outward leg or hides the
' form, and bAppearing tells tmAnimation_Tick which way to move. Hovering pauses the wait and
' freezes a hide in progress, and the form's close and link clicks are relayed as this component's
' Close and LinkClicked events.
Imports System.ComponentModel


<ToolboxBitmap(GetType(KSPFormNotifier), "Notifier.png"), _
DefaultEvent("LinkClicked")> _
Public Class KSPFormNotifier
    Inherits Component


    ''' <summary>
    ''' Relayed from the form's LinkClick and carries no data.
    ''' </summary>
    Public Event LinkClicked()
    ''' <summary>
    ''' Raised only after a close-button click, not when the notifier hides by itself after the
    ''' delay.
    ''' </summary>
    Public Event Close()

    ''' <summary>
    ''' Created once in the constructor with a reference back to this component and reused by every
    ''' Show; hiding it keeps it for the next call.
    ''' </summary>
    Private WithEvents fNotifier As KSPFormNotifierForm
    ''' <summary>
    ''' Times the visible pause; Show sets its interval to Delay milliseconds.
    ''' </summary>
    Private WithEvents tmWait As Timer
    ''' <summary>
    ''' Drives the animation; Show sets its interval to Speed milliseconds, and each tick moves the
    ''' form 2 pixels or changes its opacity by 0.01.
    ''' </summary>
    Private WithEvents tmAnimation As Timer
    ''' <summary>
    ''' Direction for tmAnimation_Tick: True while moving in, set False when the in-animation
    ''' completes, and set True again whenever the form is hidden.
    ''' </summary>
    Private bAppearing As Boolean
    Public bShouldRemainVisible As Boolean

    Public Sub New()
        MyBase.New()
        fNotifier = New KSPFormNotifierForm(Me)
        tmWait = New Timer
        tmAnimation = New Timer
        bAppearing = True
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Show does not copy this or the other colour, font, text, image or padding properties to the
    ''' form; it applies only Size, Speed, Delay, Style and the animation settings.
    ''' </summary>
    <DefaultValue(True), Category("Style")> _
    Public Property CloseButton() As Boolean
        Get
            Return bCloseButtonVisible
        End Get
        Set(ByVal value As Boolean)
            bCloseButtonVisible = value
        End Set
    End Property
    Private bCloseButtonVisible As Boolean = True

    <Category("Style"), Description("Should the client area of the Notifier have a gradient")> _
    Public Property ClientGradient() As Boolean
        Get
            Return bGradient
        End Get
        Set(ByVal value As Boolean)
            bGradient = value
        End Set
    End Property
    Private bGradient As Boolean

    <Category("Style"), Description("Should the Slint of the Notifier have a glass effect")> _
    Public Property SlintGlassEffect() As Boolean
        Get
            Return bsGlass
        End Get
        Set(ByVal value As Boolean)
            bsGlass = value
        End Set
    End Property
    Private bsGlass As Boolean

    <Category("Animation"), Description("If 'True', the animation is determined by the animation type")> _
    Public Property Animate() As Boolean
        Get
            Return bAnimate
        End Get
        Set(ByVal value As Boolean)
            bAnimate = value
        End Set
    End Property
    Private bAnimate As Boolean

    <Category("Style"), DefaultValue(GetType(Color), "Blue")> _
    Public Property SlintColor1() As Color
        Get
            Return clSlint1
        End Get
        Set(ByVal value As Color)
            clSlint1 = value
        End Set
    End Property
    Private clSlint1 As Color = Color.Blue


    <Category("Style"), DefaultValue(GetType(Color), "Blue")> _
    Public Property SlintColor2() As Color
        Get
            Return clSlint2
        End Get
        Set(ByVal value As Color)
            clSlint2 = value
        End Set
    End Property
    Private clSlint2 As Color = Color.Blue

    <Category("Style")> _
    Public Property ClientGradientColor1() As Color
        Get
            Return clGColor1
        End Get
        Set(ByVal value As Color)
            clGColor1 = value
        End Set
    End Property
    Private clGColor1 As Color = Color.White

    <Category("Style")> _
    Public Property ClientGradientColor2() As Color
        Get
            Return clGColor2
        End Get
        Set(ByVal value As Color)
            clGColor2 = value
        End Set
    End Property
    ''' <summary>
    ''' Has no initializer, so it starts as Color.Empty.
    ''' </summary>
    Private clGColor2 As Color

    <Category("Text"), DefaultValue(GetType(Color), "Gray")> _
    Public Property TitleColor() As Color
        Get
            Return clTitle
        End Get
        Set(ByVal value As Color)
            clTitle = value
        End Set
    End Property
    Private clTitle As Color = Color.Gray

    <Category("Text"), DefaultValue(GetType(Color), "Gray")> _
    Public Property MessageColor() As Color
        Get
            Return clMSG
        End Get
        Set(ByVal value As Color)
            clMSG = value
        End Set
    End Property
    Private clMSG As Color = Color.Gray

    <Category("Style"), DefaultValue(GetType(Color), "WindowFrame")> _
    Public Property BorderColor() As Color
        Get
            Return clBorder
        End Get
        Set(ByVal value As Color)
            clBorder = value
        End Set
    End Property
    Private clBorder As Color = SystemColors.WindowFrame

    <Category("Style"), DefaultValue(GetType(Color), "WindowFrame")> _
    Public Property ButtonBorderColor() As Color
        Get
            Return clCloseBorder
        End Get
        Set(ByVal value As Color)
            clCloseBorder = value
        End Set
    End Property
    Private clCloseBorder As Color = SystemColors.WindowFrame

    <Category("Style"), DefaultValue(GetType(Color), "Highlight")> _
    Public Property ButtonHoverColor() As Color
        Get
            Return clCloseHover
        End Get
        Set(ByVal value As Color)
            clCloseHover = value
        End Set
    End Property
    Private clCloseHover As Color = SystemColors.Highlight

    <Category("Style"), DefaultValue(GetType(Color), "HotTrack")> _
    Public Property LinkHoverColor() As Color
        Get
            Return clLinkHover
        End Get
        Set(ByVal value As Color)
            clLinkHover = value
        End Set
    End Property
    Private clLinkHover As Color = SystemColors.HotTrack

    <Category("Text")> _
    Public Property MessageFont() As Font
        Get
            Return ftMSGFont
        End Get
        Set(ByVal value As Font)
            ftMSGFont = value
        End Set
    End Property
    Private ftMSGFont As Font = Control.DefaultFont

    <Category("Text")> _
    Public Property TitleFont() As Font
        Get
            Return ftTitle
        End Get
        Set(ByVal value As Font)
            ftTitle = value
        End Set
    End Property
    Private ftTitle As Font = Control.DefaultFont

    <Category("Image")> _
    Public Property ImagePosition() As Point
        Get
            Return ptImagePosition
        End Get
        Set(ByVal value As Point)
            ptImagePosition = value
        End Set
    End Property
    Private ptImagePosition As Point

    <Category("Image")> _
     Public Overloads Property ImageSize() As Size
        Get
            ' A Width of 0, the default, means no size was set, so the image's own size is used,
            ' or 32 by 32 when there is no image.
            If szImageSize.Width = 0 Then
                If Image IsNot Nothing Then
                    Return Image.Size
                Else
                    Return New Size(32, 32)
                End If
            Else
                Return szImageSize
            End If
        End Get
        Set(ByVal value As Size)
            szImageSize = value
        End Set
    End Property
    Private szImageSize As Size

    <Category("Image")> _
    Public Property Image() As Image
        Get
            Return imImage
        End Get
        Set(ByVal value As Image)
            imImage = value
        End Set
    End Property
    Private imImage As Image

    <Category("Text")> _
     Public Property MessageText() As String
        Get
            Return sText
        End Get
        Set(ByVal value As String)
            sText = value
        End Set
    End Property
    Private sText As String

    <Category("Text")> _
    Public Property TitleText() As String
        Get
            Return sTitle
        End Get
        Set(ByVal value As String)
            sTitle = value
        End Set
    End Property
    Private sTitle As String

    <Category("Text")> _
    Public Property TextPadding() As Padding
        Get
            Return pdTextPadding
        End Get
        Set(ByVal value As Padding)
            pdTextPadding = value
        End Set
    End Property
    Private pdTextPadding As Padding

    <Category("Style"), DefaultValue(9)> _
    Public Property SlintHeight() As Integer
        Get
            Return iSlintHeight
        End Get
        Set(ByVal value As Integer)
            iSlintHeight = value
        End Set
    End Property
    Private iSlintHeight As Integer = 9

    <Category("Animation"), DefaultValue(1)> _
    Public Property Speed() As Integer
        Get
            Return iSpeed
        End Get
        Set(ByVal value As Integer)
            iSpeed = value
        End Set
    End Property
    Private iSpeed As Integer = 1

    <Category("Animation"), DefaultValue(3000)> _
    Public Property Delay() As Integer
        Get
            Return iDelay
        End Get
        Set(ByVal value As Integer)
            iDelay = value
        End Set
    End Property
    Private iDelay As Integer = 3000

    <Category("Style")> _
    Public Property Size() As Size
        Get
            Return szSize
        End Get
        Set(ByVal value As Size)
            ' Widths below 150 are raised to 150 with a message box; for example, 120 becomes 150
            ' while the height is kept.
            If value.Width < 150 Then
                value.Width = 150
                MsgBox("Width Value too Low!", , "KSPFormNotifier")
            End If
            szSize = value
        End Set
    End Property
    Private szSize As Size = New Size(400, 100)

    <Category("Animation")> _
    Public Property AnimationType() As NotifierAnimationType
        Get
            Return aType
        End Get
        Set(ByVal value As NotifierAnimationType)
            aType = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to Slide, the enum's zero value.
    ''' </summary>
    Private aType As NotifierAnimationType

    <Category("Style"), _
    Description("Preset Styles"), DefaultValue("None")> _
    Public Property Style() As nStyle
        Get
            Return stStyle
        End Get
        Set(ByVal value As nStyle)
            stStyle = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to None, the enum's zero value.
    ''' </summary>
    Private stStyle As nStyle

    <Category("Style")> _
    Public Property ClientGradientMode() As System.Drawing.Drawing2D.LinearGradientMode
        Get
            Return gmcGradient
        End Get
        Set(ByVal value As System.Drawing.Drawing2D.LinearGradientMode)
            gmcGradient = value
        End Set
    End Property
    Private gmcGradient As System.Drawing.Drawing2D.LinearGradientMode

#End Region

    Public Sub Show()

        ' Copied on every Show, so changes made between calls take effect on the next one.
        fNotifier.Size = Size
        tmAnimation.Interval = iSpeed
        tmWait.Interval = iDelay

        ' Since None is never FixedSingle, this runs SetStyle for every style except FixedSingle.
        If Style <> nStyle.FixedSingle Or Style = nStyle.None Then
            SetStyle()
        End If

        If Animate Then

            ' FadeSlide and Slide start with the top edge at the working area's bottom, just off
            ' screen, while Fade starts at the resting spot 5 pixels from the right and bottom
            ' edges.
            If AnimationType = NotifierAnimationType.FadeSlide Then
                fNotifier.Opacity = 0
                fNotifier.Location = New Point(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Right - Size.Width - 5, System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Bottom)
            ElseIf AnimationType = NotifierAnimationType.Slide Then
                fNotifier.Opacity = 1
                fNotifier.Location = New Point(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Right - Size.Width - 5, System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Bottom)
            ElseIf AnimationType = NotifierAnimationType.Fade Then
                fNotifier.Opacity = 0
                fNotifier.Location = New Point(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Right - Size.Width - 5, System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Bottom - Size.Height - 5)
            End If

            fNotifier.Show()

            tmAnimation.Start()
        Else
            ' Without animation the form appears fully opaque at the resting spot and only the
            ' wait timer runs.
            fNotifier.Opacity = 1
            fNotifier.Location = New Point(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Right - Size.Width - 5, System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Bottom - Size.Height - 5)
            fNotifier.Show()

            tmWait.Start()
        End If
    End Sub

    ''' <summary>
    ''' Sets a darker and a lighter colour on the form for each preset; None matches no branch, so
    ''' the form keeps its previous colours.
    ''' </summary>
    Private Sub SetStyle()
        If Style = nStyle.SquareBorderBlack Then
            fNotifier.StyleColor1 = Color.DimGray
            fNotifier.StyleColor2 = Color.Black
        ElseIf Style = nStyle.SquareBorderBlue Then
            fNotifier.StyleColor1 = Color.MidnightBlue
            fNotifier.StyleColor2 = Color.Blue
        ElseIf Style = nStyle.SquareBorderGold Then
            fNotifier.StyleColor1 = Color.Gold
            fNotifier.StyleColor2 = Color.Yellow
        ElseIf Style = nStyle.SquareBorderOrange Then
            fNotifier.StyleColor1 = Color.DarkOrange
            fNotifier.StyleColor2 = Color.Orange
        ElseIf Style = nStyle.SquareBorderRed Then
            fNotifier.StyleColor1 = Color.DarkRed
            fNotifier.StyleColor2 = Color.Red
        ElseIf Style = nStyle.SquareBorderSilver Then
            fNotifier.StyleColor1 = Color.Silver
            fNotifier.StyleColor2 = Color.LightGray
        ElseIf Style = nStyle.SquareBorderSmoke Then
            fNotifier.StyleColor1 = Color.Gainsboro
            fNotifier.StyleColor2 = Color.WhiteSmoke
        End If

    End Sub

    Public Enum NotifierAnimationType
        Slide = 0
        Fade = 1
        FadeSlide = 2
    End Enum

    ''' <summary>
    ''' Values are distinct bits, but Show and SetStyle test only for equality, so a combined value
    ''' selects no preset.
    ''' </summary>
    Public Enum nStyle
        None = 0
        SquareBorderSilver = 1
        SquareBorderBlue = 2
        SquareBorderRed = 4
        SquareBorderGold = 8
        SquareBorderOrange = 16
        SquareBorderBlack = 32
        SquareBorderSmoke = 64
        FixedSingle = 128
    End Enum

    ''' <summary>
    ''' Hides at once, without the out animation, then raises Close. Like a completed hide, it
    ''' stops both timers and sets the direction back to moving in, so the next Show starts over.
    ''' </summary>
    Private Sub fNotifier_CloseClick() Handles fNotifier.CloseClick
        tmWait.Stop()
        tmAnimation.Stop()
        bAppearing = True
        fNotifier.Hide()
        RaiseEvent Close()

    End Sub

    Private Sub fNotifier_LinkClick() Handles fNotifier.LinkClick
        RaiseEvent LinkClicked()
    End Sub

    ''' <summary>
    ''' Opacity grows with how far the form has risen: (working area height minus Top) divided by
    ''' (Height + 10). With a working area 1040 high starting at 0 and Height 100, Top 990 gives 50
    ''' / 110, about 0.45.
    ''' </summary>
    Private Function GetOpacityFromPosition() As Single
        Return CType(((System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - fNotifier.Top) * 100) / (szSize.Height + 10) / 100, Single)
    End Function

    ''' <summary>
    ''' Stops the countdown while the pointer is over the form; if a hide is already running, the
    ''' next animation tick sees bMouseIsOn and snaps back.
    ''' </summary>
    Private Sub fNotifier_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles fNotifier.MouseEnter
        bMouseIsOn = True
        tmWait.Stop()
    End Sub

    ''' <summary>
    ''' Restarts the full Delay, so the form stays a whole Delay after the pointer leaves.
    ''' </summary>
    Private Sub fNotifier_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles fNotifier.MouseLeave
        bMouseIsOn = False
        tmWait.Start()
    End Sub

    Private Sub tmWait_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmWait.Tick
        ' Stopped at once so it fires only one time per pause.
        tmWait.Stop()

        ' With Animate, bAppearing is already False here, so tmAnimation runs the outward leg.
        If Animate Then
            tmAnimation.Start()
        Else
            fNotifier.Hide()
        End If

    End Sub

    ''' <summary>
    ''' Set by the form's MouseEnter and MouseLeave and read during the outward leg.
    ''' </summary>
    Dim bMouseIsOn As Boolean

    ''' <summary>
    ''' Resting Top and opacity recorded when the in-animation ends, so a hover during the hide can
    ''' restore them.
    ''' </summary>
    Dim iMaxPosition As Integer
    Dim dMaxOpacity As Double
    Private Sub tmAnimation_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmAnimation.Tick
        If AnimationType = NotifierAnimationType.FadeSlide Then
            If bAppearing Then
                fNotifier.Top -= 2
                fNotifier.Opacity = GetOpacityFromPosition()
                ' Stops once the bottom edge is more than 5 pixels above the working area's
                ' bottom. With bottom 1040 and Height 100, Top falls 1040, 1038, … and stops at
                ' 934, where the opacity is 106 / 110, about 0.96.
                If fNotifier.Top + fNotifier.Height + 5 < System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Bottom Then
                    tmAnimation.Stop()
                    bAppearing = False
                    iMaxPosition = fNotifier.Top
                    dMaxOpacity = fNotifier.Opacity
                    ' The pause starts only now, after the form has come to rest.
                    tmWait.Start()
                End If
            Else
                ' A hover during the hide jumps straight back to the recorded resting state and
                ' stops; MouseLeave then restarts tmWait, which runs this outward leg again.
                If bMouseIsOn Then
                    fNotifier.Top = iMaxPosition
                    fNotifier.Opacity = dMaxOpacity
                    tmAnimation.Stop()
                Else
                    fNotifier.Top += 2
                    fNotifier.Opacity = GetOpacityFromPosition()
                    ' The hide ends once the top edge is below the working area, and bAppearing is
                    ' reset so the next Show moves in.
                    If fNotifier.Top > System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Bottom Then
                        tmAnimation.Stop()
                        fNotifier.Hide()
                        bAppearing = True
                    End If
                End If
            End If
        ElseIf AnimationType = NotifierAnimationType.Slide Then
            If bAppearing Then
                fNotifier.Top -= 2
                ' Same stop rule as FadeSlide, without changing opacity.
                If fNotifier.Top + fNotifier.Height + 5 < System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Bottom Then
                    tmAnimation.Stop()
                    bAppearing = False
                    iMaxPosition = fNotifier.Top
                    tmWait.Start()
                End If
            Else
                If bMouseIsOn Then
                    ' Only the position is restored, because Slide keeps the form fully opaque.
                    fNotifier.Top = iMaxPosition
                    tmAnimation.Stop()
                Else
                    fNotifier.Top += 2
                    If fNotifier.Top > System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Bottom Then
                        tmAnimation.Stop()
                        fNotifier.Hide()
                        bAppearing = True
                    End If
                End If
            End If

        ElseIf AnimationType = NotifierAnimationType.Fade Then
            If bAppearing Then
                ' Each tick adds 0.01, so about 100 ticks take the form from 0 to 1.
                fNotifier.Opacity += 0.01
                ' The in-fade stops once Opacity reads exactly 1.
                If fNotifier.Opacity = 1 Then

                    tmAnimation.Stop()
                    bAppearing = False
                    dMaxOpacity = fNotifier.Opacity
                    tmWait.Start()
                End If
            Else
                If bMouseIsOn Then
                    ' Restores the opacity recorded when the fade-in completed.
                    fNotifier.Opacity = dMaxOpacity
                    tmAnimation.Stop()
                Else
                    fNotifier.Opacity -= 0.01
                    ' The form hides once Opacity reads exactly 0, and bAppearing is reset for the
                    ' next Show.
                    If fNotifier.Opacity = 0 Then
                        tmAnimation.Stop()
                        fNotifier.Hide()
                        bAppearing = True
                    End If
                End If
            End If
        End If

    End Sub

End Class
