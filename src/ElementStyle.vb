 
''' <summary>
''' Defines a serializable style record and a module of extension helpers that read any
''' IElementStyle through normalizing rules rather than its raw fields. The helpers clamp negative
''' margins, padding and borders to zero, ignore borders without a color, and subtract the effective
''' line spacing from bottom padding. GetDataHash writes those normalized values, not the raw ones,
''' to a binary stream and hashes it. SetFont and the constructor use the same defaults, Arial at
''' size 10. BottomPadding and LineSpacingPercentage both rely on the private ActualLineSpacing, so
''' the padding and line-spacing fields act together.
''' </summary>
<Serializable>
Public Class ElementStyle
    Inherits ElementBase
    Implements IElementStyle

    ''' <summary>
    ''' Each new style gets a distinct GUID as its ID. Anchor, font name and font size start at the
    ''' same values that SetFont falls back to.
    ''' </summary>
    Public Sub New()
        ID = Guid.NewGuid.ToString
        Anchor = ElementAnchor.TopLeft
        FontName = "Arial"
        FontSize = 10
    End Sub

    ''' <summary>
    ''' The getter and setter only delegate to ElementBase, so the storage stays in the base class
    ''' while the member satisfies IElementStyle.ID.
    ''' </summary>
    Public Overrides Property ID As String Implements IElementStyle.ID
        Get
            Return MyBase.ID
        End Get
        Set(value As String)
            MyBase.ID = value
        End Set
    End Property

    Public Property Anchor As ElementAnchor Implements IElementStyle.Anchor
    Public Property BackgroundColor As System.Drawing.Color Implements IElementStyle.BackgroundColor
    Public Property Margin As ElementThickness Implements IElementStyle.Margin
    Public Property Border As ElementThickness Implements IElementStyle.Border
    Public Property BorderColor As System.Drawing.Color Implements IElementStyle.BorderColor
    Public Property Padding As ElementThickness Implements IElementStyle.Padding
    Public Property FontName As String Implements IElementStyle.FontName
    ''' <summary>
    ''' The extensions treat Nothing and non-positive values alike: font size falls back to 10, and
    ''' line spacing falls back to the bottom padding.
    ''' </summary>
    Public Property FontSize As Double? Implements IElementStyle.FontSize
    Public Property LineSpacing As Double? Implements IElementStyle.LineSpacing
    Public Property FontStyle As ElementFontStyle Implements IElementStyle.FontStyle
    Public Property FontColor As System.Drawing.Color Implements IElementStyle.FontColor
    Public Property Width As Double? Implements IElementStyle.Width
    Public Property Height As Double? Implements IElementStyle.Height

    Public Property IsFooterElement As Boolean Implements IElementStyle.IsFooterElement
    Public Property IsHeaderElement As Boolean Implements IElementStyle.IsHeaderElement
    Public Property IsFirstPageOnlyElement As Boolean Implements IElementStyle.IsFirstPageOnlyElement

    ''' <summary>
    ''' The ID is not written, so two styles that differ only by ID produce the same string. Every
    ''' other value passes through the normalizing extensions, so a border of 2 with an empty
    ''' BorderColor hashes the same as no border. The write order is part of the result.
    ''' </summary>
    Public Function GetDataHash() As String Implements IElementStyle.GetDataHash
        Using ms As New IO.MemoryStream
            Using bw As New IO.BinaryWriter(ms)
                bw.Write(CInt(Anchor))
                bw.Write(BackgroundColor.ToArgb)
                bw.Write(Me.LeftMargin())
                bw.Write(Me.TopMargin())
                bw.Write(Me.RightMargin())
                bw.Write(Me.BottomMargin())
                bw.Write(Me.LeftBorder())
                bw.Write(Me.TopBorder())
                bw.Write(Me.RightBorder())
                bw.Write(Me.BottomBorder())
                bw.Write(BorderColor.ToArgb)
                bw.Write(Me.LeftPadding())
                bw.Write(Me.TopPadding())
                bw.Write(Me.RightPadding())
                bw.Write(Me.BottomPadding())

                ' Nothing, an empty name and a whitespace name are all written identically, so
                ' they hash alike.
                If String.IsNullOrWhiteSpace(FontName) Then
                    bw.Write(String.Empty)
                Else
                    bw.Write(FontName)
                End If

                ' An unset size is written as 0, so Nothing and an explicit 0 give the same hash.
                bw.Write(If(FontSize, 0R))
                bw.Write(CInt(FontStyle))
                bw.Write(FontColor.ToArgb)
                bw.Write(If(Width, 0R))
                bw.Write(If(Height, 0R))

                bw.Write(IsHeaderElement)
                bw.Write(IsFooterElement)
                bw.Write(IsFirstPageOnlyElement)

                bw.Flush()
                ' ComputeHash reads from the current position, which is at the end after writing;
                ' rewinding makes it hash every written byte.
                ms.Seek(0, IO.SeekOrigin.Begin)

                Using md5 As New System.Security.Cryptography.MD5CryptoServiceProvider
                    Return Convert.ToBase64String(md5.ComputeHash(ms))
                End Using

            End Using
        End Using
    End Function

