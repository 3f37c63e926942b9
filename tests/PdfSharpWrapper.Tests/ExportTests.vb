''' <summary>
''' Builds a sample document and saves it to memory as DDL, PDF and RTF, then checks each output for
''' the expected settings and text. CreateDocument, Save and SaveAsText are shared helpers, and Save
''' rewinds its stream so readers start at the beginning. The PDF test depends on the external
''' pdftotext tool. The print test depends on a default printer that writes PDF files into a PDF
''' folder under the user profile.
''' </summary>
Public Class ExportTests

    ''' <summary>
    ''' An A4 document with a header, a footer with page X of Y, a bookmarked paragraph in a bold
    ''' Times style, a table whose second row holds a nested table, and an image page on a
    ''' landscape Letter page style of its own.
    ''' </summary>
    Friend Shared Function CreateDocument(Optional NestedRows As Integer = 2) As FlowDocument
        ' A fixed created date keeps the output the same on every run.
        Dim doc As New FlowDocument With {.CreatedDate = New Date(2026, 12, 16)}
        ' ElementThickness(40) sets all four margins to 40, so the DDL TopMargin is the 40 margin
        ' plus the 20 header height: 60.
        doc.Add(doc.CreatePageStyle(ElementPaperKind.A4, Margin:=New ElementThickness(40), HeaderHeight:=20, FooterHeight:=20))
        Dim header = doc.CreateParagraphStyle(ElementAnchor.TopCenter, IsHeaderElement:=True)
        Dim footer = doc.CreateParagraphStyle(ElementAnchor.TopRight, IsFooterElement:=True)
        Dim body = doc.CreateParagraphStyle(FontName:="Times", FontSize:=12, FontStyle:=ElementFontStyle.Bold)
        Dim table = doc.CreateTableStyle(HasBorder:=True)
        Dim column = doc.CreateColumnStyle(120)
        ' A bottom-left anchor gives VerticalAlignment = Bottom, and the yellow background appears
        ' as cell shading in the DDL.
        Dim cell As New ElementStyle With {.Anchor = ElementAnchor.BottomLeft, .BackgroundColor = Color.Yellow}
        ' The middle-center anchor becomes Left = Center for the image.
        Dim picture As New ElementStyle With {.Anchor = ElementAnchor.MiddleCenter, .Width = 200}
        doc.Add(header, footer, body, table, column, cell, picture)

        doc.Add(doc.CreateParagraph(header.ID, "Report"), doc.CreatePageNumberOfPageCountParagraph(footer.ID, "Page ", " of "))
        Dim intro = doc.CreateParagraph(body.ID, "Introduction")
        ' This ID becomes the "intro" bookmark in DDL and RTF.
        intro.ID = "intro"
        doc.Add(intro)
        Dim grid = doc.AddTable(table.ID)
        grid.AddColumn(column.ID)
        grid.AddColumn(column.ID)
        ' A span of 2 is written as MergeRight = 1.
        grid.AddRow(Nothing).AddCell(cell.ID, "Spanning cell", 2)
        Dim row = grid.AddRow(Nothing)
        row.AddCell(cell.ID, "Outer cell")
        Dim nested As New ElementTable With {.StyleID = table.ID}
        nested.AddColumn(column.ID)
        ' The number of nested rows sets the height of the frame that holds the nested table,
        ' which the frame height test measures.
        For i As Integer = 1 To NestedRows
            nested.AddRow(Nothing).AddCell(cell.ID, "Nested " & i)
        Next
        row.AddCell(cell.ID).Add(nested)
        ' Landscape Letter swaps 612 by 792 points, so the second section reads PageHeight = 612
        ' and PageWidth = 792.
        doc.NewPage(doc.CreatePageStyle(ElementPaperKind.Letter, True, New ElementThickness(30)))
        doc.Add(New ElementImagePage With {.StyleID = picture.ID, .RawData = DrawPicture()})
        Return doc
    End Function

    Friend Shared Function DrawPicture() As Byte()
        ' 40 by 30 pixels give 3600 RGB bytes once decoded, which the image extraction test
        ' checks.
        Using bitmap As New Bitmap(40, 30), canvas = Graphics.FromImage(bitmap), stream As New IO.MemoryStream
            canvas.Clear(Color.Teal)
            bitmap.Save(stream, Imaging.ImageFormat.Png)
            Return stream.ToArray
        End Using
    End Function

    Friend Shared Function Save(doc As IFlowDocument, mimeType As FlowDocumentMimeType) As IO.MemoryStream
        Dim stream As New IO.MemoryStream
        MediumHelper.Save(doc, mimeType, stream)
        ' Rewinding lets callers read from the first byte without seeking.
        stream.Position = 0
        Return stream
    End Function

    Friend Shared Function SaveAsText(doc As IFlowDocument, mimeType As FlowDocumentMimeType) As String
        ' Disposing the reader also disposes the memory stream that Save returned.
        Using reader As New IO.StreamReader(Save(doc, mimeType))
            Return reader.ReadToEnd
        End Using
    End Function

    Private Shared Function PageCount(pdf As IO.Stream) As Integer
        ' Import mode only reads the file, which is enough to count its pages.
        Return PdfSharp.Pdf.IO.PdfReader.Open(pdf, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import).PageCount
    End Function

    ''' <summary>
    ''' A caller's own element that enumerates its children straight from a list.
    ''' </summary>
    Private Class ListParagraph
        Inherits List(Of IElementBase)
        Implements IElementParagraph
        Public Property InnerText As String Implements IElementParagraph.InnerText
        Public Property ID As String Implements IElementBase.ID
        Public Property StyleID As String Implements IElementBase.StyleID
        ''' <summary>
        ''' It refuses all children, so only InnerText reaches the output, as the DDL test checks
        ''' with "Own paragraph".
        ''' </summary>
        Public Function CanAdd(Item As IElementBase) As Boolean Implements IElementBase.CanAdd
            Return False
        End Function
        Private Function AddItems(ParamArray Items() As IElementBase) As Boolean Implements IElementBase.Add
            Return False
        End Function
        Private Sub ClearItems() Implements IElementBase.Clear
        End Sub
    End Class

    <Fact>
    Public Sub SaveAsDdlWritesStylesSectionsTableAndBookmark()
        Dim doc = CreateDocument()
        doc.Add(New ListParagraph With {.InnerText = "Own paragraph"})
        Dim ddl = SaveAsText(doc, FlowDocumentMimeType.MigraDocDDL)
        Assert.Contains("Name = ""Times""", ddl)
        Assert.Contains("Bold = true", ddl)
        ' A style with no font colour leaves the colour unset instead of making the text transparent.
        Assert.DoesNotMatch("Color = 0x0\s", ddl)
        Assert.Contains("Alignment = Center", ddl)
        ' Whitespace between the shading keys may vary, so a regular expression is used here.
        Assert.Matches("Shading\s*{\s*Visible = true\s*Color = Yellow", ddl)
        Assert.Contains("\field(Bookmark)[Name = ""intro""]Introduction", ddl)
        Assert.Contains("\field(Page)", ddl)
        Assert.Contains("\field(NumPages)", ddl)
        Assert.Contains("Own paragraph", ddl)
        Assert.Contains("MergeRight = 1", ddl)
        Assert.Contains("VerticalAlignment = Bottom", ddl)
        Assert.Contains("Left = Center", ddl)
        Assert.Contains("\image(""base64:", ddl)
        ' The first section holds the content, the second one the landscape page with the image.
        Dim sections = ddl.Split({"\section"}, StringSplitOptions.None)
        ' Splitting on "\section" gives the text before the first section plus two sections, which
        ' makes three parts.
        Assert.Equal(3, sections.Length)
        Assert.Contains("TopMargin = 60", sections(1))
        Assert.Contains("\table", sections(1))
        Assert.Contains("PageHeight = 612", sections(2))
        Assert.Contains("PageWidth = 792", sections(2))
        Assert.Contains("\image", sections(2))
        Assert.DoesNotContain("\image", sections(1))
    End Sub

    <Fact>
    Public Sub SaveAsPdfRendersEveryPageAndTheText()
        Dim file = IO.Path.GetTempFileName
        Using pdf = Save(CreateDocument(), FlowDocumentMimeType.PDF), output = IO.File.Create(file)
            Dim document = PdfSharp.Pdf.IO.PdfReader.Open(pdf, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import)
            Assert.Equal(3, document.PageCount)
            ' Index 2 is the third page, the landscape image page, so it is wider than it is tall.
            Assert.True(document.Pages(2).Width.Point > document.Pages(2).Height.Point)
            ' PdfReader has read the stream, so it is rewound before it is copied to the temporary
            ' file.
            pdf.Position = 0
            pdf.CopyTo(output)
        End Using
        ' With "-" as the output, pdftotext writes the text to standard output, which is read
        ' here.
        Dim text = Process.Start(New ProcessStartInfo("pdftotext", file & " -") With {.UseShellExecute = False, .RedirectStandardOutput = True}).StandardOutput.ReadToEnd
        IO.File.Delete(file)
        For Each expected In {"Report", "Introduction", "Spanning cell", "Outer cell", "Nested 2", "Page 1 of 3"}
            Assert.Contains(expected, text)
        Next
    End Sub

    <Fact>
    Public Sub SaveAsRtfWritesTheBookmark()
        Dim rtf = SaveAsText(CreateDocument(), FlowDocumentMimeType.RTF)
        ' Any leading byte-order mark character is trimmed before the RTF header is checked.
        Assert.StartsWith("{\rtf1", rtf.TrimStart(ChrW(&HFEFF)))
        Assert.Contains("\bkmkstart intro", rtf)
        Assert.Contains("Nested 2", rtf)
    End Sub

    <Fact>
    Public Sub ExtractImageFindsThePictureOfAnImagePage()
        Using pdf = Save(CreateDocument(), FlowDocumentMimeType.PDF)
            Dim image = MediumHelper.ExtractImage(pdf, FlowDocumentMimeType.PDF, 0)
            ' The image stream comes back as stored, compressed with FlateDecode: 40 x 30 RGB pixels.
            Assert.Equal(40 * 30 * 3, PdfSharp.Pdf.Filters.Filtering.Decode(image, "/FlateDecode").Length)
            ' An index past the last image and a non-PDF type both give Nothing.
            Assert.Null(MediumHelper.ExtractImage(pdf, FlowDocumentMimeType.PDF, 5))
            Assert.Null(MediumHelper.ExtractImage(pdf, FlowDocumentMimeType.RTF, 0))
        End Using
    End Sub

    <Fact>
    Public Sub NestedTableFrameHeightGrowsWithItsRows()
        ' The invariant culture parses the frame height with a "." as the decimal point, whatever
        ' the machine's culture is.
        Dim heights = {1, 3}.Select(Function(rows) Double.Parse(Text.RegularExpressions.Regex.Match(
            SaveAsText(CreateDocument(rows), FlowDocumentMimeType.MigraDocDDL),
            "\\textframe\s*\[\s*Height = ([0-9.]+)").Groups(1).Value, Globalization.CultureInfo.InvariantCulture)).ToArray
        Assert.True(heights(0) > 0)
        ' Three rows must give more than twice the height of one row.
        Assert.True(heights(1) > heights(0) * 2)
    End Sub

    <Theory>
    <InlineData(10.0, "LineSpacingRule = Double")>
    <InlineData(5.0, "LineSpacingRule = OnePtFive")>
    <InlineData(0.0, "")>
    <InlineData(2.5, "LineSpacing = 12.5")>
    Public Sub LineSpacingPicksTheMigraDocRule(LineSpacing As Double, Expected As String)
        Dim doc As New FlowDocument
        Dim style As New ElementStyle With {.LineSpacing = LineSpacing}
        doc.Add(style, doc.CreateParagraph(style.ID, "text"))
        Dim ddl = SaveAsText(doc, FlowDocumentMimeType.MigraDocDDL)
        ' Single is MigraDoc's default rule, so the DDL names no line spacing for it.
        If Expected = "" Then Assert.DoesNotContain("LineSpacing", ddl) Else Assert.Contains(Expected, ddl)
        ' RTF must also write the text, whatever the line spacing.
        Assert.Contains("text", SaveAsText(doc, FlowDocumentMimeType.RTF))
    End Sub

    <Fact>
    Public Sub PrintSpoolsEveryPageToTheDefaultQueue()
        Dim printer = MediumHelper.GetDefaultPrinterSettings
        Assert.NotNull(printer)
        ' An empty printer name gives the default printer's settings.
        Assert.Equal(printer.PrinterName, MediumHelper.GetPrinterSettings("").PrinterName)
        Dim folder = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        IO.Directory.CreateDirectory(folder)
        Dim before = IO.Directory.GetFiles(folder)

        MediumHelper.Print(CreateDocument())

        Dim pages As Integer = 0
        Dim watch = Stopwatch.StartNew
        ' Polls every 500 ms for up to 60 seconds for a new file; files still being written fail
        ' to open and are tried again on the next pass.
        While pages = 0 AndAlso watch.Elapsed.TotalSeconds < 60
            Threading.Thread.Sleep(500)
            For Each file In IO.Directory.GetFiles(folder).Except(before)
                Try
                    Using stream = IO.File.OpenRead(file)
                        pages = PageCount(stream)
                    End Using
                Catch ex As Exception
                End Try
            Next
        End While
        ' One spooled sheet per page, so three pages.
        Assert.Equal(3, pages)
    End Sub

End Class
