''' <summary>
''' Four-sided edge values such as margins, given per side or as one uniform value.
''' </summary>
<Serializable>
Public Structure ElementThickness

    ''' <summary>
    ''' For example, New ElementThickness(18) sets all four sides to 18.
    ''' </summary>
    Public Sub New(uniformSize As Double)
        Me.New(uniformSize, uniformSize, uniformSize, uniformSize)
    End Sub

    Public Sub New(Left As Double, Top As Double, Right As Double, Bottom As Double)

        Me.Left = Left
        Me.Top = Top
        Me.Right = Right
        Me.Bottom = Bottom

    End Sub

    Public Property Left As Double

    Public Property Top As Double

    Public Property Right As Double

    Public Property Bottom As Double

End Structure
