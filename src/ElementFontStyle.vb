''' <summary>
''' Bold, Italic and Underline are distinct bits; Normal sets no bit.
''' </summary>
Public Enum ElementFontStyle
    Normal = 0 ' Regular
    Bold = 1
    Italic = 2
    Underline = 4
End Enum
