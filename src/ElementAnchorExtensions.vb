Imports System.Runtime.CompilerServices

''' <summary>
''' Each test masks the anchor with the three flags along one edge, so MiddleLeft and MiddleRight
''' count as left or right yet match neither the top nor the bottom test.
''' </summary>
Public Module ElementAnchorExtensions

    <Extension()>
    Public Function IsLeftAligned(Anchor As ElementAnchor) As Boolean
        ' True when any bit of the mask is set, so one anchor can test true on several sides.
        Return (Anchor And (ElementAnchor.TopLeft Or ElementAnchor.MiddleLeft Or ElementAnchor.BottomLeft)) > 0
    End Function

    <Extension()>
    Public Function IsRightAligned(Anchor As ElementAnchor) As Boolean
        ' A result of zero means none of the three right-edge flags is set, e.g. TopCenter alone
        ' gives False.
        Return (Anchor And (ElementAnchor.TopRight Or ElementAnchor.MiddleRight Or ElementAnchor.BottomRight)) > 0
    End Function

    <Extension()>
    Public Function IsTopAligned(Anchor As ElementAnchor) As Boolean
        Return (Anchor And (ElementAnchor.TopLeft Or ElementAnchor.TopCenter Or ElementAnchor.TopRight)) > 0
    End Function

    <Extension()>
    Public Function IsBottomAligned(Anchor As ElementAnchor) As Boolean
        Return (Anchor And (ElementAnchor.BottomLeft Or ElementAnchor.BottomCenter Or ElementAnchor.BottomRight)) > 0
    End Function

End Module