End Class

Public Module ElementStyleExtensions

    ''' <summary>
    ''' Overwrites all four font fields even when an argument is omitted. A blank name becomes
    ''' Arial, and a missing or non-positive size becomes 10 (FontSize:=0 gives 10). An omitted
    ''' color arrives as an empty Color and becomes black. Padding is copied into a new
    ''' ElementThickness only when its bottom is positive; otherwise the existing padding is kept. A
    ''' null style is ignored.
    ''' </summary>
    <Extension()>
    Public Sub SetFont(style As IElementStyle,
                       Optional FontName As String = Nothing,
                       Optional FontSize As Double? = Nothing,
                       Optional FontStyle As ElementFontStyle = ElementFontStyle.Normal,
                       Optional FontColor As System.Drawing.Color = Nothing,
                       Optional Padding As ElementThickness = Nothing)

        If style IsNot Nothing Then
            style.FontName = If(String.IsNullOrWhiteSpace(FontName), "Arial", FontName)
            style.FontSize = If(If(FontSize, 0) > 0, FontSize.Value, 10)
            style.FontStyle = FontStyle
            style.FontColor = If(FontColor.IsEmpty, System.Drawing.Color.Black, FontColor)
            If Padding.Bottom > 0 Then
                style.Padding = New ElementThickness(Padding.Left, Padding.Top, Padding.Right, Padding.Bottom)
            End If
        End If

    End Sub

#Region "Anchor"

    ''' <summary>
    ''' True only when the enum's underlying value is positive.
    ''' </summary>
    <Extension()>
    Public Function IsAnchorDefined(ElementStyle As IElementStyle) As Boolean
        Return ElementStyle.Anchor > 0
    End Function

#End Region

