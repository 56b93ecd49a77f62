' Builds GDI+ outlines of steel I-sections for drawing. The beam view and two column views are
' straight strips laid along a member, and the column plan is a full flanged outline with
' root-radius fillets. Two abstract bases hold the section dimensions and the start and end
' coordinates; setting the coordinates moves the inherited m_position to the start point and sets
' Rotation from the start-to-end line. Each concrete Draw asks its own Path for a fresh
' GraphicsPath, then rotates the Graphics about m_position inside a container. It fills and
' outlines the path with the inherited brush and pen, closes the container and disposes the path.
' Path reads the dimension fields at call time, so they must be set before Draw or ObjectBounds.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports TallaTra.Drawing

''' <summary>
''' Base class for UniversalBeamPlan and UniversalBeamElevation
''' </summary>
Public MustInherit Class UniversalBeamGraphic
    Inherits ShapeGraphic


#Region "Shape properties"
    ''' <summary>
    ''' Total depth of the section. The setter also copies it into the inherited m_size height, so
    ''' code that works from the size sees the depth.
    ''' </summary>
    Protected m_sectionDepth_mm As Single
    <Category("Layout")> _
    Public Property SectionDepth_mm() As Single
        Get
            Return m_sectionDepth_mm
        End Get
        Set(ByVal Value As Single)
            m_sectionDepth_mm = Value
            m_size.Height = m_sectionDepth_mm
        End Set
    End Property

    ''' <summary>
    ''' Width across the flanges. The setter mirrors it into m_size.Width, and in the beam plan it
    ''' is also the drawn thickness of the member strip.
    ''' </summary>
    Protected m_flangeWidth_mm As Single
    <Category("Layout")> _
    Public Property FlangeWidth_mm() As Single
        Get
            Return m_flangeWidth_mm
        End Get
        Set(ByVal Value As Single)
            m_flangeWidth_mm = Value
            m_size.Width = m_flangeWidth_mm
        End Set
    End Property

    ''' <summary>
    ''' Flange thickness, web thickness and root radius are stored with no side effects. The beam
    ''' Path here does not read them; the column Paths do.
    ''' </summary>
    Protected m_flangeThickness_mm As Single
    <Category("Layout")> _
    Public Property FlangeThickness_mm() As Single
        Get
            Return m_flangeThickness_mm
        End Get
        Set(ByVal Value As Single)
            m_flangeThickness_mm = Value
        End Set
    End Property


    Protected m_webThickness_mm As Single
    <Category("Layout")> _
    Public Property WebThickness_mm() As Single
        Get
            Return m_webThickness_mm
        End Get
        Set(ByVal Value As Single)
            m_webThickness_mm = Value
        End Set
    End Property

    Protected m_rootRadius_mm As Single
    <Category("Layout")> _
    Public Property RootRadius_mm() As Single
        Get
            Return m_rootRadius_mm
        End Get
        Set(ByVal Value As Single)
            m_rootRadius_mm = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting the start moves m_position to the start's X and Y and recomputes Rotation from start
    ''' to end. Point stores whole numbers, so fractional coordinates are rounded into m_position.
    ''' When the start is set first, this angle uses whatever end is still stored, and the end
    ''' setter then corrects it.
    ''' </summary>
    Protected m_startCoordinates_mm As Point3DR
    <Category("Layout")> _
    Public Property StartCoordinates_mm() As Point3DR
        Get
            Return m_startCoordinates_mm
        End Get
        Set(ByVal Value As Point3DR)
            m_startCoordinates_mm = Value

            m_position = New Point(m_startCoordinates_mm.X, m_startCoordinates_mm.Y)

            Rotation = Line2DF.AngleF(m_startCoordinates_mm.ToPointF, m_endCoordinates_mm.ToPointF)

        End Set
    End Property

    ''' <summary>
    ''' Setting the end only recomputes Rotation. m_position stays at the start point, which is the
    ''' pivot Draw rotates about.
    ''' </summary>
    Protected m_endCoordinates_mm As Point3DR
    <Category("Layout")> _
    Public Property EndCoordinates_mm() As Point3DR
        Get
            Return m_endCoordinates_mm
        End Get
        Set(ByVal Value As Point3DR)
            m_endCoordinates_mm = Value

            Rotation = Line2DF.AngleF(m_startCoordinates_mm.ToPointF, m_endCoordinates_mm.ToPointF)

        End Set
    End Property

    ''' <summary>
    ''' Cutbacks and connection angles at each end are kept as Doubles. Setting them changes no
    ''' other state, and the Path methods in this file do not read them.
    ''' </summary>
    Protected _startConnectionCutback_mm As Double
    <Category("Layout")> _
    Public Property startConnectionCutback_mm() As Double
        Get
            Return _startConnectionCutback_mm
        End Get
        Set(ByVal value As Double)
            _startConnectionCutback_mm = value
        End Set
    End Property

    Protected _endConnectionCutback_mm As Double
    <Category("Layout")> _
    Public Property endConnectionCutback_mm() As Double
        Get
            Return _endConnectionCutback_mm
        End Get
        Set(ByVal value As Double)
            _endConnectionCutback_mm = value
        End Set
    End Property

    Protected _startConnectionAngle_degrees As Double
    <Category("Layout")> _
    Public Property startConnectionAngle_degrees() As Double
        Get
            Return _startConnectionAngle_degrees
        End Get
        Set(ByVal value As Double)
            _startConnectionAngle_degrees = value
        End Set
    End Property

    Protected _endConnectionAngle_degrees As Double
    <Category("Layout")> _
    Public Property endConnectionAngle_degrees() As Double
        Get
            Return _endConnectionAngle_degrees
        End Get
        Set(ByVal value As Double)
            _endConnectionAngle_degrees = value
        End Set
    End Property
#End Region

End Class

''' <summary>
''' Plan view of a beam: a rectangle as long as the start-to-end distance and as wide as the
''' flanges, turned onto the member by Rotation.
''' </summary>
Public Class UniversalBeamPlanGraphic
    Inherits UniversalBeamGraphic

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The start is set before the end so the end setter computes Rotation from both real points,
    ''' giving the member's angle.
    ''' </summary>
    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR)
        Me.New()
        Me.StartCoordinates_mm = startCoordinates_mm
        Me.EndCoordinates_mm = endCoordinates_mm

    End Sub


    ''' <summary>
    ''' Depth and flange width go through their properties so m_size follows. The other three
    ''' dimensions are written to fields directly, which matches their setters because those do
    ''' nothing else.
    ''' </summary>
    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR, ByVal sectionDepth_mm As Single, ByVal flangeWidth_mm As Single, ByVal flangeThickness_mm As Single, ByVal webThickness_mm As Single, ByVal rootRadius_mm As Single)
        Me.New(startCoordinates_mm, endCoordinates_mm)
        Me.SectionDepth_mm = sectionDepth_mm
        Me.FlangeWidth_mm = flangeWidth_mm
        Me.m_flangeThickness_mm = flangeThickness_mm
        Me.m_webThickness_mm = webThickness_mm
        Me.m_rootRadius_mm = rootRadius_mm

    End Sub

    ''' <summary>
    ''' The explicit rotation is assigned after the coordinates, so it replaces the angle the
    ''' coordinate setters derived.
    ''' </summary>
    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR, ByVal rotation As Single)
        Me.New(startCoordinates_mm, endCoordinates_mm)
        Me.Rotation = rotation
    End Sub

    ''' <summary>
    ''' Chains through the rotation overload, so the given rotation wins over the derived angle; the
    ''' dimensions are then applied as in the seven-argument overload.
    ''' </summary>
    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR, ByVal sectionDepth_mm As Single, ByVal flangeWidth_mm As Single, ByVal flangeThickness_mm As Single, ByVal webThickness_mm As Single, ByVal rootRadius_mm As Single, ByVal rotation As Single)
        Me.New(startCoordinates_mm, endCoordinates_mm, rotation)
        Me.SectionDepth_mm = sectionDepth_mm
        Me.FlangeWidth_mm = flangeWidth_mm
        Me.m_flangeThickness_mm = flangeThickness_mm
        Me.m_webThickness_mm = webThickness_mm
        Me.m_rootRadius_mm = rootRadius_mm
    End Sub

    ''' <summary>
    ''' Draw the graphic, using the given Graphics device.
    ''' </summary>
    ''' <param name="g">The graphics device to use for drawing the graphic.</param>
    Public Overrides Sub Draw(ByVal g As Graphics)
        ' The container saves the Graphics state, so the smoothing mode and rotated transform set
        ' below are undone by EndContainer and do not leak into later drawing.
        Dim container As GraphicsContainer = g.BeginContainer

        ' A multiple of 90 degrees, such as 0, 90 or -270, keeps every edge horizontal or
        ' vertical, so antialiasing is turned off for crisp lines. Any other angle, such as 45 or
        ' 90.5, uses HighQuality smoothing.
        If m_rotation Mod 90 = 0 Then
            g.SmoothingMode = SmoothingMode.None
        Else
            g.SmoothingMode = SmoothingMode.HighQuality
        End If

        ' Apply rotation transform to overall graphic
        Dim currentMatrix As Matrix = g.Transform
        ' Graphics.Transform returns a copy, so the rotated matrix must be assigned back.
        ' Appending the rotation about m_position turns the strip, which is built along +X from
        ' m_position, onto the start-to-end direction while keeping any transform the caller
        ' already set.
        If Not m_rotation = 0 Then
            currentMatrix.RotateAt(m_rotation, New PointF(m_position.X, m_position.Y), MatrixOrder.Append)
            g.Transform = currentMatrix
        End If

        ' Path builds a new GraphicsPath on each call. Draw owns it and disposes it once the
        ' container is closed.
        Dim path As GraphicsPath
        path = Me.Path

        ' A missing brush or pen skips only that pass, so a graphic can be drawn outline-only or
        ' fill-only.
        Dim fillBrush As Brush = Me.CurrentFillBrush
        If Not fillBrush Is Nothing Then
            g.FillPath(fillBrush, path)
        End If

        Dim drawPen As Pen = Me.CurrentDrawPen
        If Not drawPen Is Nothing Then
            g.DrawPath(drawPen, path)
        End If

        g.EndContainer(container)

        path.Dispose()

    End Sub

    ''' <summary>
    ''' Returns the Drawing2d.Path() of the Universal Beam section
    ''' </summary>
    ''' <returns>Drawing2d.Path()</returns>
    Overrides Function Path() As GraphicsPath
        ' Builds the strip as a rectangle starting at m_position, length long in X and flange
        ' width tall. It is then shifted up by half its height so the member centreline passes
        ' through m_position. Example: a flange width of 200 spans m_position.Y - 100 to
        ' m_position.Y + 100.
        Dim retVal As New Drawing2d.GraphicsPath

        ' create startRectangle
        ' position in Rectangle constructor is the top left - therefore we must translate the point an amount equal to half the profile height
        Dim length As Single = Line2DF.LengthF(m_startCoordinates_mm.ToPointF, m_endCoordinates_mm.ToPointF)
        ' length is the plan distance from start to end. The strip is left unrotated here; Draw
        ' applies Rotation.
        Dim startRectangle As New RectangleF(m_position.X, m_position.Y, length, m_flangeWidth_mm)
        With retVal
            .StartFigure()
            .AddRectangle(startRectangle)
            .CloseFigure()

            Dim matrix As New Drawing2d.Matrix
            matrix.Translate(0, -(startRectangle.Height / 2))
            .Transform(matrix)
        End With

        Return retVal
    End Function


