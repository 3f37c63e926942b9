''' <summary>
''' Merges styles that share a data hash, drops styles no item references, and drops page styles
''' equal to the page style before them. The document is rewritten in place.
''' </summary>
Public Class FlowDocumentStyleSimplifier
    ''' <summary>
    ''' <para>
    ''' PS: If a FlowDocumenty is created with MigraDoc.DocumentObjectModel by using
    ''' the "Add" methods for creation of the "FlowDocument" it is done for every
    ''' "FlowElement" element that is created. There for every style decribed below
    ''' is created for each of the elements. This makes the file convertion quite 
    ''' slow when file sizes get bigger because for each of the element for which a
    ''' style was created a different "StyleID" property value is generated. So every
    ''' style will be used only once.
    ''' </para>
    ''' <para>
    ''' For this reason the FlowDocument is simplifyed before the convertion. In this
    ''' simplifyed FlowDocument a style is only created once and the StyleID's of the
    ''' elements are matching the style IDs. In the use case decribed above this makes
    ''' the converion very fast as well. This is done in the background. The user of 
    ''' the PdfSharp.Wrapper wouldn't notice this functionality.
    ''' </para>
    ''' </summary>
    Public Sub New(ByVal FlowDocument As PdfSharp.Wrapper.IFlowDocument)
        Me.FlowDocument = FlowDocument
    End Sub

    Private Property FlowDocument As PdfSharp.Wrapper.IFlowDocument

    Public Sub Simplify()
        If FlowDocument IsNot Nothing Then
            ' Both simplifications read the current content, and SimplifyStyles also rewrites
            ' element StyleIDs, so both must run before Clear.
            Dim Styles As List(Of IElementStyle) = SimplifyStyles()
            Dim PageStyles As List(Of IElementPageStyle) = SimplifyPageStyles()
            ' This is captured before Clear and keeps the original order. Items that are neither
            ' elements nor page styles are not carried over. Styles come back only through the
            ' Styles list.
            Dim Content As List(Of IElementBase) = (From e In FlowDocument
                                                     Where TypeTest.IsElement(e.GetType) OrElse _
                                                         TypeTest.IsElementPageStyle(e.GetType)
                                                     Select e).ToList
            FlowDocument.Clear()
            ' Styles are placed ahead of every element and page style, whatever their former
            ' position.
            If Styles.Any Then
                For Each Style As IElementStyle In Styles
                    FlowDocument.Add(Style)
                Next
            End If
            If Content.Any Then
                For Each Item As IElementBase In Content
                    ' A page style missing from PageStyles is dropped. An element is always kept.
                    If (TypeTest.IsElement(Item.GetType)) OrElse (PageStyles.Contains(Item)) Then
                        FlowDocument.Add(Item)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' <para>
    ''' PS: In the function below the styles are simplifyed. Not only all styles that
    ''' are made twice are removed. Furthermore all styles that are not needed are
    ''' removed as well. This is importent to make sure that the RtfRenderer is able
    ''' to convert the FlowDocument. Otherwise the conversion might result in wrong 
    ''' paper size for example if a diffrent style is set so that two diffrent styles
    ''' which are describing to diffrent paper sizes would end up in the Rtf file and 
    ''' laibre office wouldn't like that.
    ''' </para>
    ''' </summary>
    Private Function SimplifyStyles() As List(Of IElementStyle)
        ' This is keyed by data hash, and the first style seen with a given hash is the one kept.
        Dim DataHash As New Dictionary(Of String, IElementStyle)
        Dim StringStyleIDs As New List(Of String)
        If FlowDocument IsNot Nothing Then
            Dim Styles As List(Of IElementStyle) = (From e In FlowDocument
                                                    Where TypeTest.IsElementStyle(e.GetType)
                                                    Select CType(e, IElementStyle)).ToList
            For Each Style As IElementStyle In Styles
                Dim Hash As String = Style.GetDataHash
                If Not DataHash.ContainsKey(Hash) Then
                    DataHash.Add(Hash, Style)
                Else
                    ' A later duplicate is merged into the kept style. If S1 and S2 share a hash,
                    ' every element using S2's ID gets S1's ID, and S2 is never added.
                    Dim NewStyleID As String = DataHash(Hash).ID
                    Dim OldStyleID As String = Style.ID
                    Dim Elements As List(Of IElementBase) = (From e In FlowDocument
                                                             Where TypeTest.IsElement(e.GetType)
                                                             Select e).ToList
                    ' Only top-level elements are passed here, and ReplaceStyleID walks their
                    ' children.
                    Elements.ForEach(Sub(e) ReplaceStyleID(e, OldStyleID, NewStyleID))
                End If
            Next
            ' The IDs are collected after all replacements, so the IDs of merged duplicates are no
            ' longer counted.
            StringStyleIDs = GetUsedStyleIDs()
        End If
        ' A kept style that no item references is left out. Without a FlowDocument the result is
        ' empty.
        Dim NewStyles As List(Of IElementStyle) = (From s As KeyValuePair(Of String, IElementStyle) In DataHash
                                                   Where StringStyleIDs.Contains(s.Value.ID)
                                                   Select s.Value).ToList
        Return NewStyles
    End Function
    ''' <summary>
    ''' <para>
    ''' PS: The following two functions are used to determin which styles are used 
    ''' in the FlowDocument.
    ''' </para>
    ''' </summary>
    Private Function GetUsedStyleIDs() As List(Of String)
        Dim Items As New List(Of String)
        ' Walks every top-level item and all its descendants, not only elements.
        Dim Elements As List(Of IElementBase) = FlowDocument.ToList
        For Each Element As IElementBase In Elements
            GetUsedStyleIDs(Element, Items)
        Next
        Return Items
    End Function
    Private Sub GetUsedStyleIDs(ByVal element As IElementBase, ByRef Items As List(Of String))
        ' Blank or whitespace IDs are skipped, and each ID is listed once.
        If Not String.IsNullOrWhiteSpace(element.StyleID) Then
            If Not Items.Contains(element.StyleID) Then Items.Add(element.StyleID)
        End If
        Dim Elements As List(Of IElementBase) = element.ToList
        For Each ChildElement As IElementBase In Elements
            GetUsedStyleIDs(ChildElement, Items)
        Next
    End Sub

    ''' <summary>
    ''' <para>
    ''' Remove not needed page styles... If two page styles are following each
    ''' other then remove one of them. It is not needed.
    ''' </para>
    ''' </summary>
    Private Function SimplifyPageStyles() As List(Of IElementPageStyle)
        Dim Items As New List(Of IElementPageStyle)
        Dim LastDataHash As String = Nothing
        If FlowDocument IsNot Nothing Then
            Dim Styles As List(Of IElementPageStyle) = (From e In FlowDocument
                                                        Where TypeTest.IsElementPageStyle(e.GetType)
                                                        Select CType(e, IElementPageStyle)).ToList
            ' Only the last kept page style is compared, and content between page styles is
            ' ignored. Hashes A, A, B, A give A, B, A, even with paragraphs between the first two.
            For Each Style As IElementPageStyle In Styles
                Dim CurrentDataHash As String = Style.GetDataHash
                If Not String.Equals(LastDataHash, CurrentDataHash) Then
                    Items.Add(Style)
                    LastDataHash = CurrentDataHash
                End If
            Next
        End If
        Return Items
    End Function

    ''' <summary>
    ''' <para>
    ''' To change the style used for some "Element" to delete off two style that
    ''' will not be needed anymore and create one new style and to give an element
    ''' its new StyleID.
    ''' </para>
    ''' </summary>
    Private Sub ReplaceStyleID(ByVal element As IElementBase, ByVal OldStyleID As String, ByVal NewStyleID As String)
        If element IsNot Nothing Then
            ' Only elements are rewritten, and recursion follows only element children, so
            ' anything below a non-element child keeps its old ID.
            If TypeTest.IsElement(element.GetType) AndAlso String.Equals(element.StyleID, OldStyleID) Then element.StyleID = NewStyleID
            Dim Elements As List(Of IElementBase) = (From m In element
                                                     Where TypeTest.IsElement(m.GetType)
                                                     Select m).ToList
            Elements.ForEach(Sub(m) ReplaceStyleID(m, OldStyleID, NewStyleID))
        End If
    End Sub

End Class
