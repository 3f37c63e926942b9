''' <summary>
''' Fixed style ID strings for the default style and for the default table, row, column, cell and
''' paragraph styles.
''' </summary>
Public NotInheritable Class StyleIdentifier
    Public Const DefaultID As String = "Normal"
    Public Const DefaultTableStyleID As String = "DefaultTableStyle"
    Public Const DefaultRowStyleID As String = "DefaultRowStyle"
    Public Const DefaultColumnStyleID As String = "DefaultColumnStyle"
    Public Const DefaultCellStyleID As String = "DefaultCellStyle"
    Public Const DefaultParagraphStyleID As String = "DefaultParagraphStyle"
End Class
