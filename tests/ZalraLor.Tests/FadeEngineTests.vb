''' <summary>
''' These xUnit tests drive a KSPFormFadeEngine against a real, shown Form and check its events, end
''' opacities, clamping and the crossfade's effect on both forms. Each test builds its own engine
''' and form through the constructor, and Dispose disposes the form afterwards. The timer runs only
''' while messages are processed, so each test waits through NotifierTests.PumpUntil with a
''' condition and then asserts on the form.
''' </summary>
Public Class FadeEngineTests
    Implements IDisposable

    Private ReadOnly engine As New KSPFormFadeEngine()
    Private ReadOnly form As New Form()

    Public Sub New()
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
    End Sub

    <Fact>
    Public Sub FadeInFromANewEngineReachesFullOpacityOnce()
        Dim completed, ticks As Integer
        AddHandler engine.FadeInComplete, Sub() completed += 1
        AddHandler engine.FadingIn, Sub() ticks += 1
        engine.Form = form

        engine.FadeIn()
        ' FadeIn sets the opacity to StartOpacity, which is 0 on a new engine, before any tick.
        Assert.Equal(0, form.Opacity)

        Assert.True(NotifierTests.PumpUntil(Function() completed > 0))
        Assert.Equal(1, form.Opacity, 2)
        ' Waiting on a condition that never holds checks that the stopped timer raises no second
        ' completion.
        NotifierTests.PumpUntil(Function() False, 100)
        Assert.Equal(1, completed)
        ' Steps of 0.01 from 0 first round to 1.00 on the 100th tick, so FadingIn is raised
        ' exactly 100 times.
        Assert.Equal(100, ticks)
    End Sub

    <Fact>
    Public Sub FadeInStopsAtAnEndOpacityItsIncrementSkipsOver()
        Dim completed As Integer
        AddHandler engine.FadeInComplete, Sub() completed += 1
        engine.Form = form
        engine.EndOpacity = 80
        engine.FadeIncrement = 0.03

        engine.FadeIn()

        Assert.True(NotifierTests.PumpUntil(Function() completed > 0, 3000))
        ' Steps of 0.03 from 0 give 0.78 after 26 ticks and 0.81 after 27, the first value at or
        ' above 0.80.
        Assert.InRange(form.Opacity, 0.8, 0.83)
    End Sub

    <Fact>
    Public Sub FadeoutWithCloseClosesTheForm()
        Dim completed As Boolean
        AddHandler engine.FadeOutComplete, Sub() completed = True
        Dim formClosed As Boolean
        AddHandler form.FormClosed, Sub() formClosed = True
        engine.Form = form
        engine.FadeIncrement = 0.05

        ' The fade runs from the form's current opacity down to StartOpacity, which is 0 here,
        ' then closes the form.
        engine.Fadeout(True)

        Assert.True(NotifierTests.PumpUntil(Function() completed))
        Assert.True(formClosed)
        ' Closed reports the argument given to Fadeout.
        Assert.True(engine.Closed)
    End Sub

    <Fact>
    Public Sub CrossfadeMovesTheNewFormOverTheOldAndHidesTheOld()
        Dim completed As Boolean
        AddHandler engine.CrossFadeComplete, Sub() completed = True
        form.Location = New Point(40, 30)
        engine.FadeIncrement = 0.05
        Using other As New Form()
            engine.Crossfade(form, other)
            ' Crossfade copies the location before showing the incoming form, so the two match
            ' before any tick.
            Assert.Equal(form.Location, other.Location)

            Assert.True(NotifierTests.PumpUntil(Function() completed))
            Assert.False(form.Visible)
            Assert.True(other.Visible)
            ' With a start of 0 and an end of 1, both forms reach their targets on the same tick.
            Assert.Equal(1, other.Opacity, 2)
        End Using
    End Sub

    <Fact>
    Public Sub SettersClampTheirValues()
        engine.StartOpacity = -10
        engine.EndOpacity = 150
        engine.Speed = 0
        Assert.Equal({0, 100, 1}, {engine.StartOpacity, engine.EndOpacity, engine.Speed})

        engine.FadeIncrement = 0.123
        ' The setter rounds to two places, so 0.123 becomes 0.12.
        Assert.Equal(0.12!, engine.FadeIncrement)
        engine.FadeIncrement = 2
        Assert.Equal(1, engine.FadeIncrement)
        engine.FadeIncrement = -1
        Assert.Equal(0, engine.FadeIncrement)
    End Sub
End Class
