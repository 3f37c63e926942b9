' Turns an IFlowDocument into a MigraDoc Document: the constructor records the creation date and
' builds the whole document at once, and the widening CType operator hands it out.
' ConvertToMigraDocDocument registers the styles, then fills the first section's first-page and
' primary headers and footers, then adds the content. Each source element goes through Add, which
' picks an Add… method by the element's type. Most of those methods create the MigraDoc object by
' calling a factory method by name through reflection (GetMethod and Invoke), copy style values
' through a CopyValuesFrom callback and then recurse into the element's children. Two fields carry
' state between calls: CurrentPageStyle decides whether a page style reshapes the current section
' or opens a new one, and CellIndex tracks the next free cell of each row, so a row must be
' registered before its cells arrive.
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf
Imports MigraDoc
Imports MigraDoc.DocumentObjectModel
Imports MigraDoc.DocumentObjectModel.Tables
Imports MigraDoc.DocumentObjectModel.Styles
Imports MigraDoc.DocumentObjectModel.Shapes
Imports MigraDoc.RtfRendering
Imports MigraDoc.Rendering
Imports System.Reflection

Public Class MigraDocFlowDocumentConverter


#Region "Constructors"
	''' <summary>
	''' PDFsharp's core build cannot reach the machine's fonts, so every render falls back on the
	''' fonts the package ships, unless the caller has set a font resolver.
	''' </summary>
	Shared Sub New()
		' The fallback is installed only when neither resolver is set, so a resolver the caller
		' set before the first use of the class is left alone.
		If (GlobalFontSettings.FontResolver Is Nothing AndAlso GlobalFontSettings.FallbackFontResolver Is Nothing) Then
			GlobalFontSettings.FallbackFontResolver = New PdfSharp.Snippets.Font.FailsafeFontResolver()
		End If
	End Sub
	''' <summary>
	''' With no flow document, MigraDocDocument stays Nothing, so converting this instance to a
	''' Document yields Nothing.
	''' </summary>
	Public Sub New()

	End Sub
	Public Sub New(ByVal FlowDocument As IFlowDocument)
		Me.FlowDocument = FlowDocument

		If (Me.FlowDocument IsNot Nothing) Then
			' A missing date and DateTime.MinValue are both replaced by the time of construction,
			' so CreatedDate is above MinValue whenever a flow document was given.
			CreatedDate = If(Me.FlowDocument.CreatedDate, DateTime.MinValue)
			If (CreatedDate = DateTime.MinValue) Then CreatedDate = DateTime.Now
		End If

		' The conversion runs once, here. Changes made to the flow document afterwards are not
		' reflected in the MigraDoc document.
		ConvertToMigraDocDocument()
	End Sub
#End Region

#Region "Properties"
	Private Property CreatedDate As DateTime
	Private Property FlowDocument As IFlowDocument
	Private Property MigraDocDocument As Document
	''' <summary>
	''' Maps each MigraDoc row to the index of its next unfilled cell. AddRow adds the entry at 0,
	''' and AddCell reads it and moves it past the cells it merges.
	''' </summary>
	Private Property CellIndex As New Dictionary(Of Row, Integer)
	''' <summary>
	''' Stays Nothing until the first page style is applied. It is also handed to the measurer when
	''' a nested table is sized.
	''' </summary>
	Private Property CurrentPageStyle As IElementPageStyle

	''' <summary>
	''' Signature shared by the CopyValuesFrom overloads, so AddressOf picks the overload whose
	''' first parameter matches T.
	''' </summary>
	Private Delegate Sub CopyValuesFromCallBack(Of T)(ByVal element As T,
													  ByVal source As IElementBase,
													  ByVal styles As List(Of IElementStyle))

	Private Function GetMethod(ByVal parent As DocumentObject,
							   ByVal MethodName As String) As MethodInfo
		Return GetMethod(parent, MethodName, 0)
	End Function
	''' <summary>
	''' With ArgumentCount 0, Type.GetMethod finds the method by name alone. When the name is
	''' overloaded it throws AmbiguousMatchException, and the catch then takes the public overload
	''' with no parameters. Otherwise it takes the first public method with that name and exact
	''' parameter count, or Nothing when none exists.
	''' </summary>
	Private Function GetMethod(ByVal parent As DocumentObject,
							   ByVal MethodName As String,
							   ByVal ArgumentCount As Integer) As MethodInfo
		If (parent Is Nothing) Then Return Nothing
		If (String.IsNullOrWhiteSpace(MethodName)) Then Return Nothing

		If (ArgumentCount = 0) Then
			Try
				Return parent.GetType().GetMethod(MethodName)
			Catch
				Return parent.GetType().GetMethods().FirstOrDefault(Function(m) m.Name = MethodName AndAlso m.GetParameters().Count = 0)
			End Try


		End If

		Return parent.GetType().GetMethods().FirstOrDefault(Function(m) m.Name = MethodName AndAlso m.GetParameters().Count = ArgumentCount)
	End Function
