''' <summary>
''' Holds a child list that subclasses fill through CanAdd; the base CanAdd returns False for every
''' item, so a plain ElementBase stays empty. The list is created on first use, and enumeration
''' gives each distinct item once.
''' </summary>
<Serializable()> Public Class ElementBase
    Implements IElementBase
    Public Overridable Property ID As String Implements IElementBase.ID
    Public Property StyleID As String Implements IElementBase.StyleID

    ''' <summary>
    ''' Subclasses override this to choose which children they accept; Add asks it once per item.
    ''' </summary>
    Public Overridable Function CanAdd(Item As IElementBase) As Boolean Implements IElementBase.CanAdd
        Return False
    End Function

    Private ReadOnly Property Items As List(Of IElementBase)
        Get
            If m_Items Is Nothing Then
                m_Items = New List(Of IElementBase)
            End If
            Return m_Items
        End Get
    End Property
    Private m_Items As List(Of IElementBase)

    Public Function Add(ParamArray Items() As IElementBase) As Boolean Implements IElementBase.Add
        If Items IsNot Nothing Then
            Dim ItemsCount As Integer = Items.Count
            Dim Count As Integer = 0
            For Each Item As IElementBase In Items
                If CanAdd(Item) Then
                    Me.Items.Add(Item)
                    Count += 1
                End If
            Next
            ' True only when every item was accepted, and an empty call also gives True; with 2 of
            ' 3 accepted the result is False, but those 2 stay added.
            Return Count = ItemsCount
        Else
            Return False
        End If
    End Function
    Public Sub Clear() Implements IElementBase.Clear
        Items.Clear()
    End Sub

    Public Function GetEnumerator() As IEnumerator(Of IElementBase) Implements IEnumerable(Of IElementBase).GetEnumerator
        ' An item added twice is stored twice but enumerated once, by Distinct's default equality.
        Return Items.Distinct.GetEnumerator
    End Function

    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator
    End Function

End Class
