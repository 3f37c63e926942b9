''' <summary>
''' Paragraph with inner text; NavigationDiagram.CanAdd decides its children, with this paragraph
''' passed as parent.
''' </summary>
<Serializable()> Public Class ElementParagraph
    Inherits ElementBase
    Implements IElementParagraph

    Public Property InnerText As String Implements IElementParagraph.InnerText

    Public Overrides Function CanAdd(Item As IElementBase) As Boolean
        Return NavigationDiagram.CanAdd(Me, Item)
    End Function
End Class
