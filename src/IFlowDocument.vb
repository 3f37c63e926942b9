''' <summary>
''' Top-level element container with optional creation date plus add, clear and simplify operations.
''' </summary>
Public Interface IFlowDocument
    Inherits IEnumerable(Of IElementBase)

    Property CreatedDate As Date?

    Function CanAdd(ByVal Element As IElementBase) As Boolean

    Function Add(ParamArray Elements() As IElementBase) As Boolean

    Sub Clear()

    Sub Simplify()

End Interface
