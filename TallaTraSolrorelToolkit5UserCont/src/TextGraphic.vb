' Draws a string in a chosen font and colour at m_position, optionally rotated. In auto-size mode
' it measures the text on each paint and stores that size. Path() reports the size stored at the
' last paint, so the hit box lags text or font changes until the next Draw.
Imports System
Imports System.Drawing

Public Class TextGraphic
    Inherits GraphicObject

#Region " Member Variables "
    ''' <summary>
    ''' The font has no default and must be set before Draw, which measures and draws with it.
    ''' </summary>
    Protected m_Font As Font
    Protected m_Text As String
    Protected m_Color As Color
    ''' <summary>
    ''' When true, Draw overwrites m_size with the measured text size; when false, the existing
    ''' m_size is the layout box.
    ''' </summary>
    Protected m_autoSize As Boolean
#End Region

#Region " Public properties "

    Public Property Font() As Font
        Get
            Return m_Font
        End Get
        Set(ByVal Value As Font)
            m_Font = Value
        End Set
    End Property

    Public Property Text() As String
        Get
            Return m_Text
        End Get
        Set(ByVal Value As String)
            m_Text = Value
        End Set
    End Property

    Public Property Color() As Color
        Get
            Return m_Color
        End Get
        Set(ByVal Value As Color)
            m_Color = Value
        End Set
    End Property

    Public Property AutoSize() As Boolean
        Get
            Return m_autoSize
        End Get
        Set(ByVal Value As Boolean)
            ' The value is stored only when it changes; no redraw or resize is triggered here.
            If Not Value = m_autoSize Then
                m_autoSize = Value
            End If
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Starts with empty black text in auto-size mode.
    ''' </summary>
    Public Sub New()
        Me.m_Text = ""
        Me.m_Color = System.Drawing.Color.Black
        m_autoSize = True
    End Sub

    Public Sub New(ByVal graphicPosition As Point, ByVal text As String, _
                   ByVal textFont As Font, ByVal textColor As Color)
        Me.New()
        Me.m_position = graphicPosition
        Me.m_Font = textFont
        Me.m_Text = text
        Me.m_Color = textColor
    End Sub

    ''' <summary>
    ''' The rotation in degrees is applied only at draw time, about m_position.
    ''' </summary>
    Public Sub New(ByVal graphicPosition As Point, ByVal text As String, _
        ByVal textFont As Font, ByVal textColor As Color, ByVal rotation As Single)
        Me.New(graphicPosition, text, textFont, textColor)
        Me.Rotation = rotation
    End Sub

    Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics)
        Dim gc As Drawing2D.GraphicsContainer
        gc = g.BeginContainer

        g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

        Dim mx As Drawing2D.Matrix = g.Transform()
        If m_rotation <> 0 Then
            mx.RotateAt(m_rotation, New PointF(m_position.X, m_position.Y), Drawing2D.MatrixOrder.Append)
            g.Transform = mx
        End If



        ' Only auto-size mode replaces the stored size, so switching it off keeps the last
        ' measured box as the fixed layout area.
        If Me.m_autoSize = True Then
            Dim sizeF As SizeF
            sizeF = g.MeasureString(m_Text, m_Font)
            ' The measured Single values are converted to integer Size fields, so a width of 52.6
            ' is stored as 53.
            Me.m_size.Width = sizeF.Width
            Me.m_size.Height = sizeF.Height
            Using brush As New SolidBrush(m_Color)
                g.DrawString(m_Text, m_Font, brush, m_position.X, m_position.Y)
            End Using
        Else
            ' Text wraps inside this box and is clipped to it, so too small a size cuts off lines.
            Dim rect As New RectangleF(m_position.X, m_position.Y, m_size.Width, m_size.Height)
            Using brush As New SolidBrush(m_Color)
                g.DrawString(m_Text, m_Font, brush, rect)
            End Using
        End If

        g.EndContainer(gc)
    End Sub

    ''' <summary>
    ''' This is the box last measured or set, unrotated, and used for hit testing.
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
