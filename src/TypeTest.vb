''' <summary>
''' Type predicates that classify elements by the interfaces their runtime types implement;
''' ElementTableRowExtensions passes e.GetType to IsElementTableCell to pick cells out of a row.
''' Most predicates test one interface with IsAssignableFrom, so a type passes when it is or
''' implements that interface. IsStyle accepts either style interface, and IsElement is its
''' negation, so any non-style type counts as an element, even one implementing no element
''' interface. The checks are independent, so one type can satisfy several. IsElementImage tests
''' IElementImagePage. For Nothing, IsAssignableFrom returns False, so IsElement returns True.
''' </summary>
Public Module TypeTest

    Public Function IsElementStyle(ByVal elementType As Type) As Boolean
        Return GetType(IElementStyle).IsAssignableFrom(elementType)
    End Function
    Public Function IsElementPageStyle(ByVal elementType As Type) As Boolean
        Return GetType(IElementPageStyle).IsAssignableFrom(elementType)
    End Function
    Public Function IsStyle(ByVal elementType As Type) As Boolean
        Return IsElementStyle(elementType) OrElse IsElementPageStyle(elementType)
    End Function

    Public Function IsElement(ByVal elementType As Type) As Boolean
        Return IsStyle(elementType) = False
    End Function
    Public Function IsElementPageBreak(ByVal elementType As Type) As Boolean
        Return GetType(IElementPageBreak).IsAssignableFrom(elementType)
    End Function

    Public Function IsElementParagraph(ByVal elementType As Type) As Boolean
        Return GetType(IElementParagraph).IsAssignableFrom(elementType)
    End Function

    Public Function IsElementTable(ByVal elementType As Type) As Boolean
        Return GetType(IElementTable).IsAssignableFrom(elementType)
    End Function
    Public Function IsElementTableRow(ByVal elementType As Type) As Boolean
        Return GetType(IElementTableRow).IsAssignableFrom(elementType)
    End Function
    Public Function IsElementTableColumn(ByVal elementType As Type) As Boolean
        Return GetType(IElementTableColumn).IsAssignableFrom(elementType)
    End Function

    Public Function IsElementTableCell(ByVal elementType As Type) As Boolean
        Return GetType(IElementTableCell).IsAssignableFrom(elementType)
    End Function

    Public Function IsElementImage(ByVal elementType As Type) As Boolean
        Return GetType(IElementImagePage).IsAssignableFrom(elementType)
    End Function

    Public Function IsElementPageNumber(ByVal elementType As Type) As Boolean
        Return GetType(IElementPageNumber).IsAssignableFrom(elementType)
    End Function

    Public Function IsElementPageCount(ByVal elementType As Type) As Boolean
        Return GetType(IElementPageCount).IsAssignableFrom(elementType)
    End Function

    Public Function IsElementCurrentDate(ByVal elementType As Type) As Boolean
        Return GetType(IElementCurrentDate).IsAssignableFrom(elementType)
    End Function

End Module
