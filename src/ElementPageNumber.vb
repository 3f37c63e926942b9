' Page-number element whose accepted children are decided by NavigationDiagram.CanAdd.
Imports System.Xml.Serialization

<Serializable>
Public Class ElementPageNumber
    Inherits ElementBase
    Implements IElementPageNumber

    Public Sub New()


    End Sub

#Region "IElementPageNumber"

    Public Overrides Function CanAdd(Item As IElementBase) As Boolean

        ' The cast selects the page-number overload of CanAdd.
        Return NavigationDiagram.CanAdd(CType(Me, IElementPageNumber), Item)

    End Function

#End Region

End Class