End Class

''' <summary>
''' Column seen with the member running across. The orientation picks between a flange-width strip
''' and a banded depth-wide strip, the reverse of UniversalColumnAlongGraphic.
''' </summary>
Public Class UniversalColumnAcrossGraphic
    Inherits UniversalColumnGraphic

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR)
        Me.New()
        Me.StartCoordinates_mm = startCoordinates_mm
        Me.EndCoordinates_mm = endCoordinates_mm
    End Sub

    ''' <summary>
    ''' Same order as the beam overloads: coordinates first, which set position and Rotation, then
    ''' the dimensions. The orientation goes straight into its field.
    ''' </summary>
    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR, ByVal sectionDepth_mm As Single, ByVal flangeWidth_mm As Single, ByVal flangeThickness_mm As Single, ByVal webThickness_mm As Single, ByVal rootRadius_mm As Single, ByVal orientation_degrees As Single)
        Me.New(startCoordinates_mm, endCoordinates_mm)
        Me.SectionDepth_mm = sectionDepth_mm
        Me.FlangeWidth_mm = flangeWidth_mm
        Me.m_flangeThickness_mm = flangeThickness_mm
        Me.m_webThickness_mm = webThickness_mm
        Me.m_rootRadius_mm = rootRadius_mm
        Me.m_orientation_degrees = orientation_degrees
    End Sub

    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR, ByVal rotation As Single)
        Me.New(startCoordinates_mm, endCoordinates_mm)
        Me.Rotation = rotation
    End Sub

    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR, ByVal sectionDepth_mm As Single, ByVal flangeWidth_mm As Single, ByVal flangeThickness_mm As Single, ByVal webThickness_mm As Single, ByVal rootRadius_mm As Single, ByVal orientation_degrees As Single, ByVal rotation As Single)
        Me.New(startCoordinates_mm, endCoordinates_mm, rotation)
        Me.SectionDepth_mm = sectionDepth_mm
        Me.FlangeWidth_mm = flangeWidth_mm
        Me.m_flangeThickness_mm = flangeThickness_mm
        Me.m_webThickness_mm = webThickness_mm
        Me.m_rootRadius_mm = rootRadius_mm
        Me.m_orientation_degrees = orientation_degrees
    End Sub

    ''' <summary>
    ''' Returns the bounds of the object, including and rotation. All values returned are in System.Drawing.Graphics.PageUnit i.e. default pixels.
    ''' </summary>
    Public Function ObjectBounds() As RectangleF
        ' Returns the axis-aligned box around the path after rotating it about m_position, which
        ' matches where Draw puts it when the Graphics has no other transform. GetBounds is called
        ' without a pen, so outline width is not included. Example: a 1000 by 200 strip at 90
        ' degrees gives a box 200 wide and 1000 tall.
        Dim path As GraphicsPath = Me.Path
        Dim matrix As New Matrix()

        ' With zero rotation the identity matrix is not applied, and the bounds are those of the
        ' path as built.
        If Not m_rotation = 0 Then
            matrix.RotateAt(m_rotation, New PointF(m_position.X, m_position.Y), MatrixOrder.Append)
            path.Transform(matrix)
        End If

        Dim bounds As RectangleF = path.GetBounds
        matrix.Dispose()
        path.Dispose()
        Return bounds
    End Function

    ''' <summary>
    ''' Draw the graphic, using the given Graphics device.
    ''' </summary>
    ''' <param name="g">The graphics device to use for drawing the graphic.</param>
    Public Overrides Sub Draw(ByVal g As Graphics)
        ' Same state save, smoothing choice, rotation about m_position and fill-then-outline order
        ' as the beam Draw.
        Dim container As GraphicsContainer = g.BeginContainer()

        If m_rotation Mod 90 = 0 Then
            g.SmoothingMode = SmoothingMode.None
        Else
            g.SmoothingMode = SmoothingMode.HighQuality
        End If

        ' Apply rotation transform to overall graphic
        Dim currentMatrix As Matrix = g.Transform
        If Not m_rotation = 0 Then
            currentMatrix.RotateAt(m_rotation, New PointF(m_position.X, m_position.Y), MatrixOrder.Append)
            g.Transform = currentMatrix
        End If

        Dim path As GraphicsPath
        path = Me.Path

        Dim fillBrush As Brush = Me.CurrentFillBrush
        If Not fillBrush Is Nothing Then
            g.FillPath(fillBrush, path)
        End If

        Dim drawPen As Pen = Me.CurrentDrawPen
        If Not drawPen Is Nothing Then
            g.DrawPath(drawPen, path)
        End If

        g.EndContainer(container)

        path.Dispose()
    End Sub

    ''' <summary>
    ''' Builds the column strip along +X from m_position. Orientations of 0, 180, 360 and so on give
    ''' one rectangle as tall as the flange width. Any other value gives three stacked bands whose
    ''' overall height is the section depth.
    ''' </summary>
    Public Overrides Function Path() As GraphicsPath
        Dim retVal As New Drawing2d.GraphicsPath

        ' create startRectangle
        ' position in Rectangle constructor is the top left - therefore we must translate the point an amount equal to half the profile height
        Dim length As Single = Line2DF.LengthF(m_startCoordinates_mm.ToPointF, m_endCoordinates_mm.ToPointF)
        Dim startRectangle As RectangleF
        With retVal
            .StartFigure()

            ' Single Mod 180 is zero only for multiples of 180, so 90 or 270 take the banded
            ' branch.
            If m_orientation_degrees Mod 180 = 0 Then

                startRectangle = New RectangleF(m_position.X, m_position.Y, length, m_flangeWidth_mm)
                .AddRectangle(startRectangle)

            Else

                ' In this branch startRectangle is not added to the path. It only carries the full
                ' depth used for the centring shift below.
                startRectangle = New RectangleF(m_position.X, m_position.Y, length, m_sectionDepth_mm)

                ' The outer bands are flange thickness plus root radius, and the middle band takes
                ' the rest. Example: depth 254, flange 14 and root 13 give outer bands of 27. The
                ' middle band is 254 - 54 = 200 and starts at Y + 27, and the bottom band starts
                ' at Y + 227.
                .AddRectangle(New RectangleF(m_position.X, m_position.Y, length, m_flangeThickness_mm + m_rootRadius_mm))
                .AddRectangle(New RectangleF(m_position.X, m_position.Y + (m_flangeThickness_mm + m_rootRadius_mm), length, m_sectionDepth_mm - ((m_flangeThickness_mm + m_rootRadius_mm) * 2)))
                .AddRectangle(New RectangleF(m_position.X, m_position.Y + m_sectionDepth_mm - (m_flangeThickness_mm + m_rootRadius_mm), length, m_flangeThickness_mm + m_rootRadius_mm))

            End If

            ' AddRectangle adds each rectangle as its own closed figure, so the bands draw as
            ' separate outlines sharing edges.
            .CloseFigure()

            Dim matrix As New Drawing2d.Matrix
            ' Shifting up by half of startRectangle's height centres the strip on m_position
            ' across its thickness. That is half the flange width in one branch and half the depth
            ' in the other.
            matrix.Translate(0, -(startRectangle.Height / 2))
            .Transform(matrix)
        End With

        Return retVal
    End Function