#End Region

#Region "Conversion: IElementBase --> Element (parent, source, styles)"
	Private Function Invoke(Of T)(ByVal parent As DocumentObject,
								  ByVal MethodName As String,
								  ByVal source As IElementBase,
								  ByVal styles As List(Of IElementStyle)) As T
		Return Invoke(Of T)(parent, MethodName, source, styles, Nothing, True)
	End Function
	Private Function Invoke(Of T)(ByVal parent As DocumentObject,
								  ByVal MethodName As String,
								  ByVal source As IElementBase,
								  ByVal styles As List(Of IElementStyle),
								  ByVal callBack As CopyValuesFromCallBack(Of T)) As T
		Return Invoke(Of T)(parent, MethodName, source, styles, callBack, True)
	End Function
	''' <summary>
	''' Calls the factory method named MethodName on parent with no arguments and casts its result
	''' to T. It then lets callBack copy style values onto the new object and, when PerformRecursion
	''' is True, adds the source's children beneath it. It returns Nothing when parent or source is
	''' Nothing or parent has no such method.
	''' </summary>
	Private Function Invoke(Of T)(ByVal parent As DocumentObject,
								  ByVal MethodName As String,
								  ByVal source As IElementBase,
								  ByVal styles As List(Of IElementStyle),
								  ByVal callBack As CopyValuesFromCallBack(Of T),
								  ByVal PerformRecursion As Boolean) As T
		If (parent Is Nothing) Then Return Nothing
		If (source Is Nothing) Then Return Nothing

		Dim element As T = Nothing
		Dim method As MethodInfo = GetMethod(parent, MethodName)
		' No arguments are passed, so the method found must be parameterless. A result that is not
		' a T makes CType throw.
		If (method IsNot Nothing) Then element = CType(method.Invoke(parent, Nothing), T)

		If (element IsNot Nothing) Then
			If (callBack IsNot Nothing) Then callBack(element, source, styles)
			' Only objects that MigraDocTestType accepts as DocumentObjects receive children, and
			' these go back through AddChildNodes and Add.
			If (PerformRecursion AndAlso MigraDocTestType.IsMigraDocDocumentObject(element.GetType())) Then AddChildNodes(CType(CObj(element), DocumentObject), source, styles)
		End If

		Return element
	End Function

	''' <summary>
	''' Builds a measurer from the same date, page style and styles the conversion uses and returns
	''' its client bounds. AddTable relies on it to give a nested table's text frame a height.
	''' </summary>
	Private Function MeasureElement(ByVal CreatedDate As DateTime?,
									ByVal PageStyle As IElementPageStyle,
									ByVal styles As IEnumerable(Of IElementStyle),
									ByVal element As IElementBase) As ElementSize
		Dim measurer As New MigraDocElementMeasurer(CreatedDate, PageStyle, styles, element)
		Return measurer.GetClientBounds()
	End Function

	''' <summary>
	''' Builds a PageSetup from the page style and puts it on the last section. Only the first page
	''' style reuses the current section; every later one adds a new section first. Returns False
	''' without changes when parent or PageStyle is Nothing.
	''' </summary>
	Private Function AddPageStyle(ByVal parent As Document, ByVal PageStyle As IElementPageStyle) As Boolean
		If (parent Is Nothing) Then Return False
		If (PageStyle Is Nothing) Then Return False

		' Starting from a clone of the document's default setup keeps every value not set below.
		' The clone is only attached to the section at the end.
		Dim page As PageSetup = parent.DefaultPageSetup.Clone() ' Default
		page.PageFormat = PageStyle.PaperKind.ToMigraDocPageFormat

		' The size is requested in points with the landscape flag. Width and height are set
		' explicitly alongside PageFormat.
		Dim size As ElementSize = PageStyle.PaperKind.GetPageSize(ElementGraphicsUnit.Point, PageStyle.Landscape)
		page.PageWidth = New Unit(size.Width)
		page.PageHeight = New Unit(size.Height)

		If (PageStyle.Landscape) Then
			page.Orientation = Orientation.Landscape
		Else
			page.Orientation = Orientation.Portrait
		End If

		page.LeftMargin = New Unit(PageStyle.LeftMargin)
		page.TopMargin = New Unit(PageStyle.TopMargin)
		page.RightMargin = New Unit(PageStyle.RightMargin)
		page.BottomMargin = New Unit(PageStyle.BottomMargin)

		page.HeaderDistance = New Unit(PageStyle.PageHeaderDistance)
		page.FooterDistance = New Unit(PageStyle.PageFooterDistance)
		If (CurrentPageStyle Is Nothing) Then
			CurrentPageStyle = PageStyle

			' ConvertToMigraDocDocument may already have set this flag on the first section for
			' first-page headers or footers. Replacing the PageSetup below with the clone would
			' lose it, so it is copied over.
			If (parent.LastSection.PageSetup IsNot Nothing) Then
				page.DifferentFirstPageHeaderFooter = parent.LastSection.PageSetup.DifferentFirstPageHeaderFooter
			End If
		Else
			CurrentPageStyle = PageStyle

			parent.AddSection()
		End If

		parent.LastSection.PageSetup = page

		Return True
	End Function
	''' <summary>
	''' Adds a MigraDoc style named after style.ID and based on the default paragraph style. It then
	''' hands that style and the source style to MigraDocElementStyleConverter; the converter
	''' instance itself is not kept.
	''' </summary>
	Private Function AddElementStyle(ByVal parent As Document, ByVal style As IElementStyle) As Boolean
		If (parent Is Nothing) Then Return False
		If (style Is Nothing) Then Return False

		Dim factoryStyle As New MigraDocElementStyleConverter(parent.AddStyle(style.ID, StyleIdentifier.DefaultID), style)
		Return True
	End Function

	''' <summary>
	''' Predicates are tested in this order and the first match wins; an element matching none of
	''' them is skipped without notice. Page styles and styles act on parent.Document, so they
	''' affect the whole document wherever they appear in the tree.
	''' </summary>
	Private Sub Add(ByVal parent As DocumentObject,
					ByVal source As IElementBase,
					ByVal styles As List(Of IElementStyle))
		If (parent Is Nothing) Then Return
		If (source Is Nothing) Then Return

		Dim type As Type = source.GetType()

		If (TypeTest.IsElementPageBreak(type)) Then
			AddElementPageBreak(parent, source, styles)
		ElseIf (TypeTest.IsElementParagraph(type)) Then
			AddElementParagraph(parent, source, styles)
		ElseIf (TypeTest.IsElementTable(type)) Then
			AddElementTable(parent, source, styles)
		ElseIf (TypeTest.IsElementTableCell(type)) Then
			AddElementTableCell(parent, source, styles)
		ElseIf (TypeTest.IsElementTableColumn(type)) Then
			AddElementTableColumn(parent, source, styles)
		ElseIf (TypeTest.IsElementTableRow(type)) Then
			AddElementTableRow(parent, source, styles)
		ElseIf (TypeTest.IsElementPageStyle(type)) Then
			AddPageStyle(parent.Document, CType(source, IElementPageStyle))
		ElseIf (TypeTest.IsElementStyle(type)) Then
			AddElementStyle(parent.Document, CType(source, IElementStyle))
		ElseIf (TypeTest.IsElementImage(type)) Then
			AddElementImagePage(parent, source, styles)
		ElseIf (TypeTest.IsElementCurrentDate(type)) Then
			AddElementCurrentDate(parent, source, styles)
		ElseIf (TypeTest.IsElementPageNumber(type)) Then
			AddElementPageNumber(parent, source, styles)
		ElseIf (TypeTest.IsElementPageCount(type)) Then
			AddElementPageCount(parent, source, styles)
		End If
	End Sub
	Private Sub AddChildNodes(ByVal parent As DocumentObject,
							  ByVal source As IElementBase,
							  ByVal styles As List(Of IElementStyle))
		If (parent Is Nothing) Then Return
		If (source Is Nothing) Then Return

		AddElements(parent, source.ToList(), styles)
	End Sub
	''' <summary>
	''' Children are added in list order, which is the order they appear in the output.
	''' </summary>
	Private Sub AddElements(ByVal parent As DocumentObject,
							ByVal elements As List(Of IElementBase),
							ByVal styles As List(Of IElementStyle))
		If (parent Is Nothing) Then Return
		If (elements Is Nothing) Then Return

		For Each element In elements
			Add(parent, element, styles)
		Next
	End Sub

	''' <summary>
	''' Adds a bookmark named after the source ID through the parent's two-argument AddBookmark,
	''' with True as the second argument. Nothing happens when the ID is blank or the parent has no
	''' such method.
	''' </summary>
	Private Sub AddBookmark(ByVal parent As DocumentObject,
							ByVal source As IElementBase,
							ByVal styles As List(Of IElementStyle))
		If (parent Is Nothing) Then Return
		If (source Is Nothing) Then Return
		If (String.IsNullOrWhiteSpace(source.ID)) Then Return

		Dim method As MethodInfo = GetMethod(parent,
											 "AddBookmark", 2)

		If (method IsNot Nothing) Then method.Invoke(parent, {source.ID, True})
	End Sub
	Private Sub AddElementTableCell(ByVal parent As DocumentObject,
									ByVal source As IElementBase,
									ByVal styles As List(Of IElementStyle))
		AddCell(parent, source, styles)
	End Sub
	''' <summary>
	''' Cells are not created here: the next existing cell of the row is taken by CellIndex. The
	''' parent must therefore be a Row registered by AddRow, or the CType or dictionary lookup
	''' throws, and the table must already have columns for the row to have cells.
	''' </summary>
	Private Sub AddCell(ByVal parent As DocumentObject,
						ByVal source As IElementBase,
						ByVal styles As List(Of IElementStyle))
		If (parent Is Nothing) Then Return
		If (source Is Nothing) Then Return
		If (Not TypeTest.IsElementTableCell(source.GetType())) Then Return

		Dim sourceCell As IElementTableCell = CType(source, IElementTableCell)

		Dim parentRow As Row = CType(parent, Row)
		Dim element As Cell = parentRow.Cells(CellIndex(parentRow))
		element.Style = source.StyleID
		' A span of Nothing, 0 or 1 gives no merge. A ColumnSpan of 3 gives MergeRight 2.
		element.MergeRight = If(If(sourceCell.ColumnSpan, 0) > 1, sourceCell.ColumnSpan.Value - 1, 0)
		element.MergeDown = If(If(sourceCell.RowSpan, 0) > 1, sourceCell.RowSpan.Value - 1, 0)

		CopyValuesFrom(element, source, styles)
		' The index skips the merged cells. After a cell with ColumnSpan 3 at index 0, the next
		' source cell lands at index 3.
		CellIndex(parentRow) = CellIndex(parentRow) + element.MergeRight + 1

		' The cell's children, such as paragraphs or a nested table, are added inside this cell.
		AddChildNodes(element, source, styles)
	End Sub
	''' <summary>
	''' Takes the vertical alignment and shading from the source's style and does nothing when no
	''' style is found.
	''' </summary>
	Private Sub CopyValuesFrom(ByVal element As Cell,
							   ByVal source As IElementBase,
							   ByVal styles As List(Of IElementStyle))
		Dim style As IElementStyle = source.GetStyle(styles)
		If (style Is Nothing) Then Return

		element.VerticalAlignment = style.Anchor.ToMigraDocVerticalAlignment
		MigraDocElementStyleConverter.CopyBackgroundStyleFrom(element.Format.Shading, style)
	End Sub

	Private Sub AddElementTableColumn(ByVal parent As DocumentObject,
									  ByVal source As IElementBase,
									  ByVal styles As List(Of IElementStyle))
		AddColumn(parent, source, styles)
	End Sub
	Private Sub AddColumn(ByVal parent As DocumentObject,
						  ByVal source As IElementBase,
						  ByVal styles As List(Of IElementStyle))
		Invoke(Of Column)(parent,
						  "AddColumn",
						  source,
						  styles,
						  AddressOf CopyValuesFrom)
	End Sub
	Private Sub CopyValuesFrom(ByVal element As Column,
							   ByVal source As IElementBase,
							   ByVal styles As List(Of IElementStyle))
		Dim style As IElementStyle = source.GetStyle(styles)
		If (style Is Nothing) Then Return

		' Only a positive width is applied; otherwise the column keeps MigraDoc's default width.
		If (If(style.Width, 0) > 0) Then element.Width = New Unit(style.Width.Value)
		MigraDocElementStyleConverter.CopyBackgroundStyleFrom(element.Shading, style)
	End Sub

	Private Sub AddElementImagePage(ByVal parent As DocumentObject,
									ByVal source As IElementBase,
									ByVal styles As List(Of IElementStyle))
		If (parent Is Nothing) Then Return
		If (source Is Nothing) Then Return

		AddImagePage(parent, source, styles)
	End Sub
	''' <summary>
	''' The parent must offer a one-argument AddImage, or no image is added.
	''' </summary>
	Private Sub AddImagePage(ByVal parent As DocumentObject,
							 ByVal source As IElementBase,
							 ByVal styles As List(Of IElementStyle))
		Dim method As MethodInfo = GetMethod(parent, "AddImage", 1)
		If (method IsNot Nothing) Then
			' The image is created with an empty file name. Its content is then supplied as its
			' name, the base64 text of the raw data behind "base64:".
			Dim element As Image = CType(method.Invoke(parent, {String.Empty}), Image)
			element.Name = "base64:" & Convert.ToBase64String(CType(source, IElementImagePage).RawData)
			element.LockAspectRatio = True

			CopyImagePageValuesFrom(element, source, styles)
		End If
	End Sub
	''' <summary>
	''' Positions are relative to the page margins. Left and Top are set only for a defined anchor,
	''' and width and height only when they are positive.
	''' </summary>
	Private Sub CopyImagePageValuesFrom(ByVal element As Image,
										ByVal source As IElementBase,
										ByVal styles As List(Of IElementStyle))
		Dim style As IElementStyle = source.GetStyle(styles)
		If (style Is Nothing) Then Return

		element.RelativeVertical = RelativeVertical.Margin
		element.RelativeHorizontal = RelativeHorizontal.Margin
		If (style.IsAnchorDefined()) Then
			element.Left = style.Anchor.ToMigraDocLeftPosition
			element.Top = style.Anchor.ToMigraDocTopPosition
		End If
		If (If(style.Width, 0) > 0) Then element.Width = New Unit(style.Width.Value)
		If (If(style.Height, 0) > 0) Then element.Height = New Unit(style.Height.Value)
	End Sub

	Private Sub AddElementPageBreak(ByVal parent As DocumentObject,
					  ByVal source As IElementBase,
					  ByVal styles As List(Of IElementStyle))
		AddPageBreak(parent, source, styles)
	End Sub
	''' <summary>
	''' No callback is given, so only the page break itself is added, followed by any children it
	''' has.
	''' </summary>
	Private Sub AddPageBreak(ByVal parent As DocumentObject,
							 ByVal source As IElementBase,
							 ByVal styles As List(Of IElementStyle))
		Invoke(Of PageBreak)(parent,
							 "AddPageBreak",
							 source,
							 styles)
	End Sub
	Private Sub AddElementPageNumber(ByVal parent As DocumentObject,
									ByVal source As IElementBase,
									ByVal styles As List(Of IElementStyle))
		AddPageField(parent, source, styles)
	End Sub
	Private Sub AddPageField(ByVal parent As DocumentObject,
							 ByVal source As IElementBase,
							 ByVal styles As List(Of IElementStyle))
		Invoke(Of Fields.PageField)(parent,
									"AddPageField",
									source,
									styles)
	End Sub
	Private Sub AddElementPageCount(ByVal parent As DocumentObject,
									ByVal source As IElementBase,
									ByVal styles As List(Of IElementStyle))
		AddNumPagesField(parent, source, styles)
	End Sub
	Private Sub AddNumPagesField(ByVal parent As DocumentObject,
								 ByVal source As IElementBase,
								 ByVal styles As List(Of IElementStyle))
		Invoke(Of Fields.NumPagesField)(parent,
										"AddNumPagesField",
										source,
										styles)
	End Sub

	''' <summary>
	''' Renders the date captured at construction, not the time of rendering, as a paragraph. A
	''' blank format uses DateTime.ToString() with the current culture. Because a synthetic
	''' ElementParagraph is built, the date follows the paragraph path, and inside a paragraph it
	''' becomes formatted text.
	''' </summary>
	Private Sub AddElementCurrentDate(ByVal parent As DocumentObject,
									  ByVal source As IElementBase,
									  ByVal styles As List(Of IElementStyle))
		If (source Is Nothing) Then Return

		Dim formatString As String = CType(source, IElementCurrentDate).Format
		Dim formattedDate As String = String.Empty
		' The text stays empty only when CreatedDate was never set, which happens when there is no
		' flow document.
		If (CreatedDate > DateTime.MinValue) Then
			formattedDate = If(String.IsNullOrWhiteSpace(formatString),
							   CreatedDate.ToString(),
							   CreatedDate.ToString(formatString))
		End If

		Dim paragraph As New ElementParagraph() With {
			.StyleID = source.StyleID,
			.InnerText = formattedDate
		}
		AddElementParagraph(parent, paragraph, styles)
	End Sub
	Private Sub AddElementParagraph(ByVal parent As DocumentObject,
								    ByVal source As IElementBase,
								    ByVal styles As List(Of IElementStyle))
		If (parent Is Nothing) Then Return
		If (source Is Nothing) Then Return

		' A paragraph nested in a paragraph becomes FormattedText, because MigraDoc paragraphs
		' cannot contain paragraphs.
		If (MigraDocTestType.IsMigraDocParagraph(parent.GetType())) Then
			AddFormattedText(parent, source, styles)
		Else
			AddParagraph(parent, source, styles)
		End If
	End Sub
	Private Sub AddParagraph(ByVal parent As DocumentObject,
							 ByVal source As IElementBase,
							 ByVal styles As List(Of IElementStyle))
		Invoke(Of Paragraph)(parent,
							 "AddParagraph",
							 source,
							 styles,
							 AddressOf CopyValuesFrom)
	End Sub
	''' <summary>
	''' The bookmark is added before the text, so it marks the paragraph's start. Invoke adds the
	''' child nodes only after this callback, so they follow the InnerText.
	''' </summary>
	Private Sub CopyValuesFrom(ByVal element As Paragraph,
							   ByVal source As IElementBase,
							   ByVal styles As List(Of IElementStyle))
		element.Style = source.StyleID

		Dim style As IElementStyle = source.GetStyle(styles)
		If (style IsNot Nothing) Then MigraDocElementStyleConverter.CopyBackgroundStyleFrom(element.Format.Shading, style)

		AddBookmark(element, source, styles)
		AddText(element, source, styles)
	End Sub
	Private Sub AddFormattedText(ByVal parent As DocumentObject,
								 ByVal source As IElementBase,
								 ByVal styles As List(Of IElementStyle))
		Invoke(Of FormattedText)(parent,
								 "AddFormattedText",
								 source,
								 styles,
								 AddressOf CopyValuesFrom)
	End Sub
	Private Sub CopyValuesFrom(ByVal element As FormattedText,
							   ByVal source As IElementBase,
							   ByVal styles As List(Of IElementStyle))
		element.Style = source.StyleID

		AddBookmark(element, source, styles)
		AddText(element, source, styles)
	End Sub

	Private Sub AddElementTableRow(ByVal parent As DocumentObject,
								  ByVal source As IElementBase,
								  ByVal styles As List(Of IElementStyle))
		AddRow(parent, source, styles)
	End Sub
	''' <summary>
	''' Recursion is turned off in Invoke because the row must be in CellIndex before its cells are
	''' added. AddChildNodes therefore runs only after the entry exists.
	''' </summary>
	Private Sub AddRow(ByVal parent As DocumentObject,
					   ByVal source As IElementBase,
					   ByVal styles As List(Of IElementStyle))
		If (CellIndex Is Nothing) Then CellIndex = New Dictionary(Of Row, Integer)

		Dim element As Row = Invoke(Of Row)(parent,
											"AddRow",
											source, styles,
											AddressOf CopyValuesFrom,
											False)

		' If the parent had no AddRow, element is Nothing and Dictionary.Add throws
		' ArgumentNullException, so the parent must be a table.
		CellIndex.Add(element, 0)
		AddChildNodes(element, source, styles)
	End Sub
	Private Sub CopyValuesFrom(ByVal element As Row,
							   ByVal source As IElementBase,
							   ByVal styles As List(Of IElementStyle))
		Dim style As IElementStyle = source.GetStyle(styles)
		If (style Is Nothing) Then Return

		' A positive height becomes a minimum, so rows can still grow with their content.
		' Otherwise any height is cleared and MigraDoc sizes the row automatically.
		If (If(style.Height, 0) > 0) Then
			element.Height = New Unit(style.Height.Value)
			element.HeightRule = RowHeightRule.AtLeast
		Else
			element.Height = Nothing
			element.HeightRule = RowHeightRule.Auto
		End If
		element.VerticalAlignment = style.Anchor.ToMigraDocVerticalAlignment
		' Heading-format rows are repeated by MigraDoc at the top of each page the table spans.
		element.HeadingFormat = style.IsHeaderElement
		MigraDocElementStyleConverter.CopyBackgroundStyleFrom(element.Shading, style)
	End Sub

	Private Sub AddElementTable(ByVal parent As DocumentObject,
								  ByVal source As IElementBase,
								  ByVal styles As List(Of IElementStyle))
		AddTable(parent, source, styles)
	End Sub
	''' <summary>
	''' A table inside a cell is wrapped in a text frame of the measured height. The recursive call,
	''' with the frame as parent, then takes the Else branch. With a measured height of 0 the frame
	''' keeps its default height.
	''' </summary>
	Private Sub AddTable(ByVal parent As DocumentObject,
						 ByVal source As IElementBase,
						 ByVal styles As List(Of IElementStyle))
		If (MigraDocTestType.IsMigraDocCell(parent.GetType())) Then
			Dim textFrame As TextFrame = CType(parent, Cell).AddTextFrame()
			If (textFrame IsNot Nothing) Then
				Dim size As ElementSize = MeasureElement(CreatedDate, CurrentPageStyle, styles, source)
				If (size.Height > 0) Then textFrame.Height = New Unit(size.Height)
				AddTable(textFrame, source, styles)
			End If
		Else
			Invoke(Of Table)(parent,
							 "AddTable",
							 source,
							 styles,
							 AddressOf CopyValuesFrom)
		End If
	End Sub
	Private Sub CopyValuesFrom(ByVal element As Table,
							   ByVal source As IElementBase,
							   ByVal styles As List(Of IElementStyle))
		Dim style As IElementStyle = source.GetStyle(styles)
		If (style Is Nothing) Then Return

		MigraDocElementStyleConverter.CopyBorderStyleFrom(element.Borders, style)
		MigraDocElementStyleConverter.CopyBackgroundStyleFrom(element.Shading, style)
		MigraDocElementStyleConverter.CopyPaddingStyleFrom(element.Borders, style)
	End Sub

	''' <summary>
	''' Only paragraph sources carry text; any other source adds nothing here.
	''' </summary>
	Private Sub AddText(ByVal parent As DocumentObject,
						ByVal source As IElementBase,
						ByVal styles As List(Of IElementStyle))
		If (parent Is Nothing) Then Return
		If (source Is Nothing) Then Return
		If (Not TypeTest.IsElementParagraph(source.GetType())) Then Return

		AddText(parent, CType(source, IElementParagraph).InnerText)
	End Sub
	Private Sub AddText(ByVal parent As DocumentObject, ByVal TextBlock As String)
		If (parent Is Nothing) Then Return
		If (String.IsNullOrEmpty(TextBlock)) Then Return

		Dim method As MethodInfo = GetMethod(parent, "AddText", 1)
		If (method IsNot Nothing) Then
			' Line breaks are normalised in two steps. CRLF and LF first become CR, then every CR
			' becomes CRLF, so "a\r\nb\nc" ends as "a\r\nb\r\nc". Turning LF into CRLF first would
			' double the existing CRLF pairs.
			TextBlock = TextBlock.Replace(vbCrLf, vbCr)
			TextBlock = TextBlock.Replace(vbLf, vbCr)
			TextBlock = TextBlock.Replace(vbCr, vbCrLf)

			method.Invoke(parent, {TextBlock})
		End If
	End Sub

	''' <summary>
	''' GetMethod returns Nothing for a Nothing parent, so nothing is invoked in that case.
	''' </summary>
	Private Sub AddTab(ByVal parent As DocumentObject)
		Dim method As MethodInfo = GetMethod(parent, "AddTab", 0)
		If (method IsNot Nothing) AndAlso (parent IsNot Nothing) Then method.Invoke(parent, Nothing)
	End Sub
	Private Sub AddLineBreak(ByVal parent As DocumentObject)
		Dim method As MethodInfo = GetMethod(parent, "AddLineBreak", 0)
		If (method IsNot Nothing) AndAlso (parent IsNot Nothing) Then method.Invoke(parent, Nothing)
	End Sub
