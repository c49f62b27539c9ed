' Exports 'A' to 'C' of a small 8x4 font whose 'B' is left out, so 'B' reuses the entry of 'A'.
Module Program
    Sub Main()
        Dim glyphs As New List(Of FontRecord) From {
            New FontRecord With {.c4c0c796b36c4fd28d0253fbdc33e19d2 = AscW("A"), .ccf176edcb598b6e323b4aed5a2239d02 = 0,
                                 .cbd7adcc4f1f98e46e691ddbf690dd9bf = 8, .c4b9cbfae0833ab9ec6a6722f3292ca80 = {&H18, &H24, &H7E, &H42}},
            New FontRecord With {.c4c0c796b36c4fd28d0253fbdc33e19d2 = AscW("C"), .ccf176edcb598b6e323b4aed5a2239d02 = 4,
                                 .cbd7adcc4f1f98e46e691ddbf690dd9bf = 8, .c4b9cbfae0833ab9ec6a6722f3292ca80 = {&H3C, &H40, &H40, &H3C}}
        }
        Dim buffer As Byte() = Nothing
        Using font As New Font(FontFamily.GenericMonospace, 8)
            ' 8 header bytes, 4 index bytes for each of 'A' to 'C', then 4 data bytes per glyph.
            Console.WriteLine(BuildFontReport(buffer, StringTable.cad825150dcd849b5c71fc56c91ff959a(1904), font, glyphs,
                                              AscW("A"), AscW("C"), 8 + 3 * 4 + 2 * 4, 0, 0, 7, 3))
        End Using
        Console.WriteLine(BitConverter.ToString(buffer).Replace("-", " "))
    End Sub
End Module