End Class

''' <summary>
''' Column seen with the member running along. It uses the same two strips as the Across view with
''' the branches swapped, so orientation 0 draws the banded depth-wide strip.
''' </summary>
Public Class UniversalColumnAlongGraphic
    Inherits UniversalColumnGraphic

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR)
        Me.New()
        Me.StartCoordinates_mm = startCoordinates_mm
        Me.EndCoordinates_mm = endCoordinates_mm

    End Sub

    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR, ByVal sectionDepth_mm As Single, ByVal flangeWidth_mm As Single, ByVal flangeThickness_mm As Single, ByVal webThickness_mm As Single, ByVal rootRadius_mm As Single, ByVal orientation_degrees As Single)
        Me.New(startCoordinates_mm, endCoordinates_mm)
        Me.SectionDepth_mm = sectionDepth_mm
        Me.FlangeWidth_mm = flangeWidth_mm
        Me.m_flangeThickness_mm = flangeThickness_mm
        Me.m_webThickness_mm = webThickness_mm
        Me.m_rootRadius_mm = rootRadius_mm
        Me.m_orientation_degrees = orientation_degrees
    End Sub

    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR, ByVal rotation As Single)
        Me.New(startCoordinates_mm, endCoordinates_mm)
        Me.Rotation = rotation
    End Sub

    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR, ByVal sectionDepth_mm As Single, ByVal flangeWidth_mm As Single, ByVal flangeThickness_mm As Single, ByVal webThickness_mm As Single, ByVal rootRadius_mm As Single, ByVal orientation_degrees As Single, ByVal rotation As Single)
        Me.New(startCoordinates_mm, endCoordinates_mm, rotation)
        Me.SectionDepth_mm = sectionDepth_mm
        Me.FlangeWidth_mm = flangeWidth_mm
        Me.m_flangeThickness_mm = flangeThickness_mm
        Me.m_webThickness_mm = webThickness_mm
        Me.m_rootRadius_mm = rootRadius_mm
        Me.m_orientation_degrees = orientation_degrees
    End Sub

    ''' <summary>
    ''' Returns the bounds of the object, including and rotation. All values returned are in System.Drawing.Graphics.PageUnit i.e. default pixels.
    ''' </summary>
    Public Function ObjectBounds() As RectangleF
        ' Same rotated, pen-less bounds as the Across view, with the path and matrix disposed
        ' before returning.
        Dim path As GraphicsPath = Me.Path
        Dim matrix As New Matrix()

        If Not m_rotation = 0 Then
            matrix.RotateAt(m_rotation, New PointF(m_position.X, m_position.Y), MatrixOrder.Append)
            path.Transform(matrix)
        End If

        Dim bounds As RectangleF = path.GetBounds
        matrix.Dispose()
        path.Dispose()
        Return bounds
    End Function

    ''' <summary>
    ''' Draw the graphic, using the given Graphics device.
    ''' </summary>
    ''' <param name="g">The graphics device to use for drawing the graphic.</param>
    Public Overrides Sub Draw(ByVal g As Graphics)
        ' Identical drawing sequence to the Across view. Only Path differs between the two
        ' classes.
        Dim container As GraphicsContainer = g.BeginContainer

        If m_rotation Mod 90 = 0 Then
            g.SmoothingMode = SmoothingMode.None
        Else
            g.SmoothingMode = SmoothingMode.HighQuality
        End If

        ' Apply rotation transform to overall graphic
        Dim currentMatrix As Matrix = g.Transform
        If Not m_rotation = 0 Then
            currentMatrix.RotateAt(m_rotation, New PointF(m_position.X, m_position.Y), MatrixOrder.Append)
            g.Transform = currentMatrix
        End If

        Dim path As GraphicsPath
        path = Me.Path

        Dim fillBrush As Brush = Me.CurrentFillBrush
        If Not fillBrush Is Nothing Then
            g.FillPath(fillBrush, path)
        End If

        Dim drawPen As Pen = Me.CurrentDrawPen
        If Not drawPen Is Nothing Then
            g.DrawPath(drawPen, path)
        End If

        g.EndContainer(container)

        path.Dispose()

    End Sub

    ''' <summary>
    ''' Returns the Drawing2d.Path() of the Universal Column section
    ''' </summary>
    ''' <returns>Drawing2d.Path()</returns>
    Overrides Function Path() As GraphicsPath
        ' Multiples of 180 give the three bands across the depth here. Other orientations give the
        ' single flange-width rectangle.
        Dim retVal As New Drawing2d.GraphicsPath

        ' create startRectangle
        ' position in Rectangle constructor is the top left - therefore we must translate the point an amount equal to half the profile height
        Dim length As Single = Line2DF.LengthF(m_startCoordinates_mm.ToPointF, m_endCoordinates_mm.ToPointF)
        Dim startRectangle As RectangleF

        With retVal
            .StartFigure()

            If m_orientation_degrees Mod 180 = 0 Then

                ' startRectangle only records the full depth for the centring shift; the three
                ' bands are what is drawn.
                startRectangle = New RectangleF(m_position.X, m_position.Y, length, m_sectionDepth_mm)

                .AddRectangle(New RectangleF(m_position.X, m_position.Y, length, m_flangeThickness_mm + m_rootRadius_mm))
                .AddRectangle(New RectangleF(m_position.X, m_position.Y + (m_flangeThickness_mm + m_rootRadius_mm), length, m_sectionDepth_mm - ((m_flangeThickness_mm + m_rootRadius_mm) * 2)))
                .AddRectangle(New RectangleF(m_position.X, m_position.Y + m_sectionDepth_mm - (m_flangeThickness_mm + m_rootRadius_mm), length, m_flangeThickness_mm + m_rootRadius_mm))

            Else

                startRectangle = New RectangleF(m_position.X, m_position.Y, length, m_flangeWidth_mm)
                .AddRectangle(startRectangle)

            End If

            .CloseFigure()

            Dim matrix As New Drawing2d.Matrix
            matrix.Translate(0, -(startRectangle.Height / 2))
            .Transform(matrix)
        End With

        Return retVal
    End Function


End Class

''' <summary>
''' Class to draw a universal column elevation view graphic.
''' </summary>
Public Class UniversalColumnElevationGraphic
    Inherits UniversalColumnGraphic

    ''' <summary>
    ''' Constructor for Universal Column Elevation class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub


    Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics)

    End Sub

    Public Overrides Function Path() As System.Drawing.Drawing2D.GraphicsPath

    End Function
