''' <summary>
''' A width and height pair that can be built from one value, two values or another size. It counts
''' as empty when either side is not positive.
''' </summary>
<Serializable>
Public Structure ElementSize

    Public Sub New(uniformSize As Double)
        Me.New(uniformSize, uniformSize)
    End Sub

    Public Sub New(Width As Double, Height As Double)

        Me.Width = Width
        Me.Height = Height

    End Sub

    Public Sub New(size As ElementSize)
        Me.New(size.Width, size.Height)
    End Sub

    Public Property Width As Double

    Public Property Height As Double

    Public ReadOnly Property IsEmpty As Boolean
        Get
            ' For example, 5x0 or -1x3 is empty, while 0.1x0.1 is not.
            Return (Width <= 0 OrElse Height <= 0)
        End Get
    End Property

End Structure
