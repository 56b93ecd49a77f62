' Models one jack rafter as a straight member between two 3D end points in millimetres, with an id
' and a section name, and reads and writes it as XML. The constructor creates both coordinate
' objects, which Import then fills in place. Bounds, bay side, rise, pitch, plan and slope angles
' and the plan hit test are all derived on demand from the two end points. Its bay side and rise
' length use the x axis, where HipRaker's along-the-building forms use y.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Xml

Imports TallaTra.Drawing
Imports TallaTra.Solrorel.Sections
Imports TallaTra.Solrorel.Toolkit5.Projects.BayPurlin

''' <summary>
''' Summary description for Jack Rafter
''' </summary>
Public Class JackRafter
    Private _memberId As String
    Private _sectionName As String
    ''' <summary>
    ''' Both end points are created in the constructor, so Import can fill them in place without
    ''' checking for Nothing.
    ''' </summary>
    Private _startCoordinates_mm, _endCoordinates_mm As Coordinates

    Public Property MemberId() As String
        Get
            Return _memberId
        End Get
        Set(ByVal value As String)
            _memberId = value
        End Set
    End Property

    Public Property SectionName() As String
        Get
            Return _sectionName
        End Get
        Set(ByVal value As String)
            _sectionName = value
        End Set
    End Property

    Public Property StartCoordinates_mm() As Coordinates
        Get
            Return _startCoordinates_mm
        End Get
        Set(ByVal value As Coordinates)
            _startCoordinates_mm = value
        End Set
    End Property

    Public Property EndCoordinates_mm() As Coordinates
        Get
            Return _endCoordinates_mm
        End Get
        Set(ByVal value As Coordinates)
            _endCoordinates_mm = value
        End Set
    End Property

    ''' <summary>
    ''' RightHand when the end lies at a larger x than the start, otherwise LeftHand, including
    ''' equal x; start x 0 and end x 2000 gives RightHand.
    ''' </summary>
    Public ReadOnly Property BayPosition() As BayPositions
        Get
            Return If(_startCoordinates_mm.x < _endCoordinates_mm.x, BayPositions.RightHand, BayPositions.LeftHand)
        End Get
    End Property

    Public Sub New()
        _startCoordinates_mm = New Coordinates()
        _endCoordinates_mm = New Coordinates()
    End Sub


    ''' <summary>
    ''' Takes Id and SectionName from attributes and the end points from StartCoords and EndCoords
    ''' children. Other names are ignored, and an absent one keeps its current value.
    ''' </summary>
    Friend Sub Import(ByVal sourceAttributes As XmlAttributeCollection, ByVal sourceNodes As XmlNodeList)
        For Each attr As XmlAttribute In sourceAttributes
            With attr
                Select Case .Name
                    Case "Id"
                        _memberId = .InnerText

                    Case "SectionName"
                        _sectionName = .InnerText
                End Select
            End With
        Next

        For Each node As XmlNode In sourceNodes
            With node
                Select Case .Name
                    Case "StartCoords"
                        _startCoordinates_mm.Import(.Attributes)

                    Case "EndCoords"
                        _endCoordinates_mm.Import(.Attributes)
                End Select
            End With
        Next
    End Sub

    ''' <summary>
    ''' Writes one element per rafter, named JackRafterList, with the attribute and child names that
    ''' Import reads.
    ''' </summary>
    Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)
        With xmlTextWriter
            .WriteStartElement("JackRafterList", Nothing)
            .WriteAttributeString("Id", _memberId)
            .WriteAttributeString("SectionName", _sectionName)

            .WriteStartElement("StartCoords", Nothing)
            _startCoordinates_mm.Export(xmlTextWriter)
            .WriteEndElement()

            .WriteStartElement("EndCoords", Nothing)
            _endCoordinates_mm.Export(xmlTextWriter)
            .WriteEndElement()

            .WriteEndElement()
        End With
    End Sub

    ''' <summary>
    ''' These six properties give the axis-aligned bounding box of the two end points, and
    ''' JackRafterList combines them across all its rafters.
    ''' </summary>
    Public ReadOnly Property MinimumXCoordinate_mm() As Double
        Get
            Return Math.Min(_startCoordinates_mm.x, _endCoordinates_mm.x)
        End Get
    End Property

    Public ReadOnly Property MinimumYCoordinate_mm() As Double
        Get
            Return Math.Min(_startCoordinates_mm.y, _endCoordinates_mm.y)
        End Get
    End Property

    Public ReadOnly Property MinimumZCoordinate_mm() As Double
        Get
            Return Math.Min(_startCoordinates_mm.z, _endCoordinates_mm.z)
        End Get
    End Property

    Public ReadOnly Property MaximumXCoordinate_mm() As Double
        Get
            Return Math.Max(_startCoordinates_mm.x, _endCoordinates_mm.x)
        End Get
    End Property

    Public ReadOnly Property MaximumYCoordinate_mm() As Double
        Get
            Return Math.Max(_startCoordinates_mm.y, _endCoordinates_mm.y)
        End Get
    End Property

    Public ReadOnly Property MaximumZCoordinate_mm() As Double
        Get
            Return Math.Max(_startCoordinates_mm.z, _endCoordinates_mm.z)
        End Get
    End Property

    ''' <summary>
    ''' Hit-tests a plan point against a rectangle that is as long as the rafter and as wide as its
    ''' section's flange, centred on the start-to-end line.
    ''' </summary>
    Public Function HitTest(ByVal point As PointF) As Boolean
        Using figurePath As New GraphicsPath(), pathMatrix As New Matrix()

        Dim p1mm As PointF = _startCoordinates_mm.ToPoint3DR.ToPointF()
        Dim p2mm As PointF = _endCoordinates_mm.ToPoint3DR.ToPointF()
        ' SectionName has to name an entry in the shared universal beam table for the flange width
        ' lookup.
        Dim section As UniversalSection = Sections.Sections.SharedInstance.UniversalBeamSections(_sectionName)
        Dim flangeWidth_mm As Single = section.FlangeWidth_mm
        Dim rafterLength_mm As Single = Line2DF.LengthF(p1mm, p2mm)

        Dim rectangle As New RectangleF(p1mm.X, p1mm.Y, rafterLength_mm, flangeWidth_mm)

        With figurePath
            .StartFigure()
            .AddRectangle(rectangle)
            .CloseFigure()

            ' Centres the box on the member line: with p1 (0,0), p2 (0,1000) and a 200 flange, the
            ' box is first placed at y -100 to 100 and then turned onto the y axis by the rotation
            ' below.
            pathMatrix.Translate(0.0F, -(rectangle.Height / 2))

            ' Appended so that the rotation about p1 is applied after the shift.
            pathMatrix.RotateAt(Line2DF.AngleF(p1mm, p2mm), p1mm, MatrixOrder.Append)
            .Transform(pathMatrix)

            HitTest = .IsVisible(point)
        End With
        End Using
    End Function

    Public ReadOnly Property RiseHeight_mm() As Double
        Get
            Dim riseHeight_mmRet As Double

            ' Signed: negative when the end sits lower than the start.
            riseHeight_mmRet = _endCoordinates_mm.z - _startCoordinates_mm.z

            Return riseHeight_mmRet
        End Get
    End Property

    Public ReadOnly Property RiseLength_mm() As Double
        Get
            Dim riseLength_mmRet As Double

            ' The run comes from the x difference alone, so Pitch_degrees here measures the slope
            ' across x.
            riseLength_mmRet = Math.Abs(_endCoordinates_mm.x - _startCoordinates_mm.x)

            Return riseLength_mmRet
        End Get
    End Property

    Public ReadOnly Property Pitch_degrees() As Double
        Get
            Dim pitch_degreesRet As Double

            ' A rise of 500 over a run of 1000 gives about 26.57 degrees. A zero run gives ±90, or
            ' NaN when the rise is also zero.
            pitch_degreesRet = Math.Atan(RiseHeight_mm / RiseLength_mm) * RADIANS_TO_DEGREE_CONVERSION_FACTOR

            Return pitch_degreesRet
        End Get
    End Property


    Public Function PlanSlope_degrees() As Double
        With New Line3DR(_startCoordinates_mm.ToPoint3DR(), _endCoordinates_mm.ToPoint3DR())
            Return .AbsXYSlope_degreesR()
        End With
    End Function

    Public Function PlanAngle_degrees() As Double
        Dim run_mm As Double = _endCoordinates_mm.x - _startCoordinates_mm.x
        Dim rise_mm As Double = _endCoordinates_mm.y - _startCoordinates_mm.y

        ' Atan2 keeps the quadrant, so the result spans -180 to 180.
        Return Math.Atan2(rise_mm, run_mm) * RADIANS_TO_DEGREE_CONVERSION_FACTOR
    End Function

    Public Function AlongSlope_degrees() As Double
        Dim rise_mm As Double = _endCoordinates_mm.z - _startCoordinates_mm.z
        Dim run_mm As Double = _endCoordinates_mm.y - _startCoordinates_mm.y

        ' The run keeps its sign, so the result flips sign when the rafter runs toward smaller y.
        Return Math.Atan(rise_mm / run_mm) * RADIANS_TO_DEGREE_CONVERSION_FACTOR
    End Function

    Public Function AcrossSlope_degrees() As Double
        Dim rise_mm As Double = _endCoordinates_mm.z - _startCoordinates_mm.z
        Dim run_mm As Double = _endCoordinates_mm.x - _startCoordinates_mm.x

        ' Signed over the x run; a rise of 500 over a run of -1000 gives about -26.57.
        Return Math.Atan(rise_mm / run_mm) * RADIANS_TO_DEGREE_CONVERSION_FACTOR
    End Function
End Class
