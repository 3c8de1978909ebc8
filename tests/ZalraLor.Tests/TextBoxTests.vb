''' <summary>
''' Tests KSPFormTextBox through a subclass that calls its protected key-press, command-key, enter
''' and leave handlers directly. Each test uses a fresh numeric box on a new form. Typed characters
''' and pastes are accepted or refused by the box's checks for its NumericType, and entering or
''' leaving can clear or normalise the text. Other tests count red pixels on screen to check that
''' the watermark text is painted only on an empty, unfocused box. The rest check the shapes of the
''' random strings and the hash digests.
''' </summary>
Public Class TextBoxTests
    Implements IDisposable

    ''' <summary>Raises the key, paste and leave handlers as Windows Forms does.</summary>
    Private Class KeyedTextBox
        Inherits KSPFormTextBox

        ''' <summary>
        ''' Type mimics a keystroke at the end of the text. If the handler leaves Handled unset, the
        ''' character is appended through MyBase.Text. The result tells whether the key was
        ''' accepted.
        ''' </summary>
        Public Function Type(c As Char) As Boolean
            SelectionStart = Text.Length
            Dim e As New KeyPressEventArgs(c)
            OnKeyPress(e)
            If Not e.Handled Then MyBase.Text &= c
            Return Not e.Handled
        End Function

        Public Function PressPaste(keys As Keys) As Boolean
            SelectionStart = Text.Length
            ' ProcessCmdKey returns True when the box consumes the key, which refuses the paste.
            ' So this returns True only when the paste would go ahead.
            Return Not ProcessCmdKey(New Message(), keys)
        End Function

        Public Sub LeaveTheBox()
            OnLeave(EventArgs.Empty)
        End Sub

        Public Sub EnterTheBox()
            OnEnter(EventArgs.Empty)
        End Sub
    End Class

    Private ReadOnly form As New Form()
    Private ReadOnly box As New KeyedTextBox() With {.isNumeric = True}

    Public Sub New()
        form.Controls.Add(box)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
    End Sub

    <Fact>
    Public Sub TypingRefusesWhatWouldMakeTheTextInvalid()
        ' With Currency, "-12.34" is built one character at a time. A third decimal digit and a
        ' space are refused.
        box.NumericType = KSPFormTextBox.NumType.Currency
        Assert.True(box.Type("-"c))
        For Each c As Char In "12.34"
            Assert.True(box.Type(c))
        Next
        Assert.False(box.Type("5"c))
        Assert.False(box.Type(" "c))
        Assert.Equal("-12.34", box.Text)

        box.NumericType = KSPFormTextBox.NumType.SmallInteger
        ' With SmallInteger, typing "0" onto 4000 is refused. Assigning "40000" directly is also
        ' rejected, and the earlier "4000" stays.
        box.Text = "4000"
        Assert.False(box.Type("0"c))
        box.Text = "40000"
        Assert.Equal("4000", box.Text)
    End Sub

    <Fact>
    Public Sub PasteOfInvalidTextIsRefused()
        box.NumericType = KSPFormTextBox.NumType.Integer
        box.Text = "12"
        Clipboard.SetText("x")
        ' Both Ctrl+V and Shift+Insert refuse "x". Pasting "3" would give "123" and is allowed.
        Assert.False(box.PressPaste(Keys.Control Or Keys.V))
        Assert.False(box.PressPaste(Keys.Shift Or Keys.Insert))
        Clipboard.SetText("3")
        Assert.True(box.PressPaste(Keys.Control Or Keys.V))

        ' With isNumeric off, any text may be pasted.
        box.isNumeric = False
        Clipboard.SetText("plain words")
        Assert.True(box.PressPaste(Keys.Control Or Keys.V))
    End Sub

    <Fact>
    Public Sub EnteringClearsTheTextOnlyWithClearOnFocus()
        box.Text = "12"
        box.ClearOnFocus = False
        ' OnEnter clears the text only when ClearOnFocus is set.
        box.EnterTheBox()
        Assert.Equal("12", box.Text)

        box.ClearOnFocus = True
        box.EnterTheBox()
        Assert.Equal("", box.Text)
    End Sub

    <Fact>
    Public Sub LeavingEmptiesInvalidTextAndNormalisesZero()
        box.NumericType = KSPFormTextBox.NumType.Decimal
        ' Leaving turns "0.00" into "0" and empties a lone "-".
        box.Text = "0.00"
        box.LeaveTheBox()
        Assert.Equal("0", box.Text)

        box.Text = "-"
        box.LeaveTheBox()
        Assert.Equal("", box.Text)
    End Sub

    ''' <summary>Repaints the box and counts the red pixels over it on screen.</summary>
    Private Function RedPixelsOnScreen() As Integer
        ' Refresh paints the box before the screenshot. CopyFromScreen reads whatever is shown on
        ' screen, so the form must be visible and on top.
        box.Refresh()
        Dim area As Rectangle = box.RectangleToScreen(box.ClientRectangle)
        Dim red As Integer
        Using shot As New Bitmap(area.Width, area.Height)
            Using g As Graphics = Graphics.FromImage(shot)
                g.CopyFromScreen(area.Location, Point.Empty, area.Size)
            End Using
            For x As Integer = 0 To area.Width - 1
                For y As Integer = 0 To area.Height - 1
                    Dim c As Color = shot.GetPixel(x, y)
                    ' A pixel counts as red when R is above 200 and G and B are below 100, which
                    ' also catches anti-aliased edges.
                    If c.R > 200 AndAlso c.G < 100 AndAlso c.B < 100 Then red += 1
                Next
            Next
        End Using
        Return red
    End Function

    <Fact>
    Public Sub WatermarkShowsOnAnEmptyUnfocusedBoxOnly()
        Dim other As New Button()
        form.Controls.Add(other)
        box.WaterText = "Amount"
        box.WaterColor = Color.Red
        form.Show()
        ' Focus moves to the button so the box is unfocused. DoEvents handles the focus change and
        ' the paint.
        other.Focus()
        Application.DoEvents()
        Assert.False(box.Focused)

        Assert.True(RedPixelsOnScreen() > 0)
        box.Text = "12"
        Assert.Equal(0, RedPixelsOnScreen())
    End Sub

    <Fact>
    Public Sub GeneratorsGiveStringsOfTheirSets()
        Assert.Matches("^[A-Za-z]{12}$", box.GenerateRandomString(12))
        Assert.Matches("^[a-z]{12}$", box.GenerateRandomString(12, True))
        Assert.Matches("^[A-Za-z0-9@#$%&*+=?!.,]{12}$", box.GenerateRandomSpecialString(12))
        ' The upper bound is exclusive: (5, 9) gives 5 to 8, and (3) gives 0 to 2.
        Assert.InRange(box.newRandomNumber(5, 9), 5, 8)
        Assert.InRange(box.newRandomNumber(3), 0, 2)
        Assert.NotEqual(box.newGUID(), box.newGUID())
        For i As Integer = 1 To 20
            ' The run is repeated 20 times because the output is random. By default a password is
            ' 8 to 10 characters long and never contains h, l, u, v, I, O, U, V, 0 or 1.
            Assert.Matches("^[a-gi-km-tw-zA-HJ-NP-TW-Z2-9*$\-+?_&=!%{}/]{8,10}$", box.GeneratePasswordString())
        Next
        ' A minimum of 0, a negative minimum, or a minimum above the maximum makes the method
        ' return Nothing.
        Assert.Null(box.GeneratePasswordString(0, 5))
        Assert.Null(box.GeneratePasswordString(-1, 5))
        Assert.Null(box.GeneratePasswordString(6, 5))
    End Sub

    <Fact>
    Public Sub HashesGiveTheDigestOfTheText()
        ' The expected digests of "abc" are fixed. GenerateHashDigest returns Base64 text, while
        ' EncryptPassword returns upper-case hexadecimal.
        Assert.Equal("kAFQmDzST7DWlj99KOF/cg==", box.GenerateHashDigest("abc", KSPFormTextBox.HashMethod.MD5))
        Assert.Equal("qZk+NkcGgWq6PiVxeFDCbJzQ2J0=", box.GenerateHashDigest("abc", KSPFormTextBox.HashMethod.SHA1))
        Assert.Equal("ywB1P0WjXou1oD1pmsZQBycsMqsO3tFjGotgWkP/W+2AhgcroefMI1i67KE0yCWn", box.GenerateHashDigest("abc", KSPFormTextBox.HashMethod.SHA384))
        Assert.Equal("90DAD17FCFF9DC007EECF3757E79146E", box.EncryptPassword("abc", KSPFormTextBox.EncryptType.MD5))
        Assert.Equal("A98DD75BD4EA27CA8DCDFD604F907E06161E6CFE", box.EncryptPassword("abc", KSPFormTextBox.EncryptType.SHA1))
    End Sub
End Class
