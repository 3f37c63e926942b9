''' <summary>
''' Default and MigraDocDDL share 0 and compare equal; PDF 1, RTF 2.
''' </summary>
Public Enum FlowDocumentMimeType
    [Default] = 0
    MigraDocDDL = 0
    PDF
    RTF
End Enum
