''' <summary>
''' Holds a document's top-level elements in a lazily created list and exposes them for enumeration.
''' Add filters each candidate through the overridable CanAdd, which defers to NavigationDiagram,
''' and drops page breaks until an element passing IsElement is present. Simplify runs the style
''' simplifier and then the paragraph simplifier over this same document. Disposal just clears the
''' list.
''' </summary>
<Serializable>
Public Class FlowDocument
    Implements IFlowDocument,
               IDisposable

#Region "Collection"

    Private mElements As List(Of IElementBase)
    ''' <summary>
    ''' The list is created on first use, so the backing field may be Nothing until then without
    ''' callers checking for it.
    ''' </summary>
    Private ReadOnly Property Elements As List(Of IElementBase)
        Get
            If mElements Is Nothing Then
                mElements = New List(Of IElementBase)
            End If
            Return mElements
        End Get
    End Property

#End Region

#Region "Properties"

    Public Property CreatedDate As Date? Implements IFlowDocument.CreatedDate

#End Region

#Region "Methods"

    Public Overridable Function CanAdd(Element As IElementBase) As Boolean Implements IFlowDocument.CanAdd
        Return NavigationDiagram.CanAdd(Me, Element)
    End Function

    ''' <summary>
    ''' Returns True only if every argument passed CanAdd. A page break is counted as added even
    ''' when it is dropped because no IsElement item exists yet, so Add(pageBreak) on an empty
    ''' document stores nothing yet returns True. An empty array returns True (0 = 0), and a null
    ''' array returns False.
    ''' </summary>
    Public Function Add(ParamArray Elements As IElementBase()) As Boolean Implements IFlowDocument.Add
        If Elements IsNot Nothing Then
            Dim ElementCount As Integer = Elements.Count
            Dim AddedCount As Integer = 0
            For Each Element As IElementBase In Elements
                If CanAdd(Element) Then
                    If TypeTest.IsElementPageBreak(Element.GetType) Then
                        If Me.Elements.Any(Function(m) TypeTest.IsElement(m.GetType)) Then
                            Me.Elements.Add(Element)
                        End If
                        AddedCount += 1
                    Else
                        Me.Elements.Add(Element)
                        AddedCount += 1
                    End If
                End If
            Next
            Return AddedCount = ElementCount
        End If
        Return False
    End Function

    Public Function GetEnumerator() As IEnumerator(Of IElementBase) Implements IEnumerable(Of IElementBase).GetEnumerator
        Return Elements.GetEnumerator()
    End Function

    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Elements.GetEnumerator()
    End Function

    Public Sub Clear() Implements IFlowDocument.Clear
        Elements.Clear()
    End Sub

    Public Sub Simplify() Implements IFlowDocument.Simplify
        ' Styles are simplified before paragraphs, and each simplifier is handed this document.
        Dim styleSimplifier As New FlowDocumentStyleSimplifier(Me)
        styleSimplifier.Simplify()
        Dim paragraphSimplifier As New FlowDocumentParagraphSimplifier(Me)
        paragraphSimplifier.Simplify()
    End Sub

#End Region

#Region " IDisposable Support "
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Clear runs only on the first Dispose(True). The flag is set afterwards in every case, so
        ' later calls do nothing.
        If Not Me.disposedValue Then
            If disposing Then
                Clear()
            End If

        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
