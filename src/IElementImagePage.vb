''' <summary>
''' Holds an image page's content as a raw byte array.
''' </summary>
Public Interface IElementImagePage

    Property RawData As Byte()

End Interface
