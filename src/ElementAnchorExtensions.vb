Imports System.Runtime.CompilerServices

Public Module ElementAnchorExtensions

    <Extension()>
    Public Function IsLeftAligned(Anchor As ElementAnchor) As Boolean
        ' True when any bit of the mask is set. 73 is 1 + 8 + 64, so one anchor can test true on
        ' several sides.
        Return (CInt(Anchor) And 73) > 0
    End Function

    <Extension()>
    Public Function IsRightAligned(Anchor As ElementAnchor) As Boolean
        Return (CInt(Anchor) And 292) > 0
    End Function

    <Extension()>
    Public Function IsTopAligned(Anchor As ElementAnchor) As Boolean
        Return (CInt(Anchor) And 7) > 0
    End Function

    <Extension()>
    Public Function IsBottomAligned(Anchor As ElementAnchor) As Boolean
        Return (CInt(Anchor) And 448) > 0
    End Function

End Module
