Imports System.Drawing


Public Class MigraDocElementStyleConverter

#Region "ElementStyle"

    ''' <summary>
    ''' This starts from a new, blank element style. The MigraDoc style is created later by the
    ''' widening conversion.
    ''' </summary>
    Public Sub New()
        ElementStyle = New ElementStyle()
    End Sub

    Public Sub New(ByVal ElementStyle As IElementStyle)
        Me.ElementStyle = ElementStyle
    End Sub

    Public Sub New(ByVal MigraDocStyle As MigraDoc.DocumentObjectModel.Style, ElementStyle As IElementStyle)
        Me.MigraDocStyle = MigraDocStyle
        Me.ElementStyle = ElementStyle
        ' Only this constructor copies values right away. The other constructors leave
        ' MigraDocStyle unset, so copying waits until the widening conversion.
        CopyValuesFrom(Me.ElementStyle)
    End Sub


    Private Sub CopyValuesFrom(ByVal SourceStyle As IElementStyle)

        ' With no source or no target style, nothing is changed.
        If SourceStyle Is Nothing OrElse MigraDocStyle Is Nothing Then
            Return
        End If

        CopyAnchorStyleFrom(SourceStyle)
        CopyBackgroundStyleFrom(SourceStyle)
        CopyBorderStyleFrom(SourceStyle)
        CopyMarginStyleFrom(SourceStyle)
        CopyFontStyleFrom(SourceStyle)
        CopyLineSpacingStyleFrom(SourceStyle)
        CopyPaddingStyleFrom(SourceStyle)
    End Sub

    Private Sub CopyAnchorStyleFrom(ByVal SourceStyle As IElementStyle)

        If SourceStyle Is Nothing OrElse MigraDocStyle Is Nothing Then
            Return
        End If

        If SourceStyle.IsAnchorDefined Then
            MigraDocStyle.ParagraphFormat.Alignment = SourceStyle.Anchor.ToMigraDocParagraphAlignment()
        End If

    End Sub

    Private Sub CopyBackgroundStyleFrom(ByVal SourceStyle As IElementStyle)
        If SourceStyle Is Nothing Then
            Return
        End If
        ' This dereferences MigraDocStyle without a check. Its only caller, CopyValuesFrom,
        ' has already made sure it is set.
        Call CopyBackgroundStyleFrom(MigraDocStyle.ParagraphFormat.Shading, SourceStyle)
    End Sub

    Public Shared Sub CopyBackgroundStyleFrom(ByVal Shading As MigraDoc.DocumentObjectModel.Shading, ByVal SourceStyle As IElementStyle)

        If Shading IsNot Nothing AndAlso SourceStyle IsNot Nothing Then
            ' An empty background colour leaves the current shading as it is. Unlike borders,
            ' it is not cleared.
            If Not SourceStyle.BackgroundColor.IsEmpty Then
                Shading.Color = SourceStyle.BackgroundColor.ToMigraDocColor()
                Shading.Visible = True
            End If
        End If
    End Sub


    Public Shared Sub CopyBorderStyleFrom(ByVal Borders As MigraDoc.DocumentObjectModel.Borders, ByVal SourceStyle As IElementStyle)
        Dim _Borders As MigraDoc.DocumentObjectModel.Borders = Borders
        Dim ElementStyle As IElementStyle = SourceStyle


        If _Borders IsNot Nothing AndAlso ElementStyle IsNot Nothing Then
            ' Each side is set on its own, and all sides share one BorderColor. A width of
            ' zero or less clears that side's width and colour rather than keeping an
            ' inherited value.
            If ElementStyle.LeftBorder > 0 Then
                ' The plain Double constructor of Unit takes the value in points.
                _Borders.Left.Width = New MigraDoc.DocumentObjectModel.Unit(ElementStyle.LeftBorder)
                _Borders.Left.Color = ElementStyle.BorderColor.ToMigraDocColor()
            Else
                _Borders.Left.Width = New MigraDoc.DocumentObjectModel.Unit()
                _Borders.Left.Color = Color.Empty.ToMigraDocColor()
            End If

            If ElementStyle.TopBorder > 0 Then
                _Borders.Top.Width = New MigraDoc.DocumentObjectModel.Unit(ElementStyle.TopBorder)
                _Borders.Top.Color = ElementStyle.BorderColor.ToMigraDocColor()
            Else
                _Borders.Top.Width = New MigraDoc.DocumentObjectModel.Unit()
                _Borders.Top.Color = Color.Empty.ToMigraDocColor()
            End If

            If ElementStyle.RightBorder > 0 Then
                _Borders.Right.Width = New MigraDoc.DocumentObjectModel.Unit(ElementStyle.RightBorder)
                _Borders.Right.Color = ElementStyle.BorderColor.ToMigraDocColor()
            Else
                _Borders.Right.Width = New MigraDoc.DocumentObjectModel.Unit()
                _Borders.Right.Color = Color.Empty.ToMigraDocColor()
            End If

            If ElementStyle.BottomBorder > 0 Then
                _Borders.Bottom.Width = New MigraDoc.DocumentObjectModel.Unit(ElementStyle.BottomBorder)
                _Borders.Bottom.Color = ElementStyle.BorderColor.ToMigraDocColor()
            Else
                _Borders.Bottom.Width = New MigraDoc.DocumentObjectModel.Unit()
                _Borders.Bottom.Color = Color.Empty.ToMigraDocColor()
            End If

        End If

    End Sub

    Private Sub CopyBorderStyleFrom(ByVal SourceStyle As IElementStyle)
        If Me.MigraDocStyle IsNot Nothing Then
            Call CopyBorderStyleFrom(Me.MigraDocStyle.ParagraphFormat.Borders, SourceStyle)
        End If
    End Sub


    Public Shared Sub CopyMarginStyleFrom(ByVal ParagraphFormat As MigraDoc.DocumentObjectModel.ParagraphFormat, ByVal SourceStyle As IElementStyle)
        Dim _ParagraphFormat As MigraDoc.DocumentObjectModel.ParagraphFormat = ParagraphFormat
        Dim ElementStyle As IElementStyle = SourceStyle

        If _ParagraphFormat IsNot Nothing AndAlso ElementStyle IsNot Nothing Then
            ' Left and right margins become indents, and top and bottom margins become space
            ' before and after. A value of zero or less resets the setting to an empty unit.
            If ElementStyle.LeftMargin > 0 Then
                _ParagraphFormat.LeftIndent = New MigraDoc.DocumentObjectModel.Unit(ElementStyle.LeftMargin)
            Else
                _ParagraphFormat.LeftIndent = New MigraDoc.DocumentObjectModel.Unit()
            End If

            If ElementStyle.TopMargin > 0 Then
                _ParagraphFormat.SpaceBefore = New MigraDoc.DocumentObjectModel.Unit(ElementStyle.TopMargin)
            Else
                _ParagraphFormat.SpaceBefore = New MigraDoc.DocumentObjectModel.Unit()
            End If

            If ElementStyle.RightMargin > 0 Then
                _ParagraphFormat.RightIndent = New MigraDoc.DocumentObjectModel.Unit(ElementStyle.RightMargin)
            Else
                _ParagraphFormat.RightIndent = New MigraDoc.DocumentObjectModel.Unit()
            End If

            If ElementStyle.BottomMargin > 0 Then
                _ParagraphFormat.SpaceAfter = New MigraDoc.DocumentObjectModel.Unit(ElementStyle.BottomMargin)
            Else
                _ParagraphFormat.SpaceAfter = New MigraDoc.DocumentObjectModel.Unit()
            End If
        End If

    End Sub

    Private Sub CopyMarginStyleFrom(ByVal SourceStyle As IElementStyle)
        If MigraDocStyle IsNot Nothing Then
            Call CopyMarginStyleFrom(Me.MigraDocStyle.ParagraphFormat, SourceStyle)
        End If
    End Sub

    Private Sub CopyFontStyleFrom(ByVal SourceStyle As IElementStyle)

        If SourceStyle Is Nothing OrElse MigraDocStyle Is Nothing Then
            Return
        End If

        ' The font is only replaced when the source defines one. Otherwise the style keeps the
        ' font it already has.
        If SourceStyle.IsFontDefined() Then
            MigraDocStyle.Font = MigraDocFontFactory.GetFont(SourceStyle.FontName,
                                                              SourceStyle.FontSize,
                                                              SourceStyle.FontStyle,
                                                              SourceStyle.FontColor)
        End If


    End Sub

    Private Sub CopyLineSpacingStyleFrom(ByVal SourceStyle As IElementStyle)
        If SourceStyle Is Nothing OrElse MigraDocStyle Is Nothing Then
            Return
        End If

        ' A missing font size counts as 0, so the AtLeast branch below then gives a spacing of
        ' 0.
        Dim FontSize As Double = If(SourceStyle.FontSize.HasValue,
                                      SourceStyle.FontSize.Value,
                                      0)

        Dim LineSpacingPercentage As Double = SourceStyle.LineSpacingPercentage()

        ' The percentage is extra spacing on top of one line and is rounded to two places, so
        ' 1.0, 0.5 and 0.0 map to MigraDoc's Double, OnePtFive and Single rules, and a value
        ' such as 0.999 counts as 1.0.
        Select Case Math.Round(LineSpacingPercentage, 2)
            Case 1.0R
                ' The explicit spacing is reset so that only the named rule decides the spacing.
                MigraDocStyle.ParagraphFormat.Values.LineSpacing = Nothing
                MigraDocStyle.ParagraphFormat.LineSpacingRule = MigraDoc.DocumentObjectModel.LineSpacingRule.Double
            Case 0.5R
                MigraDocStyle.ParagraphFormat.Values.LineSpacing = Nothing
                MigraDocStyle.ParagraphFormat.LineSpacingRule = MigraDoc.DocumentObjectModel.LineSpacingRule.OnePtFive
            Case 0.0R
                MigraDocStyle.ParagraphFormat.Values.LineSpacing = Nothing
                MigraDocStyle.ParagraphFormat.LineSpacingRule = MigraDoc.DocumentObjectModel.LineSpacingRule.Single
            Case Else
                ' Other values give a minimum height of font size times (1 + percentage). For
                ' example, size 10 with 0.25 gives 12.5. With no font size this is 0.
                MigraDocStyle.ParagraphFormat.LineSpacing = New MigraDoc.DocumentObjectModel.Unit(FontSize + (FontSize * LineSpacingPercentage))
                MigraDocStyle.ParagraphFormat.LineSpacingRule = MigraDoc.DocumentObjectModel.LineSpacingRule.AtLeast
        End Select

    End Sub

    Public Shared Sub CopyPaddingStyleFrom(ByVal Borders As MigraDoc.DocumentObjectModel.Borders, ByVal SourceStyle As IElementStyle)
        Dim _Borders As MigraDoc.DocumentObjectModel.Borders = Borders
        Dim ElementStyle As IElementStyle = SourceStyle

        If _Borders IsNot Nothing AndAlso ElementStyle IsNot Nothing Then

            ' Padding is expressed as the distance between the paragraph text and its borders.
            ' A value of zero or less resets it to an empty unit.
            If ElementStyle.LeftPadding > 0 Then
                _Borders.DistanceFromLeft = New MigraDoc.DocumentObjectModel.Unit(ElementStyle.LeftPadding)
            Else
                _Borders.DistanceFromLeft = New MigraDoc.DocumentObjectModel.Unit()
            End If

            If ElementStyle.TopPadding > 0 Then
                _Borders.DistanceFromTop = New MigraDoc.DocumentObjectModel.Unit(ElementStyle.TopPadding)
            Else
                _Borders.DistanceFromTop = New MigraDoc.DocumentObjectModel.Unit()
            End If

            If ElementStyle.RightPadding > 0 Then
                _Borders.DistanceFromRight = New MigraDoc.DocumentObjectModel.Unit(ElementStyle.RightPadding)
            Else
                _Borders.DistanceFromRight = New MigraDoc.DocumentObjectModel.Unit()
            End If

            If ElementStyle.BottomPadding > 0 Then
                _Borders.DistanceFromBottom = New MigraDoc.DocumentObjectModel.Unit(ElementStyle.BottomPadding)
            Else
                _Borders.DistanceFromBottom = New MigraDoc.DocumentObjectModel.Unit()
            End If
        End If

    End Sub

    Private Sub CopyPaddingStyleFrom(ByVal SourceStyle As IElementStyle)
        If Me.MigraDocStyle IsNot Nothing Then
            Call CopyPaddingStyleFrom(MigraDocStyle.ParagraphFormat.Borders,
                                      SourceStyle)
        End If
    End Sub

    Public Shared Widening Operator CType(ByVal c As MigraDocElementStyleConverter) As MigraDoc.DocumentObjectModel.Style
        ' A null converter converts to a null style and is never dereferenced.
        If c Is Nothing Then
            Return Nothing
        End If

        ' An existing MigraDoc style is reused. Otherwise a new one is created, named after
        ' the element style's ID and based on "Normal". Values are copied again on every
        ' conversion, so later changes to the element style are applied.
        c.MigraDocStyle = If(c.MigraDocStyle, New MigraDoc.DocumentObjectModel.Style(c.ElementStyle.ID, StyleIdentifier.DefaultID))
        c.CopyValuesFrom(c.ElementStyle)
        Return c.MigraDocStyle
    End Operator

    Private Property MigraDocStyle As MigraDoc.DocumentObjectModel.Style
    Private Property ElementStyle As IElementStyle

#End Region

End Class
