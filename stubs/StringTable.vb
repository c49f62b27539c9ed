' Stand-in for the code's hidden string table, whose strings are not part of this source. It
' decodes nothing: each index gives a marker that names it, "<4071>" for 4071, so every string
' stays distinct and the builders run end to end on their own input.
Public Module StringTable
    Public Function cad825150dcd849b5c71fc56c91ff959a(ByVal index As Integer) As String
        Return "<" & index & ">"
    End Function
End Module
