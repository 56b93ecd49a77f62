' Paints an axis-aligned box from m_position and m_size, optionally filled and outlined, turned
' about its top-left corner.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Class RectangleGraphic
    Inherits ShapeGraphic

    Public Sub New()

    End Sub

    Public Sub New(ByVal graphicPosition As Point)
        Me.New()
        Me.m_position = graphicPosition
    End Sub

    ''' <summary>
    ''' The size stays at its default until one of the size overloads or a caller sets it.
    ''' </summary>
    Public Sub New(ByVal graphicPosition As Point, ByVal graphicSize As Size)
        Me.New(graphicPosition)
        Me.m_size = graphicSize
    End Sub

    Public Sub New(ByVal graphicPosition As Point, ByVal rotation As Single)
        Me.New()
        Me.m_position = graphicPosition
        Me.Rotation = rotation
    End Sub

    Public Sub New(ByVal graphicPosition As Point, ByVal graphicSize As Size, ByVal Rotation As Single)
        Me.New(graphicPosition, Rotation)
        Me.m_size = graphicSize
    End Sub

    Public Overrides Sub Draw(ByVal g As Graphics)
        Dim gc As GraphicsContainer
        ' Smoothing is not set here, so the box is drawn with whatever mode the caller's Graphics
        ' already had.
        gc = g.BeginContainer

        Dim mx As Matrix = g.Transform()
        If m_rotation <> 0 Then
            mx.RotateAt(m_rotation, New PointF(m_position.X, m_position.Y), MatrixOrder.Append)
            g.Transform = mx
        End If

        ' The rotation is applied by the transform, so the box is given in unrotated coordinates.
        Dim rec As New Rectangle(m_position.X, m_position.Y, m_size.Width, m_size.Height)
        Dim b As Brush = CurrentFillBrush()
        If Not b Is Nothing Then
            g.FillRectangle(b, rec)
        End If
        Dim p As Pen = CurrentDrawPen()
        If Not p Is Nothing Then
            ' DrawRectangle strokes the box's outer edge at the given width and height, which can
            ' sit one pixel beyond the filled area.
            g.DrawRectangle(p, rec)
        End If
        g.EndContainer(gc)

    End Sub

    ''' <summary>
    ''' The hit path is the unrotated box, even when the graphic is drawn turned.
    ''' </summary>
    Public Overrides Function Path() As System.Drawing.Drawing2D.GraphicsPath
        Dim pth As New System.Drawing.Drawing2D.GraphicsPath
        Dim rec As New Rectangle(m_position.X, m_position.Y, m_size.Width, m_size.Height)
        With pth
            .StartFigure()
            .AddRectangle(rec)
            .CloseFigure()
        End With
        Return pth
    End Function

End Class
