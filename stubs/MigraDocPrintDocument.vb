' Stand-in for the print document of MigraDoc's GDI build (MigraDoc.Rendering.Printing), which
' the PDFsharp-MigraDoc package served here does not ship. It spools one sheet per page of the
' prepared renderer's formatted document to the chosen printer, so a job gets the document's
' page count. It draws no page content: MigraDoc renders through PDFsharp's XGraphics, and only
' the GDI build can draw that onto a printer's System.Drawing Graphics, so the sheets are blank.
Namespace Global.MigraDoc.Rendering.Printing

    Public Class MigraDocPrintDocument
        Inherits System.Drawing.Printing.PrintDocument

        Public Property Renderer As DocumentRenderer

        Private PageNumber As Integer

        Protected Overrides Sub OnBeginPrint(e As System.Drawing.Printing.PrintEventArgs)
            MyBase.OnBeginPrint(e)
            PageNumber = 1
        End Sub

        Protected Overrides Sub OnPrintPage(e As System.Drawing.Printing.PrintPageEventArgs)
            MyBase.OnPrintPage(e)
            e.HasMorePages = PageNumber < Renderer.FormattedDocument.PageCount
            PageNumber += 1
        End Sub

    End Class

End Namespace