#End Region

#Region "Conversion: Direct Addressing"
	''' <summary>
	''' Yields Nothing both for a Nothing converter and for one built without a flow document.
	''' </summary>
	Public Shared Widening Operator CType(ByVal source As MigraDocFlowDocumentConverter) As Document
		Return If(source Is Nothing, Nothing, source.MigraDocDocument)
	End Operator
#End Region

#Region "Conversion: FlowDocument --> Document"
	''' <summary>
	''' Styles are registered first, so later elements can refer to them by ID. Headers and footers
	''' go into the section created here, and content goes to whichever section is last when each
	''' element arrives.
	''' </summary>
	Private Sub ConvertToMigraDocDocument()
		If Me.FlowDocument Is Nothing Then Return
		Me.MigraDocDocument = New Document With {
			.UseCmykColor = False
		}

		Dim Section As Section = MigraDocDocument.AddSection()

		' This list of the document's style elements is passed to every Add, where GetStyle
		' resolves each element's style from it.
		Dim styles As List(Of IElementStyle) = Me.FlowDocument.Where(Function(e) TypeTest.IsElementStyle(e.GetType())).
													 Select(Function(e) CType(e, IElementStyle)).
													 ToList()
		For Each style In styles
			AddElementStyle(Me.MigraDocDocument, style)
		Next

		Dim firstPageHeader As List(Of IElementBase) = Me.FlowDocument.GetHeaderElements(True)
		If (firstPageHeader.Any()) Then
			' Either first-page headers or first-page footers switch on the separate first page
			' for the section.
			MigraDocDocument.LastSection.PageSetup.DifferentFirstPageHeaderFooter = True

			firstPageHeader.ForEach(Sub(e As IElementBase) Add(Section.Headers.FirstPage, e, styles))
		End If

		Dim firstPageFooter As List(Of IElementBase) = Me.FlowDocument.GetFooterElements(True)
		If (firstPageFooter.Any()) Then
			MigraDocDocument.LastSection.PageSetup.DifferentFirstPageHeaderFooter = True

			firstPageFooter.ForEach(Sub(e As IElementBase) Add(Section.Footers.FirstPage, e, styles))
		End If

		Dim headerPrimary As List(Of IElementBase) = Me.FlowDocument.GetHeaderElements(False)
		If (headerPrimary.Any()) Then headerPrimary.ForEach(Sub(e As IElementBase) Add(Section.Headers.Primary, e, styles))
		Dim footerPrimary As List(Of IElementBase) = Me.FlowDocument.GetFooterElements(False)
		If (footerPrimary.Any()) Then footerPrimary.ForEach(Sub(e As IElementBase) Add(Section.Footers.Primary, e, styles))

		Dim content As List(Of IElementBase) = Me.FlowDocument.GetContentElements()
		' A page style in the content opens a new section, so each element goes to the last one.
		If (content.Any()) Then content.ForEach(Sub(e As IElementBase) Add(MigraDocDocument.LastSection, e, styles))

	End Sub
#End Region

End Class
