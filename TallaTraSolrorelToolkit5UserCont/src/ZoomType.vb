''' <summary>
''' Direction of a zoom step: ZoomOut is 0 and ZoomIn is 1.
''' </summary>
Public Enum ZoomType As Integer
    ZoomOut
    ZoomIn
End Enum
