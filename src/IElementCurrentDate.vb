''' <summary>
''' Element contract that adds a date format string to the base element.
''' </summary>
Public Interface IElementCurrentDate
    Inherits IElementBase

    Property Format As String

End Interface
