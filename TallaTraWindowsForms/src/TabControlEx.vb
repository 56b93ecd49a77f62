''' <summary>
''' Handler signatures for tab-press and index-changing events, whose EventArgs subclasses carry no
''' data.
''' </summary>
Public Delegate Sub TabPressedEventHandler(ByVal sender As Object, ByVal e As TabPressedEventArgs)
''' <summary>
''' Args are passed ByRef, so handlers may replace them.
''' </summary>
Public Delegate Sub SelectedIndexChangingEventHandler(ByVal sender As Object, ByRef e As SelectedIndexChangingEventArgs)

Public Class TabPressedEventArgs
    Inherits EventArgs
End Class

Public Class SelectedIndexChangingEventArgs
    Inherits EventArgs
End Class
