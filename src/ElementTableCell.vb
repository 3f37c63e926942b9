 
''' <summary>
''' A table cell that starts with the default cell style, carries optional row and column spans, and
''' leaves child acceptance to NavigationDiagram. The module adds paragraph-building helpers on top
''' of it.
''' </summary>
<Serializable>
Public Class ElementTableCell
    Inherits ElementBase
    Implements IElementTableCell
    Public Sub New()
        StyleID = StyleIdentifier.DefaultCellStyleID
    End Sub

    Public Property ColumnSpan As Integer? Implements IElementTableCell.ColumnSpan
    Public Property RowSpan As Integer? Implements IElementTableCell.RowSpan

    Public Overrides Function CanAdd(Item As IElementBase) As Boolean Implements IElementTableCell.CanAdd
        Return NavigationDiagram.CanAdd(Me, Item)
    End Function

End Class

Public Module ElementTableCellExtensions

    ''' <summary>
    ''' Creates a paragraph with the given style and text, passes it to the cell's Add, and returns
    ''' it. A null cell creates nothing and returns Nothing. AddTab, AddNewLine and the button
    ''' helpers all route through here.
    ''' </summary>
    <Extension()>
    Public Function AddParagraph(element As IElementTableCell, StyleID As String, Optional InnerText As String = Nothing) As ElementParagraph
        If element IsNot Nothing Then
            Dim Item As New ElementParagraph() With {.StyleID = StyleID,
                                                         .InnerText = InnerText}
            element.Add(Item)
            Return Item
        End If
        Return Nothing
    End Function

    <Extension()>
    Public Function AddTab(element As IElementTableCell, StyleID As String) As ElementParagraph
        Return AddParagraph(element, StyleID, vbTab)
    End Function

    <Extension()>
    Public Function AddNewLine(element As IElementTableCell, StyleID As String) As ElementParagraph
        Return AddParagraph(element, StyleID, Environment.NewLine)
    End Function

    <Extension()>
    Public Function AddRadioButton(element As IElementTableCell, StyleID As String, value As Boolean?) As ElementParagraph
        ' True picks one character; False and Nothing both pick the other, so an unset value
        ' renders the same as False.
        Return AddParagraph(element, StyleID, If(If(value, False), ChrW(164), ChrW(161)))
    End Function

    <Extension()>
    Public Function AddCheckBox(element As IElementTableCell, StyleID As String, value As Boolean?) As ElementParagraph
        ' Uses the same True versus False-or-Nothing rule as AddRadioButton, with a different
        ' character pair.
        Return AddParagraph(element, StyleID, If(If(value, False), ChrW(254), ChrW(168)))
    End Function

End Module
