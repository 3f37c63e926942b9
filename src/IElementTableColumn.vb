''' <summary>
''' Marker type for table columns, adding no members to IElementBase.
''' </summary>
Public Interface IElementTableColumn
    Inherits IElementBase

End Interface
