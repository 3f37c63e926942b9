''' <summary>
''' A tree node with ID, style ID, enumerable children and child add/clear operations.
''' </summary>
Public Interface IElementBase
    Inherits IEnumerable(Of IElementBase)

    Property ID As String
    Property StyleID As String

    Function CanAdd(Item As IElementBase) As Boolean

    Function Add(ParamArray Items() As IElementBase) As Boolean

    Sub Clear()

End Interface
