''' <summary>
''' Tests for DocumentExporter's helpers: code-page decoding and encoding, hex formatting, byte
''' counting, bitmap drawing and cloning, and the three font report builders. The report tests share
''' one font of 'A' and 'C' with 'B' left out. Each runs a builder with a format string picked by
''' string-table index. It then pulls the hex bytes out of the text by a second index's prefix and
''' compares them, and any filled buffer, with a hand-built byte layout.
''' </summary>
Public Class DocumentExporterTests
    Private Shared Function Glyph(ByVal code As Char, ByVal offset As Integer, ByVal width As Byte, ByVal data As Byte(), ByVal box() As Integer, ByVal withEdges As Boolean) As FontRecord
        Return New FontRecord With {.c4c0c796b36c4fd28d0253fbdc33e19d2 = AscW(code), .ccf176edcb598b6e323b4aed5a2239d02 = offset,
            .cbd7adcc4f1f98e46e691ddbf690dd9bf = width, .c4b9cbfae0833ab9ec6a6722f3292ca80 = data, .cd606383c5de5c7350b6b06577a86eb95 = withEdges,
            .c65f8c4a38687591168b2bb6c25c4e047 = box(0), .cc7342ffe98103b919b68868b417d103e = box(1),
            .ce29e5fa0eb859d145309e1299f60890b = box(2), .ce19fa9c3c203902e105208da89f84d95 = box(3)}
    End Function

    ' 'A' and 'C' with 'B' left out; 'C' sits at data offset &H1234.
    Private Shared Function Glyphs() As List(Of FontRecord)
        ' The Glyph helper maps the box as left, top, right, bottom, so 'A' spans 3 to 9 across
        ' and 5 to 12 down with edges, and 'C' spans 4 to 6 and 7 to 9 without them.
        Return New List(Of FontRecord) From {Glyph("A"c, 0, 8, {1, 2}, {3, 5, 9, 12}, True), Glyph("C"c, &H1234, 5, {3, 4}, {4, 7, 6, 9}, False)}
    End Function

    Private Shared Function Format(ByVal index As Integer) As String
        Return StringTable.cad825150dcd849b5c71fc56c91ff959a(index)
    End Function

    ' The bytes the text holds, each written as the format's prefix and two hex digits.
    Private Shared Function HexBytes(ByVal text As String, ByVal prefixIndex As Integer) As Byte()
        ' The prefix is escaped so the table string matches literally, and only uppercase hex
        ' digits are captured, so lowercase output would parse to no bytes.
        Return Regex.Matches(text, Regex.Escape(Format(prefixIndex)) & "([0-9A-F]{2})").Cast(Of Match)().Select(Function(m) Convert.ToByte(m.Groups(1).Value, 16)).ToArray()
    End Function

    ''' <summary>
    ''' A bitmap of one known color lets a test tell which pixels a draw call changed.
    ''' </summary>
    Private Shared Function Filled(ByVal width As Integer, ByVal height As Integer, ByVal color As Color) As Bitmap
        Dim result As New Bitmap(width, height)
        Using g As Graphics = Graphics.FromImage(result)
            g.Clear(color)
        End Using
        Return result
    End Function

    ''' <summary>
    ''' One shared font serves every builder test and is never disposed.
    ''' </summary>
    Private Shared ReadOnly TestFont As New Font(FontFamily.GenericMonospace, 8)

    <Fact>
    Public Sub DecodeSingleByte_DecodesCodePageAndThrowsForUnavailableOne()
        ' Code page 12345 is not available, so any exception is accepted rather than one type.
        Assert.Equal("é", DecodeSingleByte(&HE9, 1252))
        Assert.ThrowsAny(Of Exception)(Function() DecodeSingleByte(&HE9, 12345))
    End Sub

    <Fact>
    Public Sub EncodeStringToBytes_WritesCodePageBytesWithFallback()
        ' The CJK character has no code page 1252 byte and comes out as '?' (&H3F).
        Assert.Equal(New Byte() {&H41, &HE9, &H3F}, EncodeStringToBytes("Aé" & ChrW(&H4E2D), 1252))
    End Sub

    <Fact>
    Public Sub AppendHexByte_WritesTwoUppercaseDigits()
        ' The prefix comes first, and 10 is padded to two digits, "0A".
        Assert.Equal("0x0A", AppendHexByte("0x", 10))
        Assert.Equal("FF", AppendHexByte("", 255))
    End Sub

    <Fact>
    Public Sub CalculateByteCount_RoundsUpToWholeBytes()
        ' 9 bits need a second byte, while 16 bits fill exactly two.
        Assert.Equal(2, CalculateByteCount(9))
        Assert.Equal(2, CalculateByteCount(16))
    End Sub

    <Fact>
    Public Sub DrawBitmapRegion_ScalesRegionIntoTargetRectangle()
        Dim source As Bitmap = Filled(8, 8, Color.Blue)
        Using g As Graphics = Graphics.FromImage(source)
            g.FillRectangle(Brushes.Red, 0, 0, 4, 4)
        End Using
        Dim target As Bitmap = Filled(12, 12, Color.White)
        DrawBitmapRegion(source, New Rectangle(0, 0, 4, 4), target, New Rectangle(2, 2, 8, 8))
        ' The 4x4 red corner is scaled twice as large into pixels 2 to 9, so (8,8) is red while
        ' (11,11) lies outside and stays white.
        Assert.Equal(Color.Red.ToArgb(), target.GetPixel(8, 8).ToArgb())
        Assert.Equal(Color.White.ToArgb(), target.GetPixel(11, 11).ToArgb())
    End Sub

    <Fact>
    Public Sub CloneImageRegion_CopiesRegionAndRejectsEmptyOne()
        Dim source As Bitmap = Filled(5, 5, Color.Blue)
        source.SetPixel(3, 2, Color.Red)
        Using copy As Bitmap = CloneImageRegion(source, New Rectangle(2, 1, 3, 2))
            Assert.Equal(New Size(3, 2), copy.Size)
            ' The region starts at (2,1), so source pixel (3,2) lands at (1,1) of the copy.
            Assert.Equal(Color.Red.ToArgb(), copy.GetPixel(1, 1).ToArgb())
            Assert.Equal(Color.Blue.ToArgb(), copy.GetPixel(0, 0).ToArgb())
        End Using
        Assert.Throws(Of ArgumentException)(Function() CloneImageRegion(source, New Rectangle(0, 0, 0, 2)))
    End Sub

    <Fact>
    Public Sub DrawImageAtPoint_DrawsImageAtLocation()
        Dim target As Bitmap = Filled(6, 6, Color.White)
        Dim image As Image = Filled(2, 2, Color.Green)
        DrawImageAtPoint(target, image, New Point(3, 3))
        ' The 2x2 image at (3,3) covers pixels 3 and 4 only.
        Assert.Equal(Color.Green.ToArgb(), target.GetPixel(4, 4).ToArgb())
        Assert.Equal(Color.White.ToArgb(), target.GetPixel(2, 2).ToArgb())
    End Sub

    <Fact>
    Public Sub BuildFontReport_WritesSameBytesToTextAndBufferInEachFormat()
        ' After the 8 header bytes come index entries of width then offset over three bytes. 'B'
        ' repeats 'A' as 8,0,0,0, and 'C' is 5 then &H1234 as &H34,&H12,0. The glyph data fills
        ' bytes 20 to 23, for the 24 bytes passed.
        Dim expected As Byte() = {0, 0, &H41, 0, &H43, 0, 2, 0,
                                  8, 0, 0, 0, 8, 0, 0, 0, 5, &H34, &H12, 0,
                                  1, 2, 3, 4}
        ' Each pair is a format index and the prefix index its hex bytes carry, and formats 1909
        ' and 1914 share prefix 3869.
        For Each pair In {({1904, 3730}), ({1909, 3869}), ({1914, 3869})}
            Dim buffer As Byte() = Nothing
            Dim text As String = BuildFontReport(buffer, Format(pair(0)), TestFont, Glyphs(), AscW("A"), AscW("C"), 24, 0, 2, 7, 3)
            Assert.Equal(expected, buffer)
            Assert.Equal(expected, HexBytes(text, pair(1)))
        Next
    End Sub

    <Fact>
    Public Sub BuildFontReport_UsesPassedBufferAtItsOwnLength()
        ' A passed buffer is filled in place and keeps its length, so bytes 24 to 29 stay zero.
        Dim buffer(29) As Byte
        BuildFontReport(buffer, Format(1904), TestFont, Glyphs(), AscW("A"), AscW("C"), 24, 0, 2, 7, 3)
        Assert.Equal(30, buffer.Length)
        Assert.Equal(New Byte() {1, 2, 3, 4, 0, 0, 0, 0, 0, 0}, buffer.Skip(20).ToArray())
        ' 20 bytes cannot hold the 24-byte layout, and the builder throws instead of growing the
        ' buffer.
        Dim tooSmall(19) As Byte
        Assert.Throws(Of IndexOutOfRangeException)(Function() BuildFontReport(tooSmall, Format(1904), TestFont, Glyphs(), AscW("A"), AscW("C"), 24, 0, 2, 7, 3))
    End Sub

    <Fact>
    Public Sub BuildTextReport_WritesCellHeaderAndBlankCell()
        Dim text As String = BuildTextReport(Format(1904), TestFont, Glyphs(), AscW("A"), AscW("C"), 24, 0, 0, 9, 1)
        ' The expected text layout starts its code range at &H40, one below 'A', and puts four
        ' zero bytes of a blank cell between the index and the glyph data.
        Assert.Equal(New Byte() {0, 0, &H40, 0, &H43, 0, 2, 16, 0, 0, 0, 0,
                                 8, 0, 0, 0, 8, 0, 0, 0, 5, &H34, &H12, 0,
                                 0, 0, 0, 0,
                                 1, 2, 3, 4}, HexBytes(text, 3730))
        ' Passing 255 where 9 was passed makes the builder throw OverflowException.
        Assert.Throws(Of OverflowException)(Function() BuildTextReport(Format(1904), TestFont, Glyphs(), AscW("A"), AscW("C"), 24, 0, 0, 255, 1))
    End Sub

    <Fact>
    Public Sub BuildStyledReport_WritesKindIndexBoxesAndData()
        ' The third FrameKind member is written as 2 in the header's second byte.
        Dim text As String = BuildStyledReport(Format(1909), TestFont, FrameKind.cfa075f476bdb362c3b6551e0ae07a332, Glyphs(), AscW("A"), AscW("C"), 24, 1, 2, 9, 13)
        Assert.Equal(New Byte() {0, 2, &H41, 0, &H43, 0, 2, 0, 12, 0,
                                 0, 0, 1,
                                 2, 3, 8, 10, 0, 0,
                                 3, 0, 5, 0, &H34, &H12,
                                 1, 2, 3, 4}, HexBytes(text, 3869))
        ' Kind 7 lies outside 0 to 3, and the builder throws OverflowException.
        Assert.Throws(Of OverflowException)(Function() BuildStyledReport(Format(1909), TestFont, CType(7, FrameKind), Glyphs(), AscW("A"), AscW("C"), 24, 1, 2, 9, 13))
    End Sub
End Class
