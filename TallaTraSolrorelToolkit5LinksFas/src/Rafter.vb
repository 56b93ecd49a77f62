' Models one roof rafter as two end points in millimetres, plus an identifier, a section name and
' a member type. From these it derives bounding extents, pitch and plan angles, a bay side and a
' plan hit test. Import fills the fields from an XML element's attributes and children, and Export
' writes the same names back; the member-type strings Export writes are exactly the ones Import
' recognises. The constructor must run before Import, because Import loads into the existing
' Coordinates objects. CompareTo orders rafters by the larger Y of their two end points.
Option Explicit On
Option Strict On
Option Compare Binary

Imports System.Math
Imports System.Xml
Imports System.Drawing
Imports TallaTra.Drawing
Imports TallaTra.Solrorel.Toolkit5.Projects.BayPurlin

Public Class Rafter
    Implements IComparable

#Region " Enums "

    ''' <summary>
    ''' LHRafter is the first value, so a rafter whose type is never set, or whose XML type text is
    ''' not recognised, reads as LHRafter.
    ''' </summary>
    Public Enum MemberTypes
        LHRafter
        RHRafter
        MonopitchRafter
        FlatLHRafter
        FlatCentralRafter
        FlatRHRafter
        MansardLHRafter1
        MansardLHRafter2
        MansardRHRafter1
        MansardRHRafter2
    End Enum

#End Region

#Region " Private Member Variables "

    Private _memberId As String
    Private _sectionName As String
    Private _startCoordinates_mm As Coordinates
    Private _endCoordinates_mm As Coordinates
    Private _memberType As MemberTypes

#End Region

#Region " Public Properties "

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
    Public Property MemberType() As MemberTypes
        Get
            Return _memberType
        End Get
        Set(ByVal value As MemberTypes)
            _memberType = value
        End Set
    End Property
    'Get only
    Public ReadOnly Property BayPosition() As BayPositions
        Get
            ' Only the four right-hand types map to RightHand. LHRafter maps to LeftHand
            ' explicitly. MonopitchRafter, FlatLHRafter, FlatCentralRafter and both mansard
            ' left-hand types reach LeftHand through Case Else.
            Select Case _memberType
                Case MemberTypes.LHRafter  'LHRafter
                    Return BayPositions.LeftHand
                Case MemberTypes.RHRafter  'RHRafter
                    Return BayPositions.RightHand
                Case MemberTypes.FlatRHRafter  'FlatRHRafter
                    Return BayPositions.RightHand
                Case MemberTypes.MansardRHRafter1  'MansardRHRafter1
                    Return BayPositions.RightHand
                Case MemberTypes.MansardRHRafter2 'MansardRHRafter2
                    Return BayPositions.RightHand
                Case Else
                    Return BayPositions.LeftHand
            End Select
        End Get
    End Property


#End Region

#Region "Constructors"

    Public Sub New()
        ' Both Coordinates objects must exist here, because Import calls Import on these existing
        ' objects instead of assigning new ones.
        _startCoordinates_mm = New Coordinates
        _endCoordinates_mm = New Coordinates
    End Sub

