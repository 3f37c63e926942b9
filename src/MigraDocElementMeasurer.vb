''' <summary>
''' Measures an element by laying it out with MigraDoc the way the document itself would: alone
''' in a flow document with the same page style, styles and created date.
''' </summary>
Public Class MigraDocElementMeasurer

    Private ReadOnly CreatedDate As DateTime?
    Private ReadOnly PageStyle As IElementPageStyle
    Private ReadOnly Styles As IEnumerable(Of IElementStyle)
    Private ReadOnly Element As IElementBase

    Public Sub New(CreatedDate As DateTime?, PageStyle As IElementPageStyle, styles As IEnumerable(Of IElementStyle), element As IElementBase)
        Me.CreatedDate = CreatedDate
        Me.PageStyle = PageStyle
        Me.Styles = styles
        Me.Element = element
    End Sub

    ''' <summary>
    ''' The size in points of what was laid out: the widest content area, and the heights of all
    ''' content areas on every page added up.
    ''' </summary>
    Public Function GetClientBounds() As ElementSize
        Dim document As New FlowDocument With {.CreatedDate = CreatedDate}
        document.Add(PageStyle)
        If Styles IsNot Nothing Then document.Add(Styles.OfType(Of IElementBase).ToArray())
        document.Add(Element)

        Dim renderer As New MigraDoc.Rendering.DocumentRenderer(New MigraDocFlowDocumentConverter(document))
        renderer.PrepareDocument()

        Dim size As New ElementSize(0)
        For page As Integer = 1 To renderer.FormattedDocument.PageCount
            For Each info In renderer.GetRenderInfoFromPage(page)
                size.Width = Math.Max(size.Width, info.LayoutInfo.ContentArea.Width.Point)
                size.Height += info.LayoutInfo.ContentArea.Height.Point
            Next
        Next
        Return size
    End Function

End Class
