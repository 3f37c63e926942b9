''' <summary>
''' Row and column spans are nullable; CellSpanCount counts an unset column span as 1.
''' </summary>
Public Interface IElementTableCell
    Inherits IElementBase

    Property RowSpan As Integer?
    Property ColumnSpan As Integer?
End Interface
