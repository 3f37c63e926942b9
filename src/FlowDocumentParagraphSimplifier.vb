''' <summary>
''' Flattens paragraphs by folding each paragraph's leading childless child paragraphs into its own
''' text. Simplify walks the document's elements and passes each one to SimplifyParagraph.
''' SimplifyParagraph recurses depth-first, so inner paragraphs are flattened before their parents.
''' IsEndOfSentence and EndsWithSpace choose the separator used when texts are joined.
''' </summary>
Public Class FlowDocumentParagraphSimplifier

  Private Property FlowDocument As IFlowDocument

  Sub New(FlowDocument As IFlowDocument)

    Me.FlowDocument = FlowDocument

  End Sub

  Public Sub Simplify()

    If Me.FlowDocument IsNot Nothing Then

      Dim elements = Me.FlowDocument.Where(Function(m) TypeTest.IsElement(m.GetType)).ToList
      elements.ForEach(Sub(m) SimplifyParagraph(m))

    End If

  End Sub

  Private Function IsEndOfSentence(value As String) As Boolean

    ' Concatenating with String.Empty turns Nothing into an empty string before the string calls.
    value = String.Empty + value
    value = value.TrimEnd

    Return value.EndsWith(".") OrElse
           value.EndsWith("?") OrElse
           value.EndsWith("!") OrElse
           value.EndsWith(".""") OrElse
           value.EndsWith("?""") OrElse
           value.EndsWith("!""")

  End Function

  Private Function EndsWithSpace(value As String) As Boolean

    value = String.Empty + value

    Return value.EndsWith(" ")

  End Function

  Public Sub SimplifyParagraph(element As IElementBase)

    If element Is Nothing Then Exit Sub

    If element.Any Then

      ' Children are simplified first, on a copied list, so nested paragraphs are already merged
      ' when their parent examines them.
      Dim childElements = element.ToList
      childElements.ForEach(Sub(m) SimplifyParagraph(m))

    End If

    If Not TypeTest.IsElementParagraph(element.GetType) Then Exit Sub

    Dim paragraph As IElementParagraph = element
    paragraph.InnerText = String.Empty + paragraph.InnerText

    ' The children are copied and the paragraph cleared so it can be rebuilt. Merged children are
    ' dropped and the rest are re-added in their original order.
    Dim children = paragraph.ToList
    paragraph.Clear()

    ' Only a leading run merges. The loop stops at the first child that is not a paragraph, has
    ' children, or has a different non-blank StyleID.
    While children.Any AndAlso
        TypeTest.IsElementParagraph(children(0).GetType) AndAlso
        Not children(0).Any

      Dim child As IElementParagraph = children(0)
      Dim value As String = String.Empty + child.InnerText
      value = value.TrimEnd

      If String.IsNullOrWhiteSpace(child.StyleID) OrElse
         String.Equals(paragraph.StyleID, child.StyleID) Then
        children.RemoveAt(0)

        If String.IsNullOrWhiteSpace(paragraph.InnerText) Then
          paragraph.InnerText = value
        ElseIf IsEndOfSentence(paragraph.InnerText) Then
          paragraph.InnerText = paragraph.InnerText.TrimEnd + "  " + value
        ElseIf EndsWithSpace(paragraph.InnerText) Then
          paragraph.InnerText = paragraph.InnerText + value
        Else
          paragraph.InnerText = paragraph.InnerText + " " + value
        End If

      Else

        Exit While

      End If

    End While

    children.ForEach(Sub(e) paragraph.Add(e))

  End Sub

End Class
