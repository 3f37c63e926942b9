''' <summary>
''' An element whose content is a single inner text string.
''' </summary>
Public Interface IElementParagraph
    Inherits IElementBase

    Property InnerText As String

End Interface
