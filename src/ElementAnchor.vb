''' <summary>
''' Nine grid positions, each a distinct power of two from 1 to 256.
''' </summary>
Public Enum ElementAnchor
    TopLeft = 1
    TopCenter = 2
    TopRight = 4
    MiddleLeft = 8
    MiddleCenter = 16
    MiddleRight = 32
    BottomLeft = 64
    BottomCenter = 128
    BottomRight = 256
End Enum
