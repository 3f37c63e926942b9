' Turns a flow document into printed pages or into a MigraDoc DDL, PDF or RTF stream, and pulls
' embedded images back out of a PDF. Every output path first wraps the document in
' MigraDocFlowDocumentConverter, used as a MigraDoc Document. Printing goes through
' RenderAsGeneric, which prepares a DocumentRenderer that a MigraDocPrintDocument then prints.
' Save copies the rewound stream built by ConvertTo. Extraction walks the PDF's pages, counts
' image XObjects and decodes the one at the requested index.
Imports System.IO
Imports MigraDoc.DocumentObjectModel
Imports MigraDoc.Rendering
Imports MigraDoc.Rendering.Printing
Imports MigraDoc.RtfRendering
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.Filters
Imports PdfSharp.Pdf.IO


Public NotInheritable Class MediumHelper


#Region "Printing"

    Public Shared Function GetPrinterSettings(ByVal PrinterName As String) As System.Drawing.Printing.PrinterSettings
        Dim printerSettings = New System.Drawing.Printing.PrinterSettings()

        If String.IsNullOrWhiteSpace(PrinterName) = False Then
            printerSettings.PrinterName = PrinterName
        End If

        Return printerSettings
    End Function

    ''' <summary>
    ''' Builds settings for each installed printer in turn and returns the first that reports itself
    ''' as default; Nothing when none does.
    ''' </summary>
    Public Shared Function GetDefaultPrinterSettings() As System.Drawing.Printing.PrinterSettings

        For Each item As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            Dim settings = GetPrinterSettings(item)
            If settings.IsDefaultPrinter Then
                Return settings
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Renders and prints a flow-document using the MigraDoc-Renderer.
    ''' </summary>
    ''' <param name="document">Flow-Document</param>
    ''' <param name="PrinterSettings">Settings including the selected printer. When left empty, the default printer is being selected.</param>
    ''' <param name="PrintController">Optional PrintController.</param>
    Public Shared Sub Print(ByVal document As IFlowDocument,
                            Optional ByVal PrinterSettings As System.Drawing.Printing.PrinterSettings = Nothing,
                            Optional ByVal PrintController As System.Drawing.Printing.PrintController = Nothing)

        Print(RenderAsGeneric(document), PrinterSettings, PrintController)

    End Sub

    Public Shared Sub Print(ByVal renderer As MigraDoc.Rendering.DocumentRenderer,
                            Optional ByVal PrinterSettings As System.Drawing.Printing.PrinterSettings = Nothing,
                            Optional ByVal PrintController As System.Drawing.Printing.PrintController = Nothing)

        ' Missing settings fall back to the default printer, which can itself be Nothing. A
        ' missing controller becomes a StandardPrintController. OriginAtMargins False puts the
        ' drawing origin at the printable page corner instead of at the margins.
        Dim printDocument As New MigraDocPrintDocument With {
            .PrinterSettings = If(PrinterSettings, GetDefaultPrinterSettings()),
            .PrintController = If(PrintController, New System.Drawing.Printing.StandardPrintController()),
            .Renderer = renderer,
            .OriginAtMargins = False
        }

        printDocument.Print()
    End Sub

#End Region

#Region "RenderAs"

    ''' <summary>
    ''' PrepareDocument runs before returning, so callers get a renderer whose layout is already
    ''' computed.
    ''' </summary>
    Protected Friend Shared Function RenderAsGeneric(ByVal document As IFlowDocument) As MigraDoc.Rendering.DocumentRenderer

        Dim doc As Document = New MigraDocFlowDocumentConverter(document)
        Dim renderer As New MigraDoc.Rendering.DocumentRenderer(doc)
        renderer.PrepareDocument()
        Return renderer

    End Function

#End Region

