''' <summary>
''' Marker type for tables, adding no members to IElementBase.
''' </summary>
Public Interface IElementTable
    Inherits IElementBase

End Interface
