' Holds page layout settings: orientation, margins, paper kind and optional header and footer
' heights. GetDataHash turns these settings into a short fingerprint, so equal settings give equal
' strings.
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports System.IO

<Serializable>
Public Class ElementPageStyle
    Inherits ElementBase

    Implements IElementPageStyle

    Public Sub New()

        ' New styles start as Letter paper with an 18-unit margin on all four sides.
        PaperKind = ElementPaperKind.Letter
        Margin = New ElementThickness(18)

    End Sub

    Public Property Landscape As Boolean Implements IElementPageStyle.Landscape

    Public Property Margin As ElementThickness Implements IElementPageStyle.Margin

    Public Property PaperKind As ElementPaperKind Implements IElementPageStyle.PaperKind

    Public Property HeaderHeight As Double? Implements IElementPageStyle.HeaderHeight

    Public Property FooterHeight As Double? Implements IElementPageStyle.FooterHeight

    ''' <summary>
    ''' Writes the settings in a fixed order to a binary stream and returns the Base64 MD5 of those
    ''' bytes, which is always 24 characters.
    ''' </summary>
    Public Function GetDataHash() As String Implements IElementPageStyle.GetDataHash

        Using ms As New MemoryStream

            Using bw As New BinaryWriter(ms)

                bw.Write(Landscape)
                bw.Write(Me.LeftMargin())
                bw.Write(Me.TopMargin())
                bw.Write(Me.RightMargin())
                bw.Write(Me.BottomMargin())
                bw.Write(CInt(PaperKind))
                ' A missing height is written as 0, so null and an explicit 0 give the same hash.
                bw.Write(If(HeaderHeight, 0R))
                bw.Write(If(FooterHeight, 0R))

                bw.Flush()

                ' ComputeHash reads from the current position. Without rewinding, it would hash no
                ' bytes and every style would get the same result.
                ms.Seek(0, SeekOrigin.Begin)

                Using md5 As New MD5CryptoServiceProvider

                    Return Convert.ToBase64String(md5.ComputeHash(ms))

                End Using

            End Using

        End Using

    End Function

End Class
