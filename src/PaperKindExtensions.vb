Imports System.Drawing.Printing
''' <summary>
''' Gives page sizes for the System.Drawing.Printing.PaperKind values. Each size is held in
''' hundredths of an inch and converted to the requested unit on each call.
''' </summary>
Public Module PaperKindExtensions

    ''' <summary>
    ''' Size in Hundreths of an Inch
    ''' </summary>
    ''' <returns><see cref="ElementSize"/></returns>
    Private Function GetPageDimensionsInHundrethsOfAnInch(PaperKind As PaperKind) As ElementSize
        '' For each page size in the Microsoft Print to PDF print driver, these are the units used: 
        Select Case PaperKind
            ' Width comes first and height second. Inch sizes are inches times 100, so Letter at
            ' 8.5 by 11 in gives 850 by 1100. Metric sizes are millimetres divided by 25.4 and
            ' then times 100, so A4 at 210 mm gives 826.77. The long trailing digits are Single
            ' precision values, and kinds of the same size share the same constants. Copy them
            ' exactly so that matching sizes stay equal.
            Case PaperKind.Letter 'Letter paper (8.5 in. by 11 in.).
                Return New ElementSize(850, 1100)
            Case PaperKind.Legal 'Legal paper (8.5 in. by 14 in.).
                Return New ElementSize(850, 1400)
            Case PaperKind.A4 'A4 paper (210mm by 297mm).
                Return New ElementSize(826.7716674804688, 1169.2913818359375)
            Case PaperKind.CSheet 'C paper (17 in. by 22 in.).
                Return New ElementSize(1700, 2200)
            Case PaperKind.DSheet 'D paper (22 in. by 34 in.).
                Return New ElementSize(2200, 3400)
            Case PaperKind.ESheet 'E paper (34 in. by 44 in.).
                Return New ElementSize(3400, 4400)
            Case PaperKind.LetterSmall 'Letter small paper (8.5 in. by 11 in.).
                Return New ElementSize(850, 1100)
            Case PaperKind.Tabloid 'Tabloid paper (11 in. by 17 in.).
                Return New ElementSize(1100, 1700)
            Case PaperKind.Ledger 'Ledger paper (17 in. by 11 in.).
                Return New ElementSize(1700, 1100)
            Case PaperKind.Statement 'Statement paper (5.5 in. by 8.5 in.).
                Return New ElementSize(550, 850)
            Case PaperKind.Executive 'Executive paper (7.25 in. by 10.5 in.).
                Return New ElementSize(725, 1050)
            Case PaperKind.A3 'A3 paper (297mm by 420 mm).
                Return New ElementSize(1169.2913818359375, 1653.5433349609375)
            Case PaperKind.A4Small 'A4 small paper (210 mm by 297 mm).
                Return New ElementSize(826.7716674804688, 1169.2913818359375)
            Case PaperKind.A5 'A5 paper (148 mm by 210 mm).
                Return New ElementSize(582.6771850585938, 826.7716674804688)
            Case PaperKind.B4 'B4 paper (250 mm by 353 mm).
                Return New ElementSize(984.251953125, 1389.7637939453125)
            Case PaperKind.B5 'B5 paper (176 mm by 250 mm).
                Return New ElementSize(692.9133911132812, 984.251953125)
            Case PaperKind.Folio 'Folio paper (8.5 in. by 13 in.).
                Return New ElementSize(850, 1300)
            Case PaperKind.Quarto 'Quarto paper (215 mm by 275 mm).
                Return New ElementSize(846.4566650390625, 1082.6771240234375)
            Case PaperKind.Standard10x14 '10-in. by 14-in. sheet.
                Return New ElementSize(1000, 1400)
            Case PaperKind.Standard11x17 '11-in. by 17-in. sheet.
                Return New ElementSize(1100, 1700)
            Case PaperKind.Note 'Note paper (8.5 in. by 11 in.).
                Return New ElementSize(850, 1100)
            Case PaperKind.Number9Envelope '#9 envelope (3.875 in. by 8.875 in.).
                Return New ElementSize(387.5, 887.5)
            Case PaperKind.Number10Envelope '#10 envelope (4.125 in. by 9.5 in.).
                Return New ElementSize(412.5, 950)
            Case PaperKind.Number11Envelope '#11 envelope (4.5 in. by 10.375 in.).
                Return New ElementSize(450, 1037.5)
            Case PaperKind.Number12Envelope '#12 envelope (4.75 in. by 11 in.).
                Return New ElementSize(475, 1100)
            Case PaperKind.Number14Envelope '#14 envelope (5 in. by 11.5 in.).
                Return New ElementSize(500, 1150)
            Case PaperKind.DLEnvelope 'DL envelope (110 mm by 220 mm).
                Return New ElementSize(433.07086181640625, 866.1417236328125)
            Case PaperKind.C5Envelope 'C5 envelope (162 mm by 229 mm).
                Return New ElementSize(637.7952880859375, 901.5748291015625)
            Case PaperKind.C3Envelope 'C3 envelope (324 mm by 458 mm).
                Return New ElementSize(1275.590576171875, 1803.149658203125)
            Case PaperKind.C4Envelope 'C4 envelope (229 mm by 324 mm).
                Return New ElementSize(901.5748291015625, 1275.590576171875)
            Case PaperKind.C6Envelope 'C6 envelope (114 mm by 162 mm).
                Return New ElementSize(448.81890869140625, 637.7952880859375)
            Case PaperKind.C65Envelope 'C65 envelope (114 mm by 229 mm).
                Return New ElementSize(448.81890869140625, 901.5748291015625)
            Case PaperKind.B4Envelope 'B4 envelope (250 mm by 353 mm).
                Return New ElementSize(984.251953125, 1389.7637939453125)
            Case PaperKind.B5Envelope 'B5 envelope (176 mm by 250 mm).
                Return New ElementSize(692.9133911132812, 984.251953125)
            Case PaperKind.B6Envelope 'B6 envelope (176 mm by 125 mm).
                Return New ElementSize(692.9133911132812, 492.1259765625)
            Case PaperKind.ItalyEnvelope 'Italy envelope (110 mm by 230 mm).
                Return New ElementSize(433.07086181640625, 905.5118408203125)
            Case PaperKind.MonarchEnvelope 'Monarch envelope (3.875 in. by 7.5 in.).
                Return New ElementSize(387.5, 750)
            Case PaperKind.PersonalEnvelope '6 3/4 envelope (3.625 in. by 6.5 in.).
                Return New ElementSize(362.5, 650)
            Case PaperKind.USStandardFanfold 'US standard fanfold (14.875 in. by 11 in.).
                Return New ElementSize(1487.5, 1100)
            Case PaperKind.GermanStandardFanfold 'German standard fanfold (8.5 in. by 12 in.).
                Return New ElementSize(850, 1200)
            Case PaperKind.GermanLegalFanfold 'German legal fanfold (8.5 in. by 13 in.).
                Return New ElementSize(850, 1300)
            Case PaperKind.IsoB4 'ISO B4 (250 mm by 353 mm).
                Return New ElementSize(984.251953125, 1389.7637939453125)
            Case PaperKind.JapanesePostcard 'Japanese postcard (100 mm by 148 mm).
                Return New ElementSize(393.7007751464844, 582.6771850585938)
            Case PaperKind.Standard9x11 '9 in. by 11 in.
                Return New ElementSize(900, 1100)
            Case PaperKind.Standard10x11 '10 in. by 11 in.
                Return New ElementSize(1000, 1100)
            Case PaperKind.Standard15x11 '15 in. by 11 in.
                Return New ElementSize(1500, 1100)
            Case PaperKind.InviteEnvelope 'Invitation envelope (220 mm by 220 mm).
                Return New ElementSize(866.1417236328125, 866.1417236328125)
            Case PaperKind.LetterExtra '9.5 in. by 12 in. This value is specific to the PostScript driver and is used only by Linotronic printers in order to conserve paper.
                Return New ElementSize(927.5, 1200)
            Case PaperKind.LegalExtra '9.5 in. by 15 in. This value is specific to the PostScript driver and is used only by Linotronic printers in order to conserve paper.
                Return New ElementSize(927.5, 1500)
            Case PaperKind.TabloidExtra '11.69 in. by 18 in. This value is specific to the PostScript driver and is used only by Linotronic printers in order to conserve paper.
                Return New ElementSize(1169, 1800)
            Case PaperKind.A4Extra 'A4 Extra paper (9.275 in. by 12.681 in.). This value is specific to the PostScript driver and is used only by Linotronic printers to help save paper. The A4 Extra size is also supported by Hewlett-Packard PCL printers.
                Return New ElementSize(929.1338500976562, 1267.716552734375)
            Case PaperKind.LetterTransverse 'Letter transverse paper (8.275 in. by 11 in.).
                Return New ElementSize(827.5, 1100)
            Case PaperKind.A4Transverse 'A4 transverse paper (210 mm by 297 mm).
                Return New ElementSize(826.7716674804688, 1169.2913818359375)
            Case PaperKind.LetterExtraTransverse 'Letter Extra transverse paper (9.275 in. by 12 in.).
                Return New ElementSize(927.5, 1200)
            Case PaperKind.APlus 'SuperA/SuperA/A4 paper (227 mm by 356 mm).
                Return New ElementSize(893.7008056640625, 1401.5748291015625)
            Case PaperKind.BPlus 'SuperB/SuperB/A3 paper (305 mm by 487 mm).
                Return New ElementSize(1200.787353515625, 1917.3228759765625)
            Case PaperKind.LetterPlus '8.5 in. by 12.69 in.
                Return New ElementSize(850, 1269)
            Case PaperKind.A4Plus 'A4 plus paper (210 mm by 330 mm).
                Return New ElementSize(826.7716674804688, 1299.212646484375)
            Case PaperKind.A5Transverse 'A5 transverse paper (148 mm by 210 mm).
                Return New ElementSize(582.6771850585938, 826.7716674804688)
            Case PaperKind.B5Transverse 'JIS B5 transverse paper (182 mm by 257 mm).
                Return New ElementSize(716.5354614257812, 1011.81103515625)
            Case PaperKind.A3Extra 'A3 extra paper (322 mm by 445 mm).
                Return New ElementSize(1267.716552734375, 1751.968505859375)
            Case PaperKind.A5Extra 'A5 extra paper (174 mm by 235 mm).
                Return New ElementSize(685.0393676757812, 925.1968383789062)
            Case PaperKind.B5Extra 'B5 extra paper. (201 mm by 276 mm)
                Return New ElementSize(791.3385620117188, 1086.6141357421875)
            Case PaperKind.A2 'A2 paper (420 mm by 594 mm).
                Return New ElementSize(1653.5433349609375, 2338.582763671875)
            Case PaperKind.A3Transverse 'A3 transverse paper (297 mm by 420 mm).
                Return New ElementSize(1169.2913818359375, 1653.5433349609375)
            Case PaperKind.A3ExtraTransverse 'A3 extra transverse paper (322 mm by 445 mm).
                Return New ElementSize(1267.716552734375, 1751.968505859375)
            Case PaperKind.JapaneseDoublePostcard 'Japanese double postcard (200 mm by 148 mm).
                Return New ElementSize(787.4015502929688, 582.6771850585938)
            Case PaperKind.A6 'A6 paper (105 mm by 148 mm).
                Return New ElementSize(413.3858337402344, 582.6771850585938)
            Case PaperKind.JapaneseEnvelopeKakuNumber2 'Japanese Envelope Kaku #2.
                Return New ElementSize(944.8818969726562, 1307.086669921875)
            Case PaperKind.JapaneseEnvelopeKakuNumber3 'Japanese Envelope Kaku #3.
                Return New ElementSize(850.3936767578125, 1090.5511474609375)
            Case PaperKind.JapaneseEnvelopeChouNumber3 'Japanese Envelope Chou #3.
                Return New ElementSize(472.4409484863281, 925.1968383789062)
            Case PaperKind.JapaneseEnvelopeChouNumber4 'Japanese Envelope Chou #4.
                Return New ElementSize(354.3307189941406, 807.0866088867188)
            ' The Rotated kinds already put the longer side first. Passing Landscape as True to
            ' GetPageSize swaps them back to a tall page.
            Case PaperKind.LetterRotated 'Letter rotated paper (11 in. by 8.5 in.).
                Return New ElementSize(1100, 850)
            Case PaperKind.A3Rotated 'A3 rotated paper (420 mm by 297 mm).
                Return New ElementSize(1653.5433349609375, 1169.2913818359375)
            Case PaperKind.A4Rotated 'A4 rotated paper (297 mm by 210 mm).
                Return New ElementSize(1169.2913818359375, 826.7716674804688)
            Case PaperKind.A5Rotated 'A5 rotated paper (210 mm by 148 mm).
                Return New ElementSize(826.7716674804688, 582.6771850585938)
            Case PaperKind.B4JisRotated 'B4 rotated paper (364 mm by 257 mm).
                Return New ElementSize(1433.0709228515625, 1011.81103515625)
            Case PaperKind.B5JisRotated 'B5 rotated paper (257 mm by 182 mm).
                Return New ElementSize(1011.81103515625, 716.5354614257812)
            Case PaperKind.JapanesePostcardRotated 'Japanese postcard rotated paper (148 mm by 100 mm).
                Return New ElementSize(582.6771850585938, 393.7007751464844)
            Case PaperKind.JapaneseDoublePostcardRotated 'Double Japanese postcard rotated paper (148 mm by 200 mm).
                Return New ElementSize(582.6771850585938, 787.4015502929688)
            Case PaperKind.A6Rotated 'A6 rotated paper (148 mm by 105 mm).
                Return New ElementSize(582.6771850585938, 413.3858337402344)
            Case PaperKind.JapaneseEnvelopeKakuNumber2Rotated 'Japanese rotated envelope Kaku #2.
                Return New ElementSize(1307.086669921875, 944.8818969726562)
            Case PaperKind.JapaneseEnvelopeKakuNumber3Rotated 'Japanese rotated envelope Kaku #3.
                Return New ElementSize(1090.5511474609375, 850.3936767578125)
            Case PaperKind.JapaneseEnvelopeChouNumber3Rotated 'Japanese rotated envelope Chou #3.
                Return New ElementSize(925.1968383789062, 472.4409484863281)
            Case PaperKind.JapaneseEnvelopeChouNumber4Rotated 'Japanese rotated envelope Chou #4.
                Return New ElementSize(807.0866088867188, 354.3307189941406)
            Case PaperKind.B6Jis 'JIS B6 paper (128 mm by 182 mm).
                Return New ElementSize(503.93701171875, 716.5354614257812)
            Case PaperKind.B6JisRotated 'JIS B6 rotated paper (182 mm by 128 mm).
                Return New ElementSize(716.5354614257812, 503.93701171875)
            Case PaperKind.Standard12x11 '12 in. by 11 in.
                Return New ElementSize(1200, 1100)
            Case PaperKind.JapaneseEnvelopeYouNumber4 'Japanese Envelope You #4.
                Return New ElementSize(413.3858337402344, 925.1968383789062)
            Case PaperKind.JapaneseEnvelopeYouNumber4Rotated 'Japanese Envelope You #4 rotated.
                Return New ElementSize(925.1968383789062, 413.3858337402344)
            Case PaperKind.Prc16K 'People's Republic of China 16K paper (146 mm by 215 mm).
                Return New ElementSize(574.8031616210938, 846.4566650390625)
            Case PaperKind.Prc32K 'People's Republic of China 32K paper (97 mm by 151 mm).
                Return New ElementSize(381.8897705078125, 594.4881591796875)
            Case PaperKind.Prc32KBig 'People's Republic of China 32K big paper (97 mm by 151 mm).
                Return New ElementSize(381.8897705078125, 594.4881591796875)
            Case PaperKind.PrcEnvelopeNumber1 'People's Republic of China Envelope #1 (102 mm by 165 mm).
                Return New ElementSize(401.5747985839844, 649.6063232421875)
            Case PaperKind.PrcEnvelopeNumber2 'People's Republic of China Envelope #2 (102 mm by 176 mm).
                Return New ElementSize(401.5747985839844, 692.9133911132812)
            Case PaperKind.PrcEnvelopeNumber3 'People's Republic of China Envelope #3 (125 mm by 176 mm).
                Return New ElementSize(492.1259765625, 692.9133911132812)
            Case PaperKind.PrcEnvelopeNumber4 'People's Republic of China Envelope #4 (110 mm by 208 mm).
                Return New ElementSize(433.07086181640625, 818.8976440429688)
            Case PaperKind.PrcEnvelopeNumber5 'People's Republic of China Envelope #5 (110 mm by 220 mm).
                Return New ElementSize(433.07086181640625, 866.1417236328125)
            Case PaperKind.PrcEnvelopeNumber6 'People's Republic of China Envelope #6 (120 mm by 230 mm).
                Return New ElementSize(472.4409484863281, 905.5118408203125)
            Case PaperKind.PrcEnvelopeNumber7 'People's Republic of China Envelope #7 (160 mm by 230 mm).
                Return New ElementSize(629.9212646484375, 905.5118408203125)
            Case PaperKind.PrcEnvelopeNumber8 'People's Republic of China Envelope #8 (120 mm by 309 mm).
                Return New ElementSize(472.4409484863281, 1216.535400390625)
            Case PaperKind.PrcEnvelopeNumber9 'People's Republic of China Envelope #9 (229 mm by 324 mm).
                Return New ElementSize(901.5748291015625, 1275.590576171875)
            Case PaperKind.PrcEnvelopeNumber10 'People's Republic of China Envelope #10 (324 mm by 458 mm).
                Return New ElementSize(1275.590576171875, 1803.149658203125)
            Case PaperKind.Prc16KRotated 'People's Republic of China 16K rotated paper (146 mm by 215 mm).
                Return New ElementSize(574.8031616210938, 846.4566650390625)
            Case PaperKind.Prc32KRotated 'People's Republic of China 32K rotated paper (97 mm by 151 mm).
                Return New ElementSize(381.8897705078125, 594.4881591796875)
            Case PaperKind.Prc32KBigRotated 'People's Republic of China 32K big rotated paper (97 mm by 151 mm).
                Return New ElementSize(381.8897705078125, 594.4881591796875)
            Case PaperKind.PrcEnvelopeNumber1Rotated 'People's Republic of China Envelope #1 rotated (165 mm by 102 mm).
                Return New ElementSize(649.6063232421875, 401.5747985839844)
            Case PaperKind.PrcEnvelopeNumber2Rotated 'People's Republic of China Envelope #2 rotated (176 mm by 102 mm).
                Return New ElementSize(692.9133911132812, 401.5747985839844)
            Case PaperKind.PrcEnvelopeNumber3Rotated 'People's Republic of China Envelope #3 rotated (176 mm by 125 mm).
                Return New ElementSize(692.9133911132812, 492.1259765625)
            Case PaperKind.PrcEnvelopeNumber4Rotated 'People's Republic of China Envelope #4 rotated (208 mm by 110 mm).
                Return New ElementSize(818.8976440429688, 433.07086181640625)
            Case PaperKind.PrcEnvelopeNumber5Rotated 'People's Republic of China Envelope #5 rotated (220 mm by 110 mm).
                Return New ElementSize(866.1417236328125, 433.07086181640625)
            Case PaperKind.PrcEnvelopeNumber6Rotated 'People's Republic of China Envelope #6 rotated (230 mm by 120 mm).
                Return New ElementSize(905.5118408203125, 472.4409484863281)
            Case PaperKind.PrcEnvelopeNumber7Rotated 'People's Republic of China Envelope #7 rotated (230 mm by 160 mm).
                Return New ElementSize(905.5118408203125, 629.9212646484375)
            Case PaperKind.PrcEnvelopeNumber8Rotated 'People's Republic of China Envelope #8 rotated (309 mm by 120 mm).
                Return New ElementSize(1216.535400390625, 472.4409484863281)
            Case PaperKind.PrcEnvelopeNumber9Rotated 'People's Republic of China Envelope #9 rotated (324 mm by 229 mm).
                Return New ElementSize(1275.590576171875, 901.5748291015625)
            Case PaperKind.PrcEnvelopeNumber10Rotated 'People's Republic of China Envelope #10 rotated (458 mm by 324 mm).
                Return New ElementSize(1803.149658203125, 1275.590576171875)
            ' Any kind without a case here throws, including PaperKind.Custom and values outside
            ' the enumeration. No default size is ever returned.
            Case Else
                Throw New NotSupportedException
        End Select
    End Function

    ''' <summary>
    ''' Points are 1/72 inch, the default user unit of PDF. For A4 this overload gives 595.28 by
    ''' 841.89.
    ''' </summary>
    <Extension()>
    Public Function GetPageSize(PaperKind As ElementPaperKind) As ElementSize
        Return GetPageSize(PaperKind, ElementGraphicsUnit.Point)
    End Function

    ''' <summary>
    ''' Converts a length in hundredths of an inch to Unit, rounded to two decimals. For example,
    ''' the A4 width of 826.77 gives 2480.32 document units, 8.27 inches, 210 mm, 595.28 points or
    ''' 793.7 pixels.
    ''' </summary>
    Public Function ConvertToUnits(ValueInHundrethsOfAnInch As Double, Unit As ElementGraphicsUnit) As Double
        ' A unit value with no case below leaves the result at 0 instead of throwing. Only World
        ' throws.
        Dim ReturnValue As Double = 0
        Select Case Unit
            Case ElementGraphicsUnit.Document
                ' Times 3 turns hundredths into three-hundredths of an inch.
                ReturnValue = Math.Round(ValueInHundrethsOfAnInch * 3, 2)
            Case ElementGraphicsUnit.Inch
                ReturnValue = Math.Round(ValueInHundrethsOfAnInch / 100, 2)
            Case ElementGraphicsUnit.Millimeter
                ' One inch is 25.4 mm, so one hundredth of an inch is 0.254 mm.
                ReturnValue = Math.Round(ValueInHundrethsOfAnInch * 0.254F, 2)
            Case ElementGraphicsUnit.Point
                ' There are 72 points per inch, so one hundredth of an inch is 0.72 points.
                ReturnValue = Math.Round(ValueInHundrethsOfAnInch * 0.72F, 2)
            Case ElementGraphicsUnit.Pixel
                ' This assumes a fixed 96 pixels per inch. The result does not follow the DPI of
                ' any actual device.
                ReturnValue = Math.Round(ValueInHundrethsOfAnInch * 0.96F, 2)
            ' World units have no fixed length in inches, so they cannot be converted from a page
            ' size.
            Case ElementGraphicsUnit.World
                Throw New NotSupportedException()
        End Select
        Return ReturnValue
    End Function

    <Extension()>
    Public Function GetPageSize(PaperKind As ElementPaperKind, Unit As ElementGraphicsUnit) As ElementSize
        ' The cast maps by numeric value. ElementPaperKind members must keep the same values as
        ' PaperKind, or this returns the size of another kind or throws NotSupportedException.
        Dim ReturnValue As ElementSize = GetPageDimensionsInHundrethsOfAnInch(CType(PaperKind, System.Drawing.Printing.PaperKind))

        ' Each side is rounded on its own, so the ratio of width to height can shift in the second
        ' decimal.
        ReturnValue.Width = ConvertToUnits(ReturnValue.Width, Unit)
        ReturnValue.Height = ConvertToUnits(ReturnValue.Height, Unit)

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Landscape only swaps the two sides. It does not look at which side is already longer.
    ''' </summary>
    <Extension()>
    Public Function GetPageSize(PaperKind As ElementPaperKind, Unit As ElementGraphicsUnit, Landscape As Boolean) As ElementSize
        Dim ReturnValue As ElementSize
        Dim PageSize As ElementSize = GetPageSize(PaperKind, Unit)

        ' Because the swap is unconditional, a Rotated kind or a wide kind such as Ledger comes
        ' back taller than wide.
        If Landscape Then
            ReturnValue = New ElementSize(PageSize.Height, PageSize.Width)
        Else
            ReturnValue = PageSize
        End If

        Return ReturnValue
    End Function
End Module
