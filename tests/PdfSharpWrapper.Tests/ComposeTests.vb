''' <summary>
''' Checks which elements each kind of element may hold and how Add reports refusals. It also checks
''' that rows count their cells and column spans, that styles sort elements into header, footer and
''' content, and how Simplify merges styles and paragraphs. Each test builds its own document, so no
''' state is shared between tests.
''' </summary>
Public Class ComposeTests

    <Fact>
    Public Sub AddFollowsTheNavigationDiagram()
        Dim doc As New FlowDocument
        ' A page break before any element is dropped, but counts as added.
        Assert.True(doc.Add(New ElementPageBreak))
        Assert.Empty(doc)
        Dim table = doc.AddTable("t")
        ' Once the table is present, the page break is kept too, so the document holds the table
        ' plus these three items: 4.
        Assert.True(doc.Add(New ElementPageBreak, New ElementImagePage, New ElementStyle))
        Assert.Equal(4, doc.Count)
        ' Add returns False when any item is refused, but it still adds the ones it accepts: the
        ' document refuses the row and takes the paragraph, so the count goes from 4 to 5.
        Assert.False(doc.Add(New ElementTableRow, New ElementParagraph))
        Assert.Equal(5, doc.Count)

        Dim column = table.AddColumn("c")
        ' The cell spans two columns although the table has only one, and the row is still added.
        Dim cell = table.AddRow("r").AddCell("c", "text", 2)
        ' The refused column leaves ColumnCount at 1, the column that AddColumn added.
        Assert.False(table.Add(New ElementTableColumn))
        Assert.Equal(1, table.ColumnCount)
        Assert.Equal(1, table.RowCount)
        ' Columns hold nothing, cells take tables but not image pages, and paragraphs take fields
        ' and other paragraphs but not tables.
        Assert.False(column.Add(New ElementParagraph))
        Assert.False(cell.Add(New ElementImagePage))
        Assert.True(cell.Add(New ElementTable))
        Dim paragraph = cell.AddParagraph("p", "more")
        Assert.True(paragraph.Add(New ElementPageNumber, New ElementPageCount, New ElementCurrentDate, New ElementParagraph))
        Assert.False(paragraph.Add(New ElementTable))
        ' A page number accepts no children, and Add refuses Nothing.
        Assert.False(New ElementPageNumber().Add(New ElementParagraph))
        Assert.False(doc.Add(Nothing))

        doc.Clear()
        Assert.Empty(doc)
    End Sub

    <Fact>
    Public Sub RowsCountSpansAndCells()
        Dim row As New ElementTableRow
        ' The named ColumnSpan adds a cell with no text.
        row.AddCell("c", ColumnSpan:=3)
        row.AddCell("c", "one")
        row.Add(New ElementTableCell With {.ColumnSpan = 2})
        Assert.Equal(3, row.CellCount)
        ' The spans add up to 3 + 1 + 2 = 6 over three cells.
        Assert.Equal(6, row.CellSpanCount)
        ' These extensions accept a Nothing row: the span count is 0 and AddCell returns Nothing.
        Assert.Equal(0, CType(Nothing, IElementTableRow).CellSpanCount)
        Assert.Null(CType(Nothing, IElementTableRow).AddCell("c"))
    End Sub

    <Fact>
    Public Sub HeaderFooterAndContentSplitByStyle()
        Dim doc As New FlowDocument
        Dim header As New ElementStyle With {.IsHeaderElement = True}
        Dim firstFooter As New ElementStyle With {.IsFooterElement = True, .IsFirstPageOnlyElement = True}
        Dim footer As New ElementStyle With {.IsFooterElement = True}
        doc.Add(header, firstFooter, footer)
        Dim top = doc.CreateParagraph(header.ID, "top")
        Dim first = doc.CreateParagraph(firstFooter.ID, "first")
        Dim bottom = doc.CreateParagraph(footer.ID, "bottom")
        Dim body = doc.CreateParagraph(Nothing, "body")
        Dim other = doc.CreateParagraph("unknown", "other")
        doc.Add(top, first, bottom, body, other)

        Assert.Equal({top}, doc.GetHeaderElements())
        ' No header style is marked first-page-only, so asking for first-page headers gives
        ' nothing.
        Assert.Empty(doc.GetHeaderElements(True))
        ' With no argument both footers come back; True keeps only the first-page one and False
        ' keeps only the other.
        Assert.Equal({first, bottom}, doc.GetFooterElements())
        Assert.Equal({first}, doc.GetFooterElements(True))
        Assert.Equal({bottom}, doc.GetFooterElements(False))
        ' Elements with no style and elements with an unknown style ID both count as content.
        Assert.Equal({body, other}, doc.GetContentElements())
    End Sub

    <Fact>
    Public Sub SimplifyMergesStylesAndParagraphs()
        Dim doc As New FlowDocument
        Dim pageStyle = doc.CreatePageStyle(ElementPaperKind.A4)
        ' The two page styles are equal, so Simplify keeps only one of them.
        doc.Add(pageStyle, doc.CreatePageStyle(ElementPaperKind.A4))
        Dim kept = doc.CreateParagraphStyle(FontSize:=12)
        Dim twin = doc.CreateParagraphStyle(FontSize:=12)
        Dim unused = doc.CreateParagraphStyle(FontSize:=14)
        ' kept and twin hold the same values, and no element refers to unused.
        doc.Add(kept, twin, unused)
        Dim paragraph = doc.CreateParagraph(twin.ID, "Hello.")
        paragraph.Add(doc.CreateParagraph(Nothing, "World"), doc.CreateParagraph(twin.ID, "again"),
                      doc.CreateParagraph("other", "stays"), doc.CreateParagraph(Nothing, "last"))
        doc.Add(paragraph)

        doc.Simplify()

        ' After Simplify, twin has merged into kept, the second page style and unused are gone,
        ' and the order is kept, page style, paragraph.
        Assert.Equal(New IElementBase() {kept, pageStyle, paragraph}, doc.ToArray)
        Assert.Equal(kept.ID, paragraph.StyleID)
        ' "World", which has no style, and "again", which has twin's style, fold into the parent's
        ' text.
        Assert.Equal("Hello.  World again", paragraph.InnerText)
        ' "stays" keeps its own style and stays a child, and "last" follows it and also stays a
        ' child, although it has no style.
        Assert.Equal({"stays", "last"}, paragraph.Cast(Of IElementParagraph).Select(Function(p) p.InnerText))
    End Sub

End Class
