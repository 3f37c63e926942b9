''' <summary>
''' The numbers equal the System.Drawing.Printing.PaperKind values for the same sizes, so do not
''' renumber existing members.
''' </summary>
Public Enum ElementPaperKind
    ' Summary:
    '     The paper type is not one of the predefined types or an external source.
    None
    '
    ' Summary:
    '     Letter paper (8.5 in. by 11 in.).
    Letter = 1
    ' Summary:
    '     Legal paper (8.5 in. by 14 in.).
    Legal = 5
    ' Summary:
    '     Ledger paper (17 in. by 11 in.).
    Ledger = 4
    ' Summary:
    '     Tabloid paper (11 in. by 17 in.).
    Tabloid = 3
    '
    ' Summary:
    '     A2 paper (420 millimeters by 594 millimeters).
    A2 = 66
    ' Summary:
    '     A3 paper (297 millimeters by 420 millimeters).
    A3 = 8
    ' Summary:
    '     A4 paper (210 millimeters by 297 millimeters).
    A4 = 9
    '
    ' Summary:
    '     A5 paper (148 millimeters by 210 millimeters).
    A5 = 11
    ' Summary:
    '     A6 paper (105 mm x 148 mm)
    A6 = 70
    '
    ' Summary:
    '     11 in x 17 in.
    Standard11x17 = 17
End Enum
