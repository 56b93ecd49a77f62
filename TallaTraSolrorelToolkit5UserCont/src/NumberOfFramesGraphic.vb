' Draws a row of identical building frames side by side, one per frame count, and shapes each
' frame by roof type. Each frame is filled PowderBlue with a white outline. Colored dimension
' arrows and numeric labels are then added beside and below the last frame. The constructor fixes
' every dimension, and Draw recomputes all coordinates from those values and the current RoofType
' on each call. Draw also leaves the last frame's rectangle, and for Mansard its roof triangle, in
' fields that Path turns into a GraphicsPath, so Path reflects the latest Draw.
Imports TallaTra.Drawing
Imports TallaTra.ComponentModel
Imports TallaTra.Solrorel.Toolkit5.Projects.BuildingDimensions
Imports System.Drawing.Drawing2D

''' <summary>
''' Only RoofType can change after construction; every other input is fixed by the constructor.
''' </summary>
Public Class NumberOfFramesGraphic
    Inherits ShapeGraphic

#Region "Variables"
    ''' <summary>
    ''' Height of the wall band in drawing units; for Hipped, Mansard and DuoPitched it is the
    ''' height of each frame rectangle.
    ''' </summary>
    Private _WallHeight As Integer
    Private _BuildingWidth As Integer
    Private _BuilidngHeight As Integer
    ''' <summary>
    ''' Only the Mansard branch reads it, as the horizontal run that, times the tangent of
    ''' _RoofPitch, gives the roof rise.
    ''' </summary>
    Private _LengthofFaces1and3 As Integer
    ''' <summary>
    ''' Width of every frame; frame i starts at x = i times this value, so the row spans _NoOFframes
    ''' times it.
    ''' </summary>
    Private _lengthofFaces2and4 As Integer
    ''' <summary>
    ''' Selects the branch taken in both Draw and Path.
    ''' </summary>
    Private _RoofType As RoofTypes
    ''' <summary>
    ''' In degrees; Mansard and DuoPitched convert it to radians before taking its tangent.
    ''' </summary>
    Dim _RoofPitch As Integer
    Private _buildingheight As Integer
    ''' <summary>
    ''' Number of frames drawn; it also sizes the frames array in Draw.
    ''' </summary>
    Private _NoOFframes As Integer
    ''' <summary>
    ''' Overwritten for every frame, so after Draw it holds only the last frame's rectangle, which
    ''' Path adds.
    ''' </summary>
    Private _p As Rectangle
    Private _p2 As Rectangle
    Private _p3 As Rectangle
    ''' <summary>
    ''' Roof triangle of the last Mansard frame; it is kept across calls, so it outlives later draws
    ''' with other roof types.
    ''' </summary>
    Private _pts() As PointF
    Private _pts1() As PointF
    Private _pts2() As PointF
    ''' <summary>
    ''' _pts3 to _pts14 are three-point arrowheads: a tip plus two base corners about 5 units back
    ''' and a few units to each side.
    ''' </summary>
    Private _pts3() As PointF
    Private _pts4() As PointF
    Private _pts5() As PointF
    Private _pts6() As PointF
    Private _pts7() As PointF
    Private _pts8() As PointF
    Private _pts9() As PointF
    Private _pts10() As PointF
    Private _pts11() As PointF
    Private _pts12() As PointF
    Private _pts13() As PointF
    Private _pts14() As PointF
    Private _pts15() As PointF
    Private _pts16() As PointF
    ''' <summary>
    ''' In degrees; Draw turns this and _face3roofpitch into horizontal runs under the roof rise.
    ''' </summary>
    Private _face1roofpitch As Integer
    Private _face3roofpitch As Integer
    ''' <summary>
    ''' Printed as given as the grey full-height label in the Hipped view.
    ''' </summary>
    Private _RoofPitches As Integer
    ''' <summary>
    ''' Total height from y 0 down to the wall foot; the Hipped rise and the flat frame height both
    ''' come from it.
    ''' </summary>
    Private _RoofApex As Integer

#End Region

