''' <summary>
''' Each test uses IsAssignableFrom, so subclasses match too, and a null type gives False.
''' </summary>
Public Module MigraDocTestType

    ''' <summary>
    ''' The test takes a Type, not an object, so a caller holding an element passes
    ''' element.GetType(). It matches Chart itself or any type derived from it.
    ''' </summary>
    Public Function IsMigraDocChart(elementType As System.Type) As Boolean
        ' The match only goes one way. GetType(Chart) gives True, but a base type such as
        ' GetType(Object) gives False, because Object is not assignable to Chart.
        Return GetType(MigraDoc.DocumentObjectModel.Shapes.Charts.Chart).IsAssignableFrom(elementType)
    End Function

    Public Function IsMigraDocImage(elementType As System.Type) As Boolean
        Return GetType(MigraDoc.DocumentObjectModel.Shapes.Image).IsAssignableFrom(elementType)
    End Function

    Public Function IsMigraDocDocument(elementType As System.Type) As Boolean
        Return GetType(MigraDoc.DocumentObjectModel.Document).IsAssignableFrom(elementType)
    End Function

    ''' <summary>
    ''' The other MigraDoc types tested here all derive from DocumentObject and match this test as
    ''' well. When branching, check the specific types first.
    ''' </summary>
    Public Function IsMigraDocDocumentObject(elementType As System.Type) As Boolean
        ' For example, GetType(Paragraph) gives True here and also in IsMigraDocParagraph. A
        ' Select Case that tests DocumentObject first would therefore never reach its Paragraph
        ' branch.
        Return GetType(MigraDoc.DocumentObjectModel.DocumentObject).IsAssignableFrom(elementType)
    End Function

    Public Function IsMigraDocPageBreak(elementType As System.Type) As Boolean
        Return GetType(MigraDoc.DocumentObjectModel.PageBreak).IsAssignableFrom(elementType)
    End Function

    Public Function IsMigraDocParagraph(elementType As System.Type) As Boolean
        Return GetType(MigraDoc.DocumentObjectModel.Paragraph).IsAssignableFrom(elementType)
    End Function

    Public Function IsMigraDocFormattedText(elementType As System.Type) As Boolean
        Return GetType(MigraDoc.DocumentObjectModel.FormattedText).IsAssignableFrom(elementType)
    End Function

    Public Function IsMigraDocTable(elementType As System.Type) As Boolean
        ' Table, Row, Column and Cell each get their own test, so a caller walking a table calls
        ' the matching test on each element's type.
        Return GetType(MigraDoc.DocumentObjectModel.Tables.Table).IsAssignableFrom(elementType)
    End Function

    Public Function IsMigraDocRow(elementType As System.Type) As Boolean
        Return GetType(MigraDoc.DocumentObjectModel.Tables.Row).IsAssignableFrom(elementType)
    End Function

    Public Function IsMigraDocColumn(elementType As System.Type) As Boolean
        Return GetType(MigraDoc.DocumentObjectModel.Tables.Column).IsAssignableFrom(elementType)
    End Function

    Public Function IsMigraDocCell(elementType As System.Type) As Boolean
        ' As with the other tests, only the Type passed in is examined, never the contents of any
        ' element.
        Return GetType(MigraDoc.DocumentObjectModel.Tables.Cell).IsAssignableFrom(elementType)
    End Function

End Module
