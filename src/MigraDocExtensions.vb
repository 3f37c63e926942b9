''' <summary>
''' Turns the wrapper's values and System.Drawing values into their MigraDoc counterparts.
''' </summary>
Public Module MigraDocExtensions

    ''' <summary>
    ''' Tabloid and Standard11x17 share MigraDoc's 11 by 17 inch format. Kinds MigraDoc has no
    ''' format for give Letter; the converter sets the page size itself anyway.
    ''' </summary>
    <Extension()>
    Public Function ToMigraDocPageFormat(PaperKind As ElementPaperKind) As MigraDoc.DocumentObjectModel.PageFormat
        Select Case PaperKind
            Case ElementPaperKind.Legal : Return MigraDoc.DocumentObjectModel.PageFormat.Legal
            Case ElementPaperKind.Ledger : Return MigraDoc.DocumentObjectModel.PageFormat.Ledger
            Case ElementPaperKind.Tabloid, ElementPaperKind.Standard11x17 : Return MigraDoc.DocumentObjectModel.PageFormat.P11x17
            Case ElementPaperKind.A2 : Return MigraDoc.DocumentObjectModel.PageFormat.A2
            Case ElementPaperKind.A3 : Return MigraDoc.DocumentObjectModel.PageFormat.A3
            Case ElementPaperKind.A4 : Return MigraDoc.DocumentObjectModel.PageFormat.A4
            Case ElementPaperKind.A5 : Return MigraDoc.DocumentObjectModel.PageFormat.A5
            Case ElementPaperKind.A6 : Return MigraDoc.DocumentObjectModel.PageFormat.A6
            Case Else : Return MigraDoc.DocumentObjectModel.PageFormat.Letter
        End Select
    End Function

    <Extension()>
    Public Function ToMigraDocParagraphAlignment(Anchor As ElementAnchor) As MigraDoc.DocumentObjectModel.ParagraphAlignment
        If Anchor.IsLeftAligned Then Return MigraDoc.DocumentObjectModel.ParagraphAlignment.Left
        If Anchor.IsRightAligned Then Return MigraDoc.DocumentObjectModel.ParagraphAlignment.Right
        Return MigraDoc.DocumentObjectModel.ParagraphAlignment.Center
    End Function

    <Extension()>
    Public Function ToMigraDocVerticalAlignment(Anchor As ElementAnchor) As MigraDoc.DocumentObjectModel.Tables.VerticalAlignment
        If Anchor.IsTopAligned Then Return MigraDoc.DocumentObjectModel.Tables.VerticalAlignment.Top
        If Anchor.IsBottomAligned Then Return MigraDoc.DocumentObjectModel.Tables.VerticalAlignment.Bottom
        Return MigraDoc.DocumentObjectModel.Tables.VerticalAlignment.Center
    End Function

    <Extension()>
    Public Function ToMigraDocLeftPosition(Anchor As ElementAnchor) As MigraDoc.DocumentObjectModel.Shapes.LeftPosition
        If Anchor.IsLeftAligned Then Return MigraDoc.DocumentObjectModel.Shapes.ShapePosition.Left
        If Anchor.IsRightAligned Then Return MigraDoc.DocumentObjectModel.Shapes.ShapePosition.Right
        Return MigraDoc.DocumentObjectModel.Shapes.ShapePosition.Center
    End Function

    <Extension()>
    Public Function ToMigraDocTopPosition(Anchor As ElementAnchor) As MigraDoc.DocumentObjectModel.Shapes.TopPosition
        If Anchor.IsTopAligned Then Return MigraDoc.DocumentObjectModel.Shapes.ShapePosition.Top
        If Anchor.IsBottomAligned Then Return MigraDoc.DocumentObjectModel.Shapes.ShapePosition.Bottom
        Return MigraDoc.DocumentObjectModel.Shapes.ShapePosition.Center
    End Function

    ''' <summary>
    ''' Color.Empty stays empty, so a border given it has no colour.
    ''' </summary>
    <Extension()>
    Public Function ToMigraDocColor(Source As System.Drawing.Color) As MigraDoc.DocumentObjectModel.Color
        If Source.IsEmpty Then Return MigraDoc.DocumentObjectModel.Color.Empty
        Return MigraDoc.DocumentObjectModel.Color.FromArgb(Source.A, Source.R, Source.G, Source.B)
    End Function

    ''' <summary>
    ''' Keeps the family the font was asked for. Mono's Font.Name reports the family it substituted,
    ''' the requested one is in OriginalFontName.
    ''' </summary>
    <Extension()>
    Public Function ToMigraDocFont(Source As System.Drawing.Font) As MigraDoc.DocumentObjectModel.Font
        Dim FontName As String = If(String.IsNullOrEmpty(Source.OriginalFontName), Source.Name, Source.OriginalFontName)
        Return New MigraDoc.DocumentObjectModel.Font(FontName, New MigraDoc.DocumentObjectModel.Unit(Source.SizeInPoints)) With {
            .Bold = Source.Bold,
            .Italic = Source.Italic,
            .Underline = If(Source.Underline, MigraDoc.DocumentObjectModel.Underline.Single, MigraDoc.DocumentObjectModel.Underline.None)
        }
    End Function

    ''' <summary>
    ''' A fully transparent colour, which an unset FontColor becomes, leaves the font colour unset,
    ''' so the text stays visible.
    ''' </summary>
    <Extension()>
    Public Function ToMigraDocFont(Source As System.Drawing.Font, FontColor As System.Drawing.Color) As MigraDoc.DocumentObjectModel.Font
        Dim Result = Source.ToMigraDocFont()
        If FontColor.A > 0 Then Result.Color = FontColor.ToMigraDocColor()
        Return Result
    End Function

End Module
