''' <summary>
''' Extension methods that build and count the cells of a table row. AddCell returns Nothing for a
''' missing row. Otherwise it has CreateCell make an ElementTableCell with the given style, sets the
''' column span and appends the cell to the row. CreateCell leaves the cell detached. It adds a
''' paragraph with the same ID and style only when the text has non-whitespace characters.
''' CellSpanCount sums the column spans of the row's cell children and counts an unset span as 1, so
''' spans 2, unset and 3 give 6. CellCount just counts those children. Both return 0 for Nothing.
''' </summary>
Public Module ElementTableRowExtensions

    <Extension()>
    Public Function AddCell(ByVal Row As IElementTableRow,
                            ByVal StyleID As String,
                            Optional ByVal InnerText As String = Nothing,
                            Optional ByVal ColumnSpan As Integer? = Nothing) As ElementTableCell

        If Row Is Nothing Then
            Return Nothing
        End If

        Dim cell = CreateCell(Row, InnerText:=InnerText, StyleID:=StyleID)
        cell.ColumnSpan = ColumnSpan

        Row.Add(cell)

        Return cell

    End Function

    <Extension()>
    Public Function CreateCell(ByVal parentElement As IElementTableRow,
                               Optional ByVal ID As String = Nothing,
                               Optional ByVal InnerText As String = Nothing,
                               Optional ByVal StyleID As String = StyleIdentifier.DefaultCellStyleID) As IElementTableCell

        Dim cell = New ElementTableCell() With {
                .ID = ID,
                .StyleID = StyleID
            }

        If String.IsNullOrWhiteSpace(InnerText) = False Then
            cell.Add(ElementExtensions.CreateParagraph(cell, ID, InnerText, StyleID))
        End If

        Return cell
    End Function

    <Extension()>
    Public Function CellSpanCount(ByVal row As IElementTableRow) As Integer
        If row IsNot Nothing Then
            Return row.
            Where(Function(e) TypeTest.IsElementTableCell(e.GetType)).
            Select(Function(e) CType(e, IElementTableCell)).
            Sum(Function(e) If(e.ColumnSpan, 1))
        End If

        Return 0
    End Function

    <Extension()>
    Public Function CellCount(ByVal row As IElementTableRow) As Integer
        If row IsNot Nothing Then
            Return row.Where(Function(e) TypeTest.IsElementTableCell(e.GetType)).Count
        End If

        Return 0
    End Function

End Module
