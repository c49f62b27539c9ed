''' <summary>
''' Turns a list of glyph records and a font's metrics into hex-dump text in one of three output
''' formats, and also holds small encoding, hex and bitmap helpers. BuildFontReport, BuildTextReport
''' and BuildStyledReport follow the same path. Each picks its format strings from StringTable by
''' outputFormat and writes a header of multi-byte fields in BitConverter byte order. Each then
''' writes one index entry per code from firstChar to lastChar, found by a forward scan of glyphs,
''' and finally every glyph's data bytes and a closing string. All three format bytes through
''' AppendHexByte; BuildTextReport sizes its blank cell with CalculateByteCount, and only
''' BuildFontReport also fills a byte array alongside the text.
''' </summary>
Public Module DocumentExporter
    ''' <summary>
    ''' Maps one byte from the given code page to text by converting it to UTF-8 bytes and decoding
    ''' those. The whole converted array is decoded because one source byte can become a multi-byte
    ''' UTF-8 sequence. GetEncoding throws for a code page the runtime does not support.
    ''' </summary>
    Public Function DecodeSingleByte(ByVal value As Byte, ByVal codePage As Integer) As String
        Dim srcEncoding As Text.Encoding = Text.Encoding.GetEncoding(codePage)
        Dim dstEncoding As Text.Encoding = Text.Encoding.UTF8
        Dim converted As Byte() = Text.Encoding.Convert(srcEncoding, dstEncoding, {value})
        Return Text.Encoding.UTF8.GetString(converted)
    End Function

    ''' <summary>
    ''' Reverses DecodeSingleByte for a whole string: the text is encoded as UTF-8, then converted
    ''' to the target code page. Characters that page cannot represent are handled by that
    ''' encoding's fallback rather than raising an error.
    ''' </summary>
    Public Function EncodeStringToBytes(ByVal text As String, ByVal codePage As Integer) As Byte()
        Return Global.System.Text.Encoding.Convert(Global.System.Text.Encoding.UTF8, Global.System.Text.Encoding.GetEncoding(codePage), Global.System.Text.Encoding.UTF8.GetBytes(text))
    End Function

    ''' <summary>
    ''' Only the hex digits are padded and upper-cased, not the prefix: value 10 gives "a", padded
    ''' to "0a", then "0A". The result is therefore always the prefix followed by exactly two
    ''' digits.
    ''' </summary>
    Public Function AppendHexByte(ByVal prefix As String, ByVal value As Byte) As String
        Return prefix + Convert.ToString(value, 16).PadLeft(2, "0").ToUpper
    End Function

    ''' <summary>
    ''' Rounds a bit count up to whole bytes: 10 bits gives 10 \ 8 + 1 = 2, 16 bits gives exactly 2,
    ''' and 0 gives 0. A negative count takes the Else branch, because VB's Mod keeps the dividend's
    ''' sign, so -3 yields 0.
    ''' </summary>
    Public Function CalculateByteCount(ByVal bitCount As Integer) As Integer
        If (bitCount Mod 8) > 0 Then
            Return ((bitCount \ 8) + 1)
        Else
            Return (bitCount \ 8)
        End If
    End Function

    ''' <summary>
    ''' Copies sourceRect of source into targetRect of target, scaling when the two rectangles
    ''' differ in size. Using disposes the Graphics, while target stays owned by the caller.
    ''' </summary>
    Public Sub DrawBitmapRegion(ByVal source As Bitmap, ByVal sourceRect As Rectangle, ByRef target As Bitmap, ByVal targetRect As Rectangle)
        Using g As Graphics = Graphics.FromImage(target)
            g.DrawImage(source, targetRect, sourceRect, GraphicsUnit.Pixel)
        End Using
    End Sub

    ''' <summary>
    ''' Builds the hex text and at the same time writes the same header, index bytes and every
    ''' glyph's data into buffer. It must hold 8 header bytes, 4 per code from firstChar to
    ''' lastChar, and the total length of all glyph data arrays, or indexing raises an exception.
    ''' Example: codes 32 to 126 (95 codes) with 95 glyphs of 24 bytes need 8 + 380 + 2280 = 2668
    ''' elements.
    ''' </summary>
    Public Function BuildFontReport(ByRef buffer() As Byte, ByVal outputFormat As String, ByVal font As Drawing.Font, ByVal glyphs As List(Of FontRecord), ByVal firstChar As UInt16, ByVal lastChar As UInt16, ByVal dataSize As Integer, ByVal minX As UInt16, ByVal minY As UInt16, ByVal maxX As UInt16, ByVal maxY As UInt16) As String
        Dim b16sp As String = New String(" "c, 4)
        Dim i As Integer
        Dim uFlag As String = ""
        Dim sUnicode As String = ""
        Dim s16ICode As String = ""
        Dim str As New Text.StringBuilder("")
        Dim s16Data As String = ""
        Dim s16ECode As String = ""
        Dim bufferIndex As Integer = 0
        ' Declaration text shared by every format. Font name and style are each rewritten with the
        ' regex pattern and replacement held in entries 1896 and 1901. Cell width and height are
        ' maxX - minX + 1 and maxY - minY + 1, so minX 2 and maxX 9 give 8.
        Dim s16StartDecl As String = String.Format(StringTable.cad825150dcd849b5c71fc56c91ff959a(1865), Text.RegularExpressions.Regex.Replace(font.Name, StringTable.cad825150dcd849b5c71fc56c91ff959a(1896), StringTable.cad825150dcd849b5c71fc56c91ff959a(1901)),
                                                   Text.RegularExpressions.Regex.Replace(font.Style.ToString, StringTable.cad825150dcd849b5c71fc56c91ff959a(1896), StringTable.cad825150dcd849b5c71fc56c91ff959a(1901)),
                                                   (maxX - minX + 1).ToString,
                                                   (maxY - minY + 1).ToString)
        Dim ui16Temp() As Byte

        ' Array.Resize on a Nothing array allocates a new one of dataSize elements, and because
        ' buffer is ByRef the caller receives it. A buffer that is passed in keeps its existing
        ' length.
        If buffer Is Nothing Then Array.Resize(buffer, dataSize)

        ' Chooses the per-format strings: the hex prefix, the opening and closing text, the text
        ' written before each index entry's code, and the flag written before each glyph's
        ' c4c0c796b36c4fd28d0253fbdc33e19d2 value. The first and third formats share the index
        ' text and flag; the second and third share the prefix. An outputFormat matching none of
        ' entries 1904, 1909 or 1914 leaves all of these empty, and bytes are still emitted with
        ' no prefix.
        Select Case outputFormat
            Case StringTable.cad825150dcd849b5c71fc56c91ff959a(1904)
                sUnicode = StringTable.cad825150dcd849b5c71fc56c91ff959a(3730)
                s16Data = String.Format(StringTable.cad825150dcd849b5c71fc56c91ff959a(3735), s16StartDecl)
                s16ECode = StringTable.cad825150dcd849b5c71fc56c91ff959a(3796)
                s16ICode = StringTable.cad825150dcd849b5c71fc56c91ff959a(3801)
                uFlag = StringTable.cad825150dcd849b5c71fc56c91ff959a(3826)
            Case StringTable.cad825150dcd849b5c71fc56c91ff959a(1909)
                sUnicode = StringTable.cad825150dcd849b5c71fc56c91ff959a(3869)
                s16Data = String.Format(StringTable.cad825150dcd849b5c71fc56c91ff959a(3872), s16StartDecl, dataSize)
                s16ECode = StringTable.cad825150dcd849b5c71fc56c91ff959a(3925)
                s16ICode = StringTable.cad825150dcd849b5c71fc56c91ff959a(3928)
                uFlag = StringTable.cad825150dcd849b5c71fc56c91ff959a(3951)
            Case StringTable.cad825150dcd849b5c71fc56c91ff959a(1914)
                sUnicode = StringTable.cad825150dcd849b5c71fc56c91ff959a(3869)
                s16Data = String.Format(StringTable.cad825150dcd849b5c71fc56c91ff959a(3992), s16StartDecl, dataSize)
                s16ECode = StringTable.cad825150dcd849b5c71fc56c91ff959a(4061)
                s16ICode = StringTable.cad825150dcd849b5c71fc56c91ff959a(3801)
                uFlag = StringTable.cad825150dcd849b5c71fc56c91ff959a(3826)
        End Select
        ' Header bytes 0 and 1 are zero, written both as text and into buffer positions 0 and 1.
        str.Append(s16Data & StringTable.cad825150dcd849b5c71fc56c91ff959a(4066))
        str.AppendLine(b16sp & AppendHexByte(sUnicode, 0 And Byte.MaxValue) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))
        buffer(0) = 0
        str.AppendLine(b16sp & AppendHexByte(sUnicode, 0 And Byte.MaxValue) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))
        buffer(1) = 0

        ' The range bounds come out in BitConverter order. On a little-endian host, firstChar
        ' 0x0120 becomes 20 then 01 in buffer positions 2 and 3, and lastChar follows in positions
        ' 4 and 5.
        ui16Temp = BitConverter.GetBytes(firstChar)
        str.AppendLine(b16sp & AppendHexByte(sUnicode, ui16Temp(0)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071) & AppendHexByte(sUnicode, ui16Temp(1)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))
        buffer(2) = ui16Temp(0)
        buffer(3) = ui16Temp(1)

        ui16Temp = BitConverter.GetBytes(lastChar)
        str.AppendLine(b16sp & AppendHexByte(sUnicode, ui16Temp(0)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071) & AppendHexByte(sUnicode, ui16Temp(1)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))
        buffer(4) = ui16Temp(0)
        buffer(5) = ui16Temp(1)

        ' The height field fills buffer positions 6 and 7 from the first two bytes GetBytes
        ' returns. In the text its two bytes sit on separate lines, unlike the range fields.
        ui16Temp = BitConverter.GetBytes(maxY - minY + 1)
        str.AppendLine(b16sp & AppendHexByte(sUnicode, ui16Temp(0)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))
        str.AppendLine(b16sp & AppendHexByte(sUnicode, ui16Temp(1)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))
        buffer(6) = ui16Temp(0)
        buffer(7) = ui16Temp(1)
        ' From here bufferIndex advances by one for each byte written, so the buffer layout
        ' follows exactly the order in which bytes are appended to the text.
        bufferIndex = 8

        ' iNextStart makes the search a single forward pass: each code is looked for only from the
        ' last match onward. Every present code is therefore found only if glyphs is ordered by
        ' c4c0c796b36c4fd28d0253fbdc33e19d2 ascending; a glyph placed before the last match is
        ' treated as absent.
        Dim iNextStart As Integer = 0
        Dim k, j As Integer

        For k = firstChar To lastChar
            Dim lFindStat As Boolean = False
            For j = iNextStart To glyphs.Count - 1
                If glyphs(j).c4c0c796b36c4fd28d0253fbdc33e19d2 = k Then
                    lFindStat = True
                    iNextStart = j
                    Exit For
                End If
            Next

            ' A code with no glyph reuses glyphs(0)'s entry, and with an empty glyphs list that
            ' indexing throws. The entry combines ccf176edcb598b6e323b4aed5a2239d02 shifted left 8
            ' bits with cbd7adcc4f1f98e46e691ddbf690dd9bf by Or, then widens it to Long; values
            ' 0x12 and 0x34 give 0x1234.
            If lFindStat Then
                ui16Temp = BitConverter.GetBytes(CLng(glyphs(j).ccf176edcb598b6e323b4aed5a2239d02 << 8 Or glyphs(j).cbd7adcc4f1f98e46e691ddbf690dd9bf))
            Else
                ui16Temp = BitConverter.GetBytes(CLng(glyphs(0).ccf176edcb598b6e323b4aed5a2239d02 << 8 Or glyphs(0).cbd7adcc4f1f98e46e691ddbf690dd9bf))
            End If

            str.Append(b16sp)

            ' Of the eight bytes GetBytes returns for the Long, only the first four are emitted.
            ' On a little-endian host 0x1234 becomes 34 12 00 00, each byte also going to the
            ' buffer.
            For i = 0 To 3
                str.Append(AppendHexByte(sUnicode, ui16Temp(i)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))
                If Not (buffer Is Nothing) Then
                    buffer(bufferIndex) = ui16Temp(i)
                    bufferIndex = bufferIndex + 1
                End If
            Next

            ' Each index line ends with the per-format text followed by the decimal code k.
            str.Append(s16ICode & k & StringTable.cad825150dcd849b5c71fc56c91ff959a(4066))
        Next

        ' Glyph data follows in list order, not code order, with one line per glyph, and every
        ' byte is also copied into the buffer.
        For j = 0 To glyphs.Count - 1

            str.Append(b16sp)

            For i = 0 To glyphs(j).c4b9cbfae0833ab9ec6a6722f3292ca80.Length - 1
                str.Append(AppendHexByte(sUnicode, glyphs(j).c4b9cbfae0833ab9ec6a6722f3292ca80(i)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))
                If Not (buffer Is Nothing) Then
                    buffer(bufferIndex) = glyphs(j).c4b9cbfae0833ab9ec6a6722f3292ca80(i)
                    bufferIndex = bufferIndex + 1
                End If
            Next


            ' For the last glyph the builder's final character is removed. That is normally the
            ' end of the entry 4071 separator after the glyph's last byte, or a padding space if
            ' the glyph has no data. Entry 4074 is then written before the flag and value.
            If j = glyphs.Count - 1 Then
                str.Remove(str.Length - 1, 1)
                str.Append(StringTable.cad825150dcd849b5c71fc56c91ff959a(4074) & uFlag & glyphs(j).c4c0c796b36c4fd28d0253fbdc33e19d2 & StringTable.cad825150dcd849b5c71fc56c91ff959a(4066))
            Else
                str.Append(uFlag & glyphs(j).c4c0c796b36c4fd28d0253fbdc33e19d2 & StringTable.cad825150dcd849b5c71fc56c91ff959a(4066))
            End If
        Next
        ' The closing text follows the last glyph line. The buffer is not trimmed, so trailing
        ' elements of an oversized buffer keep their earlier contents.
        str.Append(s16ECode)
        Return str.ToString
    End Function

    ''' <summary>
    ''' Produces the same index-and-data layout as BuildFontReport, as text only, with a different
    ''' header and an all-zero blank cell placed before the glyph data. The header holds two zero
    ''' bytes, firstChar - 1, lastChar, the height's low byte, the cell width in bits and four zero
    ''' bytes.
    ''' </summary>
    Public Function BuildTextReport(ByVal outputFormat As String, ByVal font As Drawing.Font, ByVal glyphs As List(Of FontRecord), ByVal firstChar As UInt16, ByVal lastChar As UInt16, ByVal dataSize As Integer, ByVal minX As UInt16, ByVal minY As UInt16, ByVal maxX As UInt16, ByVal maxY As UInt16) As String
        Dim b16sp As String = New String(" "c, 4)
        Dim i As Integer
        Dim s16ECode As String
        Dim uFlag As String = ""
        Dim sUnicode As String = ""
        Dim s16ICode As String = ""
        Dim str As New Text.StringBuilder("")
        Dim s16StartDecl As String
        Dim cellWidthBits, cellHeight As UInteger
        Dim ui16Temp() As Byte

        Const BITS_PER_BYTE As Integer = 8

        ' Cell width is rounded up to whole bytes and expressed in bits. A width of 10 pixels
        ' gives CalculateByteCount(10) = 2 bytes, so 16 bits.
        cellWidthBits = CalculateByteCount((maxX - minX) + 1) * BITS_PER_BYTE
        cellHeight = (maxY - minY) + 1

        ' Uses the same format choice as BuildFontReport, but builds the declaration here from
        ' entries 4077, 4162 and 4239, and only the second and third formats receive dataSize. An
        ' unmatched format leaves s16StartDecl and s16ECode as Nothing, which concatenation treats
        ' as empty text.
        Select Case outputFormat
            Case StringTable.cad825150dcd849b5c71fc56c91ff959a(1904)
                sUnicode = StringTable.cad825150dcd849b5c71fc56c91ff959a(3730)
                s16StartDecl = String.Format(StringTable.cad825150dcd849b5c71fc56c91ff959a(4077),
                                             Text.RegularExpressions.Regex.Replace(font.Name, StringTable.cad825150dcd849b5c71fc56c91ff959a(1896), StringTable.cad825150dcd849b5c71fc56c91ff959a(1901)),
                                             Text.RegularExpressions.Regex.Replace(font.Style.ToString, StringTable.cad825150dcd849b5c71fc56c91ff959a(1896), StringTable.cad825150dcd849b5c71fc56c91ff959a(1901)),
                                             (maxX - minX + 1).ToString,
                                             (maxY - minY + 1).ToString
                                             )
                s16ECode = StringTable.cad825150dcd849b5c71fc56c91ff959a(3796)
                s16ICode = StringTable.cad825150dcd849b5c71fc56c91ff959a(3801)
                uFlag = StringTable.cad825150dcd849b5c71fc56c91ff959a(3826)
            Case StringTable.cad825150dcd849b5c71fc56c91ff959a(1909)
                sUnicode = StringTable.cad825150dcd849b5c71fc56c91ff959a(3869)
                s16StartDecl = String.Format(StringTable.cad825150dcd849b5c71fc56c91ff959a(4162),
                                             Text.RegularExpressions.Regex.Replace(font.Name, StringTable.cad825150dcd849b5c71fc56c91ff959a(1896), StringTable.cad825150dcd849b5c71fc56c91ff959a(1901)),
                                             Text.RegularExpressions.Regex.Replace(font.Style.ToString, StringTable.cad825150dcd849b5c71fc56c91ff959a(1896), StringTable.cad825150dcd849b5c71fc56c91ff959a(1901)),
                                             (maxX - minX + 1),
                                             (maxY - minY + 1),
                                             dataSize
                                             )
                s16ECode = StringTable.cad825150dcd849b5c71fc56c91ff959a(3925)
                s16ICode = StringTable.cad825150dcd849b5c71fc56c91ff959a(3928)
                uFlag = StringTable.cad825150dcd849b5c71fc56c91ff959a(3951)
            Case StringTable.cad825150dcd849b5c71fc56c91ff959a(1914)
                sUnicode = StringTable.cad825150dcd849b5c71fc56c91ff959a(3869)
                s16StartDecl = String.Format(StringTable.cad825150dcd849b5c71fc56c91ff959a(4239),
                                             Text.RegularExpressions.Regex.Replace(font.Name, StringTable.cad825150dcd849b5c71fc56c91ff959a(1896), StringTable.cad825150dcd849b5c71fc56c91ff959a(1901)),
                                             Text.RegularExpressions.Regex.Replace(font.Style.ToString, StringTable.cad825150dcd849b5c71fc56c91ff959a(1896), StringTable.cad825150dcd849b5c71fc56c91ff959a(1901)),
                                             (maxX - minX + 1),
                                             (maxY - minY + 1),
                                             dataSize
                                             )
                s16ECode = StringTable.cad825150dcd849b5c71fc56c91ff959a(4061)
                s16ICode = StringTable.cad825150dcd849b5c71fc56c91ff959a(3801)
                uFlag = StringTable.cad825150dcd849b5c71fc56c91ff959a(3826)
        End Select
        str.Append(s16StartDecl & StringTable.cad825150dcd849b5c71fc56c91ff959a(4066))
        str.AppendLine(b16sp & AppendHexByte(sUnicode, 0 And Byte.MaxValue) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))
        str.AppendLine(b16sp & AppendHexByte(sUnicode, 0 And Byte.MaxValue) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))


        ' The range start is written one below firstChar, and the subtraction widens to Integer.
        ' firstChar 0x20 gives 1F 00, while firstChar 0 gives -1, written as FF FF.
        ui16Temp = BitConverter.GetBytes(firstChar - 1)
        str.AppendLine(b16sp & AppendHexByte(sUnicode, ui16Temp(0)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071) & AppendHexByte(sUnicode, ui16Temp(1)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))

        ui16Temp = BitConverter.GetBytes(lastChar)
        str.AppendLine(b16sp & AppendHexByte(sUnicode, ui16Temp(0)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071) & AppendHexByte(sUnicode, ui16Temp(1)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))

        ' Only the low byte of the height is emitted here, unlike BuildFontReport's two-byte
        ' field.
        ui16Temp = BitConverter.GetBytes(maxY - minY + 1)
        str.AppendLine(b16sp & AppendHexByte(sUnicode, ui16Temp(0)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))

        ' CByte raises OverflowException when the width in bits exceeds 255, that is for cells
        ' wider than 248 pixels (31 bytes).
        str.AppendLine(b16sp & AppendHexByte(sUnicode, CByte(cellWidthBits)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))

        str.AppendLine(b16sp & AppendHexByte(sUnicode, 0 And Byte.MaxValue) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071) & AppendHexByte(sUnicode, 0 And Byte.MaxValue) _
        & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071) & AppendHexByte(sUnicode, 0 And Byte.MaxValue) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071) _
        & AppendHexByte(sUnicode, 0 And Byte.MaxValue) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))
        Dim iNextStart As Integer = 0
        Dim k, j As Integer
        ' Index entries are found and encoded as in BuildFontReport, with the same forward-only
        ' search and glyphs(0) fallback, but no byte array is filled.
        For k = firstChar To lastChar
            Dim lFindStat As Boolean = False
            For j = iNextStart To glyphs.Count - 1
                If glyphs(j).c4c0c796b36c4fd28d0253fbdc33e19d2 = k Then
                    lFindStat = True
                    iNextStart = j
                    Exit For
                End If
            Next
            If (lFindStat) Then
                ui16Temp = BitConverter.GetBytes(CLng(glyphs(j).
                                                        ccf176edcb598b6e323b4aed5a2239d02 << 8 Or glyphs(j).
                                                        cbd7adcc4f1f98e46e691ddbf690dd9bf))
            Else
                ui16Temp = BitConverter.GetBytes(CLng(glyphs(0).
                                                        ccf176edcb598b6e323b4aed5a2239d02 << 8 Or glyphs(0).
                                                        cbd7adcc4f1f98e46e691ddbf690dd9bf))
            End If
            str.Append(b16sp)
            Dim i2 As Integer
            For i2 = 0 To 3
                str.Append(AppendHexByte(sUnicode, ui16Temp(i2)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))
            Next
            str.Append(s16ICode & k & StringTable.cad825150dcd849b5c71fc56c91ff959a(4066))
        Next

        ' Writes one blank cell of zeros, cellHeight * cellWidthBits / 8 bytes long; height 12
        ' with 16-bit rows gives 24 bytes. The division is floating-point in VB but exact, because
        ' cellWidthBits is a multiple of 8.
        str.Append(b16sp)
        For j = 0 To cellHeight * cellWidthBits / BITS_PER_BYTE - 1
            str.Append(AppendHexByte(sUnicode, 0 And Byte.MaxValue) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))
        Next
        str.Append(Environment.NewLine)
        ' Glyph lines and the trim on the last glyph work as in BuildFontReport.
        For j = 0 To glyphs.Count - 1

            str.Append(b16sp)
            For i = 0 To glyphs(j).c4b9cbfae0833ab9ec6a6722f3292ca80.Length - 1
                str.Append(AppendHexByte(sUnicode, glyphs(j).c4b9cbfae0833ab9ec6a6722f3292ca80(i)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))
            Next

            If j = glyphs.Count - 1 Then
                str.Remove(str.Length - 1, 1)
                str.Append(StringTable.cad825150dcd849b5c71fc56c91ff959a(4074) & uFlag & glyphs(j).c4c0c796b36c4fd28d0253fbdc33e19d2 & StringTable.cad825150dcd849b5c71fc56c91ff959a(4066))
            Else
                str.Append(uFlag & glyphs(j).c4c0c796b36c4fd28d0253fbdc33e19d2 & StringTable.cad825150dcd849b5c71fc56c91ff959a(4066))
            End If
        Next
        str.Append(s16ECode)
        Return str.ToString
    End Function

    ''' <summary>
    ''' Emits a variant whose header carries kind, the glyph count and the height, and whose index
    ''' maps each code to a one-byte glyph position. Before the data lines it adds one line per
    ''' glyph with offsets and a two-byte value.
    ''' </summary>
    Public Function BuildStyledReport(ByVal outputFormat As String, ByVal font As Drawing.Font, ByVal kind As FrameKind, ByVal glyphs As List(Of FontRecord), ByVal firstChar As UInt16, ByVal lastChar As UInt16, ByVal dataSize As Integer, ByVal minX As UInt16, ByVal minY As UInt16, ByVal maxX As UInt16, ByVal maxY As UInt16) As String
        Dim b16sp As String = New String(" "c, 4)
        Dim i As Integer
        Dim s16BPPCS As Byte
        Dim s16ECode As String
        Dim uFlag As String = ""
        Dim sUnicode As String = ""
        Dim s16ICode As String = ""
        Dim str As New Text.StringBuilder("")
        Dim s16StartDecl As String
        Dim ui16Temp() As Byte

        ' kind becomes a value from 1 to 4, written as 0 to 3 in the second header byte. Any other
        ' kind leaves s16BPPCS at 0, and CByte(s16BPPCS - 1) then raises OverflowException.
        Select Case kind
            Case FrameKind.cf0631d5099b5599341b1d13358aaed0a
                s16BPPCS = 1
            Case FrameKind.ccda093f2e12e405579cdbe202ae73e02
                s16BPPCS = 2
            Case FrameKind.cfa075f476bdb362c3b6551e0ae07a332
                s16BPPCS = 3
            Case FrameKind.c065be7571b854f73b78d8ff98e44762d
                s16BPPCS = 4
        End Select

        ' Format selection matches BuildTextReport's, including the declaration entries and which
        ' formats receive dataSize.
        Select Case outputFormat
            Case StringTable.cad825150dcd849b5c71fc56c91ff959a(1904)
                sUnicode = StringTable.cad825150dcd849b5c71fc56c91ff959a(3730)
                s16StartDecl = String.Format(StringTable.cad825150dcd849b5c71fc56c91ff959a(4077),
                                                     Text.RegularExpressions.Regex.Replace(font.Name, StringTable.cad825150dcd849b5c71fc56c91ff959a(1896), StringTable.cad825150dcd849b5c71fc56c91ff959a(1901)),
                                                     Text.RegularExpressions.Regex.Replace(font.Style.ToString, StringTable.cad825150dcd849b5c71fc56c91ff959a(1896), StringTable.cad825150dcd849b5c71fc56c91ff959a(1901)),
                                                     (maxX - minX + 1).ToString,
                                                     (maxY - minY + 1).ToString
                                                     )
                s16ECode = StringTable.cad825150dcd849b5c71fc56c91ff959a(3796)
                s16ICode = StringTable.cad825150dcd849b5c71fc56c91ff959a(3801)
                uFlag = StringTable.cad825150dcd849b5c71fc56c91ff959a(3826)
            Case StringTable.cad825150dcd849b5c71fc56c91ff959a(1909)
                sUnicode = StringTable.cad825150dcd849b5c71fc56c91ff959a(3869)
                s16StartDecl = String.Format(StringTable.cad825150dcd849b5c71fc56c91ff959a(4162),
                             Text.RegularExpressions.Regex.Replace(font.Name, StringTable.cad825150dcd849b5c71fc56c91ff959a(1896), StringTable.cad825150dcd849b5c71fc56c91ff959a(1901)),
                             Text.RegularExpressions.Regex.Replace(font.Style.ToString, StringTable.cad825150dcd849b5c71fc56c91ff959a(1896), StringTable.cad825150dcd849b5c71fc56c91ff959a(1901)),
                             maxX - minX + 1,
                             maxY - minY + 1,
                             dataSize
                             )
                s16ECode = StringTable.cad825150dcd849b5c71fc56c91ff959a(3925)
                s16ICode = StringTable.cad825150dcd849b5c71fc56c91ff959a(3928)
                uFlag = StringTable.cad825150dcd849b5c71fc56c91ff959a(3951)
            Case StringTable.cad825150dcd849b5c71fc56c91ff959a(1914)
                sUnicode = StringTable.cad825150dcd849b5c71fc56c91ff959a(3869)
                s16StartDecl = String.Format(StringTable.cad825150dcd849b5c71fc56c91ff959a(4239),
                             Text.RegularExpressions.Regex.Replace(font.Name, StringTable.cad825150dcd849b5c71fc56c91ff959a(1896), StringTable.cad825150dcd849b5c71fc56c91ff959a(1901)),
                             Text.RegularExpressions.Regex.Replace(font.Style.ToString, StringTable.cad825150dcd849b5c71fc56c91ff959a(1896), StringTable.cad825150dcd849b5c71fc56c91ff959a(1901)),
                             maxX - minX + 1,
                             maxY - minY + 1,
                             dataSize
                             )
                s16ECode = StringTable.cad825150dcd849b5c71fc56c91ff959a(4061)
                s16ICode = StringTable.cad825150dcd849b5c71fc56c91ff959a(3801)
                uFlag = StringTable.cad825150dcd849b5c71fc56c91ff959a(3826)
        End Select

        str.Append(s16StartDecl & StringTable.cad825150dcd849b5c71fc56c91ff959a(4066))

        str.AppendLine(b16sp & AppendHexByte(sUnicode, 0 And Byte.MaxValue) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))
        str.AppendLine(b16sp & AppendHexByte(sUnicode, CByte(s16BPPCS - 1)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))

        ui16Temp = BitConverter.GetBytes(firstChar)
        str.AppendLine(b16sp & AppendHexByte(sUnicode, ui16Temp(0)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071) & AppendHexByte(sUnicode, ui16Temp(1)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))
        ui16Temp = BitConverter.GetBytes(lastChar)
        str.AppendLine(b16sp & AppendHexByte(sUnicode, ui16Temp(0)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071) & AppendHexByte(sUnicode, ui16Temp(1)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))
        ' Writes the glyph count as two bytes on separate lines; Convert.ToUInt16 raises
        ' OverflowException above 65535 glyphs. The height is also passed through
        ' Convert.ToUInt16, so GetBytes returns exactly two bytes.
        ui16Temp = BitConverter.GetBytes(Convert.ToUInt16(glyphs.Count))
        str.AppendLine(b16sp & AppendHexByte(sUnicode, ui16Temp(0)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))
        str.AppendLine(b16sp & AppendHexByte(sUnicode, ui16Temp(1)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))
        ui16Temp = BitConverter.GetBytes(Convert.ToUInt16(maxY - minY + 1))
        str.AppendLine(b16sp & AppendHexByte(sUnicode, ui16Temp(0)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071) & AppendHexByte(sUnicode, ui16Temp(1)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))

        ' The whole index is one line holding one byte per code from firstChar to lastChar.
        str.Append(b16sp)
        Dim iNextStart As Integer = 0
        Dim j As Integer
        ' Uses the same forward-only search as the other builders, with i as the code.
        For i = firstChar To lastChar
            Dim lFindStat As Boolean = False
            For j = iNextStart To glyphs.Count - 1
                If glyphs(j).c4c0c796b36c4fd28d0253fbdc33e19d2 = i Then
                    lFindStat = True
                    iNextStart = j
                    Exit For
                End If
            Next

            ' A present code is written as its glyph's position j in the list and an absent one as
            ' 0, so 0 can also mean the first glyph. Glyphs for codes 65 and 67 alone give 00, 00,
            ' 01 for codes 65, 66 and 67. j must fit a Byte for AppendHexByte, so position 300
            ' raises OverflowException.
            If (lFindStat) Then
                str.Append(AppendHexByte(sUnicode, j) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))
            Else
                str.Append(AppendHexByte(sUnicode, 0 And Byte.MaxValue) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))
            End If
        Next

        str.Append(StringTable.cad825150dcd849b5c71fc56c91ff959a(4066))
        ' Writes one line per glyph in list order: four offsets relative to minX and minY, then a
        ' two-byte value closed by entry 4332 instead of the usual separator. When
        ' cd606383c5de5c7350b6b06577a86eb95 is False, both minY-relative offsets are written as 0.
        ' Each difference must lie in 0 to 255 to fit AppendHexByte's Byte parameter.
        For Each c As FontRecord In glyphs
            str.Append(b16sp)
            If (c.cd606383c5de5c7350b6b06577a86eb95) Then
                str.Append(AppendHexByte(sUnicode, (c.c65f8c4a38687591168b2bb6c25c4e047 - minX)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071) _
                & AppendHexByte(sUnicode, (c.cc7342ffe98103b919b68868b417d103e - minY)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071) _
                & AppendHexByte(sUnicode, (c.ce29e5fa0eb859d145309e1299f60890b - minX)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071) _
                & AppendHexByte(sUnicode, (c.ce19fa9c3c203902e105208da89f84d95 - minY)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))
            Else
                str.Append(AppendHexByte(sUnicode, (c.c65f8c4a38687591168b2bb6c25c4e047 - minX)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071) _
                & AppendHexByte(sUnicode, 0 And Byte.MaxValue) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071) _
                & AppendHexByte(sUnicode, (c.ce29e5fa0eb859d145309e1299f60890b - minX)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071) _
                & AppendHexByte(sUnicode, 0 And Byte.MaxValue) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))
            End If
            ' Only the first two bytes from GetBytes are used, low byte first on a little-endian
            ' host.
            ui16Temp = BitConverter.GetBytes(c.ccf176edcb598b6e323b4aed5a2239d02)
            str.Append(AppendHexByte(sUnicode, ui16Temp(0)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071) & AppendHexByte(sUnicode, ui16Temp(1)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4332))
        Next
        ' The last glyph is recognized by Equals against the list's final element rather than by
        ' position, and only its trailing character is trimmed. Unlike the other builders, no flag
        ' or value follows any data line.
        For Each c As FontRecord In glyphs
            str.Append(b16sp)
            For i = 0 To c.c4b9cbfae0833ab9ec6a6722f3292ca80.Length - 1
                str.Append(AppendHexByte(sUnicode, c.c4b9cbfae0833ab9ec6a6722f3292ca80(i)) & StringTable.cad825150dcd849b5c71fc56c91ff959a(4071))
            Next
            If c.Equals(glyphs(glyphs.Count - 1)) Then
                str.Remove(str.Length - 1, 1)
            End If
            str.Append(StringTable.cad825150dcd849b5c71fc56c91ff959a(4066))
        Next
        str.Append(s16ECode)
        Return str.ToString
    End Function

    ''' <summary>
    ''' Returns a new bitmap the size of region, holding that part of source copied to the origin;
    ''' the caller owns the result. The Graphics used for drawing is disposed in Finally even if
    ''' DrawImage throws.
    ''' </summary>
    Public Function CloneImageRegion(ByVal source As Image, ByVal region As Rectangle) As Bitmap
        Dim destImage As New Bitmap(region.Width, region.Height) ' Graphics should draw on this
        Dim g As Graphics = Graphics.FromImage(destImage)
        Try
            Dim dstRect As New Drawing.Rectangle(0, 0, region.Width, region.Height)
            g.DrawImage(source, dstRect, region, GraphicsUnit.Pixel)
        Finally
            If Not (g Is Nothing) Then
                g.Dispose()

            End If
        End Try
        Return destImage
    End Function

    ''' <summary>
    ''' Draws image onto target with its top-left corner at location. DrawImage(Image, Point) sizes
    ''' the image by its resolution, so an image whose DPI differs from the target's may be drawn at
    ''' a different pixel size.
    ''' </summary>
    Sub DrawImageAtPoint(ByRef target As Bitmap, ByRef image As Image, ByVal location As Point)
        Using g As Graphics = Graphics.FromImage(target)
            g.DrawImage(image, location)
        End Using
    End Sub
End Module
