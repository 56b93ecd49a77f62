''' <summary>
''' Args are passed ByRef, so a handler may replace the args object.
''' </summary>
Public Delegate Sub CheckChangedEventHandler(ByVal sender As Object, ByRef e As CheckChangedEventArgs)

Public Class CheckChangedEventArgs
    Inherits EventArgs
End Class
