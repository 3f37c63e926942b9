''' <summary>
''' Computes the usable area of a page style from its paper kind, orientation, margins, header
''' height and footer height. ClientArea does the work: it subtracts the margins from the page size
''' in points, scales the result by ConversionFactor and converts it to the requested unit. The
''' Width and Height overloads take one dimension of that result. The margin helpers clamp missing
''' or negative values to zero and fold the header and footer heights into the top and bottom
''' margins.
''' </summary>
Public Module ElementPageStyleExtensions
    ''' <summary>
    ''' Applied to both the width and the height in ClientArea before the unit conversion.
    ''' </summary>
    Private Const ConversionFactor As Double = 1.3888888888888888

    <Extension()>
    Public Function ClientAreaWidth(ByVal pageStyle As IElementPageStyle) As Double
        Return ClientAreaWidth(pageStyle, ElementGraphicsUnit.Point)
    End Function

    <Extension()>
    Public Function ClientAreaWidth(ByVal pageStyle As IElementPageStyle, ByVal Unit As ElementGraphicsUnit) As Double
        Return ClientArea(pageStyle, Unit).Width
    End Function

    <Extension()>
    Public Function ClientAreaHeight(ByVal pageStyle As IElementPageStyle) As Double
        Return ClientArea(pageStyle, ElementGraphicsUnit.Point).Height
    End Function

    <Extension()>
    Public Function ClientAreaHeight(ByVal pageStyle As IElementPageStyle, ByVal Unit As ElementGraphicsUnit) As Double
        Return ClientArea(pageStyle, Unit).Height
    End Function

    <Extension()>
    Public Function ClientArea(ByVal pageStyle As IElementPageStyle, ByVal Unit As ElementGraphicsUnit) As ElementSize
        ' A Nothing page style gives a zero size, while the margin helpers below read pageStyle
        ' without any such check.
        If pageStyle IsNot Nothing Then
            Dim pagesize As ElementSize = PaperKindExtensions.GetPageSize(pageStyle.PaperKind, ElementGraphicsUnit.Point, pageStyle.Landscape)
            Dim LM As Double = LeftMargin(pageStyle)
            Dim RM As Double = RightMargin(pageStyle)
            ' Margins are clamped at zero, so a negative margin never widens the area: a page
            ' width of 600 with margins of 50 and 40 gives (600 - 90) times the factor.
            Dim Width As Double = ConversionFactor * (pagesize.Width - LM - RM)
            ' TopMargin and BottomMargin already include the header and footer heights, so the
            ' height leaves them out.
            Dim TM As Double = TopMargin(pageStyle)
            Dim BM As Double = BottomMargin(pageStyle)
            Dim Height As Double = ConversionFactor * (pagesize.Height - TM - BM)
            Return New ElementSize(PaperKindExtensions.ConvertToUnits(Width, Unit), PaperKindExtensions.ConvertToUnits(Height, Unit))
        Else
            Return New ElementSize(0)
        End If
    End Function

    <Extension()>
    Public Function LeftMargin(ByVal pageStyle As IElementPageStyle) As Double
        Return If(pageStyle.Margin.Left > 0, pageStyle.Margin.Left, 0)
    End Function

    <Extension()>
    Public Function TopMargin(ByVal pageStyle As IElementPageStyle) As Double
        Return If(pageStyle.Margin.Top > 0, pageStyle.Margin.Top, 0) + PageHeaderHeight(pageStyle)
    End Function

    <Extension()>
    Public Function RightMargin(ByVal pageStyle As IElementPageStyle) As Double
        Return If(pageStyle.Margin.Right > 0, pageStyle.Margin.Right, 0)
    End Function

    <Extension()>
    Public Function BottomMargin(ByVal pageStyle As IElementPageStyle) As Double
        Return If(pageStyle.Margin.Bottom > 0, pageStyle.Margin.Bottom, 0) + PageFooterHeight(pageStyle)
    End Function

    <Extension()>
    Public Function PageHeaderHeight(ByVal pageStyle As IElementPageStyle) As Double
        ' HeaderHeight is nullable, and both Nothing and negative values become 0.
        Dim HeaderHeight As Double = If(pageStyle.HeaderHeight, 0)
        Return If(HeaderHeight > 0, HeaderHeight, 0)
    End Function

    <Extension()>
    Public Function PageHeaderDistance(ByVal pageStyle As IElementPageStyle) As Double
        ' TopMargin is the clamped top margin plus the header height, so this returns the clamped
        ' margin alone: Margin.Top 20 with a header of 15 gives TopMargin 35 and a distance of 20,
        ' and Margin.Top 0 gives 0.
        Return If(PageHeaderHeight(pageStyle) < TopMargin(pageStyle),
            TopMargin(pageStyle) - PageHeaderHeight(pageStyle), 0)
    End Function

    <Extension()>
    Public Function PageFooterHeight(ByVal pageStyle As IElementPageStyle) As Double
        Dim FooterHeight As Double = If(pageStyle.FooterHeight, 0)
        Return If(FooterHeight > 0, FooterHeight, 0)
    End Function

    <Extension()>
    Public Function PageFooterDistance(ByVal pageStyle As IElementPageStyle) As Double
        ' Works like PageHeaderDistance and returns the clamped bottom margin without the footer
        ' height.
        Return If(PageFooterHeight(pageStyle) < BottomMargin(pageStyle),
            BottomMargin(pageStyle) - PageFooterHeight(pageStyle), 0)
    End Function
End Module
