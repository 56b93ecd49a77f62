' Holds a zone's plan polygon together with a reference back to its owning object, which can be
' any type; the polygon is serialized to XML but the owner is not.
Imports TallaTra.Drawing

Public Class ZoneArea
    Private _parent As Object = Nothing
    Private _planPolygon As Polygon2DF

    ''' <summary>
    ''' The owner is excluded from XML, so after deserialization Parent stays Nothing until it is
    ''' assigned again.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property Parent() As Object
        Get
            Return _parent
        End Get
        Set(ByVal value As Object)
            _parent = value
        End Set
    End Property

    Public Property PlanPolygon() As Polygon2DF
        Get
            Return _planPolygon
        End Get
        Set(ByVal value As Polygon2DF)
            _planPolygon = value
        End Set
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal parent As Object)
        Me.New()
        _parent = parent
    End Sub
End Class
