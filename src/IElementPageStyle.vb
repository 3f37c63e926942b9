''' <summary>
''' Page layout element with paper kind, orientation, margins, optional header/footer heights and a
''' data hash.
''' </summary>
Public Interface IElementPageStyle
    Inherits IElementBase

    Property PaperKind As ElementPaperKind
    Property Landscape As Boolean
    Property Margin As ElementThickness

    Property HeaderHeight As Double?
    Property FooterHeight As Double?

    Function GetDataHash() As String
End Interface
