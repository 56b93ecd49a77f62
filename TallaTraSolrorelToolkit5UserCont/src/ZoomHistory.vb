''' <summary>
''' Keeps a history of zoom levels paired with scroll positions in HistoryBase's list. Add stores
''' each scroll position negated, so (30, 50) becomes (-30, -50). GetLastZoom reads the newest
''' entry, or returns 0 when the history is empty. ScrollPosition and ZoomLevel read whichever entry
''' HistoryBase exposes as Value.
''' </summary>
Public Class ZoomHistory
    Inherits TallaTra.ComponentModel.HistoryBase

#Region "Constructors"

    Public Sub New()

    End Sub

#End Region

#Region "Public Methods"

    Public Function GetLastZoom() As Single
        If list.Count > 0 Then
            Return CType(list(list.Count - 1), ZoomObject).ZoomLevel
        Else
            Return 0
        End If
    End Function

    Public Sub Clear()
        list.Clear()
    End Sub

    Public Overloads Sub Add(ByVal zoomLevel As Single, ByVal ScrollPosition As System.Drawing.Point)
        Dim zo As ZoomObject
        zo.ScrollPosition = New Point(0 - ScrollPosition.X, 0 - ScrollPosition.Y)
        zo.ZoomLevel = zoomLevel
        MyBase.Add(zo)
    End Sub

#End Region

#Region "Properties"
    Public ReadOnly Property ScrollPosition As System.Drawing.Point
        Get
            Return CType(MyBase.Value, ZoomObject).ScrollPosition
        End Get
    End Property

    Public ReadOnly Property ZoomLevel As Single
        Get
            Return CType(MyBase.Value, ZoomObject).ZoomLevel
        End Get
    End Property
#End Region
    Private Structure ZoomObject
        Public ScrollPosition As Point
        Public ZoomLevel As Single
    End Structure

End Class
