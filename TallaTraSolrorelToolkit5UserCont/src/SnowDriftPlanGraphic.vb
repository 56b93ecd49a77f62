' Draws a numbered snow drift polygon in plan view, rotated about its position, using the fill and
' outline rules of ShapeGraphic. The drift number is only stored here, and Draw does not read it.
' The constructors chain to simpler ones, assigning the coordinates first and then the polygon,
' number or rotation.
Imports System.Drawing
Imports System.Drawing.Color
Imports System.Drawing.Drawing2D

Imports TallaTra.Drawing
Imports TallaTra.Drawing.Point3DR
Imports TallaTra.Solrorel.Toolkit5.Links.Fastrak
Imports TallaTra.Solrorel.Toolkit5.Projects


Public Class SnowDriftPlanGraphic
    Inherits PolygonGraphic

#Region "Properties"

    Protected _driftNumber As Integer
    Public Property DriftNumber As Integer
        Get
            Return _driftNumber
        End Get
        Set(ByVal value As Integer)
            _driftNumber = value
        End Set
    End Property

#End Region

#Region "Constructors"

    Sub New()
    End Sub

    Sub New(ByVal graphicCoordinates_mm As Point3DR)
        Me.New()
        Me.GraphicCoordinates_mm = graphicCoordinates_mm
    End Sub

    Sub New(ByVal graphicCoordinates_mm As Point3DR,
            ByVal graphicPolygon As Polygon2DF,
            ByVal driftNumber As Integer)
        Me.New(graphicCoordinates_mm)
        _graphicPolygon = graphicPolygon
        _driftNumber = driftNumber
    End Sub

    Sub New(ByVal graphicCoordinates_mm As Point3DR,
            ByVal rotation As Single)
        Me.New()
        Me.GraphicCoordinates_mm = graphicCoordinates_mm
        Me.Rotation = rotation
    End Sub

    Sub New(ByVal graphicCoordinates_mm As Point3DR,
            ByVal graphicPolygon As Polygon2DF,
            ByVal Rotation As Single)
        Me.New(graphicCoordinates_mm, Rotation)
        _graphicPolygon = graphicPolygon
    End Sub

#End Region

#Region "Public Methods"

    Public Overrides Sub Draw(ByVal g As Graphics)
        Dim gc As GraphicsContainer = g.BeginContainer

        ' At right-angle rotations the edges stay horizontal or vertical, so they are drawn
        ' without anti-aliasing. For example, 180 Mod 90 = 0 gives None, while 45 gives
        ' HighQuality. A rotation of 0 also takes the None branch.
        If Me.m_rotation Mod 90 = 0 Then
            g.SmoothingMode = SmoothingMode.None
        Else
            g.SmoothingMode = SmoothingMode.HighQuality
        End If

        Dim gp As GraphicsPath
        Dim m As Matrix = g.Transform

        ' The rotation is appended about m_position on a copy of the current transform and
        ' assigned back. EndContainer later restores the caller's transform.
        If Not m_rotation = 0 Then
            m.RotateAt(m_rotation, New PointF(m_position.X, m_position.Y), MatrixOrder.Append)
            g.Transform = m
        End If

        gp = MyBase.Path
        FillAndDrawPath(g, gp)
        gp.Dispose()

        g.EndContainer(gc)
    End Sub

#End Region

End Class
