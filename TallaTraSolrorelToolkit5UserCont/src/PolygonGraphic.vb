' Draws a filled and outlined polygon taken from a Polygon2DF, with its rotation pivot taken from
' a 3D coordinate. The coordinate's X and Y set m_position, while the polygon's own points are
' drawn as they stand, so the coordinate moves only the pivot and not the outline.
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D


Public Class PolygonGraphic
    Inherits ShapeGraphic

#Region "Member Variables"
    ''' <summary>
    ''' The outline source; Path() uses its points exactly as returned by ToPointsF.
    ''' </summary>
    Protected _graphicPolygon As TallaTra.Drawing.Polygon2DF

    ''' <summary>
    ''' Only X and Y of this coordinate reach the base position.
    ''' </summary>
    Protected _graphicCoordinates_mm As TallaTra.Drawing.Point3DR

#End Region

#Region " Polygon Property"
    Public Property GraphicCoordinates_mm() As TallaTra.Drawing.Point3DR
        Get
            Return _graphicCoordinates_mm
        End Get
        Set(ByVal Value As TallaTra.Drawing.Point3DR)
            ' The X and Y values are converted to integers for the Point, so fractional
            ' millimetres are lost in m_position but kept in the stored coordinate.
            _graphicCoordinates_mm = Value
            MyBase.m_position = New Point(_graphicCoordinates_mm.X, _graphicCoordinates_mm.Y)
        End Set
    End Property

    Public Property GraphicPolygon() As TallaTra.Drawing.Polygon2DF
        Get
            Return _graphicPolygon
        End Get
        Set(ByVal Value As TallaTra.Drawing.Polygon2DF)
            _graphicPolygon = Value
        End Set
    End Property

#End Region

#Region " Constructors "
    Public Sub New()
        MyBase.New
    End Sub

    Public Sub New(ByVal graphicCoordinates_mm As TallaTra.Drawing.Point3DR)
        Me.New()
        Me.GraphicCoordinates_mm = graphicCoordinates_mm
    End Sub

    Public Sub New(ByVal graphicCoordinates_mm As TallaTra.Drawing.Point3DR, ByVal graphicPolygon As TallaTra.Drawing.Polygon2DF)
        Me.New(graphicCoordinates_mm)
        ' Set straight into the field, after the chained constructor has already set the position.
        Me._graphicPolygon = graphicPolygon
    End Sub

    Public Sub New(ByVal graphicCoordinates_mm As TallaTra.Drawing.Point3DR, ByVal rotation As Single)
        Me.new()
        Me.GraphicCoordinates_mm = graphicCoordinates_mm
        Me.Rotation = rotation
    End Sub

    Public Sub New(ByVal graphicCoordinates_mm As TallaTra.Drawing.Point3DR, ByVal graphicPolygon As TallaTra.Drawing.Polygon2DF, ByVal Rotation As Single)
        Me.New(graphicCoordinates_mm, Rotation)
        Me._graphicPolygon = graphicPolygon
    End Sub
#End Region

#Region " Public Methods "
    Public Overrides Sub Draw(ByVal g As Graphics)
        Dim gc As GraphicsContainer
        gc = g.BeginContainer

        g.SmoothingMode = SmoothingMode.HighQuality

        Dim mx As Matrix = g.Transform()
        If m_rotation <> 0 Then
            mx.RotateAt(m_rotation, New PointF(m_position.X, m_position.Y), MatrixOrder.Append)
            g.Transform = mx
        End If
        ' The rotated values have already been assigned to the Graphics, so the local matrix is
        ' released before painting.
        mx.Dispose()

        Dim gp As GraphicsPath = Path()

        Dim b As Brush = CurrentFillBrush()
        If Not b Is Nothing Then
            g.FillPath(b, gp)
        End If
        Dim p As Pen = CurrentDrawPen()
        If Not p Is Nothing Then
            g.DrawPath(p, gp)
        End If

        ' EndContainer restores the earlier transform and smoothing; the path is disposed after
        ' that.
        g.EndContainer(gc)
        gp.Dispose()
    End Sub

    Public Overrides Function Path() As System.Drawing.Drawing2D.GraphicsPath
        Dim pth As System.Drawing.Drawing2D.GraphicsPath = New System.Drawing.Drawing2D.GraphicsPath
        With pth
            .StartFigure()
            ' With no polygon set, calling ToPointsF on Nothing throws a NullReferenceException,
            ' so a polygon must be assigned before drawing or hit testing.
            .AddPolygon(Me._graphicPolygon.ToPointsF())
            .CloseFigure()
        End With
        Return pth
    End Function

#End Region
End Class
