' Event data carrying one Single tracker position, fixed in the constructor and exposed read-only.
Option Strict On
Option Explicit On

Public Class TrackerEventArgs
    Inherits EventArgs
    Private _trackerPosition As Single
    Public Sub New(ByVal TrackerPosition As Single)
        _trackerPosition = TrackerPosition
    End Sub
    Public ReadOnly Property TrackerPosition() As Single
        Get
            Return _trackerPosition
        End Get
    End Property
End Class
