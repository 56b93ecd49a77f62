''' <summary>
''' Draws a scaled, dimensioned roof plan of a rectangular building as a ShapeGraphic, with labels
''' and ticks that grow with the building. The constructor takes the building's sizes and bay
''' widths, then derives everything later drawing reads: a plan angle from Converttoplan, a scale
''' factor and Tahoma font sized from the longer side, measured label sizes, ascending and
''' descending running totals of the along-building bays, and the graphic's Size. Draw picks a
''' layout by roof type and draws the filled plan, the bay division lines, a ridge or hip outline,
''' and dimension lines with labels below and to the right. Only the hipped layout calls CheckBay
''' and CheckBay1, which snap its cross lines to the running totals. Draw also records the plan
''' rectangle that Path reuses.
''' </summary>
Public Class BayGraphic
    Inherits ShapeGraphic
    Dim _NumberOfBaysAlongthebuilding As Double
    Dim _AlongTheBuildingGeneralBaySize As Double
    ''' <summary>
    ''' Widths of the bays along the building, laid out in the x direction of the plan. Their
    ''' running sum places each bay line in Draw and fills the two cumulative arrays, so this array
    ''' must not be Nothing when the object is built.
    ''' </summary>
    Dim _AlongTheBuildingarray() As Single
    Dim _NumberOfBaysAcrossTheBuilding As Integer
    Dim _AcrossTheBuildingGeneralBaySize As Single
    ''' <summary>
    ''' Widths of the bays across the building, laid out in the y direction. Only the hipped branch
    ''' of Draw walks this array, summing its entries to place the cross lines and right-hand
    ''' labels.
    ''' </summary>
    Dim _AcrosstheBuildingarray() As Single
    ''' <summary>
    ''' Plan depth in drawing units: the height of the plan rectangle and the length of the
    ''' right-hand dimension line.
    ''' </summary>
    Dim _LengthOfFaces2and4 As Single
    ''' <summary>
    ''' Plan width: the width of the plan rectangle and the full span of the dimension line
    ''' underneath it.
    ''' </summary>
    Dim _LengthOfFaces1and3 As Single
    ''' <summary>
    ''' Draw subtracts the wall height from this to get the rise that it divides by the tangents of
    ''' the face 1 and face 3 pitches.
    ''' </summary>
    Dim _ApexHeight As Single
    Dim _roofPitch As Single
    Dim _wallheight As Single
    Dim _RoofType As Projects.BuildingDimensions.RoofTypes
    ''' <summary>
    ''' Pixel height of one digit in _f1, measured once in the constructor; bay labels are shifted
    ''' left of a bay's midpoint by half of it.
    ''' </summary>
    Dim _stringheightf1 As Integer
    Dim _stringwidthf1 As Integer
    Dim _AlongBayArray() As Double
    Dim _AcrossBayArray() As Double
    ''' <summary>
    ''' Angle in degrees from Converttoplan; Draw turns its tangent into the inset of the hipped
    ''' ridge ends from the end walls.
    ''' </summary>
    Dim _Planangle As Double
    ''' <summary>
    ''' Ascending running totals of the along-building bay widths, one entry per bay; bays 200, 200,
    ''' 200 give 200, 400, 600. CheckBay scans this array, and the constructor's ReDim replaces the
    ''' initial one-slot size.
    ''' </summary>
    Dim _Accumulativetotal(0) As Single
    ''' <summary>
    ''' The same running totals in reverse order (600, 400, 200 in that example), so CheckBay1's
    ''' first match is the largest total within its limit.
    ''' </summary>
    Dim _Accumulativetotal2(0) As Single
    Dim _RoofPitchFace1 As Double
    Dim _RoofPitchFace3 As Double
    Dim _hippedRoofPitch As Double
    ''' <summary>
    ''' Half of _scalingFactor, stored as an Integer and held at 1 or more; it sets the inner
    ''' corners of the arrow triangles.
    ''' </summary>
    Dim _scalingfactor1 As Integer


    Dim _RoofOpp As Double
    Dim roofplanangle_degrees As Double
    ''' <summary>
    ''' Captures all the sizes, then derives everything Draw reads: the plan angle, the
    ''' scale-dependent font and its measured text size, the cumulative bay positions and the
    ''' control size.
    ''' </summary>
    Public Sub New(ByVal NumberOfBaysAlongTheBuilding As Integer, ByVal AcrossthebuildingGeneralBaySize As Integer, ByVal Acrossthebuildingarray() As Single, ByVal NoOfBaysAcrossTheBuilding As Integer, ByVal AlongTheBuildingGeneralBaySize As Single, ByVal AlongtheBuildingarray() As Single, ByVal LengthOfFaces1and3 As Single, ByVal LengthOfFaces2and4 As Single, ByVal RoofPitch As Single, _
    ByVal RoofPitchFace1 As Single, ByVal RoofPitchFace3 As Single, ByVal wallheight As Single, ByVal apexheight As Single, ByVal RoofType As Toolkit5.Projects.BuildingDimensions.RoofTypes, ByVal HippedRoofPitch As Single)
        _NumberOfBaysAlongthebuilding = NumberOfBaysAlongTheBuilding
        _AlongTheBuildingGeneralBaySize = AlongTheBuildingGeneralBaySize
        _AlongTheBuildingarray = AlongtheBuildingarray

        _NumberOfBaysAcrossTheBuilding = NoOfBaysAcrossTheBuilding
        _AcrossTheBuildingGeneralBaySize = AcrossthebuildingGeneralBaySize
        _AcrosstheBuildingarray = Acrossthebuildingarray

        _LengthOfFaces2and4 = LengthOfFaces2and4
        _LengthOfFaces1and3 = LengthOfFaces1and3

        _ApexHeight = apexheight
        _wallheight = wallheight
        _roofPitch = RoofPitch
        _RoofType = RoofType

        _RoofPitchFace1 = RoofPitchFace1
        _RoofPitchFace3 = RoofPitchFace3
        _hippedRoofPitch = HippedRoofPitch


        ' This call must follow the assignments above, because Converttoplan reads
        ' _hippedRoofPitch and _LengthOfFaces2and4.
        _Planangle = Converttoplan()

        ' *******create a temporary bitmap that will allow access the Graphics class ***********
        ' *******so that we can measure the length of the string before we draw it    ***********
        Dim bmp As New Bitmap(256, 256, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim g As Graphics = Graphics.FromImage(bmp)
        ' here we calculate the length of the string for a given font
        'this is under the Scaling factor part where the length and height of the building is divided with the scalingfactor
        ' *************************** SCALING FACTOR   *******************************************
        'this is the scaling factor 50 from the design area(length/width-->500/10)
        If _LengthOfFaces2and4 > _LengthOfFaces1and3 Then
            ' The scale is the longer plan side divided by 50, so a 1000 by 600 plan gives 20. It
            ' sets the font pixel size, the margin above the plan, the tick sizes and the width of
            ' the dimension strips.
            _scalingFactor = _LengthOfFaces2and4 / 50
        Else
            _scalingFactor = _LengthOfFaces1and3 / 50
        End If
        If _scalingFactor <= 1 Then
            ' A building whose longest side is 50 or less keeps a factor of 1, so the font and
            ' pens never shrink below one pixel.
            _scalingFactor = 1
        End If
        ' Assigning a Single to the Integer field rounds it, with halves going to the even number:
        ' 20 gives 10, 5 gives 2 and 3 gives 2.
        _scalingfactor1 = _scalingFactor / 2
        If _scalingfactor1 <= 1 Then
            _scalingfactor1 = 1
        End If
        ' ***************************************************************************************
        ' *************************** FONT DETAILS   ********************************************
        _f1 = New Font("Tahoma", _scalingFactor, FontStyle.Regular, _
            GraphicsUnit.Pixel) ' define the font to use
        ''   END OF FONT DETAILS
        '**************************************************************************************
        '************* GET LENGTH AND HEIGHT of SAMPLE FONT TO USE AS COMPARISON ***********
        _stringheightf1 = g.MeasureString("1", _f1).Height
        ' Both measurements are rounded to Integer. The width of eight zeros is reserved as label
        ' room when the control is sized.
        _stringwidthf1 = g.MeasureString("00000000", _f1).Width
        ' The scratch bitmap and its Graphics exist only for measuring, so both are released
        ' before the constructor goes on.
        g.Dispose()
        bmp.Dispose()
        '**************************************************************************************
        Dim half As Integer = _scalingFactor / 2
        Dim count As Single = 0
        ' ReDim gives both total arrays one slot per along bay. With an empty bay array they
        ' become zero-length and the loop below does nothing; with a Nothing array the Length call
        ' throws.
        ReDim _Accumulativetotal(_AlongTheBuildingarray.Length - 1)
        ReDim _Accumulativetotal2(_AlongTheBuildingarray.Length - 1)

        ' Bays 200, 300, 100 give totals 200, 500, 600 in both arrays before the reverse.
        For i As Integer = 0 To _AlongTheBuildingarray.Length - 1
            count += _AlongTheBuildingarray(i)
            _Accumulativetotal(i) = count
            _Accumulativetotal2(i) = count
        Next
        ' Only the second copy is reversed, which gives CheckBay1 a descending list.
        Array.Reverse(_Accumulativetotal2)
        '******************************* AREA FUNCTION ************************************
        Dim p As New System.Drawing.Size(Math.Round((_LengthOfFaces1and3) + (_stringwidthf1) + (_scalingFactor / 5), 0) _
         , CInt(Math.Round((_LengthOfFaces2and4) + (_stringwidthf1) + (_scalingFactor), 0)) + 1000)
        ' The width leaves room for the plan plus one label and a fifth of the scale; the height
        ' adds label room, one scale unit and a fixed 1000. For a 600 by 1000 plan at scale 20
        ' with labels 80 wide, the size is 684 wide by 2100 high.
        Me.Size = p
    End Sub
    ''' <summary>
    ''' Takes half the face 2/4 length as a run, builds a rise from it using the hipped pitch, then
    ''' divides the rise back by the same tangent, so the ratio passed to Atan is run over run. Any
    ''' pitch with a finite nonzero tangent therefore gives 45 degrees: pitch 30 and length 1000
    ''' give a rise of 288.7, which divides back to 500, and 500/500 = 1. A pitch or length of 0
    ''' produces 0/0, so the result is NaN. The value is also stored in roofplanangle_degrees.
    ''' </summary>
    Function Converttoplan() As Double
        Dim radians As Double
        Dim number As Double
        radians = _hippedRoofPitch * (Math.PI / 180)
        number = (Math.Tan(radians)) * (_LengthOfFaces2and4 / 2.0F)
        Dim number2 As Double
        number2 = number / (Math.Tan(radians))
        Dim num3 As Double
        num3 = number2 / (_LengthOfFaces2and4 / 2.0F)
        Dim num4 As Double
        num4 = Math.Atan(num3)
        roofplanangle_degrees = (num4) * (180 / Math.PI)
        Return roofplanangle_degrees
    End Function
    ''' <summary>
    ''' Pixel-unit font sized by _scalingFactor, created once in the constructor and shared by every
    ''' Draw call.
    ''' </summary>
    Dim _f1 As Font
    ''' <summary>
    ''' Plan rectangle from the latest Draw; Path reads it.
    ''' </summary>
    Dim _p As Rectangle
    Dim _p2 As Rectangle
    Dim _p3 As Rectangle
    Dim _pts() As PointF
    Dim _pts1() As PointF
    Dim _pts2() As PointF
    Dim _pts3() As PointF
    Dim _pts4() As PointF
    Dim _pts5() As PointF
    Dim _pts6() As PointF
    Dim _pts7() As PointF
    Dim _pts8() As PointF
    Dim _pts9() As PointF
    Dim _pts10() As PointF
    Dim _pts11() As PointF
    Dim _pts12() As PointF
    Dim _pts13() As PointF
    Dim _pts14() As PointF
    Dim _pts15() As PointF
    Dim _pts16() As PointF
    ''' <summary>
    ''' The longer plan side over 50, at least 1; it is set in the constructor.
    ''' </summary>
    Dim _scalingFactor As Single
    ''' <summary>
    ''' Renders the plan for the current roof type onto the caller's Graphics, which it does not
    ''' dispose. The plan rectangle sits at x 0 and is pushed down by one scale unit. A dimension
    ''' strip lies below the plan between depth + scale and depth + 2 scale, and a second strip runs
    ''' down the right side beyond the width. Roof types not listed in the Select draw nothing.
    ''' </summary>
    Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics)
        Dim radians As Double = _RoofPitchFace1 * Math.PI / 180.0F
        Dim radians2 As Double = _RoofPitchFace3 * Math.PI / 180.0F
        Dim distancefromapextoface1 As Single
        Dim distancefromapextoface3 As Single
        Dim sloping_height As Double
        ' This is the vertical rise from wall top to apex. Dividing it by the tangent of each
        ' face's pitch gives that face's horizontal run, so a rise of 3 at 45 degrees gives 3. A
        ' pitch of 0 divides by a zero tangent and yields infinity. Only the mono-pitched branch
        ' uses the face 1 run.
        sloping_height = _ApexHeight - _wallheight
        distancefromapextoface1 = sloping_height / (Math.Tan(radians))
        distancefromapextoface3 = (sloping_height) / (Math.Tan(radians2))

        Dim radians5 As Double = _Planangle * Math.PI / 180.0F
        ' Horizontal inset of each hip apex from the end walls: the tangent of the plan angle
        ' times half the depth. At 45 degrees it is half the depth, about 500 for a depth of 1000.
        Dim middle As Single = (Math.Tan(radians5)) * _LengthOfFaces2and4 / 2

        Dim f1pen As New Pen(Color.DarkBlue)
        ' Dimension lines and ticks use a pen a fifth of the scale wide; the thin pen draws the
        ' roof and bay lines.
        Dim rooflnepen As New Pen(Color.DarkBlue, _scalingFactor / 5)
        ' NoWrap keeps a bay label on one line even when it is wider than its bay.
        Dim nowrapFormat As New System.Drawing.StringFormat(System.Drawing.StringFormatFlags.NoWrap)
        '************************************************************************************

        Select Case _RoofType
            Case Toolkit5.Projects.BuildingDimensions.RoofTypes.MonoPitched
                ' Rectangle takes Integers, so the Single sizes and offset are rounded here, while
                ' the line drawing below uses the unrounded values.
                _p = New Rectangle(0, _scalingFactor, _LengthOfFaces1and3 _
                , _LengthOfFaces2and4)
                g.DrawRectangle(Pens.PowderBlue, _p)
                g.FillRectangle(Brushes.PowderBlue, _p)
                ' Extension line at the plan's right end, spanning the bottom dimension strip.
                g.DrawLine(rooflnepen, _LengthOfFaces1and3, _LengthOfFaces2and4 + _scalingFactor, _LengthOfFaces1and3, _LengthOfFaces2and4 + _scalingFactor * 2)

                Dim count1 As Single = 0

                ' *****************************BEGIN ALONG BUILDING dimensions ****************************
                If _AlongTheBuildingarray.Length <> 0 Then
                    For ii As Integer = 0 To _AlongTheBuildingarray.Length - 1
                        ' With a single bay, the bottom dimension line and its right-end tick span
                        ' the whole width; the per-bay segment below draws the same span again.
                        If (_AlongTheBuildingarray.Length) = 1 Then
                            g.DrawLine(rooflnepen, 0, _LengthOfFaces2and4 + _scalingFactor * 2, _LengthOfFaces1and3, _LengthOfFaces2and4 + _scalingFactor * 2)
                            g.DrawLine(rooflnepen, _LengthOfFaces1and3 - _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor * 2 - _scalingFactor / 3, _LengthOfFaces1and3 + _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor * 2 + _scalingFactor / 3)

                        End If
                        Dim stringalongbuilding As String


                        stringalongbuilding = _AlongTheBuildingarray(ii).ToString
                        Dim count8 As Single
                        count8 = count1
                        ' Mono-pitched ridge line, raised from the bottom edge by face 1's
                        ' horizontal run. Its y does not depend on the bay, so it is redrawn
                        ' identically on each pass.
                        g.DrawLine(f1pen, 0, _LengthOfFaces2and4 + _scalingFactor - distancefromapextoface1, _LengthOfFaces1and3, _LengthOfFaces2and4 + _scalingFactor - distancefromapextoface1)
                        ReDim _pts1(2)
                        _pts1(0) = New PointF(count1, _LengthOfFaces2and4 + _scalingFactor)
                        _pts1(1) = New PointF(count1 + _scalingFactor, _LengthOfFaces2and4 + _scalingfactor1)
                        _pts1(2) = New PointF(count1 + _scalingFactor, _LengthOfFaces2and4 + _scalingFactor * 2 - _scalingfactor1)
                        ' count8 keeps where this bay starts and count1 now holds where it ends;
                        ' bays 200 and 300 give spans of 0 to 200, then 200 to 500.
                        count1 += _AlongTheBuildingarray(ii)
                        ReDim _pts2(2)
                        _pts2(0) = New PointF(count1, _LengthOfFaces2and4 + _scalingFactor)
                        _pts2(1) = New PointF(count1 - _scalingFactor, _LengthOfFaces2and4 + _scalingfactor1)
                        _pts2(2) = New PointF(count1 - _scalingFactor, _LengthOfFaces2and4 + _scalingFactor * 2 - _scalingfactor1)

                        Dim stringalongbuilding5 As PointF
                        ' The x offset uses half the digit height rather than the label's width,
                        ' so a label of several digits starts a little left of the bay's middle.
                        stringalongbuilding5 = New PointF((count8 + count1) / 2 - CInt(_stringheightf1 / 2), _LengthOfFaces2and4 + _scalingFactor * 2) 'using this point as a reference to center the string
                        Dim stringacrosbuilding As PointF
                        stringacrosbuilding = New PointF(_LengthOfFaces1and3 + _scalingFactor + _scalingFactor / 5, _LengthOfFaces2and4 / 2)
                        Dim stringacrosbuilding1 As String
                        stringacrosbuilding1 = _LengthOfFaces2and4.ToString
                        ' Bay division line at the bay's far end, spanning the full depth of the
                        ' plan.
                        g.DrawLine(f1pen, 0 + count1, _scalingFactor, 0 + count1, _LengthOfFaces2and4 + _scalingFactor)
                        g.DrawString(stringalongbuilding, _f1, Brushes.DarkBlue, stringalongbuilding5, _
                                            nowrapFormat)
                        g.DrawString(stringacrosbuilding1, _f1, Brushes.DarkBlue, stringacrosbuilding)

                        ' Start-of-bay tick: a short upright and a diagonal slash reaching a third
                        ' of the scale either side of the strip's lower edge, followed by the
                        ' segment to the bay's end.
                        g.DrawLine(rooflnepen, count8, _LengthOfFaces2and4 + _scalingFactor, count8, _LengthOfFaces2and4 + _scalingFactor * 2)
                        g.DrawLine(rooflnepen, count8 - _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor * 2 - _scalingFactor / 3, count8 + _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor * 2 + _scalingFactor / 3)
                        g.DrawLine(rooflnepen, count8, _LengthOfFaces2and4 + _scalingFactor * 2, count1, _LengthOfFaces2and4 + _scalingFactor * 2)

                        ' Right-hand overall depth dimension, made of a vertical line, extension
                        ' lines at top and bottom, and diagonal ticks. It does not depend on the
                        ' bay, so it is repeated on each pass.
                        g.DrawLine(rooflnepen, _LengthOfFaces1and3 + _scalingFactor, _scalingFactor, _LengthOfFaces1and3 + _scalingFactor, _LengthOfFaces2and4 + _scalingFactor)
                        g.DrawLine(rooflnepen, _LengthOfFaces1and3, _scalingFactor, _LengthOfFaces1and3 + _scalingFactor * 2, _scalingFactor)
                        g.DrawLine(rooflnepen, _LengthOfFaces1and3, _LengthOfFaces2and4 + _scalingFactor, _LengthOfFaces1and3 + _scalingFactor * 2, _LengthOfFaces2and4 + _scalingFactor)
                        g.DrawLine(rooflnepen, _LengthOfFaces1and3 + _scalingFactor - _scalingFactor / 3, _scalingFactor - _scalingFactor / 3, _LengthOfFaces1and3 + _scalingFactor + _scalingFactor / 3, _scalingFactor + _scalingFactor / 3)
                        g.DrawLine(rooflnepen, _LengthOfFaces1and3 + _scalingFactor - _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor - _scalingFactor / 3, _LengthOfFaces1and3 + _scalingFactor + _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor + _scalingFactor / 3)

                    Next
                    ' After the loop, count1 equals the sum of all bays, so these lines close the
                    ' last bay with its tick.
                    g.DrawLine(rooflnepen, count1, _LengthOfFaces2and4 + _scalingFactor, count1, _LengthOfFaces2and4 + _scalingFactor * 2)
                    g.DrawLine(rooflnepen, count1 - _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor * 2 - _scalingFactor / 3, count1 + _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor * 2 + _scalingFactor / 3)
                End If

            ' Same layout as mono-pitched, except that the ridge sits at mid-depth instead of
            ' being derived from the face pitches.
            Case Toolkit5.Projects.BuildingDimensions.RoofTypes.DuoPitched
                _p = New Rectangle(0, _scalingFactor, _LengthOfFaces1and3 _
                , _LengthOfFaces2and4)
                g.DrawRectangle(Pens.PowderBlue, _p)
                g.FillRectangle(Brushes.PowderBlue, _p)
                g.DrawLine(rooflnepen, _LengthOfFaces1and3, _LengthOfFaces2and4 + _scalingFactor, _LengthOfFaces1and3, _LengthOfFaces2and4 + _scalingFactor * 2)

                Dim count1 As Single = 0

                ' *****************************BEGIN ALONG BUILDING dimensions ****************************
                If _AlongTheBuildingarray.Length <> 0 Then
                    For ire As Integer = 0 To _AlongTheBuildingarray.Length - 1
                        Dim stringalongbuilding As String
                        stringalongbuilding = _AlongTheBuildingarray(ire).ToString
                        Dim count8 As Single
                        count8 = count1
                        count1 += _AlongTheBuildingarray(ire)
                        If (_AlongTheBuildingarray.Length) = 1 Then
                            g.DrawLine(rooflnepen, 0, _LengthOfFaces2and4 + _scalingFactor * 2, _LengthOfFaces1and3, _LengthOfFaces2and4 + _scalingFactor * 2)
                            g.DrawLine(rooflnepen, _LengthOfFaces1and3 - _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor * 2 - _scalingFactor / 3, _LengthOfFaces1and3 + _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor * 2 + _scalingFactor / 3)
                        End If
                        ' Ridge at half the depth, y = scale + depth/2, which is 20 + 500 = 520
                        ' for a depth of 1000 at scale 20.
                        g.DrawLine(f1pen, 0, _LengthOfFaces2and4 + _scalingFactor - (_LengthOfFaces2and4 / 2), _LengthOfFaces1and3, _LengthOfFaces2and4 + _scalingFactor - (_LengthOfFaces2and4 / 2))

                        Dim stringalongbuilding5 As PointF
                        stringalongbuilding5 = New PointF((count8 + count1) / 2 - CInt(_stringheightf1 / 2), _LengthOfFaces2and4 + _scalingFactor * 2) 'using this point as a reference to center the string
                        Dim stringacrosbuilding As PointF
                        stringacrosbuilding = New PointF(_LengthOfFaces1and3 + _scalingFactor, _LengthOfFaces2and4 / 2)
                        Dim stringacrosbuilding1 As String
                        stringacrosbuilding1 = _LengthOfFaces2and4.ToString
                        g.DrawLine(f1pen, 0 + count1, _scalingFactor, 0 + count1, _LengthOfFaces2and4)
                        g.DrawString(stringacrosbuilding1, _f1, Brushes.DarkBlue, stringacrosbuilding)
                        g.DrawLine(f1pen, 0 + count1, _scalingFactor, 0 + count1, _LengthOfFaces2and4 + _scalingFactor)
                        g.DrawString(stringalongbuilding, _f1, Brushes.DarkBlue, stringalongbuilding5, _
                                            nowrapFormat)
                        g.DrawString(stringacrosbuilding1, _f1, Brushes.DarkBlue, stringacrosbuilding)

                        g.DrawLine(rooflnepen, count8, _LengthOfFaces2and4 + _scalingFactor, count8, _LengthOfFaces2and4 + _scalingFactor * 2)
                        g.DrawLine(rooflnepen, count8 - _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor * 2 - _scalingFactor / 3, count8 + _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor * 2 + _scalingFactor / 3)
                        g.DrawLine(rooflnepen, count8, _LengthOfFaces2and4 + _scalingFactor * 2, count1, _LengthOfFaces2and4 + _scalingFactor * 2)

                        g.DrawLine(rooflnepen, _LengthOfFaces1and3 + _scalingFactor, _scalingFactor, _LengthOfFaces1and3 + _scalingFactor, _LengthOfFaces2and4 + _scalingFactor)
                        g.DrawLine(rooflnepen, _LengthOfFaces1and3, _scalingFactor, _LengthOfFaces1and3 + _scalingFactor * 2, _scalingFactor)
                        g.DrawLine(rooflnepen, _LengthOfFaces1and3, _LengthOfFaces2and4 + _scalingFactor, _LengthOfFaces1and3 + _scalingFactor * 2, _LengthOfFaces2and4 + _scalingFactor)
                        g.DrawLine(rooflnepen, _LengthOfFaces1and3 + _scalingFactor - _scalingFactor / 3, _scalingFactor - _scalingFactor / 3, _LengthOfFaces1and3 + _scalingFactor + _scalingFactor / 3, _scalingFactor + _scalingFactor / 3)
                        g.DrawLine(rooflnepen, _LengthOfFaces1and3 + _scalingFactor - _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor - _scalingFactor / 3, _LengthOfFaces1and3 + _scalingFactor + _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor + _scalingFactor / 3)

                    Next
                    g.DrawLine(rooflnepen, count1, _LengthOfFaces2and4 + _scalingFactor, count1, _LengthOfFaces2and4 + _scalingFactor * 2)
                    g.DrawLine(rooflnepen, count1 - _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor * 2 - _scalingFactor / 3, count1 + _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor * 2 + _scalingFactor / 3)
                End If

            ' Mansard and flat variants get the plan, bay lines and dimensions, with no ridge
            ' line.
            Case Toolkit5.Projects.BuildingDimensions.RoofTypes.Mansard, Toolkit5.Projects.BuildingDimensions.RoofTypes.FlatWithCurvedEaves, Toolkit5.Projects.BuildingDimensions.RoofTypes.FlatWithMansardEaves, _
                Toolkit5.Projects.BuildingDimensions.RoofTypes.FlatWithParapets, Toolkit5.Projects.BuildingDimensions.RoofTypes.FlatWithSharpEaves
                _p = New Rectangle(0, _scalingFactor, _LengthOfFaces1and3 _
                 , _LengthOfFaces2and4)
                g.DrawRectangle(Pens.PowderBlue, _p)
                g.FillRectangle(Brushes.PowderBlue, _p)
                g.DrawLine(rooflnepen, _LengthOfFaces1and3, _LengthOfFaces2and4 + _scalingFactor, _LengthOfFaces1and3, _LengthOfFaces2and4 + _scalingFactor * 2)

                Dim count1 As Single = 0

                ' *****************************BEGIN ALONG BUILDING dimensions ****************************
                If _AlongTheBuildingarray.Length <> 0 Then
                    For i = 0 To _AlongTheBuildingarray.Length - 1
                        Dim stringalongbuilding As String
                        stringalongbuilding = _AlongTheBuildingarray(i).ToString
                        Dim count8 As Single
                        count8 = count1
                        count1 += _AlongTheBuildingarray(i)
                        If (_AlongTheBuildingarray.Length) = 1 Then
                            g.DrawLine(rooflnepen, 0, _LengthOfFaces2and4 + _scalingFactor * 2, _LengthOfFaces1and3, _LengthOfFaces2and4 + _scalingFactor * 2)
                            g.DrawLine(rooflnepen, _LengthOfFaces1and3 - _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor * 2 - _scalingFactor / 3, _LengthOfFaces1and3 + _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor * 2 + _scalingFactor / 3)
                        End If
                        Dim stringalongbuilding5 As PointF
                        stringalongbuilding5 = New PointF((count8 + count1) / 2 - CInt(_stringheightf1 / 2), _LengthOfFaces2and4 + _scalingFactor * 2) 'using this point as a reference to center the string
                        Dim stringacrosbuilding As PointF
                        stringacrosbuilding = New PointF(_LengthOfFaces1and3 + _scalingFactor, _LengthOfFaces2and4 / 2)
                        Dim stringacrosbuilding1 As String
                        stringacrosbuilding1 = _LengthOfFaces2and4.ToString
                        g.DrawLine(f1pen, 0 + count1, _scalingFactor, 0 + count1, _LengthOfFaces2and4)
                        g.DrawString(stringacrosbuilding1, _f1, Brushes.DarkBlue, stringacrosbuilding)

                        g.DrawLine(f1pen, 0 + count1, _scalingFactor, 0 + count1, _LengthOfFaces2and4 + _scalingFactor)
                        g.DrawString(stringalongbuilding, _f1, Brushes.DarkBlue, stringalongbuilding5, _
                                            nowrapFormat)

                        g.DrawLine(rooflnepen, count8, _LengthOfFaces2and4 + _scalingFactor, count8, _LengthOfFaces2and4 + _scalingFactor * 2)
                        g.DrawLine(rooflnepen, count8 - _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor * 2 - _scalingFactor / 3, count8 + _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor * 2 + _scalingFactor / 3)
                        g.DrawLine(rooflnepen, count8, _LengthOfFaces2and4 + _scalingFactor * 2, count1, _LengthOfFaces2and4 + _scalingFactor * 2)

                        g.DrawLine(rooflnepen, _LengthOfFaces1and3 + _scalingFactor, _scalingFactor, _LengthOfFaces1and3 + _scalingFactor, _LengthOfFaces2and4 + _scalingFactor)
                        g.DrawLine(rooflnepen, _LengthOfFaces1and3, _scalingFactor, _LengthOfFaces1and3 + _scalingFactor * 2, _scalingFactor)
                        g.DrawLine(rooflnepen, _LengthOfFaces1and3, _LengthOfFaces2and4 + _scalingFactor, _LengthOfFaces1and3 + _scalingFactor * 2, _LengthOfFaces2and4 + _scalingFactor)
                        g.DrawLine(rooflnepen, _LengthOfFaces1and3 + _scalingFactor - _scalingFactor / 3, _scalingFactor - _scalingFactor / 3, _LengthOfFaces1and3 + _scalingFactor + _scalingFactor / 3, _scalingFactor + _scalingFactor / 3)
                        g.DrawLine(rooflnepen, _LengthOfFaces1and3 + _scalingFactor - _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor - _scalingFactor / 3, _LengthOfFaces1and3 + _scalingFactor + _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor + _scalingFactor / 3)
                    Next
                    g.DrawLine(rooflnepen, count1, _LengthOfFaces2and4 + _scalingFactor, count1, _LengthOfFaces2and4 + _scalingFactor * 2)
                    g.DrawLine(rooflnepen, count1 - _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor * 2 - _scalingFactor / 3, count1 + _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor * 2 + _scalingFactor / 3)
                End If

            ' Hipped order: bay lines and bottom dimensions first, then the hip and ridge outline,
            ' then the right-side dimensions and the cross lines that run from each end wall to a
            ' bay line.
            Case Toolkit5.Projects.BuildingDimensions.RoofTypes.Hipped
                _p = New Rectangle(0, _scalingFactor, _LengthOfFaces1and3 _
                , _LengthOfFaces2and4)
                g.DrawRectangle(Pens.PowderBlue, _p)
                g.FillRectangle(Brushes.PowderBlue, _p)
                g.DrawLine(rooflnepen, _LengthOfFaces1and3, _LengthOfFaces2and4 + _scalingFactor, _LengthOfFaces1and3, _LengthOfFaces2and4 + _scalingFactor * 2)

                Dim count1 As Single = 0

                ' *****************************BEGIN ALONG BUILDING dimensions ****************************
                If _AlongTheBuildingarray.Length <> 0 Then
                    For i = 0 To _AlongTheBuildingarray.Length - 1
                        Dim stringalongbuilding As String
                        stringalongbuilding = _AlongTheBuildingarray(i).ToString

                        Dim count8 As Single
                        count8 = count1
                        ReDim _pts3(2)
                        _pts3(0) = New PointF(count1, _LengthOfFaces2and4 + _scalingFactor)
                        _pts3(1) = New PointF(count1 + _scalingFactor, _LengthOfFaces2and4 + (_scalingfactor1))
                        _pts3(2) = New PointF(count1 + _scalingFactor, _LengthOfFaces2and4 + _scalingFactor * 2 - (_scalingfactor1))
                        count1 += _AlongTheBuildingarray(i)
                        ' Full-width bottom dimension line, drawn on every pass whatever the bay
                        ' count.
                        g.DrawLine(rooflnepen, 0, _LengthOfFaces2and4 + _scalingFactor * 2, _LengthOfFaces1and3, _LengthOfFaces2and4 + _scalingFactor * 2)
                        g.DrawLine(rooflnepen, _LengthOfFaces1and3 - _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor * 2 - _scalingFactor / 3, _LengthOfFaces1and3 + _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor * 2 + _scalingFactor / 3)

                        g.DrawLine(rooflnepen, count8, _LengthOfFaces2and4 + _scalingFactor, count8, _LengthOfFaces2and4 + _scalingFactor * 2)
                        g.DrawLine(rooflnepen, count8 - _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor * 2 - _scalingFactor / 3, count8 + _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor * 2 + _scalingFactor / 3)
                        g.DrawLine(rooflnepen, count8, _LengthOfFaces2and4 + _scalingFactor * 2, count1, _LengthOfFaces2and4 + _scalingFactor * 2)
                        Dim stringalongbuilding5 As PointF
                        ' Hipped labels move left by a whole scale unit instead of by half the
                        ' digit height.
                        stringalongbuilding5 = New PointF((count8 + count1) / 2 - (_scalingFactor), _LengthOfFaces2and4 + _scalingFactor * 2) 'using this point as a reference to center the string
                        g.DrawLine(f1pen, 0 + count1, _scalingFactor, 0 + count1, _LengthOfFaces2and4 + _scalingFactor)
                        g.DrawString(stringalongbuilding, _f1, Brushes.DarkBlue, stringalongbuilding5, _
                                            nowrapFormat)

                    Next
                    Dim sloping_height1, num33, num11, outputangle, outputangle2 As Double

                    ' This repeats Converttoplan's arithmetic in radians: the rise is divided back
                    ' by its own tangent, so num11 is 1, outputangle is pi/4 for a finite nonzero
                    ' tangent, and Tan(outputangle) is about 1.
                    sloping_height1 = Math.Tan(radians5) * _LengthOfFaces2and4 / 2
                    num33 = sloping_height1 / Math.Tan(radians5)
                    num11 = num33 / (_LengthOfFaces2and4 / 2)
                    outputangle = Math.Atan(num11)
                    outputangle2 = outputangle * 180 / Math.PI

                    ' Closing tick and upright at the last bay's end, since count1 is now the
                    ' total of all bays.
                    g.DrawLine(rooflnepen, count1 - _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor * 2 - _scalingFactor / 3, count1 + _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor * 2 + _scalingFactor / 3)
                    g.DrawLine(rooflnepen, count1, _LengthOfFaces2and4 + _scalingFactor, count1, _LengthOfFaces2and4 + _scalingFactor * 2)


                    '*********************MONO PITCH FACE 1**** MIDDLE TRIANGLE*****************************
                    ReDim _pts4(2)
                    ' Left hip triangle: both left corners meet at the point that lies middle in
                    ' from the wall at mid-depth. _pts5 mirrors it from the right wall, and the
                    ' line between the two apexes is the ridge.
                    _pts4(0) = New PointF(0, 0 + _scalingFactor)
                    _pts4(1) = New PointF(middle, _LengthOfFaces2and4 / 2 + _scalingFactor)
                    _pts4(2) = New PointF(0, _LengthOfFaces2and4 + _scalingFactor)
                    g.DrawPolygon(f1pen, _pts4)
                    ReDim _pts5(2)
                    _pts5(0) = New PointF(_LengthOfFaces1and3, _scalingFactor)
                    _pts5(1) = New PointF(_LengthOfFaces1and3 - middle, _LengthOfFaces2and4 / 2 + _scalingFactor)
                    _pts5(2) = New PointF(_LengthOfFaces1and3, _LengthOfFaces2and4 + _scalingFactor)
                    g.DrawPolygon(f1pen, _pts5)
                    g.DrawLine(f1pen, middle, _LengthOfFaces2and4 / 2 + _scalingFactor, _LengthOfFaces1and3 - middle, _LengthOfFaces2and4 / 2 + _scalingFactor)

                    g.DrawLine(rooflnepen, _LengthOfFaces1and3 + _scalingFactor, _scalingFactor, _LengthOfFaces1and3 + _scalingFactor, _LengthOfFaces2and4 + _scalingFactor)
                    g.DrawLine(rooflnepen, _LengthOfFaces1and3, _scalingFactor, _LengthOfFaces1and3 + _scalingFactor * 2, _scalingFactor)
                    g.DrawLine(rooflnepen, _LengthOfFaces1and3, _LengthOfFaces2and4 + _scalingFactor, _LengthOfFaces1and3 + _scalingFactor * 2, _LengthOfFaces2and4 + _scalingFactor)
                    g.DrawLine(rooflnepen, _LengthOfFaces1and3 + _scalingFactor - _scalingFactor / 3, _scalingFactor - _scalingFactor / 3, _LengthOfFaces1and3 + _scalingFactor + _scalingFactor / 3, _scalingFactor + _scalingFactor / 3)
                    g.DrawLine(rooflnepen, _LengthOfFaces1and3 + _scalingFactor - _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor - _scalingFactor / 3, _LengthOfFaces1and3 + _scalingFactor + _scalingFactor / 3, _LengthOfFaces2and4 + _scalingFactor + _scalingFactor / 3)

                    ' *****************************BEGIN ACROSS BUILDING dimensions ******************************
                    Dim count11 As Single = 0
                    ' Any exception here, including one from a Nothing across array, shows its
                    ' message in a box and stops the remaining steps; lines already drawn stay
                    ' drawn.
                    Try
                        For ri As Integer = 0 To _AcrosstheBuildingarray.Length - 1

                            Dim heeheight As Double
                            Dim count8 As Single
                            count8 = count11
                            count11 += _AcrosstheBuildingarray(ri)

                            ' Finds how far the hip line lies from the end wall at depth count11.
                            ' With Tan(outputangle) about 1, this is count11 in the upper half,
                            ' and past mid-depth it folds back to 2*middle - count11. For depth
                            ' 1000, middle 500 and count11 700: 700, then 700 - 500 = 200, then
                            ' 500 - 200 = 300.
                            If (count11) > (_LengthOfFaces2and4 / 2) Then
                                heeheight = (Math.Tan(outputangle)) * count11

                                Dim middlebays As Double
                                middlebays = heeheight - middle
                                heeheight = middle - middlebays
                            Else
                                heeheight = (Math.Tan(outputangle) * count11)
                            End If

                            Dim secondheeheight As Double
                            ' Both results snap that offset to a bay line. CheckBay gives the
                            ' first cumulative position at or beyond it, measured from the left;
                            ' CheckBay1 gives the largest position not above the width minus it.
                            ' Bays 200, 200, 200 on width 600 with an offset of 300 give 400 and
                            ' 200.
                            secondheeheight = CheckBay1(count11, heeheight, ri)
                            heeheight = CheckBay(count11, heeheight, ri)

                            ' The right cross line runs from the right strip's x to the CheckBay1
                            ' position, and the left one from x 0 to the CheckBay position. Both
                            ' sit at depth count11 below the top margin, with coordinates rounded
                            ' to Integer.
                            g.DrawLine(f1pen, _LengthOfFaces1and3 + _scalingFactor, CInt(count11) + _scalingFactor, CInt(secondheeheight), CInt(count11) + _scalingFactor)

                            g.DrawLine(f1pen, 0, CInt(count11) + _scalingFactor, CInt(heeheight), CInt(count11) + _scalingFactor)

                            ' Diagonal tick on the right-hand dimension line at this bay's end.
                            g.DrawLine(rooflnepen, _LengthOfFaces1and3 + _scalingFactor - _scalingFactor / 3, _scalingFactor + CInt(count11) - _scalingFactor / 3, _LengthOfFaces1and3 + _scalingFactor + _scalingFactor / 3, _scalingFactor + CInt(count11) + _scalingFactor / 3)

                            ReDim _pts7(2)
                            _pts7(0) = New PointF(_LengthOfFaces1and3 + _scalingFactor, count8)
                            _pts7(1) = New PointF(_LengthOfFaces1and3 + _scalingfactor1, count8 + _scalingFactor)
                            _pts7(2) = New PointF(_LengthOfFaces1and3 + _scalingFactor * 2 - _scalingfactor1, count8 + _scalingFactor)
                            ReDim _pts8(2)
                            _pts8(0) = New PointF(_LengthOfFaces1and3 + _scalingFactor, CInt(count11))
                            _pts8(1) = New PointF(_LengthOfFaces1and3 + _scalingfactor1, count11 - _scalingFactor)
                            _pts8(2) = New PointF(_LengthOfFaces1and3 + _scalingFactor * 2 - _scalingfactor1, count11 - _scalingFactor)
                            ' Right-hand dimension segment for this across bay, drawn from count8
                            ' + scale down to count11 - scale; a bay from 0 to 300 at scale 20
                            ' spans 20 to 280.
                            g.DrawLine(rooflnepen, _LengthOfFaces1and3 + _scalingFactor, count8 + _scalingFactor, _LengthOfFaces1and3 + _scalingFactor, count11 - _scalingFactor)

                            Dim stringacrosbuilding11 As String
                            stringacrosbuilding11 = _AcrosstheBuildingarray(ri).ToString

                            Dim stringalongbuilding51 As PointF
                            ' The across label sits in the right strip at the bay's vertical
                            ' midpoint plus half a scale unit, with each part rounded to Integer.
                            stringalongbuilding51 = New PointF(_LengthOfFaces1and3 + _scalingFactor, CInt((count8 + count11) / 2) + CInt(_scalingFactor / 2)) 'using this point as a reference to center the string

                            g.DrawString(stringacrosbuilding11, _f1, Brushes.DarkBlue, stringalongbuilding51)

                        Next
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try
                End If
        End Select
        ' Only the objects created in this call are released; _f1 belongs to the instance and is
        ' reused by later calls.
        nowrapFormat.Dispose()
        rooflnepen.Dispose()
        f1pen.Dispose()
    End Sub
    ''' <summary>
    ''' Walks the ascending running totals and returns the first one at or above AlongBuildingopp,
    ''' which is the nearest bay line at or beyond that x. If none qualifies, for example when the
    ''' value exceeds the total length or is NaN, the loop ends without a Return and the function
    ''' yields the Double default of 0.
    ''' </summary>
    Public Function CheckBay(ByVal DistanceAlongBay As Single, ByVal AlongBuildingopp As Double, ByVal Index As Integer) As Double
        For i As Integer = 0 To _AlongTheBuildingarray.Length - 1
            If AlongBuildingopp <= _Accumulativetotal(i) Then
                AlongBuildingopp = _Accumulativetotal(i)

                Return AlongBuildingopp
            End If


        Next
    End Function
    ''' <summary>
    ''' Compares the width minus AlongBuildingopp against the descending totals and returns the
    ''' first total not above it, which is the largest bay line at or left of that mirrored x.
    ''' Totals 600, 400, 200 with width 600 and a value of 300 give 200. With no match, for example
    ''' when the width minus the value is below the first bay's width, it returns 0.
    ''' </summary>
    Public Function CheckBay1(ByVal DistanceAlongBay As Single, ByVal AlongBuildingopp As Double, ByVal Index As Integer) As Double
        For i As Integer = 0 To _AlongTheBuildingarray.Length - 1

            If _LengthOfFaces1and3 - AlongBuildingopp >= _Accumulativetotal2(i) Then
                AlongBuildingopp = _Accumulativetotal2(i)

                Return AlongBuildingopp
            End If


        Next
    End Function
    ''' <summary>
    ''' Outline for hit testing. _p is set only by Draw, so before the first Draw it is the
    ''' empty default Rectangle at the origin. Only mono-pitched and duo-pitched roofs add a
    ''' shape; every other roof type returns an empty path.
    ''' </summary>
    Public Overrides Function Path() As System.Drawing.Drawing2D.GraphicsPath
        ' Each call builds a new path, so the caller owns it and is responsible for disposing it.
        Dim wallpath As New Drawing2D.GraphicsPath
        Select Case _RoofType
            Case Toolkit5.Projects.BuildingDimensions.RoofTypes.MonoPitched
                wallpath.AddRectangle(_p)
                If _pts IsNot Nothing Then
                    wallpath.AddPolygon(_pts)
                End If
            Case Toolkit5.Projects.BuildingDimensions.RoofTypes.DuoPitched
                wallpath.AddRectangle(_p)
        End Select
        Return wallpath
    End Function
End Class
