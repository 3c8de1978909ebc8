''' <summary>
''' Enumerations of option values; Corner is a bit set whose named pairs and All are unions of the
''' four single corners.
''' </summary>
<Flags()> _
Public Enum Corner
    None = 0
    TopLeft = 1
    TopRight = 2
    BottomLeft = 4
    BottomRight = 8
    All = 15
    TLBR = TopLeft Or BottomRight
    TRBL = TopRight Or BottomLeft
    TRBR = TopRight Or BottomRight
    TLBL = TopLeft Or BottomLeft
    TRTL = TopRight Or TopLeft
    BRBL = BottomRight Or BottomLeft
    ''' <summary>
    ''' 7 is TopLeft, TopRight and BottomLeft together: every corner but BottomRight.
    ''' </summary>
    AllxBottomRight = 7
End Enum
<Flags()> _
Public Enum CaptionImagePosition
    Left = 0
    Right = 1
End Enum
Public Enum ImageMode
    Negative = 0
    GrayScale = 2
    Sepia = 4
End Enum
<Flags()> _
Public Enum ImagePosition
    Center = 0
    TopLeft = 1
    TopRight = 2
    BottomLeft = 3
    BottomRight = 4
End Enum
