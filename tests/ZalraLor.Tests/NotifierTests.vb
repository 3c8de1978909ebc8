Imports System.Reflection

''' <summary>
''' Each test shows one notifier with fixed title and message texts. Dispose closes every notifier
''' form still open, so Popup in the next test finds exactly one.
''' </summary>
Public Class NotifierTests
    Implements IDisposable

    Private ReadOnly notifier As New KSPFormNotifier() With {.TitleText = "Title", .MessageText = "Message"}

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f As Form In Application.OpenForms.OfType(Of KSPFormNotifierForm).ToList()
            f.Dispose()
        Next
    End Sub

    Private Shared Function Popup() As KSPFormNotifierForm
        ' Single throws if no popup or more than one is open.
        Return Application.OpenForms.OfType(Of KSPFormNotifierForm).Single()
    End Function

    ''' <summary>Runs the message loop until done() holds or the bound passes; returns done().</summary>
    Friend Shared Function PumpUntil(done As Func(Of Boolean), Optional bound As Integer = 10000) As Boolean
        Dim watch As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        ' DoEvents lets the timers that drive the animation and the hide run. Sleep(1) avoids a
        ' busy spin, and bound is in milliseconds.
        While Not done() AndAlso watch.ElapsedMilliseconds < bound
            Application.DoEvents()
            Threading.Thread.Sleep(1)
        End While
        ' done() is checked once more, so a condition that is met just as the bound runs out still
        ' counts.
        Return done()
    End Function

    <Fact>
    Public Sub ShowWithoutAnimationSitsInTheCornerThenHides()
        notifier.Delay = 200
        notifier.Show()

        Dim area As Rectangle = Screen.PrimaryScreen.WorkingArea
        Dim form As KSPFormNotifierForm = Popup()
        Assert.True(form.Visible)
        ' The expected point is the working area's bottom-right corner, moved 400 + 5 pixels left
        ' and 100 + 5 pixels up.
        Assert.Equal(New Point(area.Right - 400 - 5, area.Bottom - 100 - 5), form.Location)
        Assert.True(PumpUntil(Function() Not form.Visible))
    End Sub

    <Fact>
    Public Sub FadeReachesFullOpacityThenHides()
        notifier.Animate = True
        notifier.AnimationType = KSPFormNotifier.NotifierAnimationType.Fade
        notifier.Delay = 50
        notifier.Show()

        Dim form As KSPFormNotifierForm = Popup()
        ' A fade starts from opacity 0 right after Show. After the hide, the opacity is back at 0.
        Assert.Equal(0, form.Opacity)
        Assert.True(PumpUntil(Function() form.Opacity = 1))
        Assert.True(PumpUntil(Function() Not form.Visible))
        Assert.Equal(0, form.Opacity)
    End Sub

    <Fact>
    Public Sub ShowAfterACloseDuringTheHoldAnimatesInAgain()
        notifier.Animate = True
        notifier.AnimationType = KSPFormNotifier.NotifierAnimationType.Fade
        notifier.Show()
        Dim form As KSPFormNotifierForm = Popup()
        Assert.True(PumpUntil(Function() form.Opacity = 1))
        ' OnMouseUp is protected, so reflection raises it. The point (385, 27) is the close spot
        ' that the next test shows hides the form.
        GetType(Control).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {New MouseEventArgs(MouseButtons.Left, 1, 385, 27, 0)})
        Assert.False(form.Visible)

        ' Show on the same notifier reuses the same form object, which must fade in again within 3
        ' seconds.
        notifier.Show()
        Assert.True(PumpUntil(Function() form.Opacity = 1, 3000))
        Assert.True(form.Visible)
    End Sub

    <Fact>
    Public Sub MouseUpOnCloseBoxAndMessageRaiseEvents()
        Dim closed, linked As Integer
        AddHandler notifier.Close, Sub() closed += 1
        AddHandler notifier.LinkClicked, Sub() linked += 1
        notifier.Show()
        Dim form As KSPFormNotifierForm = Popup()
        Dim mouseUp As MethodInfo = GetType(Control).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance)

        ' A click at (50, 60) raises only LinkClicked and leaves the form visible.
        mouseUp.Invoke(form, {New MouseEventArgs(MouseButtons.Left, 1, 50, 60, 0)})
        Assert.Equal({0, 1}, {closed, linked})
        Assert.True(form.Visible)

        mouseUp.Invoke(form, {New MouseEventArgs(MouseButtons.Left, 1, 385, 27, 0)})
        Assert.Equal({1, 1}, {closed, linked})
        Assert.False(form.Visible)
    End Sub

    <Theory>
    <InlineData(KSPFormNotifier.nStyle.SquareBorderSilver, "Silver", "LightGray")>
    <InlineData(KSPFormNotifier.nStyle.SquareBorderBlue, "MidnightBlue", "Blue")>
    <InlineData(KSPFormNotifier.nStyle.SquareBorderRed, "DarkRed", "Red")>
    <InlineData(KSPFormNotifier.nStyle.SquareBorderGold, "Gold", "Yellow")>
    <InlineData(KSPFormNotifier.nStyle.SquareBorderOrange, "DarkOrange", "Orange")>
    <InlineData(KSPFormNotifier.nStyle.SquareBorderBlack, "DimGray", "Black")>
    <InlineData(KSPFormNotifier.nStyle.SquareBorderSmoke, "Gainsboro", "WhiteSmoke")>
    Public Sub StyleSetsItsColoursOnTheForm(style As KSPFormNotifier.nStyle, color1 As String, color2 As String)
        notifier.Style = style
        notifier.Show()
        ' Color equality also compares the named-colour state, so the form must hold these named
        ' colours, not just the same ARGB values.
        Assert.Equal(Color.FromName(color1), Popup().StyleColor1)
        Assert.Equal(Color.FromName(color2), Popup().StyleColor2)
    End Sub
End Class
