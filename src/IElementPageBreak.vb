''' <summary>
''' Marker type for page breaks, adding no members to IElementBase.
''' </summary>
Public Interface IElementPageBreak
    Inherits IElementBase

End Interface
