' Builds MigraDoc fonts by first creating a System.Drawing font from a name, an optional point
' size and a style, and then converting it. Two overloads do this conversion, one with a color and
' one without. The two-argument overload forwards to the style overload with Normal style. The
' temporary drawing font is disposed once the converted font exists.
Imports MigraDoc.DocumentObjectModel


Public NotInheritable Class MigraDocFontFactory

    Public Shared Function GetFont(FontName As String, SizeInPoints As Double?) As Font

        Return GetFont(FontName, SizeInPoints, ElementFontStyle.Normal)

    End Function

    Public Shared Function GetFont(FontName As String, SizeInPoints As Double?, FontStyle As ElementFontStyle) As Font

        ' A null size falls back to 10 points. The style is cast by its numeric value onto
        ' System.Drawing.FontStyle.
        Dim sysFont As New System.Drawing.Font(FontName, CSng(If(SizeInPoints, 10)), CType(FontStyle, System.Drawing.FontStyle))
        Dim mdFont As Font = sysFont.ToMigraDocFont
        sysFont.Dispose()

        Return mdFont

    End Function

    Public Shared Function GetFont(FontName As String, SizeInPoints As Double?, FontStyle As ElementFontStyle, FontColor As System.Drawing.Color) As Font

        Dim sysFont As New System.Drawing.Font(FontName, CSng(If(SizeInPoints, 10)), CType(FontStyle, System.Drawing.FontStyle))
        ' Rebuilds the color from its ARGB value, which drops any named-color identity while
        ' keeping the same channels.
        Dim sysFontColor As System.Drawing.Color = System.Drawing.Color.FromArgb(FontColor.ToArgb)

        Dim mdFont As Font = sysFont.ToMigraDocFont(sysFontColor)
        sysFont.Dispose()

        Return mdFont

    End Function

End Class
