' Extension methods on IFlowDocument that build style elements, create content elements and query
' the document's element list. The style factories return ElementPageStyle and ElementStyle
' objects without adding them. The table and row style factories read their width from the last
' page style already in the document, so a page style must be added before they are called. Of the
' element factories, only AddTable and NewPage append to the document. The query methods sort the
' document's elements into styles, header, footer and content by matching each element's StyleID
' against the IDs of style elements flagged as header or footer.
Imports System.Runtime.CompilerServices
Imports MigraDoc.DocumentObjectModel

Public Module FlowDocumentExtensions

#Region "Element Styles"

  <Extension>
  Public Function CreateDefaultPageStyle(flowDocument As IFlowDocument) As ElementPageStyle

    ' Unlike a bare CreatePageStyle call, whose Margin defaults to Nothing, the default page gets
    ' a margin built from ElementThickness(18).
    Return flowDocument.CreatePageStyle(ElementPaperKind.Letter, False, New ElementThickness(18))

  End Function

  ''' <summary>
  ''' Create and return a new ElementPageStyle with default values.
  ''' </summary>
  <Extension>
  Public Function CreatePageStyle(flowDocument As IFlowDocument,
                                  Optional PaperKind As ElementPaperKind = ElementPaperKind.Letter,
                                  Optional Landscape As Boolean = False,
                                  Optional Margin As ElementThickness = Nothing,
                                  Optional HeaderHeight As Double? = Nothing,
                                  Optional FooterHeight As Double? = Nothing) As ElementPageStyle

    ' The style is not added to the document. The caller must Add it, and only then does
    ' CurrentPageStyle return it. Header and footer heights stay Nothing when they are omitted.
    Dim style = New ElementPageStyle

    With style
      .PaperKind = PaperKind
      .Landscape = Landscape
      .Margin = Margin
      .HeaderHeight = HeaderHeight
      .FooterHeight = FooterHeight
    End With

    Return style

  End Function

  <Extension()>
  Public Function CreateDefaultTableStyle(flowDocument As IFlowDocument) As ElementStyle

    Return flowDocument.CreateTableStyle()

  End Function

  <Extension>
  Public Function CreateTableStyle(flowDocument As IFlowDocument,
                                   Optional Anchor As ElementAnchor = ElementAnchor.TopCenter,
                                   Optional IsHeaderElement As Boolean = False,
                                   Optional IsFooterElement As Boolean = False,
                                   Optional IsFirstPageOnlyElement As Boolean = False,
                                   Optional ClientAreaWidth As Double? = Nothing,
                                   Optional HasBorder As Boolean = False) As ElementStyle

    Dim style As New ElementStyle

    With style
      ' An explicit ClientAreaWidth wins. Otherwise the width comes from the last page style in
      ' the document; for example, after NewPage with a landscape style, later tables take that
      ' style's client width. If no page style has been added, CurrentPageStyle returns Nothing
      ' and this member access throws.
      .Width = If(ClientAreaWidth, CurrentPageStyle(flowDocument).ClientAreaWidth)

      .Anchor = Anchor

      .IsHeaderElement = IsHeaderElement
      .IsFooterElement = IsFooterElement
      .IsFirstPageOnlyElement = IsFirstPageOnlyElement
    End With

    ' Border and BorderColor are only set when a border is requested; otherwise they keep
    ' ElementStyle's defaults.
    If HasBorder Then

      With style
        .Border = New ElementThickness(0.25)
        .BorderColor = System.Drawing.Color.Black
      End With

    End If

    Return style

  End Function

  <Extension()>
  Public Function CreateDefaultRowStyle(flowDocument As IFlowDocument) As ElementStyle

    Return flowDocument.CreateRowStyle()

  End Function

  <Extension>
  Public Function CreateRowStyle(flowDocument As IFlowDocument,
                                 Optional Height As Double? = Nothing,
                                 Optional IsHeaderElement As Boolean = False) As ElementStyle

    Dim style As New ElementStyle

    With style
      ' Rows always take the current page style's client width, with no override parameter. The
      ' same precondition as CreateTableStyle applies: a page style must already be in the
      ' document.
      .Width = CurrentPageStyle(flowDocument).ClientAreaWidth
      .Height = Height
      .IsHeaderElement = IsHeaderElement
    End With

    Return style

  End Function

  <Extension()>
  Public Function CreateDefaultColumnStyle(flowDocument As IFlowDocument) As ElementStyle

    Return flowDocument.CreateColumnStyle()

  End Function

  <Extension>
  Public Function CreateColumnStyle(flowDocument As IFlowDocument,
                                    Optional Width As Double? = Nothing) As ElementStyle

    Dim style As New ElementStyle

    With style
      ' A Nothing width is passed through unchanged.
      .Width = Width
    End With

    Return style

  End Function

  <Extension()>
  Public Function CreateDefaultCellStyle(flowDocument As IFlowDocument) As ElementStyle

    Return flowDocument.CreateCellStyle()

  End Function

  <Extension>
  Public Function CreateCellStyle(flowDocument As IFlowDocument,
                                  Optional Anchor As ElementAnchor = ElementAnchor.TopLeft) As ElementStyle

    Dim style As New ElementStyle

    With style
      ' Cells and paragraphs default to TopLeft, while tables default to TopCenter.
      .Anchor = Anchor
    End With

    Return style

  End Function

  <Extension()>
  Public Function CreateDefaultParagraphStyle(flowDocument As IFlowDocument) As ElementStyle

    Return flowDocument.CreateParagraphStyle()

  End Function

  <Extension>
  Public Function CreateParagraphStyle(flowDocument As IFlowDocument,
                                       Optional Anchor As ElementAnchor = ElementAnchor.TopLeft,
                                       Optional IsHeaderElement As Boolean = False,
                                       Optional IsFooterElement As Boolean = False,
                                       Optional IsFirstPageOnlyElement As Boolean = False,
                                       Optional FontName As String = Nothing,
                                       Optional FontSize As Double? = Nothing,
                                       Optional FontStyle As ElementFontStyle = ElementFontStyle.Normal,
                                       Optional FontColor As System.Drawing.Color = Nothing,
                                       Optional Padding As ElementThickness = Nothing) As ElementStyle

    Dim style As New ElementStyle

    With style
      .Anchor = Anchor
      ' SetFont receives Nothing for any font argument that was not supplied, and it also takes
      ' the padding. An omitted FontColor arrives as the default (empty) Color value.
      .SetFont(FontName, FontSize, FontStyle, FontColor, Padding)
      .IsHeaderElement = IsHeaderElement
      .IsFooterElement = IsFooterElement
      .IsFirstPageOnlyElement = IsFirstPageOnlyElement
    End With

    Return style

  End Function

#End Region

#Region "Element Factories"

  <Extension>
  Public Function AddTable(flowDocument As IFlowDocument, StyleID As String) As ElementTable

    ' A missing document gives Nothing. Without this check, CreateTable would still succeed but
    ' the Add below would fail.
    If flowDocument Is Nothing Then Return Nothing

    Dim item = flowDocument.CreateTable(StyleID)

    ' Unlike the Create methods, this one appends the new table to the document before returning
    ' it.
    flowDocument.Add(item)

    Return item

  End Function

  <Extension>
  Public Function CreateTable(flowDocument As IFlowDocument, StyleID As String) As ElementTable

    ' The document argument is not used by this or the other plain Create factories; it only lets
    ' them be called as extensions.
    Return New ElementTable With {.StyleID = StyleID}

  End Function

  <Extension>
  Public Function CreateRow(flowDocument As IFlowDocument, StyleID As String) As ElementTableRow

    Return New ElementTableRow With {.StyleID = StyleID}

  End Function

  <Extension>
  Public Function CreateColumn(flowDocument As IFlowDocument, StyleID As String) As ElementTableColumn

    Return New ElementTableColumn With {.StyleID = StyleID}

  End Function

  <Extension>
  Public Function CreateCell(flowDocument As IFlowDocument,
                             StyleID As String,
                             Optional InnerText As String = Nothing,
                             Optional ParagraphStyleID As String = Nothing,
                             Optional ColumnSpan As Integer? = Nothing) As ElementTableCell

    ' A span of Nothing, 0 or 1 is stored as Nothing, and only real spans are kept. For example,
    ' ColumnSpan 1 gives Nothing and 3 gives 3.
    Dim cell = New ElementTableCell With {.StyleID = StyleID,
                                          .ColumnSpan = If(ColumnSpan.GetValueOrDefault <= 1, Nothing, ColumnSpan)}

    With cell

      ' Blank or whitespace text yields an empty cell with no paragraph.
      If String.IsNullOrWhiteSpace(InnerText) Then Return cell

      ' The paragraph uses ParagraphStyleID when given, else the cell's own StyleID. For example,
      ' CreateCell("c1", "Total") gives a paragraph styled "c1".
      .Add(CreateParagraph(flowDocument, If(String.IsNullOrWhiteSpace(ParagraphStyleID), StyleID, ParagraphStyleID), InnerText))

    End With

    Return cell

  End Function

  <Extension>
  Public Function CreateParagraph(flowDocument As IFlowDocument,
                                  StyleID As String,
                                  Optional InnerText As String = Nothing) As ElementParagraph

    Return New ElementParagraph With {.StyleID = StyleID,
                                      .InnerText = InnerText}

  End Function

  <Extension>
  Public Function CreateCurrentDate(flowDocument As IFlowDocument,
                                    StyleID As String,
                                    Optional Format As String = Nothing) As ElementCurrentDate

    Return New ElementCurrentDate With {.StyleID = StyleID,
                                        .Format = Format}

  End Function

  <Extension>
  Public Function CreateCurrentDateParagraph(flowDocument As IFlowDocument,
                                             StyleID As String,
                                             Optional Format As String = Nothing) As ElementParagraph

    Dim paragraph As New ElementParagraph With {.StyleID = StyleID}

    With paragraph
      ' The date field and its wrapping paragraph share the same StyleID.
      .Add(flowDocument.CreateCurrentDate(StyleID, Format))
    End With

    Return paragraph

  End Function

  <Extension>
  Public Function CreatePageNumber(flowDocument As IFlowDocument, StyleID As String) As ElementPageNumber

    Return New ElementPageNumber With {.StyleID = StyleID}

  End Function

  <Extension>
  Public Function CreatePageNumberParagraph(flowDocument As IFlowDocument,
                                            StyleID As String,
                                            Optional PrefixText As String = Nothing) As ElementParagraph

    ' PrefixText goes into the paragraph's InnerText, and the page-number field becomes its only
    ' child.
    Dim paragraph As New ElementParagraph With {.StyleID = StyleID, .InnerText = PrefixText}

    With paragraph
      .Add(flowDocument.CreatePageNumber(StyleID))
    End With

    Return paragraph

  End Function

  <Extension>
  Public Function CreatePageCount(flowDocument As IFlowDocument, StyleID As String) As ElementPageCount

    Return New ElementPageCount With {.StyleID = StyleID}

  End Function

  <Extension>
  Public Function CreatePageCountParagraph(flowDocument As IFlowDocument,
                                           StyleID As String,
                                           Optional PrefixText As String = Nothing) As ElementParagraph

    ' The layout is the same as CreatePageNumberParagraph: the prefix is InnerText and the
    ' page-count field is the child.
    Dim paragraph As New ElementParagraph With {.StyleID = StyleID, .InnerText = PrefixText}

    With paragraph
      .Add(flowDocument.CreatePageCount(StyleID))
    End With

    Return paragraph

  End Function

  <Extension>
  Public Function CreatePageNumberOfPageCountParagraph(flowDocument As IFlowDocument,
                                                       StyleID As String,
                                                       Optional PageNumberPrefixText As String = Nothing,
                                                       Optional PageCountPrefixText As String = Nothing) As ElementParagraph

    ' The outer paragraph holds two child paragraphs, each with its own prefix text and field. For
    ' example, prefixes "Page " and " of " give the children ("Page ", number) and (" of ",
    ' count). Each child has a child of its own, so FlowDocumentParagraphSimplifier never merges
    ' them into the outer paragraph.
    Dim paragraph As New ElementParagraph With {.StyleID = StyleID}

    With paragraph
      .Add(flowDocument.CreatePageNumberParagraph(StyleID, PageNumberPrefixText))
      .Add(flowDocument.CreatePageCountParagraph(StyleID, PageCountPrefixText))
    End With

    Return paragraph

  End Function

  <Extension>
  Public Sub NewPage(flowDocument As IFlowDocument, Optional pageStyle As IElementPageStyle = Nothing)

    ' The break is added first and the optional style after it. CurrentPageStyle picks the last
    ' page style, so table and row styles created after this call use the new page's width.
    flowDocument.Add(New ElementPageBreak)
    If pageStyle IsNot Nothing Then
      flowDocument.Add(pageStyle)
    End If

  End Sub

#End Region

  ''' <summary>
  ''' Return the first page style element in a FlowDocument.
  ''' </summary>
  <Extension>
  Public Function FirstPageStyle(flowDocument As IFlowDocument) As IElementPageStyle

    If flowDocument Is Nothing Then Return Nothing

    ' The first page style in document order, however many follow it.
    Return flowDocument.FirstOrDefault(Function(e) TypeTest.IsElementPageStyle(e.GetType))

  End Function

  ''' <summary>
  ''' Return the current page style element in a FlowDocument.
  ''' </summary>
  <Extension>
  Public Function CurrentPageStyle(flowDocument As IFlowDocument) As IElementPageStyle

    If flowDocument Is Nothing Then Return Nothing

    ' "Current" means the most recently added page style, found by scanning for the last one in
    ' document order.
    Return flowDocument.LastOrDefault(Function(e) TypeTest.IsElementPageStyle(e.GetType))

  End Function

  <Extension>
  Public Function GetStyleElements(flowDocument As IFlowDocument) As List(Of IElementStyle)

    Dim elements = New List(Of IElementStyle)

    If flowDocument IsNot Nothing Then

      ' A missing document gives an empty list, not Nothing. The cast only runs on elements that
      ' pass the style type test.
      elements = flowDocument.
        Where(Function(e) TypeTest.IsElementStyle(e.GetType)).
        Select(Function(e) CType(e, IElementStyle)).
        ToList

    End If

    Return elements

  End Function

  <Extension>
  Private Function GetHeaderStyleIDs(flowDocument As IFlowDocument,
                                              Optional IsFirstPageOnlyElement As Boolean? = Nothing) As List(Of String)

    Dim styleIDs = New List(Of String)

    Dim styles = flowDocument.GetStyleElements()

    ' With no flag, every header style counts. With a flag, only header styles whose
    ' IsFirstPageOnlyElement equals it count; for example, True returns just the first-page header
    ' IDs.
    If Not IsFirstPageOnlyElement.HasValue Then
      styleIDs = styles.
        Where(Function(s) s.IsHeaderElement).
        Select(Function(s) s.ID).
        ToList
    Else
      styleIDs = styles.
        Where(Function(s) s.IsHeaderElement AndAlso
         s.IsFirstPageOnlyElement = IsFirstPageOnlyElement).
        Select(Function(s) s.ID).
        ToList
    End If

    Return styleIDs

  End Function

  <Extension>
  Private Function GetFooterStyleIDs(flowDocument As IFlowDocument,
                                              Optional IsFirstPageOnlyElement As Boolean? = Nothing) As List(Of String)

    Dim styleIDs = New List(Of String)

    Dim styles = flowDocument.GetStyleElements()

    ' This mirrors GetHeaderStyleIDs, using IsFooterElement.
    If Not IsFirstPageOnlyElement.HasValue Then
      styleIDs = styles.
        Where(Function(s) s.IsFooterElement).
        Select(Function(s) s.ID).
        ToList
    Else
      styleIDs = styles.
        Where(Function(s) s.IsFooterElement AndAlso
         s.IsFirstPageOnlyElement = IsFirstPageOnlyElement).
        Select(Function(s) s.ID).
        ToList
    End If

    Return styleIDs

  End Function

  <Extension>
  Public Function GetHeaderElements(flowDocument As IFlowDocument,
                                    Optional IsFirstPageOnlyElement As Boolean? = Nothing) As List(Of IElementBase)

    Dim elements As New List(Of IElementBase)

    If flowDocument IsNot Nothing Then

      Dim headerStyleIDs = flowDocument.GetHeaderStyleIDs(IsFirstPageOnlyElement)

      ' Style elements are excluded, so a header style is never returned as header content. An
      ' element counts as a header when its StyleID matches the ID of a header style selected by
      ' the flag.
      elements = flowDocument.
        Where(Function(e) Not TypeTest.IsElementStyle(e.GetType) AndAlso
          headerStyleIDs.Contains(e.StyleID)
          ).
        ToList

    End If

    Return elements

  End Function

  <Extension>
  Public Function GetFooterElements(flowDocument As IFlowDocument,
                                    Optional IsFirstPageOnlyElement As Boolean? = Nothing) As List(Of IElementBase)

    Dim elements As New List(Of IElementBase)

    If flowDocument IsNot Nothing Then

      Dim footerStyleIDs = flowDocument.GetFooterStyleIDs(IsFirstPageOnlyElement)

      ' Footer elements are matched the same way, against footer style IDs.
      elements = flowDocument.
        Where(Function(e) Not TypeTest.IsElementStyle(e.GetType) AndAlso
          footerStyleIDs.Contains(e.StyleID)
          ).
        ToList

    End If

    Return elements

  End Function

  <Extension>
  Public Function GetContentElements(flowDocument As IFlowDocument) As List(Of IElementBase)

    Dim elements As New List(Of IElementBase)

    If flowDocument IsNot Nothing Then

      ' A content element must be a non 'style element' and not have an ID or it must not have a header or footer style ID.
      Dim headerStyleIDs = flowDocument.GetHeaderStyleIDs
      Dim footerStyleIDs = flowDocument.GetFooterStyleIDs

      ' AndAlso binds tighter than OrElse, so the test is: a blank StyleID, or a StyleID that is
      ' neither a footer nor a header ID. Both ID lists are built without the first-page flag, so
      ' first-page-only header and footer elements are excluded as well. Elements whose StyleID
      ' matches no style at all still count as content.
      elements = flowDocument.
        Where(Function(e) Not TypeTest.IsElementStyle(e.GetType) AndAlso
          (String.IsNullOrWhiteSpace(e.StyleID) OrElse
           Not footerStyleIDs.Contains(e.StyleID) AndAlso
           Not headerStyleIDs.Contains(e.StyleID))
          ).
        ToList

    End If

    Return elements

  End Function

End Module
