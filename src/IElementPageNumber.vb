''' <summary>
''' Marker type for page numbers, adding no members to IElementBase.
''' </summary>
Public Interface IElementPageNumber
    Inherits IElementBase

End Interface
