' Defines a page break element, and the shared NavigationDiagram rule decides which children it
' may accept.
Imports System.Xml.Serialization


<Serializable>
Public Class ElementPageBreak
    Inherits ElementBase
    Implements IElementPageBreak

    Public Sub New()


    End Sub

#Region "IElementPageBreak"

    Public Overrides Function CanAdd(Item As IElementBase) As Boolean

        ' The interface cast makes the call bind by the page break interface type.
        Return NavigationDiagram.CanAdd(CType(Me, IElementPageBreak), Item)

    End Function

#End Region

End Class
