''' <summary>
''' Composes one document with every kind of element, simplifies it, saves it as DDL, PDF and RTF
''' into the folder given as the first argument, extracts its image and prints it.
''' </summary>
Module Program

    ''' <summary>
    ''' Falls back to "." (the current working directory) when no argument is given, and
    ''' CreateDirectory leaves an existing folder as it is.
    ''' </summary>
    Sub Main(args As String())
        Dim folder As String = If(args.Length > 0, args(0), ".")
        IO.Directory.CreateDirectory(folder)

        Dim doc As New FlowDocument With {.CreatedDate = Date.Now}
        ' A4 page style with a uniform thickness of 40; it is added before any content.
        doc.Add(doc.CreatePageStyle(ElementPaperKind.A4, False, New ElementThickness(40), 30, 30))

        ' The header and footer styles differ from the body style only in their flags, anchor and
        ' font, so each paragraph's role comes from the style ID it names.
        Dim header = doc.CreateParagraphStyle(ElementAnchor.TopCenter, IsHeaderElement:=True, FontStyle:=ElementFontStyle.Bold)
        Dim footer = doc.CreateParagraphStyle(ElementAnchor.BottomRight, IsFooterElement:=True, FontSize:=8)
        Dim body = doc.CreateParagraphStyle(FontName:=ElementFontName.Times, FontSize:=11)
        Dim table = doc.CreateTableStyle(HasBorder:=True)
        Dim row = doc.CreateRowStyle(Height:=18)
        Dim column = doc.CreateColumnStyle(Width:=150)
        Dim cell = doc.CreateCellStyle(ElementAnchor.MiddleLeft)
        cell.SetFont(FontStyle:=ElementFontStyle.Italic, FontColor:=Color.DarkBlue)
        Dim picture = doc.CreateCellStyle(ElementAnchor.MiddleCenter)
        picture.Width = 300
        ' Elements refer to styles only by ID, so all styles are created and added here before any
        ' paragraph or table uses them.
        doc.Add(header, footer, body, table, row, column, cell, picture)

        doc.Add(doc.CreateParagraph(header.ID, "Example report"))
        ' The two strings are the text placed before the page number and before the page count.
        doc.Add(doc.CreatePageNumberOfPageCountParagraph(footer.ID, "Page ", " of "))
        Dim intro = doc.CreateParagraph(body.ID, "This report was composed with the library.")
        intro.ID = "intro"
        ' The inner paragraph is a child of intro, not of the document, so the Simplify call below
        ' has something to merge.
        intro.Add(doc.CreateParagraph(body.ID, "Simplify merges this nested paragraph into it."))
        doc.Add(intro, doc.CreateCurrentDateParagraph(body.ID, "yyyy-MM-dd"))

        ' AddTable returns a table already in the document, whereas nested below is built on its
        ' own and attached through a cell.
        Dim grid = doc.AddTable(table.ID)
        For i As Integer = 1 To 3
            grid.AddColumn(column.ID)
        Next
        ' There are three columns, so a span of 3 makes this cell cover the full width of the row.
        grid.AddRow(row.ID).AddCell(cell.ID, "A cell that spans all three columns", 3)
        Dim cells = grid.AddRow(row.ID)
        cells.AddCell(cell.ID, "Left")
        Dim nested As New ElementTable With {.StyleID = table.ID}
        nested.AddColumn(column.ID)
        nested.AddRow(row.ID).AddCell(cell.ID, "Nested, first row")
        nested.AddRow(row.ID).AddCell(cell.ID, "Nested, second row")
        ' AddCell without text returns an empty cell, and the nested table becomes its only
        ' content.
        cells.AddCell(cell.ID).Add(nested)
        cells.AddCell(cell.ID, "Right")

        doc.Add(New ElementPageBreak, doc.CreateParagraph(body.ID, "The second page."))
        ' The second page switches to Letter with True where the first page passed False, so the
        ' image page is laid out under a different page style.
        doc.NewPage(doc.CreatePageStyle(ElementPaperKind.Letter, True, New ElementThickness(40)))
        doc.Add(New ElementImagePage With {.StyleID = picture.ID, .RawData = DrawPicture()})
        ' Simplify runs once after all content is added, so all three saved formats and the
        ' printout get the same simplified tree.
        doc.Simplify()

        For Each kind In {FlowDocumentMimeType.MigraDocDDL, FlowDocumentMimeType.PDF, FlowDocumentMimeType.RTF}
            ' DDL gets the extension "mdddl", and every other kind uses its lower-cased enum name,
            ' so PDF gives "example.pdf", which is the file reopened below.
            Dim path As String = IO.Path.Combine(folder, "example." & If(kind = FlowDocumentMimeType.MigraDocDDL, "mdddl", kind.ToString.ToLower))
            Using file = IO.File.Create(path)
                MediumHelper.Save(doc, kind, file)
            End Using
            Console.WriteLine("Wrote " & path)
        Next

        Using pdf = IO.File.OpenRead(IO.Path.Combine(folder, "example.pdf"))
            ' Index 0 is the first image, and the bitmap from DrawPicture is the only image in the
            ' document.
            Console.WriteLine("The PDF's first image has " & MediumHelper.ExtractImage(pdf, FlowDocumentMimeType.PDF, 0).Length & " bytes")
        End Using

        ' The printer is checked for Nothing before Print is called, so a machine without a
        ' default printer still finishes normally.
        Dim printer = MediumHelper.GetDefaultPrinterSettings()
        If printer Is Nothing Then
            Console.WriteLine("No default printer is installed, so nothing was printed")
        Else
            MediumHelper.Print(doc, printer)
            Console.WriteLine("Printed to " & printer.PrinterName)
        End If
    End Sub

    ''' <summary>
    ''' Draws a 120 by 80 PNG, a light steel blue background with an orange ellipse inset 20 across
    ''' and 10 down, and returns its bytes.
    ''' </summary>
    Private Function DrawPicture() As Byte()
        Using bitmap As New Bitmap(120, 80), canvas = Graphics.FromImage(bitmap), stream As New IO.MemoryStream
            canvas.Clear(Color.LightSteelBlue)
            canvas.FillEllipse(Brushes.DarkOrange, 20, 10, 80, 60)
            bitmap.Save(stream, Imaging.ImageFormat.Png)
            ' The bytes are copied out before Using disposes the stream.
            Return stream.ToArray()
        End Using
    End Function

End Module
