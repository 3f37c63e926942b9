''' <summary>
''' Resolves an element's style by returning the first entry whose ID equals its StyleID; a null
''' element, blank StyleID or null collection yields Nothing.
''' </summary>
Public Module ElementBaseExtensions

    <Extension()>
    Public Function GetStyle(element As IElementBase, styles As System.Collections.Generic.IEnumerable(Of IElementStyle)) As IElementStyle
        If element IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(element.StyleID) AndAlso styles IsNot Nothing Then
            Return styles.FirstOrDefault(Function(m) Object.Equals(m.ID, element.StyleID))
        End If
        Return Nothing
    End Function

End Module
