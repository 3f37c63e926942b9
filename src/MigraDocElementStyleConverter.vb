' Turns an IElementStyle into settings on a MigraDoc paragraph style: alignment, shading, borders,
' indents and spacing, font, line spacing and border distances. The constructors only store the
' source style and, optionally, the target style; the three-argument one also copies at once. The
' widening conversion to Style creates the target if there is none, copies again and returns it.
' CopyValuesFrom runs the per-aspect private copiers, most of which pass one part of the paragraph
' format to a shared overload that any Shading, Borders or ParagraphFormat can be given directly.
' Side values at or below zero reset that side to a default Unit, while anchor, background and
' font are written only when the source defines them.
Imports System.Drawing


Public Class MigraDocElementStyleConverter

#Region "ElementStyle"

    ''' <summary>
    ''' The MigraDoc target stays Nothing here, so a style is only created when the converter is
    ''' cast to Style.
    ''' </summary>
    Public Sub New()
        ElementStyle = New ElementStyle()
    End Sub

    ''' <summary>
    ''' Nothing is copied yet; the copy happens in the conversion operator, which also creates the
    ''' target style.
    ''' </summary>
    Public Sub New(ByVal ElementStyle As IElementStyle)
        Me.ElementStyle = ElementStyle
    End Sub

    ''' <summary>
    ''' The target is filled at once, and the conversion operator copies the same source onto it
    ''' again, so later changes to the source are picked up on conversion.
    ''' </summary>
    Public Sub New(ByVal MigraDocStyle As MigraDoc.DocumentObjectModel.Style, ElementStyle As IElementStyle)
        Me.MigraDocStyle = MigraDocStyle
        Me.ElementStyle = ElementStyle
        CopyValuesFrom(Me.ElementStyle)
    End Sub


    ''' <summary>
    ''' This shared guard is what makes MigraDocStyle non-null for the private background copier,
    ''' which reads it without checking.
    ''' </summary>
    Private Sub CopyValuesFrom(ByVal SourceStyle As IElementStyle)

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

        ' When no anchor is defined the existing alignment is kept rather than reset.
        If SourceStyle.IsAnchorDefined Then
            MigraDocStyle.ParagraphFormat.Alignment = SourceStyle.Anchor.ToMigraDocParagraphAlignment()
        End If

    End Sub

    Private Sub CopyBackgroundStyleFrom(ByVal SourceStyle As IElementStyle)
        If SourceStyle Is Nothing Then
            Return
        End If
        ' Depends on the caller having ensured MigraDocStyle is set; CopyValuesFrom does so.
        Call CopyBackgroundStyleFrom(MigraDocStyle.ParagraphFormat.Shading, SourceStyle)
    End Sub

    ''' <summary>
    ''' An empty background colour leaves the shading as it was; otherwise Visible is forced on so
    ''' the colour is actually drawn.
    ''' </summary>
    Public Shared Sub CopyBackgroundStyleFrom(ByVal Shading As MigraDoc.DocumentObjectModel.Shading, ByVal SourceStyle As IElementStyle)

        If Shading IsNot Nothing AndAlso SourceStyle IsNot Nothing Then
            If Not SourceStyle.BackgroundColor.IsEmpty Then
                Shading.Color = SourceStyle.BackgroundColor.ToMigraDocColor()
                Shading.Visible = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' Each side is decided on its own and always written: e.g. LeftBorder 2 and TopBorder 0 give a
    ''' left border of Unit(2) in BorderColor and a top border with a default Unit width and the
    ''' colour converted from Color.Empty.
    ''' </summary>
    Public Shared Sub CopyBorderStyleFrom(ByVal Borders As MigraDoc.DocumentObjectModel.Borders, ByVal SourceStyle As IElementStyle)
        If Borders IsNot Nothing AndAlso SourceStyle IsNot Nothing Then
            If SourceStyle.LeftBorder > 0 Then
                Borders.Left.Width = New MigraDoc.DocumentObjectModel.Unit(SourceStyle.LeftBorder)
                Borders.Left.Color = SourceStyle.BorderColor.ToMigraDocColor()
            Else
                Borders.Left.Width = New MigraDoc.DocumentObjectModel.Unit()
                Borders.Left.Color = Color.Empty.ToMigraDocColor()
            End If

            If SourceStyle.TopBorder > 0 Then
                Borders.Top.Width = New MigraDoc.DocumentObjectModel.Unit(SourceStyle.TopBorder)
                Borders.Top.Color = SourceStyle.BorderColor.ToMigraDocColor()
            Else
                Borders.Top.Width = New MigraDoc.DocumentObjectModel.Unit()
                Borders.Top.Color = Color.Empty.ToMigraDocColor()
            End If

            If SourceStyle.RightBorder > 0 Then
                Borders.Right.Width = New MigraDoc.DocumentObjectModel.Unit(SourceStyle.RightBorder)
                Borders.Right.Color = SourceStyle.BorderColor.ToMigraDocColor()
            Else
                Borders.Right.Width = New MigraDoc.DocumentObjectModel.Unit()
                Borders.Right.Color = Color.Empty.ToMigraDocColor()
            End If

            If SourceStyle.BottomBorder > 0 Then
                Borders.Bottom.Width = New MigraDoc.DocumentObjectModel.Unit(SourceStyle.BottomBorder)
                Borders.Bottom.Color = SourceStyle.BorderColor.ToMigraDocColor()
            Else
                Borders.Bottom.Width = New MigraDoc.DocumentObjectModel.Unit()
                Borders.Bottom.Color = Color.Empty.ToMigraDocColor()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Borders are those of the paragraph format, which are also where the padding copier writes
    ''' its distances.
    ''' </summary>
    Private Sub CopyBorderStyleFrom(ByVal SourceStyle As IElementStyle)
        If Me.MigraDocStyle IsNot Nothing Then
            Call CopyBorderStyleFrom(Me.MigraDocStyle.ParagraphFormat.Borders, SourceStyle)
        End If
    End Sub


    ''' <summary>
    ''' Left and right margins become indents, top and bottom become space before and after; a value
    ''' of zero or less resets that setting to a default Unit.
    ''' </summary>
    Public Shared Sub CopyMarginStyleFrom(ByVal ParagraphFormat As MigraDoc.DocumentObjectModel.ParagraphFormat, ByVal SourceStyle As IElementStyle)
        If ParagraphFormat IsNot Nothing AndAlso SourceStyle IsNot Nothing Then
            If SourceStyle.LeftMargin > 0 Then
                ParagraphFormat.LeftIndent = New MigraDoc.DocumentObjectModel.Unit(SourceStyle.LeftMargin)
            Else
                ParagraphFormat.LeftIndent = New MigraDoc.DocumentObjectModel.Unit()
            End If

            If SourceStyle.TopMargin > 0 Then
                ParagraphFormat.SpaceBefore = New MigraDoc.DocumentObjectModel.Unit(SourceStyle.TopMargin)
            Else
                ParagraphFormat.SpaceBefore = New MigraDoc.DocumentObjectModel.Unit()
            End If

            If SourceStyle.RightMargin > 0 Then
                ParagraphFormat.RightIndent = New MigraDoc.DocumentObjectModel.Unit(SourceStyle.RightMargin)
            Else
                ParagraphFormat.RightIndent = New MigraDoc.DocumentObjectModel.Unit()
            End If

            If SourceStyle.BottomMargin > 0 Then
                ParagraphFormat.SpaceAfter = New MigraDoc.DocumentObjectModel.Unit(SourceStyle.BottomMargin)
            Else
                ParagraphFormat.SpaceAfter = New MigraDoc.DocumentObjectModel.Unit()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Skipped when there is no target, so the shared overload is never handed a Nothing paragraph
    ''' format from here.
    ''' </summary>
    Private Sub CopyMarginStyleFrom(ByVal SourceStyle As IElementStyle)
        If MigraDocStyle IsNot Nothing Then
            Call CopyMarginStyleFrom(Me.MigraDocStyle.ParagraphFormat, SourceStyle)
        End If
    End Sub

    Private Sub CopyFontStyleFrom(ByVal SourceStyle As IElementStyle)

        If SourceStyle Is Nothing OrElse MigraDocStyle Is Nothing Then
            Return
        End If

        ' The whole Font object is replaced by the factory result, so font parts not passed to the
        ' factory are not kept from the previous font.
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

        ' A missing font size counts as 0, which makes the computed spacing in the Case Else
        ' branch 0 as well.
        Dim FontSize As Double = If(SourceStyle.FontSize.HasValue,
                                      SourceStyle.FontSize.Value,
                                      0)

        Dim LineSpacingPercentage As Double = SourceStyle.LineSpacingPercentage()

        ' The percentage is compared after rounding to two decimals, so 0.499 matches 0.5 and
        ' selects the one-and-a-half rule; only 1.0, 0.5 and 0.0 map to named rules.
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
                ' Spacing is the font size plus that fraction of it, as a minimum: font size 10
                ' with 0.2 gives Unit(12) with the AtLeast rule.
                MigraDocStyle.ParagraphFormat.LineSpacing = New MigraDoc.DocumentObjectModel.Unit(FontSize + (FontSize * LineSpacingPercentage))
                MigraDocStyle.ParagraphFormat.LineSpacingRule = MigraDoc.DocumentObjectModel.LineSpacingRule.AtLeast
        End Select

    End Sub

    ''' <summary>
    ''' Padding is expressed as the distance between the border and the text on each side; zero or
    ''' less resets that distance to a default Unit.
    ''' </summary>
    Public Shared Sub CopyPaddingStyleFrom(ByVal Borders As MigraDoc.DocumentObjectModel.Borders, ByVal SourceStyle As IElementStyle)
        If Borders IsNot Nothing AndAlso SourceStyle IsNot Nothing Then

            If SourceStyle.LeftPadding > 0 Then
                Borders.DistanceFromLeft = New MigraDoc.DocumentObjectModel.Unit(SourceStyle.LeftPadding)
            Else
                Borders.DistanceFromLeft = New MigraDoc.DocumentObjectModel.Unit()
            End If

            If SourceStyle.TopPadding > 0 Then
                Borders.DistanceFromTop = New MigraDoc.DocumentObjectModel.Unit(SourceStyle.TopPadding)
            Else
                Borders.DistanceFromTop = New MigraDoc.DocumentObjectModel.Unit()
            End If

            If SourceStyle.RightPadding > 0 Then
                Borders.DistanceFromRight = New MigraDoc.DocumentObjectModel.Unit(SourceStyle.RightPadding)
            Else
                Borders.DistanceFromRight = New MigraDoc.DocumentObjectModel.Unit()
            End If

            If SourceStyle.BottomPadding > 0 Then
                Borders.DistanceFromBottom = New MigraDoc.DocumentObjectModel.Unit(SourceStyle.BottomPadding)
            Else
                Borders.DistanceFromBottom = New MigraDoc.DocumentObjectModel.Unit()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes into the same Borders object as the border copier, but only its distance values.
    ''' </summary>
    Private Sub CopyPaddingStyleFrom(ByVal SourceStyle As IElementStyle)
        If Me.MigraDocStyle IsNot Nothing Then
            Call CopyPaddingStyleFrom(MigraDocStyle.ParagraphFormat.Borders,
                                      SourceStyle)
        End If
    End Sub

    ''' <summary>
    ''' Casting Nothing gives Nothing; otherwise the target is created once and reused, and every
    ''' cast copies the source again onto the same Style object.
    ''' </summary>
    Public Shared Widening Operator CType(ByVal c As MigraDocElementStyleConverter) As MigraDoc.DocumentObjectModel.Style
        If c Is Nothing Then
            Return Nothing
        End If

        ' A new style is named by the source's ID and based on the style named by
        ' StyleIdentifier.DefaultID, so ElementStyle must be set when no target exists yet.
        c.MigraDocStyle = If(c.MigraDocStyle, New MigraDoc.DocumentObjectModel.Style(c.ElementStyle.ID, StyleIdentifier.DefaultID))
        c.CopyValuesFrom(c.ElementStyle)
        Return c.MigraDocStyle
    End Operator

    ''' <summary>
    ''' The target being written; it is shared by all copiers and returned by the conversion.
    ''' </summary>
    Private Property MigraDocStyle As MigraDoc.DocumentObjectModel.Style
    ''' <summary>
    ''' The source every copy reads from; the constructors set it, and only the parameterless one
    ''' creates it.
    ''' </summary>
    Private Property ElementStyle As IElementStyle

#End Region

End Class
