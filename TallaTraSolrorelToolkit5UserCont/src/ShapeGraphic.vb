' Holds the pens and brushes for a shape's normal, selected and highlighted looks, and chooses
' among them by the selection and highlight flags. Subclasses build a GraphicsPath in their Draw
' and pass it to FillAndDrawPath. FillAndDrawPath takes its brush and pen from CurrentFillBrush
' and CurrentDrawPen unless the shape is highlighted.
Imports System.Drawing
Imports System.Drawing.Color
Imports System.Drawing.Drawing2D

Imports TallaTra.Drawing
Imports TallaTra.Drawing.Point3DR


Public MustInherit Class ShapeGraphic
    Inherits GraphicObject

#Region "Fields"

    Protected _defaultDrawPen As Pen = New Pen(Color.Black, -1)
    Protected _selectedDrawPen As Pen = New Pen(Color.FromArgb(150, 0, 0, 255), -1)
    ''' <summary>
    ''' No default fill brush is created, so unless one is assigned, an unselected shape is outlined
    ''' but not filled.
    ''' </summary>
    Protected _defaultFillBrush As Brush
    Protected _selectedFillBrush As Brush = New SolidBrush(Color.FromArgb(150, 0, 0, 255))
    Protected _highlightedFillBrush As Brush = New SolidBrush(Color.FromArgb(40, 0, 0, 255))

#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

#End Region

#Region "Properties"

    Public Overridable Property DefaultDrawPen() As Pen
        Get
            Return _defaultDrawPen
        End Get
        Set(value As Pen)
            _defaultDrawPen = value
        End Set
    End Property

    Public Overridable Property SelectedDrawPen() As Pen
        Get
            Return _selectedDrawPen
        End Get
        Set(value As Pen)
            _selectedDrawPen = value
        End Set
    End Property

    Public Overridable Property DefaultFillBrush() As Brush
        Get
            Return _defaultFillBrush
        End Get
        Set(value As Brush)
            _defaultFillBrush = value
        End Set
    End Property

    Public Overridable Property SelectedFillBrush() As Brush
        Get
            Return _selectedFillBrush
        End Get
        Set(value As Brush)
            _selectedFillBrush = value
        End Set
    End Property

    Public Overridable Property HighlightedFillBrush() As Brush
        Get
            Return _highlightedFillBrush
        End Get
        Set(value As Brush)
            _highlightedFillBrush = value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Starts from the default brush and switches to the selected brush only when the shape is
    ''' selected and that brush is set. An unselected shape with no default brush yields Nothing.
    ''' </summary>
    Public Function CurrentFillBrush() As Brush
        Dim b As Brush

        If Not _defaultFillBrush Is Nothing Then b = _defaultFillBrush
        If _selected AndAlso Not _selectedFillBrush Is Nothing Then b = _selectedFillBrush

        Return b
    End Function

    Public Function CurrentDrawPen() As Pen
        Dim p As Pen

        p = _defaultDrawPen
        If _selected AndAlso Not _selectedDrawPen Is Nothing Then p = _selectedDrawPen

        Return p
    End Function

    Public Overridable Sub FillAndDrawPath(ByVal g As Graphics, ByVal path As Drawing2D.GraphicsPath)
        Dim b As Brush, p As Pen

        ' Highlighting takes precedence over selection and draws only a translucent fill with no
        ' outline. The highlight brush is used without a null check, so it must be set while the
        ' shape is highlighted.
        If _highlighted Then
            b = _highlightedFillBrush
            g.FillPath(b, path)
            Return
        End If

        b = CurrentFillBrush()
        If Not b Is Nothing Then g.FillPath(b, path)

        p = CurrentDrawPen()
        If Not p Is Nothing Then g.DrawPath(p, path)
    End Sub

#End Region

End Class
