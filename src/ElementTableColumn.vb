 
''' <summary>
''' A table column element that starts with the default column style and lets NavigationDiagram
''' decide what it accepts.
''' </summary>
<Serializable>
Public Class ElementTableColumn
    Inherits ElementBase
    Implements IElementTableColumn

    Public Sub New()
        StyleID = StyleIdentifier.DefaultColumnStyleID
    End Sub

    Public Overrides Function CanAdd(Item As IElementBase) As Boolean Implements IElementTableColumn.CanAdd
        Return NavigationDiagram.CanAdd(Me, Item)
    End Function

End Class
