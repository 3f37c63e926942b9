' Represents an element that stores a date format string and decides whether it accepts a child
' through the shared NavigationDiagram rule.
Imports System.Xml.Serialization

<Serializable>
Public Class ElementCurrentDate
    Inherits ElementBase
    Implements IElementCurrentDate

    Public Sub New()


    End Sub

#Region "IElementCurrentDate"

    Public Property Format As String Implements IElementCurrentDate.Format

    Public Overrides Function CanAdd(Item As IElementBase) As Boolean

        ' Casting to the interface makes the call bind by the interface type rather than by this
        ' class type.
        Return NavigationDiagram.CanAdd(CType(Me, IElementCurrentDate), Item)

    End Function

#End Region

End Class
