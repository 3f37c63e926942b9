''' <summary>
''' Marker type for page counts, adding no members to IElementBase.
''' </summary>
Public Interface IElementPageCount
    Inherits IElementBase

End Interface
