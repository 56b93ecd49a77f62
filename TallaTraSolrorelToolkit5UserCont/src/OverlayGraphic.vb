' Draws a polygon graphic, optionally rotated about its position, using the fill and outline rules
' inherited from ShapeGraphic. The constructors chain to simpler ones, setting the coordinates
' first and then the polygon or rotation.
Imports System.Drawing
Imports System.Drawing.Color
Imports System.Drawing.Drawing2D

Imports TallaTra.Drawing
Imports TallaTra.Drawing.Point3DR

Public Class OverlayGraphic
    Inherits PolygonGraphic

#Region "Constructors"

    Sub New()
    End Sub

    Sub New(ByVal graphicCoordinates_mm As Point3DR)
        Me.New()
        Me.GraphicCoordinates_mm = graphicCoordinates_mm
    End Sub

    Sub New(ByVal graphicCoordinates_mm As Point3DR,
            ByVal graphicPolygon As Polygon2DF)
        Me.New(graphicCoordinates_mm)
        _graphicPolygon = graphicPolygon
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

    ''' <summary>
    ''' The container saves the caller's transform and smoothing mode, so the rotation and
    ''' HighQuality setting apply only to this shape and are undone by EndContainer. Reading
    ''' g.Transform returns a copy of the matrix. That is why the copy is rotated about m_position,
    ''' assigned back and then disposed.
    ''' </summary>
    Public Overrides Sub Draw(ByVal g As Graphics)
        Dim gc As GraphicsContainer = g.BeginContainer

        g.SmoothingMode = SmoothingMode.HighQuality


        Dim gp As GraphicsPath
        Dim m As Matrix = g.Transform

        If Not m_rotation = 0 Then
            m.RotateAt(m_rotation, New PointF(m_position.X, m_position.Y), MatrixOrder.Append)
            g.Transform = m
        End If
        m.Dispose()

        gp = MyBase.Path
        FillAndDrawPath(g, gp)
        gp.Dispose()

        g.EndContainer(gc)
    End Sub

#End Region

End Class
