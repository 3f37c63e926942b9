' Defines an element that holds an image page as raw bytes. It does not override CanAdd, so the
' base rule applies.
Imports System.Xml.Serialization

<Serializable>
Public Class ElementImagePage
    Inherits ElementBase
    Implements IElementImagePage

    Public Sub New()


    End Sub

#Region "IElementImagePage"

    Public Property RawData As Byte() Implements IElementImagePage.RawData

#End Region

End Class
