Imports System.ComponentModel

Imports System.Drawing.Drawing2D

Imports System.Security
Imports System.Security.Cryptography
Imports System.Web
Imports System.Web.Security

<System.Drawing.ToolboxBitmap(GetType(KSPFormTextBox), "textb.png")> _
Public Class KSPFormTextBox

    ''' <summary>
    ''' Designer constructor: MyClass.New runs this class's parameterless constructor first, so the
    ''' watermark font and context menu are set up before the control joins the container.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    Private Const WM_SETFOCUS As Int32 = &H7
    Private Const WM_KILLFOCUS As Int32 = &H8
    Private Const WM_ERASEBKGND As Int32 = 14
    Private Const WM_PAINT As Int32 = &HF

    ''' <summary>
    ''' When True, entering the control empties Text. The watermark is only painted and is never
    ''' stored in Text, so this removes whatever the user had typed.
    ''' </summary>
    Private bClearOnFocus As Boolean = True
    ''' <summary>
    ''' Watermark painting switch, kept by WndProc: False while the control has keyboard focus, True
    ''' after it loses focus.
    ''' </summary>
    Private bDrawWater As Boolean = True
    Private strWaterText As String = String.Empty
    Private clWaterColor As Color = SystemColors.GrayText
    Private fWaterFont As Font = Nothing
    ''' <summary>
    ''' Left unset, this starts as Currency, the first NumType member, so IsValid uses the
    ''' two-decimal currency rule by default.
    ''' </summary>
    Private ntNumericType As NumType
    Private bisNumeric As Boolean = False
    ''' <summary>
    ''' Buffer shared by GenerateRandomString and GenerateRandomSpecialString; after each call it
    ''' still holds the last string generated.
    ''' </summary>
    Private strReturn As String

    Public Enum NumType
        Currency
        [Decimal]
        [Single]
        [Double]
        SmallInteger
        [Integer]
        LargeInteger
    End Enum

    Public Enum HashMethod
        MD5
        SHA1
        SHA384
    End Enum

    ''' <summary>
    ''' Only the member names matter: EncryptPassword passes ToString() of the value ("SHA1" or
    ''' "MD5") as the format name, not the number.
    ''' </summary>
    Public Enum EncryptType
        SHA1 = 0
        MD5 = 2
    End Enum

    ''' <summary>
    ''' GeneratePasswordString() uses this range, so a default password is 8, 9 or 10 characters
    ''' long.
    ''' </summary>
    Private Shared DEFAULT_MIN_PASSWORD_LENGTH As Integer = 8
    Private Shared DEFAULT_MAX_PASSWORD_LENGTH As Integer = 10

    Private Shared PASSWORD_CHARS_LCASE As String = "abcdefgijkmnopqrstwxyz"
    Private Shared PASSWORD_CHARS_UCASE As String = "ABCDEFGHJKLMNPQRSTWXYZ"
    Private Shared PASSWORD_CHARS_NUMERIC As String = "23456789"
    Private Shared PASSWORD_CHARS_SPECIAL As String = "*$-+?_&=!%{}/"

    ''' <summary>
    ''' The watermark font starts as the base font at construction; later Font changes do not carry
    ''' over to WaterFont.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        WaterFont = MyBase.Font
        ' An empty ContextMenu replaces the TextBox's built-in edit menu. That leaves the paste
        ' shortcuts checked in ProcessCmdKey as the paste path this class screens.
        Me.ContextMenu = New ContextMenu()
    End Sub

    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal Value As String)
            ' In numeric mode an invalid value is dropped without an error and the old text stays.
            ' For example, "abc" with NumericType Integer leaves Text unchanged.
            If bisNumeric = True Then
                If IsValid(Value, True) = True Then
                    MyBase.Text = Value
                End If
            Else
                MyBase.Text = Value
            End If
        End Set
    End Property

    <Category("WaterText"), _
      Description("The watermark text to display when the textbox is empty.")> _
      Public Property WaterText() As String
        Get
            Return strWaterText
        End Get
        Set(ByVal Value As String)

            ' The value is trimmed before it is stored, so "  Name  " shows as "Name". Invalidate
            ' repaints so the change appears at once.
            strWaterText = (Value.Trim())
            Me.Invalidate()

        End Set
    End Property

    <Category("WaterText"), _
      Description("The Watermark text foreColor.")> _
    Public Property WaterColor() As Color
        Get
            Return clWaterColor
        End Get
        Set(ByVal Value As Color)
            clWaterColor = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("WaterText"), _
      Description("The Watermark text font")> _
    Public Property WaterFont() As Font
        Get
            Return fWaterFont
        End Get
        Set(ByVal Value As Font)
            fWaterFont = Value
            Me.Invalidate()

        End Set
    End Property

    <Category("Behavior"), _
      Description("Automatically clear the watermark text when the control recieves focus")> _
      Public Property ClearOnFocus() As Boolean
        Get
            Return bClearOnFocus
        End Get
        Set(ByVal Value As Boolean)
            bClearOnFocus = Value
        End Set
    End Property

    <Category("Numeric"), _
      Description("Should the control anly allow Numeric values")> _
                Public Property isNumeric() As Boolean
        Get
            Return bisNumeric
        End Get
        Set(ByVal Value As Boolean)
            bisNumeric = Value
        End Set
    End Property

    <Category("Numeric"), _
      Description("Sets the numeric type allowed")> _
                            Public Property NumericType() As NumType
        Get
            Return ntNumericType
        End Get
        Set(ByVal Value As NumType)
            ntNumericType = Value
        End Set
    End Property

    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        ' This goes through the overridden Text setter; an empty string always passes IsValid, so
        ' the clear happens even in numeric mode.
        If (Me.Text <> "") And bClearOnFocus Then
            Me.Text = String.Empty
        End If
        MyBase.OnEnter(e)
    End Sub

    Protected Overrides Sub OnLeave(ByVal e As EventArgs)
        If bisNumeric = True Then
            If MyBase.Text <> "" Then
                ' IsValid is called with user=False here, so a lone "-" that was allowed while
                ' typing is now rejected and the box is cleared.
                If Not IsValid(MyBase.Text, False) Then
                    MyBase.Text = ""
                Else
                    ' A value that is valid but equals zero, such as "-0.00" or "000", is
                    ' normalised to "0".
                    If Double.Parse(MyBase.Text) = 0 Then
                        MyBase.Text = "0"
                    End If
                End If
            End If
        End If
        MyBase.OnLeave(e)
    End Sub


    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        If bisNumeric = True Then
            Dim val As Char = e.KeyChar
            ' Control characters such as Backspace skip the check, so editing keys always work.
            ' Spaces are refused outright.
            If Not Char.IsControl(val) Then
                If val.ToString = " " Then
                    e.Handled = True
                    Exit Sub
                End If
                ' This builds the text as it would look after the key replaces the current
                ' selection. For example, with "12", the caret at 1 and no selection, typing "a"
                ' gives "1a2", which fails IsValid, so the key is swallowed.
                Dim s As String = MyBase.Text.Substring(0, SelectionStart) + val.ToString + MyBase.Text.Substring(SelectionStart + SelectionLength)
                If Not IsValid(s, True) Then
                    e.Handled = True
                End If
            End If
        End If
        MyBase.OnKeyPress(e)
    End Sub

    Protected Overrides Sub OnTextAlignChanged(ByVal e As EventArgs)
        MyBase.OnTextAlignChanged(e)
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' OnPaint runs only when the UserPaint style is set. Otherwise WndProc draws the watermark
        ' after the native WM_PAINT.
        MyBase.OnPaint(e)
        With e.Graphics
            .CompositingQuality = CompositingQuality.HighQuality
            .InterpolationMode = InterpolationMode.HighQualityBicubic
            .PixelOffsetMode = PixelOffsetMode.HighQuality
            .SmoothingMode = SmoothingMode.HighQuality
        End With

        ' The watermark is drawn only when the control is unfocused (bDrawWater) and has no text.
        If bDrawWater = True AndAlso Me.Text.Length = 0 Then
            DrawWaterText(e.Graphics)
        End If

    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            ' The focus flag is updated before the base handler runs, so the repaint that comes
            ' with the focus change already sees the new state.
            Case WM_SETFOCUS
                bDrawWater = False
            Case WM_KILLFOCUS
                bDrawWater = True
        End Select
        MyBase.WndProc(m)
        ' The watermark is drawn on top, after the native control has painted its own (empty)
        ' content.
        If m.Msg = WM_PAINT AndAlso bDrawWater = True AndAlso Me.Text.Length = 0 AndAlso Not (GetStyle(ControlStyles.UserPaint)) Then
            DrawWaterText()
        End If
    End Sub

    Protected Overridable Sub DrawWaterText()
        ' This is for painting outside a paint event. The Graphics comes from CreateGraphics and
        ' is disposed by the Using block.
        Using g As Graphics = CreateGraphics()
            DrawWaterText(g)
        End Using
    End Sub

    Protected Overridable Sub DrawWaterText(ByVal g As Graphics)

        ' EndEllipsis cuts off a watermark that is too long with "...". NoPadding removes
        ' TextRenderer's side padding so the text lines up with the edit text.
        Dim flgs As TextFormatFlags = TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPadding
        Dim rTemp As Rectangle = ClientRectangle
        Select Case TextAlign
            Case HorizontalAlignment.Center
                flgs = flgs Or TextFormatFlags.HorizontalCenter
                ' These offsets move the watermark down one pixel, and also one pixel right for
                ' left alignment, to sit near where typed text appears. TextFormatFlags.Default
                ' adds no bits, so left alignment is the renderer's default.
                rTemp.Offset(0, 1)
            Case HorizontalAlignment.Left
                flgs = flgs Or TextFormatFlags.Default
                rTemp.Offset(1, 1)
            Case HorizontalAlignment.Right
                flgs = flgs Or TextFormatFlags.Right
                rTemp.Offset(0, 1)
        End Select
        ' Color.Transparent as the background keeps the TextBox background painted behind the
        ' watermark.
        TextRenderer.DrawText(g, strWaterText, fWaterFont, rTemp, clWaterColor, Color.Transparent, flgs)

    End Sub

    ''' <summary>
    ''' This checks whether the parse for the current NumericType succeeds. Any exception, including
    ''' overflow and the Case Else throw, makes the result False. The parse results are thrown away;
    ''' only success matters.
    ''' </summary>
    Private Function IsValid(ByVal val As String, ByVal user As Boolean) As Boolean
        Dim bFlag As Boolean = True
        ' The empty string counts as valid, so the user can always delete everything.
        If val.Equals("") Then
            Return bFlag
        End If
        ' While typing (user=True), a lone "-" is accepted so a negative number can be started. On
        ' leave it is not.
        If user AndAlso val.Equals("-") Then
            Return bFlag
        End If
        Try
            Select Case ntNumericType
                Case NumType.Currency
                    Dim d As Decimal = Decimal.Parse(val)
                    ' Currency allows at most two digits after the first "." in the string.
                    ' "12.34" gives ".34" (length 3) and is valid; "12.345" gives ".345" (length
                    ' 4) and is rejected.
                    Dim z As Integer = val.IndexOf(".")
                    If Not (z = -1) Then
                        bFlag = val.Substring(z).Length <= 3
                    End If

                Case NumType.Single
                    Dim f As Single = Single.Parse(val)
                Case NumType.Double
                    Dim d As Double = Double.Parse(val)
                Case NumType.Decimal
                    Dim d As Decimal = Decimal.Parse(val)
                Case NumType.SmallInteger
                    ' Out-of-range input throws OverflowException. For example, "40000" fails for
                    ' SmallInteger, whose maximum is 32767.
                    Dim sInt As Short = Short.Parse(val)
                Case NumType.Integer
                    Dim i As Integer = Integer.Parse(val)
                Case NumType.LargeInteger
                    Dim li As Long = Long.Parse(val)
                Case Else
                    'shouldn't happen
                    Throw New ApplicationException()

            End Select
        Catch
            bFlag = False
        End Try
        Return bFlag
    End Function

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        ' Ctrl+V and Shift+Insert are caught before the TextBox handles them. Returning True marks
        ' the key as handled, so a paste that would give invalid text never happens.
        If bisNumeric AndAlso ((keyData = (Keys.Control Or Keys.V)) OrElse (keyData = (Keys.Shift Or Keys.Insert))) Then
            Dim data As IDataObject = Clipboard.GetDataObject()
            ' As in OnKeyPress, the clipboard text takes the place of the current selection to
            ' build the result that gets checked.
            Dim s As String = MyBase.Text.Substring(0, SelectionStart) + DirectCast(data.GetData(DataFormats.Text), String) + MyBase.Text.Substring(SelectionStart + SelectionLength)
            If Not IsValid(s, True) Then
                Return True
            End If
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Each character is drawn with NextSecure from the 52 upper- and lowercase letters, so every
    ''' letter is equally likely. The RNG is disposed before returning.
    ''' </summary>
    Function GenerateRandomString(ByVal Length As Integer) As String
        strReturn = String.Empty
        Dim abc As String() = {"a", "b", "c", "d", "e", "f", "g", "h", "i", "j", "k", "l", "m", "n", "o", "p", "q", "r", "s", "t", "u", "v", "w", "x", "y", "z"}
        Dim abcUpper As String() = {"A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"}
        Dim all As New List(Of String)(abc)
        all.AddRange(abcUpper)
        Dim rng As New RNGCryptoServiceProvider()
        Dim T As Integer = NextSecure(rng, 0, all.Count)
        For i As Integer = 0 To Length - 1
            T = NextSecure(rng, 0, all.Count)
            strReturn += all(T).ToString
        Next
        rng.Dispose()
        Return strReturn

    End Function

    Function GenerateRandomString(ByVal Length As Integer, ByVal Lowercase As Boolean) As String
        Dim builder As New System.Text.StringBuilder()
        Dim c As Char
        Dim rng As New RNGCryptoServiceProvider()

        For i As Integer = 0 To Length - 1
            ' NextSecure(rng, 65, 91) gives codes 65 to 90, which are "A" to "Z". Lowercase=True
            ' lowercases the whole result afterward.
            c = Convert.ToChar(NextSecure(rng, 65, 91))
            builder.Append(c)
        Next i
        rng.Dispose()
        If Lowercase = True Then
            Return builder.ToString().ToLower()
        Else
            Return builder.ToString()
        End If

    End Function

    ''' <summary>
    ''' The same method as GenerateRandomString, but the pool is 60 entries: 26 lowercase, 26
    ''' uppercase, 12 symbols and 10 digits.
    ''' </summary>
    Function GenerateRandomSpecialString(ByVal Length As Integer) As String

        strReturn = String.Empty

        Dim abc As String() = {"a", "b", "c", "d", "e", "f", "g", "h", "i", "j", "k", "l", "m", "n", "o", "p", "q", "r", "s", "t", "u", "v", "w", "x", "y", "z"}
        Dim abcUpper As String() = {"A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"}
        Dim Specials() As String = {"@", "#", "$", "%", "&", "*", "+", "=", "?", "!", ".", ","}
        Dim Numeric() As String = {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"}
        Dim all As New List(Of String)(abc)
        all.AddRange(abcUpper)
        all.AddRange(Specials)
        all.AddRange(Numeric)
        Dim rng As New RNGCryptoServiceProvider()
        Dim T As Integer = NextSecure(rng, 0, all.Count)
        For i As Integer = 0 To Length - 1
            T = NextSecure(rng, 0, all.Count)
            strReturn += all(T).ToString
        Next
        rng.Dispose()
        Return strReturn

    End Function

    Function newRandomNumber(ByVal minimum As Integer, ByVal maximum As Integer) As Integer
        ' The Static Random is created once per instance and reused. Math.Max keeps the upper
        ' bound from falling below minimum, so minimum=maximum returns minimum. The upper bound is
        ' exclusive.
        Static rndNumber As New System.Random
        Return rndNumber.Next(minimum, Math.Max(minimum, maximum))
    End Function

    Function newRandomNumber(ByVal Length As Integer) As Integer
        Static rndNumber As New System.Random
        Return rndNumber.Next(0, Length)
    End Function

    Function newGUID() As System.Guid
        Return System.Guid.NewGuid
    End Function

    Function EncryptPassword(ByVal PasswordString As String, ByVal EncryptionFormat As EncryptType) As String
        ' FormsAuthentication returns the hash as a hexadecimal string. The format name comes from
        ' the enum member's name.
        Return FormsAuthentication.HashPasswordForStoringInConfigFile(PasswordString, EncryptionFormat.ToString())
    End Function

    Function GenerateHashDigest(ByVal source As String, ByVal algorithm As HashMethod) As String
        Dim sourceData As Byte()
        Dim hashData As Byte()
        Dim hashAlgo As HashAlgorithm = Nothing
        Select Case algorithm
            Case HashMethod.MD5
                hashAlgo = New MD5CryptoServiceProvider()
            Case HashMethod.SHA1
                hashAlgo = New SHA1CryptoServiceProvider()
            Case HashMethod.SHA384
                hashAlgo = New SHA384Managed()
            Case Else
                'shouldn't happen
                Throw New Exception()
        End Select
        ' The text is encoded as UTF-8 before hashing, and the digest is returned as Base64. MD5
        ' (16 bytes) gives 24 characters, SHA1 (20) gives 28, and SHA384 (48) gives 64.
        sourceData = System.Text.Encoding.UTF8.GetBytes(source)
        hashData = hashAlgo.ComputeHash(sourceData)
        hashAlgo.Dispose()
        Return Convert.ToBase64String(hashData)
    End Function

    Function GeneratePasswordString() As String
        Return GeneratePasswordString(DEFAULT_MIN_PASSWORD_LENGTH, DEFAULT_MAX_PASSWORD_LENGTH)
    End Function

    Function GeneratePasswordString(ByVal minLength As Integer, ByVal maxLength As Integer) As String

        ' Non-positive or reversed bounds return Nothing instead of throwing, so callers must
        ' check for Nothing.
        If minLength <= 0 Or maxLength <= 0 Or minLength > maxLength Then
            Return Nothing
        End If

        Dim charGroups = New Char()() _
        { _
            PASSWORD_CHARS_LCASE.ToCharArray(), _
            PASSWORD_CHARS_UCASE.ToCharArray(), _
            PASSWORD_CHARS_NUMERIC.ToCharArray(), _
            PASSWORD_CHARS_SPECIAL.ToCharArray() _
        }

        ' Per group, this counts the characters not yet used in the current pass. Used characters
        ' are swapped to the end of the group array, and the count shrinks.
        Dim charsLeftInGroup = New Integer(charGroups.Length - 1) {}

        For i As Integer = 0 To charsLeftInGroup.Length - 1
            charsLeftInGroup(i) = charGroups(i).Length
        Next i

        ' Group indexes in a shuffle order. Positions above lastGroupIdx hold groups already used
        ' in the current pass.
        Dim leftGroupsOrder = New Integer(charGroups.Length - 1) {}

        For i As Integer = 0 To leftGroupsOrder.Length - 1
            leftGroupsOrder(i) = i
        Next i

        Dim rng As New RNGCryptoServiceProvider()

        Dim password As Char() = Nothing

        If minLength < maxLength Then
            ' The array bound is drawn in minLength-1 to maxLength-1, so the length falls between
            ' minLength and maxLength. For 8..10, the bound is 7, 8 or 9, giving 8, 9 or 10
            ' characters.
            password = New Char(NextSecure(rng, minLength - 1, maxLength)) {}
        Else
            password = New Char(minLength - 1) {}
        End If

        Dim nextCharIdx As Integer

        Dim nextGroup As Integer

        Dim nextGroupIdx As Integer

        Dim lastCharIdx As Integer

        Dim lastGroupIdx As Integer = leftGroupsOrder.Length - 1

        For i As Integer = 0 To password.Length - 1
            If lastGroupIdx = 0 Then
                nextGroupIdx = 0
            Else
                ' Once lastGroupIdx is above 0, the group position is drawn from 0 to
                ' lastGroupIdx-1.
                nextGroupIdx = NextSecure(rng, 0, lastGroupIdx)
            End If

            nextGroup = leftGroupsOrder(nextGroupIdx)

            lastCharIdx = charsLeftInGroup(nextGroup) - 1

            If lastCharIdx = 0 Then
                nextCharIdx = 0
            Else
                nextCharIdx = NextSecure(rng, 0, lastCharIdx + 1)
            End If

            password(i) = charGroups(nextGroup)(nextCharIdx)

            ' When the last unused character of a group is taken, the count is reset to the full
            ' group length and a new pass over that group starts.
            If lastCharIdx = 0 Then
                charsLeftInGroup(nextGroup) = charGroups(nextGroup).Length
            Else
                ' The chosen character is swapped into the last unused slot and the count drops by
                ' one, so it is not picked again until the group resets.
                If lastCharIdx <> nextCharIdx Then
                    Dim temp As Char = charGroups(nextGroup)(lastCharIdx)
                    charGroups(nextGroup)(lastCharIdx) = charGroups(nextGroup)(nextCharIdx)
                    charGroups(nextGroup)(nextCharIdx) = temp
                End If
                charsLeftInGroup(nextGroup) -= 1
            End If

            If lastGroupIdx = 0 Then
                lastGroupIdx = leftGroupsOrder.Length - 1
            Else
                ' The same swap-and-shrink step on the group order. When it reaches 0, it wraps
                ' back to all groups.
                If lastGroupIdx <> nextGroupIdx Then
                    Dim temp As Integer = leftGroupsOrder(lastGroupIdx)
                    leftGroupsOrder(lastGroupIdx) = leftGroupsOrder(nextGroupIdx)
                    leftGroupsOrder(nextGroupIdx) = temp
                End If
                lastGroupIdx -= 1
            End If
        Next i
        rng.Dispose()

        Return New String(password)
    End Function

    ''' <summary>
    ''' This returns a uniform value in minValue to maxValue-1 from a cryptographic RNG. If maxValue
    ''' is less than or equal to minValue, it returns minValue without using the RNG.
    ''' </summary>
    Private Shared Function NextSecure(ByVal rng As RNGCryptoServiceProvider, ByVal minValue As Integer, ByVal maxValue As Integer) As Integer
        If maxValue <= minValue Then
            Return minValue
        End If
        ' Long arithmetic keeps maxValue - minValue from overflowing when the two have opposite
        ' signs.
        Dim range As Long = CLng(maxValue) - CLng(minValue)
        ' Rejection sampling: 32-bit values at or above the largest multiple of range are drawn
        ' again, so the Mod below has no bias. For range 26, limit = 165191049*26 = 4294967274, so
        ' only the top 22 values are redrawn.
        Dim limit As Long = (4294967296L \ range) * range
        Dim bytes As Byte() = New Byte(3) {}
        Dim value As Long
        Do
            rng.GetBytes(bytes)
            value = BitConverter.ToUInt32(bytes, 0)
        Loop While value >= limit
        Return CInt(minValue + (value Mod range))
    End Function

End Class
