''' <summary>
''' Holds the nesting rules of the element tree, with one CanAdd overload per parent element type
''' saying which child element types it accepts. A document takes body content, styles and page
''' styles. A table takes rows, and columns only until its first row. A row takes cells, a cell
''' takes paragraphs and tables, and a paragraph takes paragraphs and page number, page count and
''' current date fields. Columns, page breaks and the field elements accept no children. The
''' overload is picked by the compile-time type of the parent.
''' </summary>
Public NotInheritable Class NavigationDiagram
#Region " Header "
    Public Sub New()
    End Sub
#End Region

#Region " Methods "

    ''' <summary>
    ''' The content types a document body holds, which CanAddToDocument extends. element.GetType
    ''' throws on Nothing, so callers must check for Nothing first.
    ''' </summary>
    Private Shared Function CanAddToSection(ByVal element As IElementBase) As Boolean
        Return TypeTest.IsElementTable(element.GetType) OrElse
            TypeTest.IsElementParagraph(element.GetType) OrElse
            TypeTest.IsElementPageBreak(element.GetType) OrElse
            TypeTest.IsElementImage(element.GetType)
    End Function

    Private Shared Function CanAddToDocument(ByVal element As IElementBase) As Boolean
        Return CanAddToSection(element) OrElse
            TypeTest.IsElementStyle(element.GetType) OrElse
            TypeTest.IsElementPageStyle(element.GetType)
    End Function

    ''' <summary>
    ''' AndAlso short-circuits, so a Nothing parent or element returns False before CanAddToDocument
    ''' reads the element's type.
    ''' </summary>
    Public Shared Function CanAdd(ByVal parentElement As IFlowDocument, ByVal element As IElementBase) As Boolean
        Return ((parentElement IsNot Nothing) AndAlso (element IsNot Nothing)) AndAlso
            (CanAddToDocument(element))
    End Function

    ''' <summary>
    ''' A table with two columns and one row rejects a third column but still accepts another row,
    ''' so all columns have to be added before any row.
    ''' </summary>
    Public Shared Function CanAdd(ByVal parentElement As IElementTable, ByVal element As IElementBase) As Boolean
        Return ((parentElement IsNot Nothing) AndAlso (element IsNot Nothing)) AndAlso
            ((TypeTest.IsElementTableColumn(element.GetType) AndAlso
              Not parentElement.Any(Function(m) TypeTest.IsElementTableRow(m.GetType))) OrElse
             TypeTest.IsElementTableRow(element.GetType))
    End Function

    Public Shared Function CanAdd(ByVal parentElement As IElementTableRow, ByVal element As IElementBase) As Boolean
        Return ((parentElement IsNot Nothing) AndAlso (element IsNot Nothing)) AndAlso
            (TypeTest.IsElementTableCell(element.GetType))
    End Function

    ''' <summary>
    ''' Columns are leaves, so even a non-Nothing element is refused.
    ''' </summary>
    Public Shared Function CanAdd(ByVal parentElement As IElementTableColumn, ByVal element As IElementBase) As Boolean
        Return False
    End Function

    Public Shared Function CanAdd(ByVal parentElement As IElementTableCell, ByVal element As IElementBase) As Boolean
        Return ((parentElement IsNot Nothing) AndAlso (element IsNot Nothing)) AndAlso
            (TypeTest.IsElementParagraph(element.GetType) OrElse
             TypeTest.IsElementTable(element.GetType))
    End Function

    ''' <summary>
    ''' Nested paragraphs are accepted, but tables and images are not.
    ''' </summary>
    Public Shared Function CanAdd(ByVal parentElement As IElementParagraph, ByVal element As IElementBase) As Boolean
        Return ((parentElement IsNot Nothing) AndAlso (element IsNot Nothing)) AndAlso
            (TypeTest.IsElementParagraph(element.GetType) OrElse
             TypeTest.IsElementPageNumber(element.GetType) OrElse
             TypeTest.IsElementPageCount(element.GetType) OrElse
             TypeTest.IsElementCurrentDate(element.GetType))
    End Function

    Public Shared Function CanAdd(ByVal Source As IElementPageBreak, ByVal Item As IElementBase) As Boolean
        Return False
    End Function

    Public Shared Function CanAdd(ByVal Source As IElementPageNumber, ByVal Item As IElementBase) As Boolean
        Return False
    End Function

    Public Shared Function CanAdd(ByVal Source As IElementPageCount, ByVal Item As IElementBase) As Boolean
        Return False
    End Function

    Public Shared Function CanAdd(ByVal Source As IElementCurrentDate, ByVal Item As IElementBase) As Boolean
        Return False
    End Function

#End Region

End Class
