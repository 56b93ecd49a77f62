' Paints an ellipse inscribed in the box given by m_position and m_size, optionally filled and
' outlined, turned about the box's top-left corner.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Class EllipseGraphic
    Inherits ShapeGraphic

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The size stays at its default until one of the size overloads or a caller sets it.
    ''' </summary>
    Public Sub New(ByVal graphicPosition As Point)
        Me.New()
        Me.m_position = graphicPosition
    End Sub

    Public Sub New(ByVal graphicPosition As Point, ByVal graphicSize As Size)
        Me.New(graphicPosition)
        Me.m_size = graphicSize
    End Sub

    ''' <summary>
    ''' The rotation in degrees is applied only when drawing, about m_position.
    ''' </summary>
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
        gc = g.BeginContainer

        g.SmoothingMode = SmoothingMode.HighQuality

        ' The getter hands back a copy of the current transform; it is reassigned only when there
        ' is a rotation to add.
        Dim mx As Matrix = g.Transform()
        If m_rotation <> 0 Then
            mx.RotateAt(m_rotation, New PointF(m_position.X, m_position.Y), MatrixOrder.Append)
            g.Transform = mx
        End If

        ' The ellipse touches the middle of each side of this box, so m_position is its top-left
        ' corner and not its centre.
        Dim rec As New Rectangle(m_position.X, m_position.Y, m_size.Width, m_size.Height)
        ' A missing brush or pen skips that part, giving an outline-only or fill-only ellipse.
        Dim b As Brush = CurrentFillBrush()
        If Not b Is Nothing Then
            g.FillEllipse(b, rec)
        End If
        Dim p As Pen = CurrentDrawPen()
        If Not p Is Nothing Then
            g.DrawEllipse(p, rec)
        End If
        g.EndContainer(gc)

    End Sub

    Public Overrides Function Path() As System.Drawing.Drawing2D.GraphicsPath

    End Function

End Class