#Region "Export"


    ''' <summary>
    ''' Writes the chosen format into a new MemoryStream and rewinds it so callers read from the
    ''' start. Because Default and MigraDocDDL are both 0, one Case covers them; a value matching no
    ''' Case yields an empty stream.
    ''' </summary>
    Private Shared Function ConvertTo(ByVal document As IFlowDocument, ByVal mimeType As FlowDocumentMimeType) As MemoryStream

        Dim stream = New System.IO.MemoryStream()

        Select Case mimeType
            Case FlowDocumentMimeType.Default, FlowDocumentMimeType.MigraDocDDL
                Dim ddl = New MigraDoc.DocumentObjectModel.IO.DdlWriter(stream)
                ddl.WriteDocument(New MigraDocFlowDocumentConverter(document))

            Case FlowDocumentMimeType.PDF
                ' The renderer always writes Unicode text into the PDF.
                Dim pdfrenderer = New PdfDocumentRenderer()
                pdfrenderer.Document = New MigraDocFlowDocumentConverter(document)
                pdfrenderer.RenderDocument()

                ' False keeps the stream open after saving, which the final Seek and return rely
                ' on.
                pdfrenderer.PdfDocument.Save(stream, False)

            Case FlowDocumentMimeType.RTF

                ' RTF comes back as a string, so it is encoded with Encoding.Default into a
                ' scratch stream and copied over. Flush must precede the rewind, and the copy
                ' stays inside the Using blocks, because disposing the writer also closes m.
                Dim rtfrenderer = New MigraDoc.RtfRendering.RtfDocumentRenderer()

                Using m = New System.IO.MemoryStream()

                    Using w = New System.IO.StreamWriter(m, System.Text.Encoding.Default)

                        w.Write(rtfrenderer.RenderToString(New MigraDocFlowDocumentConverter(document), Nothing))
                        w.Flush()

                        m.Seek(0, SeekOrigin.Begin)
                        m.CopyTo(stream)

                    End Using
                End Using

        End Select

        stream.Seek(0, SeekOrigin.Begin)
        Return stream
    End Function


    Public Shared Sub Save(ByVal document As IFlowDocument,
                           ByVal mimeType As FlowDocumentMimeType,
                           ByVal output As System.IO.Stream)

        ' ConvertTo hands back a rewound stream, so the whole content is copied. Only the
        ' temporary stream is disposed, and output stays open at its new position.
        Using m = ConvertTo(document, mimeType)
            m.CopyTo(output)
        End Using

    End Sub


#End Region


#Region "Image-Handling"


    ''' <summary>
    ''' Only PDF is searched; other types return Nothing, as does an index past the last image
    ''' found.
    ''' </summary>
    Public Shared Function ExtractImage(ByVal stream As System.IO.Stream, ByVal mimeType As FlowDocumentMimeType, ByVal ImageIndex As Integer) As Byte()
        Select Case mimeType
            Case FlowDocumentMimeType.PDF
                Return ExtractPdfImage(stream, ImageIndex)
            Case Else
        End Select
        Return Nothing
    End Function

    Private Shared Function ExtractPdfImage(ByVal stream As System.IO.Stream, ByVal ImageIndex As Integer) As Byte()

        If stream.CanSeek Then
            stream.Seek(0, SeekOrigin.Begin)
        End If

        Dim Doc = PdfReader.Open(stream, PdfDocumentOpenMode.ReadOnly)
        Dim imageCount As Integer = 0


        ' Images are numbered across pages in page order, then in XObject dictionary order. With
        ' two images on page 1 and one on page 2, index 2 selects the page 2 image.
        For Each page In Doc.Pages

            Dim resources = page.Elements.GetDictionary("/Resources")

            If resources IsNot Nothing Then

                Dim xObjects = resources.Elements.GetDictionary("/XObject")

                If xObjects IsNot Nothing Then

                    For Each item In xObjects.Elements.Values

                        Dim reference = TryCast(item, PdfSharp.Pdf.Advanced.PdfReference)

                        If reference IsNot Nothing Then

                            Dim xObject = TryCast(reference.Value, PdfSharp.Pdf.PdfDictionary)

                            If xObject IsNot Nothing Then

                                ' Form XObjects and other subtypes do not advance the image count.
                                If xObject.Elements.GetString("/Subtype") = "/Image" Then

                                    If imageCount = ImageIndex Then
                                        Return DecodePdfImage(xObject)
                                    End If

                                    imageCount += 1

                                End If

                            End If

                        End If

                    Next

                End If

            End If

        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Applies each filter of a /Filter array in order, feeding each result into the next. A filter
    ''' that throws or returns no bytes leaves the previous bytes in place. A single filter name is
    ''' not an array, so the TryCast yields Nothing and the raw stream bytes are returned.
    ''' </summary>
    Private Shared Function DecodePdfImage(ByVal xObject As PdfSharp.Pdf.PdfDictionary) As Byte()
        Dim imageData As Byte() = Nothing

        If xObject IsNot Nothing Then

            imageData = xObject.Stream.Value
            Dim filters = TryCast(xObject.Elements("/Filter"), PdfSharp.Pdf.PdfArray)


            If filters IsNot Nothing Then
                For Each filter As PdfItem In filters.Elements
                    Dim filterName = filter.ToString()

                    Try
                        Dim decodedData = Filtering.Decode(imageData, filterName)
                        If decodedData IsNot Nothing AndAlso decodedData.Any() Then
                            imageData = decodedData
                        End If
                    Catch
                    End Try
                Next
            End If

        End If

        Return imageData
    End Function

#End Region


End Class
