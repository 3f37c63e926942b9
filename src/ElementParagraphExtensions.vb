Imports System.Runtime.CompilerServices

Public Module ElementParagraphExtensions

    ''' <summary>
    ''' Builds a paragraph with the given style and text, appends it to element, and returns the new
    ''' paragraph so the caller can keep setting it up; the tab, new-line and glyph helpers below
    ''' all route through here.
    ''' </summary>
    <Extension()>
    Public Function AddParagraph(ByVal element As IElementParagraph, StyleID As String, Optional InnerText As String = Nothing) As ElementParagraph

        If element IsNot Nothing Then

            ' When InnerText is omitted the paragraph is still added, with its InnerText left as
            ' Nothing.
            Dim par As New ElementParagraph() With {.StyleID = StyleID, .InnerText = InnerText}
            element.Add(par)

            Return par

        Else
            ' A missing element adds nothing and yields Nothing rather than an error, so the
            ' helpers built on this return Nothing too.
            Return Nothing
        End If

    End Function

    <Extension()>
    Public Function AddTab(ByVal element As IElementParagraph, StyleID As String) As ElementParagraph
        Return element.AddParagraph(StyleID, vbTab)
    End Function

    <Extension()>
    Public Function AddNewLine(ByVal element As IElementParagraph, StyleID As String) As ElementParagraph
        Return element.AddParagraph(StyleID, Environment.NewLine)
    End Function

    <Extension()>
    Public Function AddRadioButton(ByVal element As IElementParagraph, StyleID As String, value? As Boolean) As ElementParagraph
        ' A Nothing value shows the unselected glyph, because If() treats a null Boolean? as
        ' False.
        Return element.AddParagraph(StyleID, If(value, "¤", "¡"))
    End Function

    <Extension()>
    Public Function AddCheckBox(ByVal element As IElementParagraph, StyleID As String, value? As Boolean) As ElementParagraph
        ' Same rule as radio buttons: Nothing gives the unchecked glyph.
        Return element.AddParagraph(StyleID, If(value, "þ", "¨"))
    End Function

End Module