#Region " ShapeGraphic "
    ''' <summary>
    ''' Changing it after a Draw switches the branch Path takes, while _p and _pts still hold shapes
    ''' from the earlier Draw.
    ''' </summary>
    Public Property RoofType() As RoofTypes
        Get
            Return _RoofType
        End Get
        Set(ByVal Value As RoofTypes)
            _RoofType = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores the values as passed; nothing is checked here, so a zero or negative frame count or
    ''' width reaches Draw unchanged.
    ''' </summary>
    Public Sub New(ByVal WallHeight As Integer, ByVal lengthoffaces1and3 As Integer, ByVal lengthoffaces2and4 As Integer, ByVal NumberOfframes As Integer, ByVal RoofType As RoofTypes, ByVal roofpitch As Integer, ByVal Face1RoofPitch As Integer, ByVal Face3RoofPitch As Integer, ByVal RoofPitches As Integer, ByVal RoofApex As Integer)
        _WallHeight = WallHeight
        _LengthofFaces1and3 = lengthoffaces1and3
        _RoofType = RoofType
        _NoOFframes = NumberOfframes
        _RoofPitch = roofpitch
        _RoofType = RoofType
        _lengthofFaces2and4 = lengthoffaces2and4
        _face1roofpitch = Face1RoofPitch
        _face3roofpitch = Face3RoofPitch
        _RoofPitches = RoofPitches
        _RoofApex = RoofApex
    End Sub

    ''' <summary>
    ''' Every branch lays frames left to right with frames(i) = frames(i-1) + width, which is i
    ''' times width. With 3 frames of 40 they start at 0, 40 and 80, and posX ends at 80, the origin
    ''' for all dimension marks. The y axis grows downward, so roofs are drawn from y 0 and walls
    ''' below them. Roof types not named in the Select draw nothing.
    ''' </summary>
    Public Overrides Sub Draw(ByVal G As Graphics)

        Dim D1_Face1_PitchHeight As Double
        Dim D1_Face3_PitchHeight As Double
        Dim R As Double
        ' The upper bound is _NoOFframes - 1. With zero frames the array is empty, no loop runs
        ' and posX stays 0, so the dimension marks are still drawn as if one frame started at x 0.
        Dim frames(_NoOFframes - 1) As Integer
        Dim posX As Integer
        ' Holds radians at first and is then reused for the horizontal run.
        D1_Face1_PitchHeight = _face1roofpitch * Math.PI / 180
        R = _face3roofpitch * Math.PI / 180
        Dim roofpitch As Double = _RoofPitch * Math.PI / 180
        ' Adjacent = Opposite / Math.Tan(FaceRadians)
        D1_Face1_PitchHeight = (_RoofApex - _WallHeight) / Math.Tan(D1_Face1_PitchHeight)
        D1_Face3_PitchHeight = (_RoofApex - _WallHeight) / Math.Tan(R)
        Dim BuildingHeightP As Double
        ' This is the rise of the roof above the walls. Hipped leaves this band empty
        ' and starts each wall rectangle at this y. With a wall of 30 and an apex of 45, the
        ' walls span y 15 to 45.
        BuildingHeightP = (_RoofApex - _WallHeight)

        ' Set only in the Mansard branch.
        Dim RoofInnerHeight As Double
        Select Case _RoofType
            ' Hipped draws only the wall rectangles, pushed down by the rise, with no roof shape;
            ' its dimension marks follow the DuoPitched layout.
            Case RoofTypes.Hipped
                For i = 0 To _NoOFframes - 1
                    If i = 0 Then
                        frames(i) = 0
                    Else
                        frames(i) = frames(i - 1) + _lengthofFaces2and4
                    End If
                    ' Rectangle takes integers, so the Double rise is converted to a whole number
                    ' here.
                    _p = New Rectangle(frames(i), BuildingHeightP, _lengthofFaces2and4, _WallHeight)
                    G.DrawRectangle(Pens.White, _p)
                    G.FillRectangle(Brushes.PowderBlue, _p)
                    posX = frames(i)
                Next
                ' The grey arrow 25 units right of the last frame spans from y 0 to the wall foot.
                ' _pts3 points up at the top and _pts4 points down at the bottom, with the shaft
                ' drawn between their bases.
                _pts3 = New PointF() {New PointF(posX + _lengthofFaces2and4 + 25, 0), New PointF(posX + _lengthofFaces2and4 + 20, 5), New PointF(posX + _lengthofFaces2and4 + 30, 5)}
                _pts4 = New PointF() {New PointF(posX + _lengthofFaces2and4 + 25, BuildingHeightP + _WallHeight), New PointF(posX + _lengthofFaces2and4 + 20, BuildingHeightP + _WallHeight - 5), New PointF(posX + _lengthofFaces2and4 + 30, BuildingHeightP + _WallHeight - 5)}
                G.DrawLine(Pens.DarkGray, posX + _lengthofFaces2and4 + 25, 5, posX + _lengthofFaces2and4 + 25, CSng(BuildingHeightP + _WallHeight - 5))
                ' The red arrow 10 units right spans only the wall band, from the rise down to
                ' rise plus wall.
                _pts5 = New PointF() {New PointF(posX + _lengthofFaces2and4 + 10, BuildingHeightP + 2), New PointF(posX + _lengthofFaces2and4 + 5, BuildingHeightP + 6), New PointF(posX + _lengthofFaces2and4 + 15, BuildingHeightP + 6)}
                _pts6 = New PointF() {New PointF(posX + _lengthofFaces2and4 + 10, BuildingHeightP + _WallHeight - 1), New PointF(posX + _lengthofFaces2and4 + 5, BuildingHeightP + _WallHeight - 5), New PointF(posX + _lengthofFaces2and4 + 15, BuildingHeightP + _WallHeight - 5)}
                G.DrawLine(Pens.Red, posX + _lengthofFaces2and4 + 10, CSng(BuildingHeightP + 6.5), posX + _lengthofFaces2and4 + 10, CSng(BuildingHeightP + _WallHeight - 5.5))
                _pts7 = New PointF() {New PointF(posX + 1, BuildingHeightP + _WallHeight + 4.5), New PointF(posX + 6, BuildingHeightP + _WallHeight + 1), New PointF(posX + 6, BuildingHeightP + _WallHeight + 8)}
                _pts8 = New PointF() {New PointF(posX + _lengthofFaces2and4 - 1, BuildingHeightP + _WallHeight + 4.5), New PointF(posX + _lengthofFaces2and4 - 6, BuildingHeightP + _WallHeight + 1), New PointF(posX + _lengthofFaces2and4 - 6, BuildingHeightP + _WallHeight + 8)}
                G.DrawLine(Pens.DarkBlue, posX + 7, CSng(BuildingHeightP + _WallHeight + 5), posX + _lengthofFaces2and4 - 7, CSng(BuildingHeightP + _WallHeight + 5))
                ' pos centres the width label under the last frame. pos1 adds only half the wall
                ' to the rise, so it sits beside the middle of the wall band, while pos2 halves
                ' the whole height.
                Dim pos As PointF = New PointF((posX + _lengthofFaces2and4 / 2) - 5, BuildingHeightP + _WallHeight + 8)
                Dim pos1 As PointF = New PointF(posX + _lengthofFaces2and4 + 10, (BuildingHeightP + _WallHeight / 2) - 5)
                Dim pos2 As PointF = New PointF(posX + _lengthofFaces2and4 + 25, CSng((BuildingHeightP + _WallHeight) / 2) - 5)
                ' Grey extension lines mark the top at y 0, starting from the middle of the last
                ' frame, and the foot; the red lines mark the wall band's top and foot out to the
                ' red arrow.
                G.DrawLine(Pens.DarkGray, CInt(posX + _lengthofFaces2and4 / 2), 0, posX + _lengthofFaces2and4 + 30, 0)
                G.DrawLine(Pens.DarkGray, posX + _lengthofFaces2and4 + 19, CInt(BuildingHeightP + _WallHeight), posX + _lengthofFaces2and4 + 30, CInt(BuildingHeightP + _WallHeight))
                G.DrawLine(Pens.Red, posX + _lengthofFaces2and4, CInt(BuildingHeightP) + 1, posX + _lengthofFaces2and4 + 17, CInt(BuildingHeightP + 1))
                G.DrawLine(Pens.Red, posX + _lengthofFaces2and4, CInt(BuildingHeightP + _WallHeight), posX + _lengthofFaces2and4 + 17, CInt(BuildingHeightP + _WallHeight))
                G.DrawLine(Pens.DarkBlue, posX + _lengthofFaces2and4, CInt(BuildingHeightP) + _WallHeight, posX + _lengthofFaces2and4, CInt(BuildingHeightP) + _WallHeight + 10)
                G.DrawLine(Pens.DarkBlue, posX, CInt(BuildingHeightP) + _WallHeight, posX, CInt(BuildingHeightP) + _WallHeight + 10)
                Dim font As Font = New Font("Tahoma", 7, FontStyle.Regular, GraphicsUnit.Pixel)
                ' Rise plus wall equals the apex again, so the red label reads the _RoofApex
                ' value: with a wall of 30 and an apex of 45 it shows 45.
                Dim R5 As Integer = _WallHeight + BuildingHeightP
                Dim sAdjacent As String = R5.ToString()
                Dim scerosheight As String = _lengthofFaces2and4.ToString()
                ' The grey label shows the stored _RoofPitches value, not a height computed here.
                Dim sCerosroofpitchheight As String = _RoofPitches.ToString
                G.DrawString(sCerosroofpitchheight, font, Brushes.DarkGray, pos2)
                G.DrawString(scerosheight, font, Brushes.DarkBlue, pos)
                G.DrawString(sAdjacent, font, Brushes.Red, pos1)
                ' Outlines are drawn before fills in the same color, so each arrowhead ends as a
                ' solid triangle.
                G.DrawPolygon(Pens.DarkGray, _pts3)
                G.DrawPolygon(Pens.DarkGray, _pts4)
                G.DrawPolygon(Pens.Red, _pts5)
                G.DrawPolygon(Pens.Red, _pts6)
                G.DrawPolygon(Pens.DarkBlue, _pts7)
                G.DrawPolygon(Pens.DarkBlue, _pts8)
                G.FillPolygon(Brushes.DarkGray, _pts3)
                G.FillPolygon(Brushes.DarkGray, _pts4)
                G.FillPolygon(Brushes.Red, _pts5)
                G.FillPolygon(Brushes.Red, _pts6)
                G.FillPolygon(Brushes.DarkBlue, _pts7)
                G.FillPolygon(Brushes.DarkBlue, _pts8)
            ' Flat and mono-pitched roofs draw each frame as one rectangle of the full apex height
            ' from y 0, with no separate roof band.
            Case RoofTypes.FlatWithCurvedEaves, RoofTypes.FlatWithSharpEaves, RoofTypes.FlatWithParapets, RoofTypes.FlatWithMansardEaves, RoofTypes.MonoPitched
                For i = 0 To _NoOFframes - 1
                    If i = 0 Then
                        frames(i) = 0
                    Else
                        frames(i) = frames(i - 1) + _lengthofFaces2and4
                    End If
                    _p = New Rectangle(frames(i), 0, _lengthofFaces2and4, _RoofApex)
                    G.DrawRectangle(Pens.White, _p)
                    G.FillRectangle(Brushes.PowderBlue, _p)
                    posX = frames(i)
                Next
                ' Blue extension lines at the top and the foot lead out to a red height arrow 5
                ' units right of the last frame, labelled with _RoofApex.
                G.DrawLine(Pens.DarkBlue, posX + _lengthofFaces2and4, 0, posX + _lengthofFaces2and4 + 10, 0)
                G.DrawLine(Pens.DarkBlue, posX + _lengthofFaces2and4, _RoofApex, posX + _lengthofFaces2and4 + 10, _RoofApex)
                _pts9 = New PointF() {New PointF(posX + _lengthofFaces2and4 + 5, 1), New PointF(posX + _lengthofFaces2and4, 6), New PointF(posX + _lengthofFaces2and4 + 10, 6)}
                G.DrawPolygon(Pens.Red, _pts9)
                _pts10 = New PointF() {New PointF(posX + _lengthofFaces2and4 + 5, _RoofApex - 1), New PointF(posX + _lengthofFaces2and4, _RoofApex - 6), New PointF(posX + _lengthofFaces2and4 + 10, _RoofApex - 6)}
                G.DrawPolygon(Pens.Red, _pts10)
                G.DrawLine(Pens.Red, posX + _lengthofFaces2and4 + 5, 6, posX + _lengthofFaces2and4 + 5, _RoofApex - 6)
                G.DrawLine(Pens.DarkBlue, posX + _lengthofFaces2and4, _RoofApex, posX + _lengthofFaces2and4, _RoofApex + 10)
                G.DrawLine(Pens.DarkBlue, posX, _RoofApex, posX, _RoofApex + 10)
                G.DrawLine(Pens.Red, posX + _lengthofFaces2and4 + 5, 6, posX + _lengthofFaces2and4 + 5, _RoofApex - 6)
                Dim pos As PointF = New PointF(posX + _lengthofFaces2and4 + 5, _RoofApex / 2 - 5)
                Dim pos2 As PointF = New PointF(CInt(posX + (_lengthofFaces2and4 / 2) - 5), _RoofApex + 5)
                Dim pos1 As PointF = New PointF(posX + 10, CInt(BuildingHeightP / 2))
                Dim font As Font = New Font("Tahoma", 7, FontStyle.Regular, GraphicsUnit.Pixel)
                Dim sAdjacent As String = _RoofApex.ToString
                Dim scerosheight As String = _lengthofFaces2and4.ToString()
                G.DrawString(scerosheight, font, Brushes.DarkBlue, pos2)
                G.DrawString(sAdjacent, font, Brushes.Red, pos)
                ' These arrowheads are only outlined, not filled as in the Hipped and DuoPitched
                ' sets.
                _pts11 = New PointF() {New PointF(posX + 1, _RoofApex + 5), New PointF(posX + 6, _RoofApex), New PointF(posX + 6, _RoofApex + 10)}
                G.DrawPolygon(Pens.Red, _pts11)
                _pts12 = New PointF() {New PointF(posX + _lengthofFaces2and4 - 1, _RoofApex + 5), New PointF(posX + _lengthofFaces2and4 - 6, _RoofApex), New PointF(posX + _lengthofFaces2and4 - 6, _RoofApex + 10)}
                G.DrawPolygon(Pens.DarkBlue, _pts11)
                G.DrawPolygon(Pens.DarkBlue, _pts12)
                G.DrawLine(Pens.DarkBlue, posX + 6, _RoofApex + 5, posX + _lengthofFaces2and4 - 6, _RoofApex + 5)
            Case RoofTypes.Mansard
                ' The roof rise is the tangent of _RoofPitch times _LengthofFaces1and3: a 45°
                ' pitch over a run of 20 gives 20, so the walls start at y 20. Near 90° the
                ' tangent, and so the rise, grows without bound.
                RoofInnerHeight = Math.Tan(roofpitch) * _LengthofFaces1and3
                For i = 0 To _NoOFframes - 1
                    If i = 0 Then
                        frames(i) = 0
                    Else
                        frames(i) = frames(i - 1) + _lengthofFaces2and4
                    End If
                    _p = New Rectangle(frames(i), RoofInnerHeight, _lengthofFaces2and4, _WallHeight)
                    ' The triangle runs from 3 units in at the wall top, up to the top of the
                    ' right edge, and back down that edge, so each roof slopes up toward the
                    ' right.
                    _pts = New PointF() {New PointF(frames(i) + 3, 0 + RoofInnerHeight), New PointF(frames(i) + _lengthofFaces2and4 - 1, 0), New PointF(frames(i) + _lengthofFaces2and4 - 1, 0 + RoofInnerHeight)}
                    G.DrawRectangle(Pens.White, _p)
                    G.FillRectangle(Brushes.PowderBlue, _p)
                    G.DrawPolygon(Pens.PowderBlue, _pts)
                    G.FillPolygon(Brushes.PowderBlue, _pts)
                    posX = frames(i)
                Next
                ' The red arrow here runs from y 1 to the wall foot, the full height. Its label is
                ' that height rounded: a rise of 20 plus a wall of 30 gives 50.
                G.DrawLine(Pens.DarkBlue, posX + _lengthofFaces2and4, 0, posX + _lengthofFaces2and4 + 10, 0)
                _pts9 = New PointF() {New PointF(posX + _lengthofFaces2and4 + 5, 1), New PointF(posX + _lengthofFaces2and4, 6), New PointF(posX + _lengthofFaces2and4 + 10, 6)}
                G.DrawPolygon(Pens.Red, _pts9)
                _pts10 = New PointF() {New PointF(posX + _lengthofFaces2and4 + 5, RoofInnerHeight + _WallHeight - 1), New PointF(posX + _lengthofFaces2and4, RoofInnerHeight + _WallHeight - 6), New PointF(posX + _lengthofFaces2and4 + 10, RoofInnerHeight + _WallHeight - 6)}
                G.DrawPolygon(Pens.Red, _pts10)
                G.DrawLine(Pens.Red, posX + _lengthofFaces2and4 + 5, 6, posX + _lengthofFaces2and4 + 5, CInt(RoofInnerHeight + _WallHeight - 6))
                G.DrawLine(Pens.DarkBlue, posX + _lengthofFaces2and4, CInt(RoofInnerHeight + _WallHeight), posX + _lengthofFaces2and4, CInt(RoofInnerHeight + _WallHeight + 10))
                G.DrawLine(Pens.DarkBlue, posX, CInt(RoofInnerHeight + _WallHeight), posX, CInt(RoofInnerHeight + _WallHeight + 10))
                G.DrawLine(Pens.Red, posX + _lengthofFaces2and4 + 5, 6, posX + _lengthofFaces2and4 + 5, CInt(RoofInnerHeight + _WallHeight - 6))

                Dim pos As PointF = New PointF(posX + _lengthofFaces2and4 + 5, RoofInnerHeight + _WallHeight / 2 - 5)
                Dim pos2 As PointF = New PointF(CInt(posX + (_lengthofFaces2and4 / 2) - 5), RoofInnerHeight + _WallHeight + 5)
                ' pos1 sits 15 units higher than the wall-height label at pos3, which is also 14
                ' units further right.
                Dim pos1 As PointF = New PointF(posX + _lengthofFaces2and4 + 6, CInt((RoofInnerHeight + _WallHeight / 2) - 20))
                Dim pos3 As PointF = New PointF(posX + _lengthofFaces2and4 + 20, CInt((RoofInnerHeight + _WallHeight / 2) - 5))
                Dim font As Font = New Font("Tahoma", 7, FontStyle.Regular, GraphicsUnit.Pixel)
                Dim sAdjacent As String = CInt(RoofInnerHeight + _WallHeight).ToString
                Dim scerosheight As String = _lengthofFaces2and4.ToString()
                Dim swallheight As String = _WallHeight.ToString()
                G.DrawString(scerosheight, font, Brushes.DarkBlue, pos2)
                G.DrawString(sAdjacent, font, Brushes.Red, pos1)
                G.DrawString(swallheight, font, Brushes.Red, pos3)
                _pts11 = New PointF() {New PointF(posX + 1, RoofInnerHeight + _WallHeight + 5), New PointF(posX + 6, RoofInnerHeight + _WallHeight), New PointF(posX + 6, RoofInnerHeight + _WallHeight + 10)}
                G.DrawPolygon(Pens.Red, _pts11)
                _pts12 = New PointF() {New PointF(posX + _lengthofFaces2and4 - 1, RoofInnerHeight + _WallHeight + 5), New PointF(posX + _lengthofFaces2and4 - 6, RoofInnerHeight + _WallHeight), New PointF(posX + _lengthofFaces2and4 - 6, RoofInnerHeight + _WallHeight + 10)}
                G.DrawPolygon(Pens.DarkBlue, _pts11)
                G.DrawPolygon(Pens.DarkBlue, _pts12)
                G.DrawLine(Pens.DarkBlue, posX + 6, CInt(RoofInnerHeight + _WallHeight + 5), posX + _lengthofFaces2and4 - 6, CInt(RoofInnerHeight + _WallHeight + 5))
                'draw the starting line and two reference line
                G.DrawLine(Pens.DarkGray, posX, CInt(RoofInnerHeight), posX + _lengthofFaces2and4 + 25, CInt(RoofInnerHeight))
                G.DrawLine(Pens.DarkGray, posX + _lengthofFaces2and4, CInt(RoofInnerHeight + _WallHeight), posX + _lengthofFaces2and4 + 25, CInt(RoofInnerHeight + _WallHeight))
                ' The grey arrow 20 units right spans only the wall band, from the roof's base
                ' line to the foot; its heads are outlined only.
                _pts13 = New PointF() {New PointF(posX + _lengthofFaces2and4 + 20, RoofInnerHeight + 1), New PointF(posX + _lengthofFaces2and4 + 15, RoofInnerHeight + 6), New PointF(posX + _lengthofFaces2and4 + 25, RoofInnerHeight + 6)}
                _pts14 = New PointF() {New PointF(posX + _lengthofFaces2and4 + 20, RoofInnerHeight + _WallHeight - 1), New PointF(posX + _lengthofFaces2and4 + 15, RoofInnerHeight + _WallHeight - 6), New PointF(posX + _lengthofFaces2and4 + 25, RoofInnerHeight + _WallHeight - 6)}
                G.DrawPolygon(Pens.DarkGray, _pts13)
                G.DrawPolygon(Pens.DarkGray, _pts14)
                G.DrawLine(Pens.DarkGray, posX + _lengthofFaces2and4 + 20, CSng(RoofInnerHeight + 6), posX + _lengthofFaces2and4 + 20, CInt(RoofInnerHeight + _WallHeight - 6))
            ' Gable roof: the rise is the tangent of _RoofPitch times half the frame width. With
            ' 30° and a width of 40 that is about 0.577 times 20, or 11.55, which the Rectangle
            ' below turns into a whole number.
            Case RoofTypes.DuoPitched
                Dim d1radians As Double = _RoofPitch * Math.PI / 180
                Dim D1_pitchheight As Double = Math.Tan(d1radians) * (_lengthofFaces2and4 / 2)
                For i = 0 To _NoOFframes - 1
                    If i = 0 Then
                        frames(i) = 0
                    Else
                        frames(i) = frames(i - 1) + _lengthofFaces2and4

                    End If
                    _p = New Rectangle(frames(i), D1_pitchheight, _lengthofFaces2and4, _WallHeight)
                    ' The triangle goes from the left wall top up to the ridge at mid-width, y 0,
                    ' and down to the right wall top; unlike the rectangle, it keeps the
                    ' fractional rise.
                    _pts13 = New PointF() {New PointF(frames(i), D1_pitchheight), New PointF(frames(i) + (_lengthofFaces2and4 / 2), 0), New PointF(frames(i) + _lengthofFaces2and4, D1_pitchheight)}
                    G.DrawRectangle(Pens.White, _p)
                    G.FillRectangle(Brushes.PowderBlue, _p)
                    G.DrawPolygon(Pens.PowderBlue, _pts13)
                    G.FillPolygon(Brushes.PowderBlue, _pts13)
                    posX = frames(i)
                Next
                ' Same dimension layout as Hipped, with the gable rise in place of the
                ' apex-minus-wall band.
                _pts3 = New PointF() {New PointF(posX + _lengthofFaces2and4 + 25, 0), New PointF(posX + _lengthofFaces2and4 + 20, 5), New PointF(posX + _lengthofFaces2and4 + 30, 5)}
                _pts4 = New PointF() {New PointF(posX + _lengthofFaces2and4 + 25, D1_pitchheight + _WallHeight), New PointF(posX + _lengthofFaces2and4 + 20, D1_pitchheight + _WallHeight - 5), New PointF(posX + _lengthofFaces2and4 + 30, D1_pitchheight + _WallHeight - 5)}
                G.DrawLine(Pens.DarkGray, posX + _lengthofFaces2and4 + 25, 5, posX + _lengthofFaces2and4 + 25, CSng(D1_pitchheight + _WallHeight - 5))
                _pts5 = New PointF() {New PointF(posX + _lengthofFaces2and4 + 10, D1_pitchheight + 2), New PointF(posX + _lengthofFaces2and4 + 5, D1_pitchheight + 6), New PointF(posX + _lengthofFaces2and4 + 15, D1_pitchheight + 6)}
                _pts6 = New PointF() {New PointF(posX + _lengthofFaces2and4 + 10, D1_pitchheight + _WallHeight - 1), New PointF(posX + _lengthofFaces2and4 + 5, D1_pitchheight + _WallHeight - 5), New PointF(posX + _lengthofFaces2and4 + 15, D1_pitchheight + _WallHeight - 5)}
                G.DrawLine(Pens.Red, posX + _lengthofFaces2and4 + 10, CSng(D1_pitchheight + 6.5), posX + _lengthofFaces2and4 + 10, CSng(D1_pitchheight + _WallHeight - 5.5))
                _pts7 = New PointF() {New PointF(posX + 1, D1_pitchheight + _WallHeight + 4.5), New PointF(posX + 6, D1_pitchheight + _WallHeight + 1), New PointF(posX + 6, D1_pitchheight + _WallHeight + 8)}
                _pts8 = New PointF() {New PointF(posX + _lengthofFaces2and4 - 1, D1_pitchheight + _WallHeight + 4.5), New PointF(posX + _lengthofFaces2and4 - 6, D1_pitchheight + _WallHeight + 1), New PointF(posX + _lengthofFaces2and4 - 6, D1_pitchheight + _WallHeight + 8)}
                G.DrawLine(Pens.DarkBlue, posX + 7, CSng(D1_pitchheight + _WallHeight + 5), posX + _lengthofFaces2and4 - 7, CSng(D1_pitchheight + _WallHeight + 5))
                Dim pos As PointF = New PointF((posX + _lengthofFaces2and4 / 2) - 5, D1_pitchheight + _WallHeight + 8)
                Dim pos1 As PointF = New PointF(posX + _lengthofFaces2and4 + 10, (D1_pitchheight + _WallHeight / 2) - 5)
                Dim pos2 As PointF = New PointF(posX + _lengthofFaces2and4 + 25, CSng((D1_pitchheight + _WallHeight) / 2) - 5)
                ' The top grey extension line starts at the ridge of the last gable.
                G.DrawLine(Pens.DarkGray, CInt(posX + _lengthofFaces2and4 / 2), 0, posX + _lengthofFaces2and4 + 30, 0)
                G.DrawLine(Pens.DarkGray, posX + _lengthofFaces2and4 + 19, CInt(D1_pitchheight + _WallHeight), posX + _lengthofFaces2and4 + 30, CInt(D1_pitchheight + _WallHeight))
                G.DrawLine(Pens.Red, posX + _lengthofFaces2and4, CInt(D1_pitchheight) + 1, posX + _lengthofFaces2and4 + 17, CInt(D1_pitchheight + 1))
                G.DrawLine(Pens.Red, posX + _lengthofFaces2and4, CInt(D1_pitchheight + _WallHeight), posX + _lengthofFaces2and4 + 17, CInt(D1_pitchheight + _WallHeight))
                G.DrawLine(Pens.DarkBlue, posX + _lengthofFaces2and4, CInt(D1_pitchheight) + _WallHeight, posX + _lengthofFaces2and4, CInt(D1_pitchheight) + _WallHeight + 10)
                G.DrawLine(Pens.DarkBlue, posX, CInt(D1_pitchheight) + _WallHeight, posX, CInt(D1_pitchheight) + _WallHeight + 10)
                Dim font As Font = New Font("Tahoma", 7, FontStyle.Regular, GraphicsUnit.Pixel)
                ' Here the red wall-band label shows _WallHeight, and the grey full-height label
                ' shows wall plus rise converted to Integer: 30 plus 11.55 gives 42.
                Dim sAdjacent As String = _WallHeight.ToString()
                Dim scerosheight As String = _lengthofFaces2and4.ToString()
                Dim R5 As Integer = _WallHeight + D1_pitchheight
                Dim sCerosroofpitchheight As String = R5.ToString()
                G.DrawString(sCerosroofpitchheight, font, Brushes.DarkGray, pos2)
                G.DrawString(scerosheight, font, Brushes.DarkBlue, pos)
                G.DrawString(sAdjacent, font, Brushes.Red, pos1)
                G.DrawPolygon(Pens.DarkGray, _pts3)
                G.DrawPolygon(Pens.DarkGray, _pts4)
                G.DrawPolygon(Pens.Red, _pts5)
                G.DrawPolygon(Pens.Red, _pts6)
                G.DrawPolygon(Pens.DarkBlue, _pts7)
                G.DrawPolygon(Pens.DarkBlue, _pts8)
                G.FillPolygon(Brushes.DarkGray, _pts3)
                G.FillPolygon(Brushes.DarkGray, _pts4)
                G.FillPolygon(Brushes.Red, _pts5)
                G.FillPolygon(Brushes.Red, _pts6)
                G.FillPolygon(Brushes.DarkBlue, _pts7)
                G.FillPolygon(Brushes.DarkBlue, _pts8)
        End Select
    End Sub

    ''' <summary>
    ''' Builds a new path from fields Draw left behind, so it covers the last frame only, not the
    ''' whole row; before any Draw, _p is a default Rectangle.
    ''' </summary>
    Public Overrides Function Path() As System.Drawing.Drawing2D.GraphicsPath
        Dim p As System.Drawing.Drawing2D.GraphicsPath = New System.Drawing.Drawing2D.GraphicsPath()
        ' DuoPitched and Mansard match no case here, so they get an empty path.
        Select Case _RoofType
            Case RoofTypes.Hipped
                ' _p holds the last frame from whichever branch ran last, so it is the Hipped wall
                ' rectangle only if RoofType has not changed since that Draw.
                p.AddRectangle(_p)
                ' Only the Mansard branch of Draw sets _pts.
                If _pts IsNot Nothing Then p.AddPolygon(_pts)
            Case RoofTypes.FlatWithCurvedEaves, RoofTypes.FlatWithSharpEaves, RoofTypes.FlatWithParapets, RoofTypes.FlatWithMansardEaves, RoofTypes.MonoPitched
                ' Uses the full-height rectangle from the flat branch when the last Draw had one
                ' of these roof types.
                p.AddRectangle(_p)
        End Select
        Return p
    End Function

#End Region

End Class
