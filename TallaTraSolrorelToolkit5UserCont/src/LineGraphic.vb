' Draws a straight line stored as a start point (m_position) plus an offset (m_size), optionally
' rotated about the start. Both drawing and hit testing rebuild the end point from that offset.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Class LineGraphic
    Inherits ShapeGraphic

    Public Sub New()

    End Sub

    Public Sub New(ByVal startPosition As Point)
        Me.New()
        Me.StartPosition = startPosition
    End Sub

    Public Sub New(ByVal startPosition As Point, ByVal endPosition As Point)
        Me.New(startPosition)
        Me.EndPosition = endPosition
    End Sub

    ''' <summary>
    ''' The pen made here becomes the default draw pen, so CurrentDrawPen can return it when no
    ''' other pen applies.
    ''' </summary>
    Public Sub New(ByVal startPosition As Point, ByVal endPosition As Point, ByVal lineWidth As Single, ByVal lineColor As Color)
        Me.New(startPosition)
        Me.EndPosition = endPosition
        Me._defaultDrawPen = New Pen(lineColor, lineWidth)
    End Sub

    ''' <summary>
    ''' The start is the shared m_position, so moving it also moves the end, because the offset in
    ''' m_size is kept.
    ''' </summary>
    Public Property StartPosition() As Point
        Get
            Return MyBase.m_position
        End Get
        Set(ByVal Value As Point)
            MyBase.m_position = Value
        End Set
    End Property

    ''' <summary>
    ''' The end is stored as an offset from the start. Start (10, 20) with end (40, 5) stores a size
    ''' of (30, -15), and negative sizes are allowed. The start must be set first, as the
    ''' constructors do, or the offset is taken from the old start.
    ''' </summary>
    Public Property EndPosition() As Point
        Get
            Dim p As New Point
            p.X = Me.m_position.X + Me.m_size.Width
            p.Y = Me.m_position.Y + Me.m_size.Height
            Return p
        End Get
        Set(ByVal Value As Point)
            Me.m_size.Width = Value.X - Me.m_position.X
            Me.m_size.Height = Value.Y - Me.m_position.Y
        End Set
    End Property

    ''' <summary>
    ''' Builds the line, turns it about the start as Draw does, and tests the point against the
    ''' stroked outline. Hits therefore track the visible width of the current pen.
    ''' </summary>
    Public Overloads Overrides Function HitTest(ByVal zoom As Single, ByVal pt As Point) As Boolean
        Dim path As New Drawing2D.GraphicsPath
        Dim mx As New Drawing2D.Matrix
        Dim p As Pen = CurrentDrawPen()
        Dim ownPen As Boolean = False
        ' Without a current pen, a temporary black pen is made for the test and disposed
        ' afterwards; the caller's pen is never disposed.
        If p Is Nothing Then
            p = New Pen(Color.Black, -1)
            ownPen = True
        End If
        path.AddLine(m_position.X, m_position.Y, m_position.X + m_size.Width, m_position.Y + m_size.Height)
        mx.RotateAt(m_rotation, New PointF(m_position.X, m_position.Y), MatrixOrder.Append)
        path.Transform(mx)
        Dim hit As Boolean = path.IsOutlineVisible(pt, p)
        If ownPen Then p.Dispose()
        mx.Dispose()
        path.Dispose()
        Return hit

    End Function

    Public Overrides Sub Draw(ByVal g As Graphics)

        Dim gc As GraphicsContainer
        gc = g.BeginContainer

        ' Single Mod 90 is 0 for 0, 90, 180 and so on. Those lines are drawn without
        ' anti-aliasing, while any other angle, such as 45, gets HighQuality smoothing.
        If m_rotation Mod 90 = 0 Then   'fudge : AntiAlias lines at angle
            g.SmoothingMode = SmoothingMode.None
        Else
            g.SmoothingMode = SmoothingMode.HighQuality
        End If

        Dim mx As Matrix = g.Transform()
        If m_rotation <> 0 Then
            mx.RotateAt(m_rotation, New PointF(m_position.X, m_position.Y), MatrixOrder.Append)
            g.Transform = mx
        End If

        ' A line has no fill, so with no current pen nothing is drawn.
        Dim p As Pen = CurrentDrawPen()
        If Not p Is Nothing Then
            g.DrawLine(p, m_position.X, m_position.Y, m_position.X + m_size.Width, m_position.Y + m_size.Height)
        End If

        g.EndContainer(gc)

    End Sub

    ''' <summary>
    ''' The path is unrotated, unlike the one HitTest uses.
    ''' </summary>
    Public Overrides Function Path() As System.Drawing.Drawing2D.GraphicsPath
        Dim pth As New GraphicsPath
        With pth
            .StartFigure()
            .AddLine(m_position.X, m_position.Y, m_position.X + m_size.Width, m_position.Y + m_size.Height)
            .CloseFigure()
        End With
        Return pth
    End Function

End Class
