' Defines an element standing for the document's page count, and NavigationDiagram decides which
' children it may accept.
Imports System.Xml.Serialization

<Serializable>
Public Class ElementPageCount
    Inherits ElementBase
    Implements IElementPageCount

    Public Sub New()


    End Sub

#Region "IElementPageCount"

    Public Overrides Function CanAdd(Item As IElementBase) As Boolean

        ' The interface cast makes the call bind by the page count interface type.
        Return NavigationDiagram.CanAdd(CType(Me, IElementPageCount), Item)

    End Function

#End Region

End Class
