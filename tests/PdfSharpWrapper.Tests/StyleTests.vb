''' <summary>
''' Checks page styles, unit conversions, data hashes, font defaults, anchor masks, and border and
''' padding rules. The ElementThickness values here read left, top, right, bottom. Each test builds
''' its own styles and shares nothing with the others.
''' </summary>
Public Class StyleTests

    <Fact>
    Public Sub PageStyleSizesAndClientAreaInPoints()
        ' The margin is 30 at the top and -5 at the bottom, so TopMargin is 30 + 20 header = 50
        ' and the bottom clamps to 0.
        Dim portrait As New ElementPageStyle With {.PaperKind = ElementPaperKind.A4, .Margin = New ElementThickness(50, 30, 50, -5), .HeaderHeight = 20}
        Dim landscape As New ElementPageStyle With {.PaperKind = ElementPaperKind.A4, .Landscape = True, .Margin = New ElementThickness(50, 30, 50, -5), .HeaderHeight = 20}

        Assert.Equal(New ElementSize(595.28, 841.89), portrait.PaperKind.GetPageSize())
        Assert.Equal(New ElementSize(841.89, 595.28), landscape.PaperKind.GetPageSize(ElementGraphicsUnit.Point, landscape.Landscape))
        Assert.Equal(50.0, portrait.TopMargin())
        Assert.Equal(0.0, portrait.BottomMargin())
        Assert.Equal(30.0, portrait.PageHeaderDistance())
        ' Client width 595.28 − 50 − 50 = 495.28 and client height 841.89 − 50 − 0 = 791.89;
        ' landscape swaps these to 741.89 and 545.28.
        Assert.Equal(New ElementSize(495.28, 791.89), portrait.ClientArea(ElementGraphicsUnit.Point))
        Assert.Equal(741.89, landscape.ClientAreaWidth())
        Assert.Equal(545.28, landscape.ClientAreaHeight())
        ' A Nothing page style gives a zero client area.
        Assert.Equal(New ElementSize(0), CType(Nothing, IElementPageStyle).ClientArea(ElementGraphicsUnit.Point))
    End Sub

    <Theory>
    <InlineData(ElementGraphicsUnit.Document, 2480.32)>
    <InlineData(ElementGraphicsUnit.Inch, 8.27)>
    <InlineData(ElementGraphicsUnit.Millimeter, 210.0)>
    <InlineData(ElementGraphicsUnit.Point, 595.28)>
    <InlineData(ElementGraphicsUnit.Pixel, 793.7)>
    <InlineData(ElementGraphicsUnit.Display, 0.0)>
    Public Sub ConvertToUnitsConvertsTheA4Width(Unit As ElementGraphicsUnit, Expected As Double)
        ' The input is in hundredths of an inch: 8.2677 inches make 595.28 points at 72 and 793.7
        ' pixels at 96. Display gives 0.
        Assert.Equal(Expected, PaperKindExtensions.ConvertToUnits(826.7716674804688, Unit))
    End Sub

    <Fact>
    Public Sub PaperKindsWithoutASizeOrUnitThrow()
        ' Ledger is 17 by 11 inches: 1224 by 792 points.
        Assert.Equal(New ElementSize(1224, 792), ElementPaperKind.Ledger.GetPageSize())
        Assert.Equal(CType(Printing.PaperKind.A3Extra, ElementPaperKind).GetPageSize(), CType(Printing.PaperKind.A3ExtraTransverse, ElementPaperKind).GetPageSize())
        ' A kind with no size, such as None, and the World unit both throw NotSupportedException.
        Assert.Throws(Of NotSupportedException)(Function() ElementPaperKind.None.GetPageSize())
        Assert.Throws(Of NotSupportedException)(Function() PaperKindExtensions.ConvertToUnits(1, ElementGraphicsUnit.World))
    End Sub

    <Fact>
    Public Sub DataHashIgnoresTheIDAndUnseenValues()
        Dim first As New ElementStyle With {.Border = New ElementThickness(2), .Margin = New ElementThickness(-3)}
        Dim second As New ElementStyle
        Assert.NotEqual(first.ID, second.ID)
        ' A border or margin with no border colour doesn't change the hash, and neither does the
        ' ID.
        Assert.Equal(first.GetDataHash, second.GetDataHash)
        second.BorderColor = Color.Black
        Assert.NotEqual(first.GetDataHash, second.GetDataHash)

        ' Setting HeaderHeight to 0 keeps the hash of a new page style, while Landscape changes
        ' it.
        Dim page As New ElementPageStyle With {.HeaderHeight = 0}
        Assert.Equal(New ElementPageStyle().GetDataHash, page.GetDataHash)
        page.Landscape = True
        Assert.NotEqual(New ElementPageStyle().GetDataHash, page.GetDataHash)
    End Sub

    <Fact>
    Public Sub SetFontFillsDefaultsAndKeepsPaddingWithoutABottom()
        Dim style As New ElementStyle With {.Padding = New ElementThickness(1)}
        ' A blank name gives Arial, -1 gives size 10, a missing colour gives Black, and a padding
        ' with a zero bottom leaves the old padding in place.
        style.SetFont(" ", -1, ElementFontStyle.Bold, Padding:=New ElementThickness(4, 4, 4, 0))
        Assert.Equal("Arial", style.FontName)
        Assert.Equal(10.0, style.FontSize)
        Assert.Equal(ElementFontStyle.Bold, style.FontStyle)
        Assert.Equal(Color.Black, style.FontColor)
        Assert.Equal(New ElementThickness(1), style.Padding)
        ' This padding has a bottom of 6, so it replaces the old one.
        style.SetFont("Times", 12, FontColor:=Color.Red, Padding:=New ElementThickness(0, 0, 0, 6))
        Assert.Equal({"Times", "12", "Normal", "Red", "6"}, {style.FontName, style.FontSize.ToString, style.FontStyle.ToString, style.FontColor.Name, style.Padding.Bottom.ToString})
    End Sub

    <Theory>
    <InlineData(ElementAnchor.TopLeft, True, False, True, False)>
    <InlineData(ElementAnchor.MiddleCenter, False, False, False, False)>
    <InlineData(ElementAnchor.BottomRight, False, True, False, True)>
    <InlineData(ElementAnchor.TopLeft Or ElementAnchor.BottomRight, True, True, True, True)>
    Public Sub AnchorMasksTellTheSides(Anchor As ElementAnchor, Left As Boolean, Right As Boolean, Top As Boolean, Bottom As Boolean)
        ' TopLeft Or BottomRight sets all four sides, while MiddleCenter sets none of them, which
        ' is what centring means.
        Assert.Equal({Left, Right, Top, Bottom}, {Anchor.IsLeftAligned, Anchor.IsRightAligned, Anchor.IsTopAligned, Anchor.IsBottomAligned})
    End Sub

    <Fact>
    Public Sub BordersAndPaddingFollowTheirRules()
        Dim style As New ElementStyle With {.Border = New ElementThickness(1, 0, -1, 2), .Padding = New ElementThickness(0, 0, 0, 6), .LineSpacing = 4}
        ' A border only counts as defined once it has a colour; until then every side reads 0.
        Assert.False(style.IsBorderDefined)
        Assert.Equal(0.0, style.LeftBorder)
        style.BorderColor = Color.Blue
        Assert.True(style.IsBorderDefined)
        ' The -1 right border clamps to 0.
        Assert.Equal({1.0, 0, 0, 2}, {style.LeftBorder, style.TopBorder, style.RightBorder, style.BottomBorder})
        ' With line spacing 4, the bottom padding of 6 reads 6 − 4 = 2; without line spacing it
        ' reads 0 and the padding counts as undefined.
        Assert.Equal(2.0, style.BottomPadding)
        style.LineSpacing = Nothing
        Assert.Equal(0.0, style.BottomPadding)
        Assert.False(style.IsPaddingDefined)
    End Sub

End Class
