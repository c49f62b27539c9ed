''' <summary>
''' The kind of a styled font table, written 0 to 3 in its header.
''' </summary>
Public Enum FrameKind
    cf0631d5099b5599341b1d13358aaed0a
    ccda093f2e12e405579cdbe202ae73e02
    cfa075f476bdb362c3b6551e0ae07a332
    c065be7571b854f73b78d8ff98e44762d
End Enum