#End Region

    Friend Sub Import(ByVal sourceAttributes As XmlAttributeCollection, ByVal sourceNodes As XmlNodeList)

        'sourceAttributes
        Dim attribute As XmlAttribute
        ' Attribute names are matched case-sensitively under Option Compare Binary. Names other
        ' than Id and SectionName are ignored, and a repeated name keeps its last value.
        For Each attribute In sourceAttributes
            With attribute
                Select Case .Name
                    Case "Id"
                        _memberId = .InnerText
                    Case "SectionName"
                        _sectionName = .InnerText
                End Select
            End With
        Next

        'sourceNodes
        Dim node As XmlNode
        ' Only child nodes named StartCoords, EndCoords and MemberType are read; all others are
        ' skipped.
        For Each node In sourceNodes
            With node
                Select Case .Name
                    Case "StartCoords"
                        _startCoordinates_mm.Import(.Attributes)
                    Case "EndCoords"
                        _endCoordinates_mm.Import(.Attributes)
                    Case "MemberType"
                        Dim sMemberType As String = .InnerText
                        ' Text that matches none of these strings leaves _memberType unchanged, so
                        ' a fresh rafter stays LHRafter.
                        Select Case sMemberType
                            Case "LH Rafter"
                                _memberType = MemberTypes.LHRafter
                            Case "RH Rafter"
                                _memberType = MemberTypes.RHRafter
                            Case "Monopitch Rafter"
                                _memberType = MemberTypes.MonopitchRafter
                            Case "Flat LH Rafter"
                                _memberType = MemberTypes.FlatLHRafter
                            Case "Flat Central Rafter"
                                _memberType = MemberTypes.FlatCentralRafter
                            Case "Flat RH Rafter"
                                _memberType = MemberTypes.FlatRHRafter
                            Case "Mansard LH Rafter 1"
                                _memberType = MemberTypes.MansardLHRafter1
                            Case "Mansard LH Rafter 2"
                                _memberType = MemberTypes.MansardLHRafter2
                            Case "Mansard RH Rafter 1"
                                _memberType = MemberTypes.MansardRHRafter1
                            Case "Mansard RH Rafter 2"
                                _memberType = MemberTypes.MansardRHRafter2
                        End Select
                End Select
            End With
        Next

    End Sub
    Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)

        With xmlTextWriter
            ' Each rafter is written as its own element named RafterList. Id and SectionName must
            ' be written before the first child element starts, or the writer would attach them to
            ' that child.
            .WriteStartElement("RafterList")
            .WriteAttributeString("Id", _memberId)
            .WriteAttributeString("SectionName", _sectionName)

            .WriteStartElement("StartCoords")
            _startCoordinates_mm.Export(xmlTextWriter)
            xmlTextWriter.WriteEndElement()
            .WriteStartElement("EndCoords")
            _endCoordinates_mm.Export(xmlTextWriter)
            xmlTextWriter.WriteEndElement()


            ' These strings mirror the ones Import matches character for character. Changing the
            ' spelling on only one side stops the type from reading back.
            Select Case _memberType
                Case MemberTypes.LHRafter  'LHRafter
                    .WriteElementString("MemberType", "LH Rafter")
                Case MemberTypes.RHRafter  'RHRafter
                    .WriteElementString("MemberType", "RH Rafter")
                Case MemberTypes.MonopitchRafter  'MonopitchRafter
                    .WriteElementString("MemberType", "Monopitch Rafter")
                Case MemberTypes.FlatLHRafter  'FlatLHRafter
                    .WriteElementString("MemberType", "Flat LH Rafter")
                Case MemberTypes.FlatCentralRafter  'FlatCentralRafter
                    .WriteElementString("MemberType", "Flat Central Rafter")
                Case MemberTypes.FlatRHRafter  'FlatRHRafter
                    .WriteElementString("MemberType", "Flat RH Rafter")
                Case MemberTypes.MansardLHRafter1  'MansardLHRafter1
                    .WriteElementString("MemberType", "Mansard LH Rafter 1")
                Case MemberTypes.MansardLHRafter2  'MansardLHRafter2
                    .WriteElementString("MemberType", "Mansard LH Rafter 2")
                Case MemberTypes.MansardRHRafter1  'MansardRHRafter1
                    .WriteElementString("MemberType", "Mansard RH Rafter 1")
                Case MemberTypes.MansardRHRafter2  'MansardRHRafter2
                    .WriteElementString("MemberType", "Mansard RH Rafter 2")
            End Select

            ' Closes the RafterList element opened at the top, after all three children.
            .WriteEndElement()
        End With
    End Sub

