Imports System.Runtime.CompilerServices

Public Module ElementExtensions

    <Extension()>
    Public Function CreateParagraph(ByVal parentElement As IElementBase, Optional ByVal ID As String = Nothing, Optional ByVal InnerText As String = Nothing, Optional ByVal StyleID As String = StyleIdentifier.DefaultParagraphStyleID) As IElementParagraph

        ' The paragraph is only returned, not added to parentElement; the caller must add it.
        Dim res = New ElementParagraph() With {.ID = ID, .InnerText = InnerText, .StyleID = StyleID}

        Return res

    End Function

End Module
