''' <summary>
''' Font-family constants for the names stored; Helvetica maps to "Arial" and ZapfDingBats to
''' "WingDings".
''' </summary>
Public NotInheritable Class ElementFontName
    Public Const Courier As String = "Courier"
    Public Const Helvetica As String = "Arial"
    Public Const Symbol As String = "Symbol"
    Public Const Times As String = "Times"
    Public Const TimesRoman As String = "Times New Roman"
    Public Const ZapfDingBats As String = "WingDings"
End Class
