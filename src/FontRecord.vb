''' <summary>
''' One glyph of a bitmap font, as the report builders of DocumentExporter read it.
''' </summary>
Public Class FontRecord
    ''' <summary>The character code.</summary>
    Public c4c0c796b36c4fd28d0253fbdc33e19d2 As UInt16
    ''' <summary>Shifted into the upper three bytes of the glyph's index entry.</summary>
    Public ccf176edcb598b6e323b4aed5a2239d02 As Integer
    ''' <summary>The low byte of the glyph's index entry.</summary>
    Public cbd7adcc4f1f98e46e691ddbf690dd9bf As Byte
    ''' <summary>The glyph's data bytes.</summary>
    Public c4b9cbfae0833ab9ec6a6722f3292ca80 As Byte()
    ''' <summary>Whether the box's vertical edges are written.</summary>
    Public cd606383c5de5c7350b6b06577a86eb95 As Boolean
    ''' <summary>The box's left edge.</summary>
    Public c65f8c4a38687591168b2bb6c25c4e047 As Integer
    ''' <summary>The box's right edge.</summary>
    Public ce29e5fa0eb859d145309e1299f60890b As Integer
    ''' <summary>The box's top edge.</summary>
    Public cc7342ffe98103b919b68868b417d103e As Integer
    ''' <summary>The box's bottom edge.</summary>
    Public ce19fa9c3c203902e105208da89f84d95 As Integer
End Class
