Imports System.ComponentModel

''' <summary>
''' Specifies the unit of measure for the given data.
''' </summary>
Public Enum ElementGraphicsUnit
    ' Summary:
    '     Specifies the world coordinate system unit as the unit of measure.
    World
    '
    ' Summary:
    '     Specifies a device unit as the unit of measure.
    Display
    '       <summary>
    '   Specifies a device pixel as the unit of measure.
    '   If the GraphicsUnit property contains this value, calls to the
    '   transformation matrix, such as Matrix.Scale(Single, Single), use the current
    '   device transformation to calculate the matrix. (The current device transformation
    '   is different depending upon the instance of the Graphics object that calls the
    '   matrix.) No other transformations, for example, inherited transformations, are
    '   taken into account.
    '   In GDI+, no inheritance of transformations occurs regardless of what value the
    '   GraphicsUnit property contains.
    '   When the GraphicsUnit property contains Pixel, calls to the rendering methods,
    '   such as DrawLine(Pen, Point, Point), use the world-to-page transformation of the
    '   Graphics object that calls the method to calculate the size of a pixel. The
    '   world-to-page transformation, which is the same as the Transform property, takes
    '   into account inherited transformations.
    '   Setting the PageUnit property to GraphicsUnit.Pixel sets the presentation transform
    '   of the Graphics object to the identity matrix. The PageScale property is not
    '   changed.
    '   </summary>
    Pixel
    '
    ' Summary:
    '       <summary>
    '   Specifies a printer's point (1/72 inch) as the unit of measure.
    '   </summary>
    Point
    '
    ' Summary:
    '       <summary>
    '   Specifies the inch as the unit of measure.
    '   </summary>
    Inch
    '
    ' Summary:
    '       <summary>
    '   Specifies the document's 1/300 inch as the unit of measure.
    '   </summary>
    Document
    '
    ' Summary:
    '       <summary>
    '   Specifies the millimeter as the unit of measure.
    '   </summary>
    Millimeter
End Enum
