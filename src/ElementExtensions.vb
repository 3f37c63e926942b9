' Adds an extension method that builds a new paragraph element from an optional ID, inner text and
' style ID; the style ID defaults to the default paragraph style.
Imports System.Runtime.CompilerServices

Public Module ElementExtensions

    <Extension()>
    Public Function CreateParagraph(ByVal parentElement As IElementBase, Optional ByVal ID As String = Nothing, Optional ByVal InnerText As String = Nothing, Optional ByVal StyleID As String = StyleIdentifier.DefaultParagraphStyleID) As IElementParagraph

        Return New ElementParagraph() With {.ID = ID, .InnerText = InnerText, .StyleID = StyleID}

    End Function

End Module
