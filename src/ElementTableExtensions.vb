''' <summary>
''' Builds and counts the parts of a table. AddColumn and AddRow construct items through
''' CreateColumn and CreateRow, then pass them to the table's Add. ColumnCount and RowCount filter
''' the table's direct children with the type tests. The Create methods ignore their table argument
''' and do not attach the item, so only the Add variants insert anything.
''' </summary>
Public Module ElementTableExtensions

    <Extension()>
    Public Function AddColumn(parentElement As IElementTable, StyleID As String) As ElementTableColumn
        ' A null table gives Nothing and builds no column; AddRow follows the same pattern.
        If parentElement IsNot Nothing Then
            Dim Item = ElementTableExtensions.CreateColumn(parentElement, StyleID:=StyleID)
            parentElement.Add(Item)
            Return Item
        End If
        Return Nothing
    End Function

    <Extension()>
    Public Function AddRow(parentElement As IElementTable, StyleID As String) As ElementTableRow
        If parentElement IsNot Nothing Then
            Dim Item = ElementTableExtensions.CreateRow(parentElement, StyleID:=StyleID)
            parentElement.Add(Item)
            Return Item
        End If
        Return Nothing
    End Function

    <Extension()>
    Public Function CreateColumn(parentElement As IElementTable, Optional ID As String = Nothing, Optional StyleID As String = StyleIdentifier.DefaultColumnStyleID) As ElementTableColumn
        ' Both initializer values replace what the constructor set. An explicit null StyleID
        ' therefore clears the default style, and ID is assigned Nothing unless one is given.
        Return New ElementTableColumn() With {.ID = ID,
                                              .StyleID = StyleID}
    End Function

    <Extension()>
    Public Function CreateRow(parentElement As IElementTable, Optional ID As String = Nothing, Optional StyleID As String = StyleIdentifier.DefaultRowStyleID) As ElementTableRow
        Return New ElementTableRow() With {.ID = ID,
                                           .StyleID = StyleID}
    End Function

    ''' <summary>
    ''' Counts only direct children that pass the column test; a null table gives 0.
    ''' </summary>
    <Extension()>
    Public Function ColumnCount(table As IElementTable) As Integer
        If table IsNot Nothing Then
            Return (From m In table Where TypeTest.IsElementTableColumn(m.GetType)).Count
        End If
        Return 0
    End Function

    <Extension()>
    Public Function RowCount(table As IElementTable) As Integer
        ' Counts only direct children that pass the row test; a null table gives 0.
        If table IsNot Nothing Then
            Return (From m In table Where TypeTest.IsElementTableRow(m.GetType)).Count
        End If
        Return 0
    End Function

End Module