#Region " Helper Properties "

    'Get only properties

    'Coordinate properties
    Public ReadOnly Property MinimumXCoordinate_mm() As Double
        Get
            ' Extents use only the two end points. A rafter running from x 6000 to x 4000 gives a
            ' minimum of 4000 here and a maximum of 6000 below.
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

    'Hit Test function
    Public Function HitTest(ByVal point As PointF) As Boolean
        ' The path and matrix are disposed when the Using block ends. The hit area is a rectangle
        ' as wide as the section's flange, looked up by section name in the universal beam table,
        ' and as long as the plan distance from start to end.
        Using path As New Drawing2D.GraphicsPath, transform As New Drawing2D.Matrix
        Dim extent As Single = Sections.Sections.SharedInstance.UniversalBeamSections(Me._sectionName).FlangeWidth_mm
        Dim length As Single = Line2DF.LengthF(_startCoordinates_mm.ToPoint3DR.ToPointF, _endCoordinates_mm.ToPoint3DR.ToPointF)
        ' The rectangle is first laid along +X with its corner at the start point.
        Dim bounds As New RectangleF( _
                _startCoordinates_mm.ToPoint3DR.ToPointF.X, _
                _startCoordinates_mm.ToPoint3DR.ToPointF.Y, length, extent)


        With path
            .StartFigure()
            .AddRectangle(bounds)
            .CloseFigure()
            ' With Append, the half-height shift is applied before the rotation. The rectangle is
            ' centred on a line through the start point and then turned about that point to the
            ' rafter's direction; RotateAt takes its angle in degrees. For start (0,0), end
            ' (1000,0) and a 200 mm flange, the area spans x 0 to 1000 and y -100 to 100, so the
            ' point (500,50) is a hit.
            transform.Translate(0, -bounds.Height / 2)
            transform.RotateAt( _
                Line2DF.AngleF(_startCoordinates_mm.ToPoint3DR.ToPointF, _endCoordinates_mm.ToPoint3DR.ToPointF), _
                _startCoordinates_mm.ToPoint3DR.ToPointF, Drawing2D.MatrixOrder.Append)
            .Transform(transform)
        End With


        Return path.IsVisible(point)
        End Using
    End Function

    'Calculation properties
    Public ReadOnly Property DistanceAlongBuilding_mm() As Integer
        Get
            'Return the x coordinate of the start of the rafter
            Return CType(_startCoordinates_mm.x, Integer)

        End Get
    End Property
    Public ReadOnly Property RiseHeight_mm() As Double
        Get
            ' Signed: positive when the end is higher than the start, negative when it is lower.
            Return _endCoordinates_mm.z - _startCoordinates_mm.z
        End Get
    End Property
    Public ReadOnly Property RiseLength_mm() As Double
        Get
            ' Absolute, so the run is never negative and the sign of Pitch_degrees comes only from
            ' the rise.
            Return Math.Abs(_endCoordinates_mm.y - _startCoordinates_mm.y)
        End Get
    End Property
    Public ReadOnly Property Pitch_degrees() As Double
        Get
            ' A rise of 1000 over a run of 2000 gives Atan(0.5), about 26.57 degrees. A zero run
            ' divides to infinity and gives 90, or -90 for a falling rafter. A zero rise over a
            ' zero run gives NaN.
            Return Math.Atan(RiseHeight_mm / RiseLength_mm) * RADIANS_TO_DEGREE_CONVERSION_FACTOR
        End Get
    End Property
    Public Function PlanSlope_degrees() As Double
        ' Builds a Line3DR from both end points and hands the calculation to it.
        Dim line As New Line3DR(_startCoordinates_mm.ToPoint3DR, _endCoordinates_mm.ToPoint3DR)
        Return line.AbsXYSlope_degreesR
    End Function
    Public Function PlanAngle_degrees() As Double
        ' Atan2 keeps the quadrant, so the result runs from -180 to 180. A plan run of 0 in X and
        ' +1000 in Y gives 90.
        Dim planXLength As Double = _endCoordinates_mm.x - _startCoordinates_mm.x
        Dim planYLength As Double = _endCoordinates_mm.y - _startCoordinates_mm.y
        Return Math.Atan2(planYLength, planXLength) * RADIANS_TO_DEGREE_CONVERSION_FACTOR
    End Function
    Public Function AlongSlope_degrees() As Double
        ' Atan of the ratio folds the result into -90 to 90, unlike AlongAngle_degrees. For dy
        ' -2000 and dz 1000 this gives about -26.57, while AlongAngle_degrees gives about 153.43.
        Dim lengthZ As Double = _endCoordinates_mm.z - _startCoordinates_mm.z
        Dim lengthY As Double = _endCoordinates_mm.y - _startCoordinates_mm.y
        Return Math.Atan(lengthZ / lengthY) * RADIANS_TO_DEGREE_CONVERSION_FACTOR
    End Function
    Public Function AlongAngle_degrees() As Double
        Dim lengthY As Double = _endCoordinates_mm.y - _startCoordinates_mm.y
        Dim lengthZ As Double = _endCoordinates_mm.z - _startCoordinates_mm.z
        Return Math.Atan2(lengthZ, lengthY) * RADIANS_TO_DEGREE_CONVERSION_FACTOR
    End Function
    Public Function AcrossSlope_degrees() As Double
        Dim lengthZ As Double = _endCoordinates_mm.z - _startCoordinates_mm.z
        ' Same form as AlongSlope_degrees, but over the X run. A zero X run gives plus or minus
        ' 90, or NaN when the rise is also zero.
        Dim lengthX As Double = _endCoordinates_mm.x - _startCoordinates_mm.x
        Return Math.Atan(lengthZ / lengthX) * RADIANS_TO_DEGREE_CONVERSION_FACTOR
    End Function

#End Region

#Region " IComparable "

    Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        ' Compares the larger Y of this rafter's end points with the larger Y of the other
        ' rafter's. A rafter reaching y 8000 sorts after one reaching y 5000. Any other type,
        ' including Nothing, throws ArgumentException.
        If TypeOf (obj) Is Rafter Then
            Dim maxEavesElevation As Double
            With CType(obj, Rafter)
                maxEavesElevation = Math.Max(.StartCoordinates_mm.y, .EndCoordinates_mm.y)
            End With
            Dim maxRidgeElevation As Double = Math.Max(_startCoordinates_mm.y, _endCoordinates_mm.y)
            Return maxRidgeElevation.CompareTo(maxEavesElevation)
        Else
            Throw New ArgumentException("object is not a rafter")
        End If
    End Function

#End Region

End Class