#Region "Border"

    ''' <summary>
    ''' Every side helper already returns 0 when there is no border color, so this is true exactly
    ''' when the color is set and at least one side is positive.
    ''' </summary>
    <Extension()>
    Public Function IsBorderDefined(ElementStyle As IElementStyle) As Boolean
        Return IsBorderThicknessDefined(ElementStyle) AndAlso IsBorderColorDefined(ElementStyle)
    End Function

    ''' <summary>
    ''' A side counts only when BorderColor differs from Color.Empty and the side is positive. For
    ''' example, Border.Left 2 with an empty color gives 0. The other three sides follow the same
    ''' rule.
    ''' </summary>
    <Extension()>
    Public Function LeftBorder(ElementStyle As IElementStyle) As Double
        Return If(Not IsBorderColorDefined(ElementStyle) OrElse ElementStyle.Border.Left <= 0, 0, ElementStyle.Border.Left)
    End Function

    <Extension()>
    Public Function TopBorder(ElementStyle As IElementStyle) As Double
        Return If(Not IsBorderColorDefined(ElementStyle) OrElse ElementStyle.Border.Top <= 0, 0, ElementStyle.Border.Top)
    End Function

    <Extension()>
    Public Function RightBorder(ElementStyle As IElementStyle) As Double
        Return If(Not IsBorderColorDefined(ElementStyle) OrElse ElementStyle.Border.Right <= 0, 0, ElementStyle.Border.Right)
    End Function

    <Extension()>
    Public Function BottomBorder(ElementStyle As IElementStyle) As Double
        Return If(Not IsBorderColorDefined(ElementStyle) OrElse ElementStyle.Border.Bottom <= 0, 0, ElementStyle.Border.Bottom)
    End Function

    <Extension()>
    Public Function IsBorderThicknessDefined(ElementStyle As IElementStyle) As Boolean
        Return LeftBorder(ElementStyle) > 0 OrElse TopBorder(ElementStyle) > 0 OrElse RightBorder(ElementStyle) > 0 OrElse BottomBorder(ElementStyle) > 0
    End Function

    <Extension()>
    Public Function IsBorderColorDefined(ElementStyle As IElementStyle) As Boolean
        Return ElementStyle.BorderColor <> System.Drawing.Color.Empty
    End Function

#End Region

#Region "Margin"

    <Extension()>
    Public Function IsMarginDefined(ElementStyle As IElementStyle) As Boolean
        Return IsMarginThicknessDefined(ElementStyle)
    End Function

    ''' <summary>
    ''' Negative sides are reported as 0; the other margin and padding side helpers use the same
    ''' clamp.
    ''' </summary>
    <Extension()>
    Public Function LeftMargin(ElementStyle As IElementStyle) As Double
        Return If(ElementStyle.Margin.Left > 0, ElementStyle.Margin.Left, 0)
    End Function

    <Extension()>
    Public Function TopMargin(ElementStyle As IElementStyle) As Double
        Return If(ElementStyle.Margin.Top > 0, ElementStyle.Margin.Top, 0)
    End Function

    <Extension()>
    Public Function RightMargin(ElementStyle As IElementStyle) As Double
        Return If(ElementStyle.Margin.Right > 0, ElementStyle.Margin.Right, 0)
    End Function

    <Extension()>
    Public Function BottomMargin(ElementStyle As IElementStyle) As Double
        Return If(ElementStyle.Margin.Bottom > 0, ElementStyle.Margin.Bottom, 0)
    End Function

    <Extension()>
    Public Function IsMarginThicknessDefined(ElementStyle As IElementStyle) As Boolean
        Return LeftMargin(ElementStyle) > 0 OrElse TopMargin(ElementStyle) > 0 OrElse RightMargin(ElementStyle) > 0 OrElse BottomMargin(ElementStyle) > 0
    End Function

#End Region

#Region "Padding"

    <Extension()>
    Public Function IsPaddingDefined(ElementStyle As IElementStyle) As Boolean
        Return IsPaddingThicknessDefined(ElementStyle)
    End Function

    <Extension()>
    Public Function LeftPadding(ElementStyle As IElementStyle) As Double
        Return If(ElementStyle.Padding.Left > 0, ElementStyle.Padding.Left, 0)
    End Function

    <Extension()>
    Public Function TopPadding(ElementStyle As IElementStyle) As Double
        Return If(ElementStyle.Padding.Top > 0, ElementStyle.Padding.Top, 0)
    End Function

    <Extension()>
    Public Function RightPadding(ElementStyle As IElementStyle) As Double
        Return If(ElementStyle.Padding.Right > 0, ElementStyle.Padding.Right, 0)
    End Function

    ''' <summary>
    ''' Returns only the part of the bottom padding that exceeds the effective line spacing, never
    ''' below 0. With LineSpacing unset, the spacing falls back to the bottom padding itself, so
    ''' Padding.Bottom 6 gives 6 - 6 = 0. With LineSpacing 4 the same padding gives 2, and
    ''' Padding.Bottom 2 with LineSpacing 4 gives 0.
    ''' </summary>
    <Extension()>
    Public Function BottomPadding(ElementStyle As IElementStyle) As Double
        Dim PaddingBottom As Double = If(ElementStyle.Padding.Bottom > 0, ElementStyle.Padding.Bottom, 0)
        Dim LineSpacing As Double = ActualLineSpacing(ElementStyle)
        If LineSpacing > PaddingBottom Then Return 0
        Return PaddingBottom - LineSpacing
    End Function

    ''' <summary>
    ''' Uses the adjusted BottomPadding, so a style whose only padding is a bottom value with no
    ''' LineSpacing reports no padding.
    ''' </summary>
    <Extension()>
    Public Function IsPaddingThicknessDefined(ElementStyle As IElementStyle) As Boolean
        Return LeftPadding(ElementStyle) > 0 OrElse TopPadding(ElementStyle) > 0 OrElse RightPadding(ElementStyle) > 0 OrElse BottomPadding(ElementStyle) > 0
    End Function

#End Region

#Region "Font"

    ''' <summary>
    ''' Requires both a non-blank name and a positive size; a named style with FontSize Nothing is
    ''' not defined.
    ''' </summary>
    <Extension()>
    Public Function IsFontDefined(ElementStyle As IElementStyle) As Boolean
        Return Not String.IsNullOrWhiteSpace(ElementStyle.FontName) AndAlso If(ElementStyle.FontSize, 0) > 0
    End Function

    ''' <summary>
    ''' A positive LineSpacing wins; otherwise a positive bottom padding is used, else 0.
    ''' BottomPadding and LineSpacingPercentage both call this, so changing the fallback shifts
    ''' padding and spacing together.
    ''' </summary>
    <Extension()>
    Private Function ActualLineSpacing(ElementStyle As IElementStyle) As Double
        Dim BottomPadding As Double = If(ElementStyle.Padding.Bottom > 0, ElementStyle.Padding.Bottom, 0)
        Dim LineSpacing As Double = If(If(ElementStyle.LineSpacing, 0) > 0, ElementStyle.LineSpacing.Value, 0)
        If LineSpacing = 0 AndAlso BottomPadding > 0 Then
            LineSpacing = BottomPadding
        End If
        Return LineSpacing
    End Function

    ''' <summary>
    ''' Divides the effective line spacing by the font size, which falls back to 10 so the divisor
    ''' is never 0. LineSpacing 12 with FontSize 10 gives 1.2. No LineSpacing, Padding.Bottom 5 and
    ''' no size gives 0.5.
    ''' </summary>
    <Extension()>
    Friend Function LineSpacingPercentage(ElementStyle As IElementStyle) As Double
        Dim FontSize As Double = If(If(ElementStyle.FontSize, 0) > 0, ElementStyle.FontSize.Value, 10)
        Dim LineSpacing As Double = ActualLineSpacing(ElementStyle)
        Return LineSpacing / FontSize
    End Function

#End Region

End Module
