''' <summary>
''' Names the object, zoom, selection and mouse changes reported in status updates.
''' </summary>
Public Enum StatusUpdateType As Integer
    ObjectRotated
    ObjectMoved
    ObjectDeleted
    SurfaceZoomChanged
    SelectionChanged
    MouseMoved
End Enum
