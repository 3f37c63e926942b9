' Describes an element's style: anchor, colors, margin/border/padding thicknesses, font and size,
' plus flags that place it in the header, footer or first page only.
Imports System.Drawing

Public Interface IElementStyle
    Property ID As String

    Property Anchor As ElementAnchor

    Property BackgroundColor As Color

    Property BorderColor As Color

    Property Margin As ElementThickness
    Property Border As ElementThickness
    Property Padding As ElementThickness

    Property FontName As String
    ''' <summary>
    ''' Nullable sizes let font size, line spacing, height and width stay unset.
    ''' </summary>
    Property FontSize As Double?
    Property FontStyle As ElementFontStyle
    Property FontColor As Color
    Property LineSpacing As Double?

    Property Height As Double?
    Property Width As Double?

    Property IsHeaderElement As Boolean
    Property IsFooterElement As Boolean
    Property IsFirstPageOnlyElement As Boolean

    Function GetDataHash() As String

End Interface
