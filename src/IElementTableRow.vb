''' <summary>
''' Marker type for table rows, adding no members to IElementBase.
''' </summary>
Public Interface IElementTableRow
    Inherits IElementBase

End Interface
