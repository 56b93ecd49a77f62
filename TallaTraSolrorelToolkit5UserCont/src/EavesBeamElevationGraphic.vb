' Builds and paints the outline of a lipped eaves-beam section, seen in elevation, as one closed
' GraphicsPath measured in millimetre units from the graphic's X and Y. Path() traces the top
' flange into a separate path and tilts it by the flange angle about the top of the outer web
' edge. It then appends the web, with its indent step, and the bottom flange, traced once round
' and closed. Draw() calls Path() on every paint, so any change to a dimension field shows on the
' next redraw without any cached geometry.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Class EavesBeamElevationGraphic
    Inherits EavesBeamGraphic

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal graphicPosition As Point)
        Me.New()
        Me.m_position = graphicPosition
    End Sub

    ''' <summary>
    ''' Chains to New(graphicPosition) for the position and then stores every dimension.
    ''' SectionDepth_mm and BottomFlangeWidth_mm go through properties rather than fields, so any
    ''' logic in those setters runs for these two values alone.
    ''' </summary>
    Public Sub New(ByVal graphicPosition As Point, _
                   ByVal sectionDepth_mm As Single, _
                   ByVal thickness_mm As Single, _
                   ByVal topFlangeWidth_mm As Single, _
                   ByVal topFlangeLipHeight_mm As Single, _
                   ByVal bottomFlangeWidth_mm As Single, _
                   ByVal bottomFlangeLipHeight_mm As Single, _
                   ByVal webHeight_mm As Single, _
                   ByVal webCentre_mm As Single, _
                   ByVal bottomOuterWebHeight_mm As Single, _
                   ByVal arcRadiusOuter_mm As Single, _
                   ByVal arcRadiusInner_mm As Single, _
                   ByVal flangeAngle_degrees As Single, _
                   ByVal webIndent_mm As Single, _
                   ByVal topOuterWebHeight_mm As Single, _
                   ByVal webIndentHeight_mm As Single)

        Me.New(graphicPosition)

        Me.SectionDepth_mm = sectionDepth_mm
        Me.m_thickness_mm = thickness_mm
        Me.m_topFlangeWidth_mm = topFlangeWidth_mm
        Me.m_topFlangeLipHeight_mm = topFlangeLipHeight_mm
        Me.BottomFlangeWidth_mm = bottomFlangeWidth_mm
        Me.m_bottomFlangeLipHeight_mm = bottomFlangeLipHeight_mm
        Me.m_webHeight_mm = webHeight_mm
        Me.m_webCentre_mm = webCentre_mm
        Me.m_bottomOuterWebHeight_mm = bottomOuterWebHeight_mm
        Me.m_arcRadiusOuter_mm = arcRadiusOuter_mm
        Me.m_arcRadiusInner_mm = arcRadiusInner_mm
        Me.m_flangeAngle_degrees = flangeAngle_degrees
        Me.m_webIndent_mm = webIndent_mm
        Me.m_topOuterWebHeight_mm = topOuterWebHeight_mm
        Me.m_webIndentHeight_mm = webIndentHeight_mm
    End Sub

    ''' <summary>
    ''' Rotation is stored in degrees and applied only at draw time, about m_position.
    ''' </summary>
    Public Sub New(ByVal graphicPosition As Point, ByVal rotation As Single)
        Me.New()
        Me.m_position = graphicPosition
        Me.Rotation = rotation
    End Sub

    ''' <summary>
    ''' Same dimension list as the position-only overload, but it chains through
    ''' New(graphicPosition, rotation) so the rotation is set before the dimensions are copied in.
    ''' </summary>
    Public Sub New(ByVal graphicPosition As Point, _
                   ByVal sectionDepth_mm As Single, _
                   ByVal thickness_mm As Single, _
                   ByVal topFlangeWidth_mm As Single, _
                   ByVal topFlangeLipHeight_mm As Single, _
                   ByVal bottomFlangeWidth_mm As Single, _
                   ByVal bottomFlangeLipHeight_mm As Single, _
                   ByVal webHeight_mm As Single, _
                   ByVal webCentre_mm As Single, _
                   ByVal bottomOuterWebHeight_mm As Single, _
                   ByVal arcRadiusOuter_mm As Single, _
                   ByVal arcRadiusInner_mm As Single, _
                   ByVal flangeAngle_degrees As Single, _
                   ByVal webIndent_mm As Single, _
                   ByVal topOuterWebHeight_mm As Single, _
                   ByVal webIndentHeight_mm As Single, _
    ByVal rotation As Single)

        Me.New(graphicPosition, rotation)

        Me.SectionDepth_mm = sectionDepth_mm
        Me.m_thickness_mm = thickness_mm
        Me.m_topFlangeWidth_mm = topFlangeWidth_mm
        Me.m_topFlangeLipHeight_mm = topFlangeLipHeight_mm
        Me.BottomFlangeWidth_mm = bottomFlangeWidth_mm
        Me.m_bottomFlangeLipHeight_mm = bottomFlangeLipHeight_mm
        Me.m_webHeight_mm = webHeight_mm
        Me.m_webCentre_mm = webCentre_mm
        Me.m_bottomOuterWebHeight_mm = bottomOuterWebHeight_mm
        Me.m_arcRadiusOuter_mm = arcRadiusOuter_mm
        Me.m_arcRadiusInner_mm = arcRadiusInner_mm
        Me.m_flangeAngle_degrees = flangeAngle_degrees
        Me.m_webIndent_mm = webIndent_mm
        Me.m_topOuterWebHeight_mm = topOuterWebHeight_mm
        Me.m_webIndentHeight_mm = webIndentHeight_mm
    End Sub

    Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics)
        Dim gc As Drawing2D.GraphicsContainer
        ' The container makes EndContainer undo the smoothing and transform changes below, so
        ' later graphics painted on the same Graphics are unaffected.
        gc = g.BeginContainer

        g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

        ' The Graphics.Transform getter returns a copy, so the rotation only takes effect once it
        ' is assigned back; with zero rotation the transform is left untouched.
        Dim mx As Drawing2D.Matrix = g.Transform()
        If m_rotation <> 0 Then
            ' Append puts the turn about m_position after any zoom or scroll already on the
            ' Graphics, so the pivot is given in the same coordinates as the shape.
            mx.RotateAt(m_rotation, New PointF(m_position.X, m_position.Y), MatrixOrder.Append)
            g.Transform = mx
        End If

        ' Path() builds a new path on each call, and it is disposed once it has been filled and
        ' outlined.
        Dim gp As GraphicsPath = Path()

        Dim b As Brush = CurrentFillBrush()
        If Not b Is Nothing Then
            g.FillPath(b, gp)
        End If
        Dim p As Pen = CurrentDrawPen()
        If Not p Is Nothing Then
            g.DrawPath(p, gp)
        End If

        gp.Dispose()
        mx.Dispose()
        g.EndContainer(gc)
    End Sub

    ''' <summary>
    ''' The outline runs clockwise: across the outer top, down the top lip, back along the inner
    ''' top, down the inner web with its indent, and across the bottom flange. It then goes up the
    ''' bottom lip, back along the outer bottom, and up the outer web to close at the start.
    ''' </summary>
    Public Overrides Function Path() As System.Drawing.Drawing2D.GraphicsPath
        Dim backgroundPath As New GraphicsPath()
        Dim gp As New GraphicsPath()

        ' a - a - a leaves -a, so a flange angle of 10 gives -10.
        Dim NegativeFlangeAngle As Single = m_flangeAngle_degrees - m_flangeAngle_degrees - m_flangeAngle_degrees

        ' Each straight run is its full dimension less the outer corner arcs at its ends. A 60 mm
        ' top flange with a 3 mm outer radius leaves a 54 mm straight edge between the two arcs.
        Dim NewTopFlangeWidth_mm As Single = Me.m_topFlangeWidth_mm - (Me.m_arcRadiusOuter_mm * 2)
        Dim NewTopFlangeLipHeight_mm As Single = Me.m_topFlangeLipHeight_mm - Me.m_arcRadiusOuter_mm
        Dim NewBottomFlangeWidth_mm As Single = Me.m_bottomFlangeWidth_mm - (Me.m_arcRadiusOuter_mm * 2)
        Dim NewBottomFlangeLipHeight_mm As Single = Me.m_bottomFlangeLipHeight_mm - Me.m_arcRadiusOuter_mm
        Dim NewBottomOuterWebHeight_mm As Single = Me.m_bottomOuterWebHeight_mm - Me.m_arcRadiusOuter_mm

        ' ArcRect1 to ArcRect8 are the bounding squares (side = 2 × radius) of the eight bends.
        ' The outer-radius squares sit on the section's outer corners, and the inner-radius
        ' squares are pushed in by the thickness.
        Dim ArcRect1 As RectangleF = New RectangleF(Me.X, Me.Y, (Me.m_arcRadiusOuter_mm * 2), _
                                                    (Me.m_arcRadiusOuter_mm * 2))
        Dim ArcRect2 As RectangleF = New RectangleF(Me.X + Me.m_topFlangeWidth_mm - (Me.m_arcRadiusOuter_mm * 2), _
                                                    Me.Y, (Me.m_arcRadiusOuter_mm * 2), (Me.m_arcRadiusOuter_mm * 2))

        Dim ArcRect3 As RectangleF = New RectangleF(Me.X + Me.m_topFlangeWidth_mm - Me.m_thickness_mm - (Me.m_arcRadiusInner_mm * 2), _
                                                       Me.Y + Me.m_thickness_mm, (Me.m_arcRadiusInner_mm * 2), (Me.m_arcRadiusInner_mm * 2))
        Dim ArcRect4 As RectangleF = New RectangleF(Me.X + Me.m_thickness_mm, Me.Y + Me.m_thickness_mm, (Me.m_arcRadiusInner_mm * 2), (Me.m_arcRadiusInner_mm * 2))

        Dim ArcRect5 As RectangleF = New RectangleF(Me.X + Me.m_thickness_mm, Me.Y + Me.m_sectionDepth_mm - (Me.m_arcRadiusInner_mm * 2) - Me.m_thickness_mm, (Me.m_arcRadiusInner_mm * 2), (Me.m_arcRadiusInner_mm * 2))
        Dim ArcRect6 As RectangleF = New RectangleF(Me.X + Me.m_bottomFlangeWidth_mm - Me.m_thickness_mm - (Me.m_arcRadiusInner_mm * 2), Me.Y + Me.m_sectionDepth_mm - (Me.m_arcRadiusInner_mm * 2) - Me.m_thickness_mm, (Me.m_arcRadiusInner_mm * 2), (Me.m_arcRadiusInner_mm * 2))

        Dim ArcRect7 As RectangleF = New RectangleF(Me.X + Me.m_bottomFlangeWidth_mm - (Me.m_arcRadiusOuter_mm * 2), Me.Y + Me.m_sectionDepth_mm - (Me.m_arcRadiusOuter_mm * 2), (Me.m_arcRadiusOuter_mm * 2), (Me.m_arcRadiusOuter_mm * 2))
        Dim ArcRect8 As RectangleF = New RectangleF(Me.X, Me.Y + Me.m_sectionDepth_mm - (Me.m_arcRadiusOuter_mm * 2), (Me.m_arcRadiusOuter_mm * 2), (Me.m_arcRadiusOuter_mm * 2))

        ' Start is where the first outer arc ends. Pt1 to Pt5 run along the outer top edge and
        ' then down and back up the top lip, which is thickness wide.
        Dim Start As New PointF(Me.X + Me.m_arcRadiusOuter_mm, Me.Y)
        Dim Pt1 As PointF = New PointF(Start.X + NewTopFlangeWidth_mm, Start.Y)
        Dim Pt2 As PointF = New PointF(Me.X + Me.m_topFlangeWidth_mm, Me.Y + Me.m_arcRadiusOuter_mm)
        Dim Pt3 As PointF = New PointF(Pt2.X, Pt2.Y + NewTopFlangeLipHeight_mm)
        Dim Pt4 As PointF = New PointF(Pt3.X - Me.m_thickness_mm, Pt3.Y)
        Dim Pt5 As PointF = New PointF(Pt4.X, Pt4.Y - NewTopFlangeLipHeight_mm)


        ' Pte and Pt8 bound the inner top edge, inset by the thickness and the inner radius so the
        ' inner arcs meet them exactly.
        Dim Pte As PointF = New PointF(Me.X + Me.m_topFlangeWidth_mm - Me.m_arcRadiusInner_mm - Me.m_thickness_mm, Me.Y + Me.m_thickness_mm)
        Dim Pt8 As PointF = New PointF(Pte.X - NewTopFlangeWidth_mm, Pte.Y)

        ' The inner web goes down from Ptb to Pta, steps right by webIndent and down by
        ' webIndentHeight to Pt9, runs webHeight straight to Ptc, steps back out to Pt6, and
        ' continues to Ptd above the lower inner arc.
        Dim Ptb As PointF = New PointF(Me.X + Me.m_thickness_mm, Me.Y + Me.m_thickness_mm + Me.m_arcRadiusInner_mm)
        Dim Pta As PointF = New PointF(Me.X + Me.m_thickness_mm, Me.Y + Me.m_thickness_mm + Me.m_arcRadiusInner_mm + (Me.m_topOuterWebHeight_mm - Me.m_arcRadiusOuter_mm))
        Dim Pt9 As PointF = New PointF(Pta.X + Me.m_webIndent_mm, Pta.Y + Me.m_webIndentHeight_mm)
        Dim Ptc As PointF = New PointF(Pt9.X, Pt9.Y + Me.m_webHeight_mm)
        Dim Pt6 As PointF = New PointF(Ptc.X - Me.m_webIndent_mm, Ptc.Y + Me.m_webIndentHeight_mm)

        Dim Ptd As PointF = New PointF(Pt6.X, Pt6.Y + NewBottomOuterWebHeight_mm)

        ' The inner bottom flange edge runs from Pt12 to Pt11, and the bottom lip's inner face
        ' runs from Ptf up to Pt10.
        Dim Pt12 As PointF = New PointF(Me.X + Me.m_thickness_mm + Me.m_arcRadiusInner_mm, Me.Y + Me.m_sectionDepth_mm - Me.m_thickness_mm)
        Dim Pt11 As PointF = New PointF(Pt12.X + NewBottomFlangeWidth_mm, Pt12.Y)
        Dim Ptf As PointF = New PointF(Me.X + Me.m_bottomFlangeWidth_mm - Me.m_thickness_mm, Me.Y + Me.m_sectionDepth_mm - Me.m_thickness_mm - Me.m_arcRadiusInner_mm)
        Dim Pt10 As PointF = New PointF(Ptf.X, Ptf.Y - NewBottomFlangeLipHeight_mm)

        ' Pt13 and Pt14 are the lip's outer face, one thickness to the right of Pt10 and Ptf.
        Dim Pt13 As PointF = New PointF(Pt10.X + Me.m_thickness_mm, Pt10.Y)
        Dim Pt14 As PointF = New PointF(Pt13.X, Pt13.Y + NewBottomFlangeLipHeight_mm)

        Dim Pt15 As PointF = New PointF(Me.X + Me.m_bottomFlangeWidth_mm - Me.m_arcRadiusOuter_mm, Me.Y + Me.m_sectionDepth_mm)
        Dim Pt16 As PointF = New PointF(Pt15.X - NewBottomFlangeWidth_mm, Pt15.Y)

        ' The outer web repeats the inner web's vertical steps in reverse order on the X edge,
        ' going upward from the bottom outer arc towards Pt1b.
        Dim Pt17 As PointF = New PointF(Me.X, Me.Y + Me.m_sectionDepth_mm - Me.m_arcRadiusOuter_mm)
        Dim Pt18 As PointF = New PointF(Pt17.X, Pt17.Y - NewBottomOuterWebHeight_mm)
        Dim Pt7 As PointF = New PointF(Pt18.X + Me.m_webIndent_mm, Pt18.Y - Me.m_webIndentHeight_mm)
        Dim Pt19 As PointF = New PointF(Pt7.X, Pt7.Y - Me.m_webHeight_mm)
        Dim Pt1a As PointF = New PointF(Pt19.X - Me.m_webIndent_mm, Pt19.Y - Me.m_webIndentHeight_mm)
        Dim Pt1b As PointF = New PointF(Pt1a.X, Pt1a.Y - (Me.m_topOuterWebHeight_mm - Me.m_arcRadiusOuter_mm))

        ' Only the top flange goes into this separate path, so it can be tilted without moving the
        ' web or the bottom flange.
        With backgroundPath
            ' Sweeping 90° from -180 starts the arc at the left middle of ArcRect1, (X, Y +
            ' arcRadiusOuter), which is the point used as the rotation pivot below.
            .AddArc(ArcRect1, -180, 90)
            .AddLine(Start, Pt1)
            .AddArc(ArcRect2, -90, 90)
            .AddLine(Pt2, Pt3)
            .AddLine(Pt3, Pt4)
            .AddLine(Pt4, Pt5)
            .AddArc(ArcRect3, 0, -90)
            .AddLine(Pte, Pt8)
            .AddArc(ArcRect4, -90, -90)
        End With

        Dim transformMatrix As New Matrix
        ' Because the pivot is the first arc's start point, that point stays fixed while the
        ' flange's free end swings by the negated flange angle.
        transformMatrix.RotateAt(NegativeFlangeAngle, New PointF(Me.X, Me.Y + Me.m_arcRadiusOuter_mm))
        backgroundPath.Transform(transformMatrix)
        With gp
            .StartFigure()
            ' Each AddLine that follows joins from the figure's current last point. The rotated
            ' end of the inner arc is therefore linked by a straight segment to the unrotated Ptb.
            .AddPath(backgroundPath, True)
            .AddLine(Ptb, Pta)
            .AddLine(Pta, Pt9)
            .AddLine(Pt9, Ptc)
            .AddLine(Ptc, Pt6)
            .AddLine(Pt6, Ptd)
            ' The bottom flange and its lip are added unrotated, straight onto the same figure.
            .AddArc(ArcRect5, -180, -90)
            .AddLine(Pt12, Pt11)
            .AddArc(ArcRect6, 90, -90)
            .AddLine(Ptf, Pt10)
            .AddLine(Pt10, Pt13)
            .AddLine(Pt13, Pt14)
            .AddArc(ArcRect7, 0, 90)
            .AddLine(Pt15, Pt16)
            .AddArc(ArcRect8, 90, 90)
            .AddLine(Pt17, Pt18)
            .AddLine(Pt18, Pt7)
            .AddLine(Pt7, Pt19)
            .AddLine(Pt19, Pt1a)
            .AddLine(Pt1a, Pt1b)
            ' CloseFigure joins Pt1b back to the first arc's start. When the outer web heights add
            ' up to the section depth, Pt1b lands on (X, Y + arcRadiusOuter) and the closing
            ' segment has zero length.
            .CloseFigure()
        End With
        backgroundPath.Dispose()
        transformMatrix.Dispose()
        Return gp
    End Function
End Class