End Class

''' <summary>
''' Abstract class that encompasses all the shared characteristics of the UniversalColumnAlongGraphic, UniversalColumnAcrossGraphic and UniversalColumnPlanGraphic.
''' </summary>
Public MustInherit Class UniversalColumnGraphic
    Inherits ShapeGraphic

#Region "Shape properties"
    ''' <summary>
    ''' As in the beam base, the depth and flange width setters keep m_size in step, while the
    ''' remaining dimensions are stored with no side effect.
    ''' </summary>
    Protected m_sectionDepth_mm As Single
    <Category("Layout")> _
    Public Property SectionDepth_mm() As Single
        Get
            Return m_sectionDepth_mm
        End Get
        Set(ByVal Value As Single)
            m_sectionDepth_mm = Value
            m_size.Height = m_sectionDepth_mm
        End Set
    End Property

    Protected m_flangeWidth_mm As Single
    <Category("Layout")> _
    Public Property FlangeWidth_mm() As Single
        Get
            Return m_flangeWidth_mm
        End Get
        Set(ByVal Value As Single)
            m_flangeWidth_mm = Value
            m_size.Width = m_flangeWidth_mm
        End Set
    End Property

    Protected m_flangeThickness_mm As Single
    <Category("Layout")> _
    Public Property FlangeThickness_mm() As Single
        Get
            Return m_flangeThickness_mm
        End Get
        Set(ByVal Value As Single)
            m_flangeThickness_mm = Value
        End Set
    End Property

    Protected m_webThickness_mm As Single
    <Category("Layout")> _
    Public Property WebThickness_mm() As Single
        Get
            Return m_webThickness_mm
        End Get
        Set(ByVal Value As Single)
            m_webThickness_mm = Value
        End Set
    End Property

    Protected m_rootRadius_mm As Single
    <Category("Layout")> _
    Public Property RootRadius_mm() As Single
        Get
            Return m_rootRadius_mm
        End Get
        Set(ByVal Value As Single)
            m_rootRadius_mm = Value
        End Set
    End Property

    ''' <summary>
    ''' Turns the section itself, separately from Rotation. Across and Along test it with Mod 180 to
    ''' choose a strip, and the plan Path rotates the outline by it about m_position.
    ''' </summary>
    Protected m_orientation_degrees As Single
    <Category("Layout")> _
    Public Property Orientation_degrees() As Single
        Get
            Return m_orientation_degrees
        End Get
        Set(ByVal Value As Single)
            m_orientation_degrees = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting the start moves m_position and recomputes Rotation. Set the start before the end so
    ''' the end setter sees both points.
    ''' </summary>
    Protected m_startCoordinates_mm As Point3DR
    <Category("Layout")> _
    Public Property StartCoordinates_mm() As Point3DR
        Get
            Return m_startCoordinates_mm
        End Get
        Set(ByVal Value As Point3DR)
            m_startCoordinates_mm = Value

            m_position = New Point(m_startCoordinates_mm.X, m_startCoordinates_mm.Y)

            Rotation = Line2DF.AngleF(m_startCoordinates_mm.ToPointF, m_endCoordinates_mm.ToPointF)

        End Set
    End Property

    Protected m_endCoordinates_mm As Point3DR
    <Category("Layout")> _
    Public Property EndCoordinates_mm() As Point3DR
        Get
            Return m_endCoordinates_mm
        End Get
        Set(ByVal Value As Point3DR)
            m_endCoordinates_mm = Value
            Rotation = Line2DF.AngleF(m_startCoordinates_mm.ToPointF, m_endCoordinates_mm.ToPointF)
        End Set
    End Property
#End Region

End Class

''' <summary>
''' Class to draw a universal column plan view graphic.
''' </summary>
Public Class UniversalColumnPlanGraphic
    Inherits UniversalColumnGraphic

    ''' <summary>
    ''' Constructor for Universal Column Plan class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Unlike the other column classes, this overload writes the fields directly, so no Rotation is
    ''' derived from the coordinates. Rotation stays as the base leaves it unless the rotation
    ''' overload sets it, though m_position is still placed at the start point.
    ''' </summary>
    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR)
        Me.New()
        Me.m_startCoordinates_mm = startCoordinates_mm
        Me.m_endCoordinates_mm = endCoordinates_mm
        Me.m_position = New Point(startCoordinates_mm.X, startCoordinates_mm.Y)
    End Sub

    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR, ByVal sectionDepth_mm As Single, ByVal flangeWidth_mm As Single, ByVal flangeThickness_mm As Single, ByVal webThickness_mm As Single, ByVal rootRadius_mm As Single, ByVal orientation_degrees As Single)
        Me.New(startCoordinates_mm, endCoordinates_mm)
        Me.SectionDepth_mm = sectionDepth_mm
        Me.FlangeWidth_mm = flangeWidth_mm
        Me.m_flangeThickness_mm = flangeThickness_mm
        Me.m_webThickness_mm = webThickness_mm
        Me.m_rootRadius_mm = rootRadius_mm
        Me.m_orientation_degrees = orientation_degrees
    End Sub

    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR, ByVal rotation As Single)
        Me.New(startCoordinates_mm, endCoordinates_mm)
        Me.Rotation = rotation
    End Sub

    Public Sub New(ByVal startCoordinates_mm As Point3DR, ByVal endCoordinates_mm As Point3DR, ByVal sectionDepth_mm As Single, ByVal flangeWidth_mm As Single, ByVal flangeThickness_mm As Single, ByVal webThickness_mm As Single, ByVal rootRadius_mm As Single, ByVal orientation_degrees As Single, ByVal rotation As Single)
        Me.New(startCoordinates_mm, endCoordinates_mm, rotation)
        Me.SectionDepth_mm = sectionDepth_mm
        Me.FlangeWidth_mm = flangeWidth_mm
        Me.m_flangeThickness_mm = flangeThickness_mm
        Me.m_webThickness_mm = webThickness_mm
        Me.m_rootRadius_mm = rootRadius_mm
        Me.m_orientation_degrees = orientation_degrees
        Me.m_startCoordinates_mm = startCoordinates_mm
        Me.m_endCoordinates_mm = endCoordinates_mm

    End Sub

    ''' <summary>
    ''' Draws the universal column as a plan view.
    ''' </summary>
    ''' <param name="g">The graphics base class</param>
    Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics)
        ' Smoothing is always HighQuality here, unlike the strip views, because the outline
        ' contains curved fillets even at right-angle rotations.
        Dim container As GraphicsContainer = g.BeginContainer()

        g.SmoothingMode = SmoothingMode.HighQuality

        ' Apply rotation transform to overall graphic
        Dim currentMatrix As Matrix = g.Transform
        ' The section's own orientation is already applied inside Path. This adds the member
        ' Rotation on top, also about m_position.
        If Not m_rotation = 0 Then
            currentMatrix.RotateAt(m_rotation, New PointF(m_position.X, m_position.Y), MatrixOrder.Append)
            g.Transform = currentMatrix
        End If

        Dim path As GraphicsPath
        path = Me.Path


        Dim fillBrush As Brush = Me.CurrentFillBrush
        If Not fillBrush Is Nothing Then
            g.FillPath(fillBrush, path)
        End If

        Dim drawPen As Pen = Me.CurrentDrawPen
        If Not drawPen Is Nothing Then
            g.DrawPath(drawPen, path)
        End If

        g.EndContainer(container)

        path.Dispose()
    End Sub

    ''' <summary>
    ''' Returns the Drawing2d.Path() of the Universal Column shape in plan view
    ''' </summary>
    ''' <returns>Drawing2d.Path()</returns>
    Public Overrides Function Path() As System.Drawing.Drawing2D.GraphicsPath
        ' Traces the I-section outline from the top-left corner at m_position: across the top
        ' flange and down its right end, then in under the flange and round a fillet. It goes down
        ' the web's right face, round a fillet and out over the bottom flange, then round its far
        ' end. Finally it comes back in, round a fillet, up the web's left face, round a fillet,
        ' out under the top flange and up to the start.
        Dim retVal As New Drawing2d.GraphicsPath
        Dim p2, p3, p4, p5, p6, p7, p8, p9, p10, p11, p12, p13, p14, p15, p16, p17, p18, p19, p20, p21, p22, p23, p24, p25 As System.Drawing.PointF
        Dim leftWidth, centreHeight As Single
        Dim startLeftArc, startLeftArc2, startRightArc, startRightArc2 As System.Drawing.RectangleF

        Dim p2_startX As Integer = Me.m_position.X
        Dim p2_startY As Integer = Me.m_position.Y

        ' leftWidth is the flat underside of each flange half, from the tip to where the fillet
        ' begins. centreHeight is the straight part of the web between its two fillets. Example:
        ' flange 200, web 10, root 10, depth 200 and flange thickness 15 give leftWidth 100 - 5 -
        ' 10 = 85 and centreHeight 200 - 30 - 20 = 150.
        leftWidth = m_flangeWidth_mm / 2 - m_webThickness_mm / 2 - Me.m_rootRadius_mm
        centreHeight = m_sectionDepth_mm - m_flangeThickness_mm * 2 - Me.m_rootRadius_mm * 2

        p25 = New System.Drawing.PointF(p2_startX, p2_startY)
        p24 = New System.Drawing.PointF(p2_startX + m_flangeWidth_mm, p2_startY)
        p23 = New System.Drawing.PointF(p24.X, p24.Y)
        p22 = New System.Drawing.PointF(p23.X, p23.Y + m_flangeThickness_mm)
        p19 = New System.Drawing.PointF(p22.X, p22.Y)
        p18 = New System.Drawing.PointF(p19.X - leftWidth, p19.Y)
        ' Each fillet rectangle is a 2r square whose centre sits r from both the web face and the
        ' flange face. Each quarter arc therefore meets its neighbouring lines exactly:
        ' startRightArc2 runs p18 to p17, startRightArc p16 to p15, startLeftArc p6 to p11, and
        ' startLeftArc2 p10 to p5.
        startRightArc2 = New RectangleF(p18.X - Me.m_rootRadius_mm, p18.Y, Me.m_rootRadius_mm * 2, Me.m_rootRadius_mm * 2)
        p17 = New System.Drawing.PointF(p18.X - Me.m_rootRadius_mm, p2_startY + m_flangeThickness_mm + Me.m_rootRadius_mm)
        p16 = New System.Drawing.PointF(p17.X, p17.Y + centreHeight)
        startRightArc = New RectangleF(p16.X, p16.Y - Me.m_rootRadius_mm, Me.m_rootRadius_mm * 2, Me.m_rootRadius_mm * 2)
        p15 = New System.Drawing.PointF((p2_startX + m_flangeWidth_mm) - leftWidth, p2_startY + m_sectionDepth_mm - m_flangeThickness_mm)
        p14 = New System.Drawing.PointF(p2_startX + m_flangeWidth_mm, p2_startY + m_sectionDepth_mm - m_flangeThickness_mm)
        p13 = New System.Drawing.PointF(p14.X, p14.Y)
        p12 = New System.Drawing.PointF(p13.X, p13.Y + m_flangeThickness_mm)
        p9 = New System.Drawing.PointF(p12.X, p12.Y)
        p8 = New System.Drawing.PointF(p9.X - m_flangeWidth_mm, p9.Y)
        p3 = New System.Drawing.PointF(p8.X, p8.Y)
        p2 = New System.Drawing.PointF(p8.X, p8.Y - m_flangeThickness_mm)
        p7 = New System.Drawing.PointF(p2.X, p2.Y)
        p6 = New System.Drawing.PointF(p7.X + leftWidth, p7.Y)
        startLeftArc = New RectangleF(p6.X - Me.m_rootRadius_mm, p6.Y - (Me.m_rootRadius_mm * 2), Me.m_rootRadius_mm * 2, Me.m_rootRadius_mm * 2)
        p11 = New System.Drawing.PointF(p2_startX + leftWidth + m_rootRadius_mm, p2_startY + m_sectionDepth_mm - m_flangeThickness_mm - Me.m_rootRadius_mm)
        p10 = New System.Drawing.PointF(p11.X, p11.Y - centreHeight)
        startLeftArc2 = New RectangleF(p10.X - (Me.m_rootRadius_mm * 2), p2_startY + m_flangeThickness_mm, Me.m_rootRadius_mm * 2, Me.m_rootRadius_mm * 2)
        p5 = New System.Drawing.PointF(p2_startX + leftWidth, p2_startY + m_flangeThickness_mm)
        p4 = New System.Drawing.PointF(p2_startX, p5.Y)
        p20 = New System.Drawing.PointF(p4.X, p4.Y)
        p21 = New System.Drawing.PointF(p20.X, p20.Y - m_flangeThickness_mm)

        With retVal
            'Create a line from top left to top right
            .StartFigure()
            ' GraphicsPath joins each added segment to the end of the previous one, so repeated
            ' points such as p23 = p24 or p3 = p8 add no extra length.
            .AddLine(p25, p24)
            .AddLine(p23, p22)
            .AddLine(p19, p18)
            ' GDI+ angles run clockwise from +X on a Y-down surface, so a sweep of -90 is a
            ' counterclockwise quarter turn. Here it goes from the top of the circle (-90) to its
            ' left side (-180).
            .AddArc(startRightArc2, -90, -90)
            .AddLine(p17, p16)
            .AddArc(startRightArc, -180, -90)
            .AddLine(p15, p14)
            .AddLine(p13, p12)
            .AddLine(p9, p8)
            .AddLine(p3, p2)
            .AddLine(p7, p6)
            .AddArc(startLeftArc, 90, -90)
            .AddLine(p11, p10)
            .AddArc(startLeftArc2, 0, -90)
            .AddLine(p5, p4)
            .AddLine(p20, p21)

            ' p21 ends back at the same point as p25, so closing the figure adds no visible edge.
            .CloseFigure()

            Dim matrix As New Drawing2d.Matrix
            ' The outline was built from m_position down and to the right, so subtracting half its
            ' bounds puts the section centre on m_position. The orientation rotation is appended
            ' afterwards, so it turns the centred section about its own middle. Example: a 200 by
            ' 200 section moves from m_position..+200 to m_position ±100.
            Dim pageBounds As System.Drawing.RectangleF = .GetBounds
            matrix.Translate(-(pageBounds.Width / 2), -(pageBounds.Height / 2))

            matrix.RotateAt(m_orientation_degrees, New PointF(m_position.X, m_position.Y), MatrixOrder.Append)


            .Transform(matrix)
        End With

        Return retVal
    End Function
End Class
