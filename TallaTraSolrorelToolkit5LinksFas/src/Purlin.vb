''' <summary>
''' Holds one purlin's geometry (start and end points, sheeting dimension, distance along its
''' member), its section size, and its support, stay and anti-sag collections, and reads and writes
''' them as XML. After Import fills the fields, SetStartAndEndSupportMembers hit-tests the two end
''' points against the parent member and each support member to pick the members carrying each end.
''' The public PositionFromY, PositionFromX and PositionFromNormalDistanceAlongSupport wrappers turn
''' those two support members into 3D lines and ids and hand them to same-shaped worker methods. The
''' workers do the trigonometry and return new end points and slope distances through ByRef
''' parameters. The wrappers then replace StartCoordinates_mm and EndCoordinates_mm and may update
''' DistanceAlongMember_mm, but only once both support members are set, either by hit testing or by
''' the two-argument overload.
''' </summary>
Public Class Purlin

#Region "Properties"

    ''' <summary>
    ''' Back-reference to the owning Purlins collection. SetStartAndEndSupportMembers and the
    ''' positioning wrappers reach the member the purlin sits on through _parent.Parent, so this
    ''' must be assigned before they run.
    ''' </summary>
    Private _parent As Purlins

    Public Property Parent() As Purlins
        Get
            Return _parent
        End Get
        Set(ByVal value As Purlins)
            _parent = value
        End Set
    End Property


    ''' <summary>
    ''' Read from the "Id" attribute on Import and written back under the same name on Export.
    ''' </summary>
    Private _memberId As String

    Public Property MemberId() As String
        Get
            Return _memberId
        End Get
        Set(ByVal value As String)
            _memberId = value
        End Set
    End Property


    ''' <summary>
    ''' The positioning wrappers pass this value to the worker methods, where it becomes the
    ''' slope-dependent length and height offsets of the insertion point.
    ''' </summary>
    Private _sheetingDimension_mm As Double
    ''' <summary>
    ''' Represents the sheeting dimension, in millimetres, perpendicular to the local y axis of the purlin.
    ''' </summary>
    Public Property SheetingDimension_mm() As Double
        Get
            Return _sheetingDimension_mm
        End Get
        Set(ByVal value As Double)
            _sheetingDimension_mm = value
        End Set
    End Property


    ''' <summary>
    ''' Each positioning wrapper overwrites this with the start-end or end-end slope distance,
    ''' whichever end's support is the parent member.
    ''' </summary>
    Private _distanceAlongMember_mm As Double
    ''' <summary>
    ''' Represents the top front corner of the purlin en this case. ie The main 
    ''' structural member left side front bottom edge using the end of member as the reference
    ''' </summary>
    Public Property DistanceAlongMember_mm() As Double
        Get
            Return _distanceAlongMember_mm
        End Get
        Set(ByVal value As Double)
            _distanceAlongMember_mm = value
        End Set
    End Property


    ''' <summary>
    ''' Created eagerly so Import can call Import on it directly. The positioning wrappers replace
    ''' this object with a new Coordinates rather than editing it, so a reference taken earlier
    ''' keeps the old values.
    ''' </summary>
    Private _startCoordinates_mm As New Coordinates
    ''' <summary>
    ''' Represents the top front bevel on the left side when you are looking at the frame as per the elevation of the 
    ''' eave knee of the building. In this case, x = 0, y = eave kneet top edge, z = 0
    ''' </summary>
    Public Property StartCoordinates_mm() As Coordinates
        Get
            Return _startCoordinates_mm
        End Get
        Set(ByVal value As Coordinates)
            _startCoordinates_mm = value
        End Set
    End Property


    ''' <summary>
    ''' Eager for the same reason as the start point and replaced the same way by the positioning
    ''' wrappers. Its X is set independently per end, so it need not equal the start X.
    ''' </summary>
    Private _endCoordinates_mm As New Coordinates
    ''' <summary>
    ''' This will be the centre line of the main structural member perpedicular to the end of the purlin, 
    ''' add to or subtract from the x to indicate the centre for the fixing of the purlin to the main structural member.
    ''' </summary>
    Public Property EndCoordinates_mm() As Coordinates
        Get
            Return _endCoordinates_mm
        End Get
        Set(ByVal value As Coordinates)
            _endCoordinates_mm = value
        End Set
    End Property


    ''' <summary>
    ''' Created up front so a "SectionSize" node can be imported into it without a null check.
    ''' </summary>
    Private _sectionSize As New SectionSize

    Public Property SectionSize() As SectionSize
        Get
            Return _sectionSize
        End Get
        Set(ByVal value As SectionSize)
            _sectionSize = value
        End Set
    End Property


    ''' <summary>
    ''' The constructor sets this collection's Parent to the purlin. The setter below does not, so a
    ''' collection assigned later keeps whatever Parent it already had.
    ''' </summary>
    Private _supportMembers As New SupportMembers
    ''' <summary>
    ''' A collection of support members that the purlin intersects.
    ''' </summary>
    Public Property SupportMembers() As SupportMembers
        Get
            Return _supportMembers
        End Get
        Set(ByVal value As SupportMembers)
            _supportMembers = value
        End Set
    End Property


    Private _stayMembers As New StayMembers

    Public Property StayMembers() As StayMembers
        Get
            Return _stayMembers
        End Get
        Set(ByVal value As StayMembers)
            _stayMembers = value
        End Set
    End Property


    Private _antiSagComponents As New AntiSagComponents

    Public Property AntiSagComponents() As AntiSagComponents
        Get
            Return _antiSagComponents
        End Get
        Set(ByVal value As AntiSagComponents)
            _antiSagComponents = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Typed Object so it can hold a Rafter, HipRaker or JackRafter. It stays Nothing until hit
    ''' testing or the forcing overload sets it, and every positioning wrapper does nothing while it
    ''' is Nothing.
    ''' </summary>
    Private _purlinStartSupportMember As Object
    Public ReadOnly Property PurlinStartSupportMember() As Object
        Get
            Return _purlinStartSupportMember
        End Get
    End Property


    ''' <summary>
    ''' Counterpart for the purlin's end point, with the same Nothing rule. It may hold the same
    ''' object as the start support when one member is hit by both ends.
    ''' </summary>
    Private _purlinEndSupportMember As Object
    Public ReadOnly Property PurlinEndSupportMember() As Object
        Get
            Return _purlinEndSupportMember
        End Get
    End Property


    ''' <summary>
    ''' True if the back of the web is on the left of the purlin.
    ''' </summary>
    Public ReadOnly Property BackOfWebOnLeft() As Boolean
        Get
            ' Plan-view angle of the line from the start point to the end point, as returned by
            ' Line2DF.AngleR on the 2D forms of the two coordinates.
            Dim alpha As Double = Drawing.Line2DF.AngleR(_startCoordinates_mm.ToPoint2DR, _endCoordinates_mm.ToPoint2DR)
            ' Exact Double equality, so only values of precisely -90 or 0 give True. Any other
            ' angle falls out of the getter, which then returns the Boolean default, False.
            If alpha = -90 Or alpha = 0 Then
                Return True
            End If
        End Get
    End Property


    Public Sub New()
        MyBase.New()
        ' Links the initial support collection back to this purlin so it can reach its owner.
        _supportMembers.Parent = Me
    End Sub


    ''' <summary>
    ''' Imports a node into the current object.
    ''' </summary>
    Friend Sub Import(ByVal parent As Purlins, ByVal sourceAttributes As Xml.XmlAttributeCollection, ByVal sourceNodes As Xml.XmlNodeList)
        ' Attribute names are matched exactly, and unknown names are skipped. CDbl parses with the
        ' current culture, matching Export's ToString when both run under the same culture. A
        ' non-numeric value throws InvalidCastException.
        For Each attribute As Xml.XmlAttribute In sourceAttributes
            With attribute
                Select Case .Name
                    Case "Id" : _memberId = .InnerText
                    Case "SheetingDim" : _sheetingDimension_mm = CDbl(.InnerText)
                    Case "DistAlongMember" : _distanceAlongMember_mm = CDbl(.InnerText)
                End Select
            End With
        Next
        ' Child elements are dispatched by name, and any element not listed is ignored. Order does
        ' not matter here because hit testing only runs after the loop.
        For Each node As Xml.XmlNode In sourceNodes
            With node
                Select Case .Name
                    Case "StartCoords" : _startCoordinates_mm.Import(.Attributes)
                    Case "EndCoords" : _endCoordinates_mm.Import(.Attributes)
                    Case "SectionSize" : _sectionSize.Import(.Attributes)
                    ' Each SupportMemberId element passes its text on its own, so several such
                    ' elements feed several ids into the same collection. StayMemberId works the
                    ' same way.
                    Case "SupportMemberId" : _supportMembers.Import(.InnerText)
                    Case "StayMemberId" : _stayMembers.Import(.InnerText)
                    Case "AntiSagComponents" : _antiSagComponents.Import(.Attributes)
                End Select
            End With
        Next
        ' Runs after all fields are loaded because hit testing needs the final coordinates and
        ' support list. _parent must already be assigned before Import is called, since this reads
        ' _parent.Parent.ParentMember.
        Call SetStartAndEndSupportMembers()
    End Sub


    Public Sub Export(ByVal xmlTextWriter As Xml.XmlTextWriter)
        With xmlTextWriter
            ' The element written is named "Purlins" even for a single purlin. The three attribute
            ' names match the ones Import looks for.
            .WriteStartElement("Purlins")
            .WriteAttributeString("Id", _memberId)
            .WriteAttributeString("SheetingDim", _sheetingDimension_mm.ToString)
            .WriteAttributeString("DistAlongMember", _distanceAlongMember_mm.ToString)
            ' Coordinates.Export writes inside a wrapper element opened here. The wrapper names
            ' "StartCoords" and "EndCoords" are the node names Import dispatches on.
            .WriteStartElement("StartCoords")
            _startCoordinates_mm.Export(xmlTextWriter)
            .WriteEndElement()
            .WriteStartElement("EndCoords")
            _endCoordinates_mm.Export(xmlTextWriter)
            .WriteEndElement()
            ' Unlike the coordinates, these parts get the writer with no wrapper opened here, so
            ' whatever elements they need they must write themselves.
            _sectionSize.Export(xmlTextWriter)
            _supportMembers.Export(xmlTextWriter)
            _stayMembers.Export(xmlTextWriter)
            _antiSagComponents.Export(xmlTextWriter)
            ' Closes the "Purlins" element, so each nested Export must leave the writer with its
            ' own elements balanced.
            .WriteEndElement()
        End With
    End Sub


    ''' <summary>
    ''' Minimum x of the start and end coordinates point.
    ''' </summary>
    Public ReadOnly Property MinimumXCoordinate_mm() As Double
        Get
            ' Together with the five properties below, this gives an axis-aligned box around the
            ' two end points. For example, start x = 200 and end x = -50 give a minimum of -50 and
            ' a maximum of 200.
            Return Math.Min(_startCoordinates_mm.x, _endCoordinates_mm.x)
        End Get
    End Property


    ''' <summary>
    ''' Minimum y of the start and end coordinates point.
    ''' </summary>
    Public ReadOnly Property MinimumYCoordinate_mm() As Double
        Get
            Return Math.Min(_startCoordinates_mm.y, _endCoordinates_mm.y)
        End Get
    End Property


    ''' <summary>
    ''' Minimum z of the start and end coordinates point.
    ''' </summary>
    Public ReadOnly Property MinimumZCoordinate_mm() As Double
        Get
            Return Math.Min(_startCoordinates_mm.z, _endCoordinates_mm.z)
        End Get
    End Property


    ''' <summary>
    ''' Maximum x of the start and end coordinates point.
    ''' </summary>
    Public ReadOnly Property MaximumXCoordinate_mm() As Double
        Get
            Return Math.Max(_startCoordinates_mm.x, _endCoordinates_mm.x)
        End Get
    End Property


    ''' <summary>
    ''' Maximum y of the start and end coordinates point.
    ''' </summary>
    Public ReadOnly Property MaximumYCoordinate_mm() As Double
        Get
            Return Math.Max(_startCoordinates_mm.y, _endCoordinates_mm.y)
        End Get
    End Property


    ''' <summary>
    ''' Maximum z of the start and end coordinates point.
    ''' </summary>
    Public ReadOnly Property MaximumZCoordinate_mm() As Double
        Get
            Return Math.Max(_startCoordinates_mm.z, _endCoordinates_mm.z)
        End Get
    End Property


    ''' <summary>
    ''' Forces the start and end supports to be set without going through the automatic calculation of start and end supports.
    ''' </summary>
    Public Sub SetStartAndEndSupportMembers(ByVal startSupport As Object, ByVal endSupport As Object)
        ' No hit testing is done, and either argument may be Nothing. Passing Nothing makes every
        ' positioning wrapper a no-op until a support is set again.
        _purlinStartSupportMember = startSupport
        _purlinEndSupportMember = endSupport
    End Sub


    ''' <summary>
    ''' Calculates and sets the start and end supports based on the start and end coordinates.
    ''' </summary>
    Public Sub SetStartAndEndSupportMembers()
        ' Check if the parent member is a Rafter, Hip or Jack.
        Dim member As Object = _parent.Parent.ParentMember
        ' The match uses the runtime type's full name, so a subclass of Rafter, HipRaker or
        ' JackRafter would not match. A parent member of any other type is skipped without error.
        Dim memberString As String = member.GetType.ToString
        Select Case memberString
            Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.Rafter"
                With CType(member, Rafter)
                    ' Start and end are tested separately, so one member can become the support
                    ' for both ends.
                    If .HitTest(_startCoordinates_mm.ToPoint3DR.ToPointF) Then
                        _purlinStartSupportMember = member
                    End If
                    If .HitTest(_endCoordinates_mm.ToPoint3DR.ToPointF) Then
                        _purlinEndSupportMember = member
                    End If
                End With
            Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.HipRaker"
                With CType(member, HipRaker)
                    If .HitTest(_startCoordinates_mm.ToPoint3DR.ToPointF) Then
                        _purlinStartSupportMember = member
                    End If
                    If .HitTest(_endCoordinates_mm.ToPoint3DR.ToPointF) Then
                        _purlinEndSupportMember = member
                    End If
                End With
            Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.JackRafter"
                With CType(member, JackRafter)
                    If .HitTest(_startCoordinates_mm.ToPoint3DR.ToPointF) Then
                        _purlinStartSupportMember = member
                    End If
                    If .HitTest(_endCoordinates_mm.ToPoint3DR.ToPointF) Then
                        _purlinEndSupportMember = member
                    End If
                End With
        End Select
        ' Then check any support members for rafters, hips or jacks.
        Dim supportMember As SupportMember
        ' Support members are checked after the parent member in collection order. A later hit
        ' overwrites an earlier one, so the last matching member wins for each end. Neither field
        ' is cleared beforehand, so an end with no hit keeps its previous support.
        For Each supportMember In Me.SupportMembers
            member = supportMember.Member
            memberString = member.GetType.ToString
            Select Case memberString
                Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.Rafter"
                    With CType(member, Rafter)
                        If .HitTest(_startCoordinates_mm.ToPoint3DR.ToPointF) Then
                            _purlinStartSupportMember = member
                        End If
                        If .HitTest(_endCoordinates_mm.ToPoint3DR.ToPointF) Then
                            _purlinEndSupportMember = member
                        End If
                    End With
                Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.HipRaker"
                    With CType(member, HipRaker)
                        If .HitTest(_startCoordinates_mm.ToPoint3DR.ToPointF) Then
                            _purlinStartSupportMember = member
                        End If
                        If .HitTest(_endCoordinates_mm.ToPoint3DR.ToPointF) Then
                            _purlinEndSupportMember = member
                        End If
                    End With
                Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.JackRafter"
                    With CType(member, JackRafter)
                        If .HitTest(_startCoordinates_mm.ToPoint3DR.ToPointF) Then
                            _purlinStartSupportMember = member
                        End If
                        If .HitTest(_endCoordinates_mm.ToPoint3DR.ToPointF) Then
                            _purlinEndSupportMember = member
                        End If
                    End With
            End Select
        Next
    End Sub


    ''' <summary>
    ''' Returns the plan slope based on the start and end coordinates.
    ''' </summary>
    Public Function PlanSlope_degrees() As Double
        ' Builds a 3D line from start to end and takes its XY-plane slope in degrees as computed
        ' by Line3DR.AbsXYSlope_degreesR.
        Return New Drawing.Line3DR(_startCoordinates_mm.ToPoint3DR, _endCoordinates_mm.ToPoint3DR).AbsXYSlope_degreesR
    End Function


    ''' <summary>
    ''' Returns the angle of any line (degrees) represented on the XY plane.
    ''' </summary>
    Public Function PlanAngle_degrees() As Double
        ' Signed plan direction in degrees from Atan2, ranging from -180 to 180. For example,
        ' start (0,0) to end (-1000,0) gives 180, and start (0,0) to end (0,-500) gives -90.
        Dim deltaX As Double = _endCoordinates_mm.x - _startCoordinates_mm.x
        Dim deltaY As Double = _endCoordinates_mm.y - _startCoordinates_mm.y
        Return Math.Atan2(deltaY, deltaX) * (180 / Math.PI)
    End Function


    ''' <summary>
    ''' From the slope of the purlin, return the lateral offset due to the nest made.
    ''' </summary>
    ''' <param name="supportSlope_radians">The slope of the support, either the roof slope or the wall slope.</param>
    Public Function SheetingDimensionOffsetLength_mm(ByVal supportSlope_radians As Double, ByVal sheetingDimension_mm As Double) As Double
        ' For example, a slope of 30 degrees (0.5236 rad) with a 100 mm sheeting dimension gives
        ' sin = 0.5 and an offset of 50 mm.
        Return Math.Sin(supportSlope_radians) * sheetingDimension_mm
    End Function


    ''' <summary>
    ''' Returns the vertical offset to the insertion point of the purlin.
    ''' </summary>
    ''' <param name="supportSlope_radians">The slope of the support, either the roof slope or the wall slope.</param>
    ''' <param name="sheetingDimension_mm">The sheeting dimension in mmm.</param>
    Public Function SheetingDimensionOffsetHeight_mm(ByVal supportSlope_radians As Double, ByVal sheetingDimension_mm As Double) As Double
        ' With the same 30 degrees and 100 mm, cos = 0.866 gives a height offset of 86.6 mm.
        Return Math.Cos(supportSlope_radians) * sheetingDimension_mm
    End Function


    ''' <summary>
    ''' Positions the purlin based on the y coordinate in millimetres.
    ''' </summary>
    ''' <param name="y_mm">The y coordinate in millimetres.</param>
    Public Sub PositionFromY(ByVal y_mm As Double)
        ' Both supports are required because the worker needs a line for each end.
        If _purlinStartSupportMember IsNot Nothing And _purlinEndSupportMember IsNot Nothing Then
            Dim distanceAlongStartSupportOnSlope_mm As Double, distanceAlongEndSupportOnSlope_mm As Double
            Dim startSupportId As String, endSupportId As String
            Dim startSupportCoordinates_mm As Drawing.Line3DR, endSupportCoordinates_mm As Drawing.Line3DR
            Dim purlinStartCoordinates_ex_mm As New Drawing.Point3DR, purlinEndCoordinates_ex_mm As New Drawing.Point3DR
            ' Get the start and end coordinates of the support.
            Select Case _purlinStartSupportMember.GetType.ToString
                ' Each support is matched by its full type name and turned into a 3D line from its
                ' StartCoordinates_mm to its EndCoordinates_mm. Its MemberId is kept for the
                ' parent-member comparison after the calculation.
                Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.Rafter"
                    With CType(_purlinStartSupportMember, Rafter)
                        startSupportCoordinates_mm = New Drawing.Line3DR(.StartCoordinates_mm.ToPoint3DR, .EndCoordinates_mm.ToPoint3DR)
                        startSupportId = .MemberId
                    End With
                Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.HipRaker"
                    With CType(_purlinStartSupportMember, HipRaker)
                        startSupportCoordinates_mm = New Drawing.Line3DR(.StartCoordinates_mm.ToPoint3DR, .EndCoordinates_mm.ToPoint3DR)
                        startSupportId = .MemberId
                    End With
                Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.JackRafter"
                    With CType(_purlinStartSupportMember, JackRafter)
                        startSupportCoordinates_mm = New Drawing.Line3DR(.StartCoordinates_mm.ToPoint3DR, .EndCoordinates_mm.ToPoint3DR)
                        startSupportId = .MemberId
                    End With
            End Select
            Select Case _purlinEndSupportMember.GetType.ToString
                Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.Rafter"
                    With CType(_purlinEndSupportMember, Rafter)
                        endSupportCoordinates_mm = New Drawing.Line3DR(.StartCoordinates_mm.ToPoint3DR, .EndCoordinates_mm.ToPoint3DR)
                        endSupportId = .MemberId
                    End With
                Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.HipRaker"
                    With CType(_purlinEndSupportMember, HipRaker)
                        endSupportCoordinates_mm = New Drawing.Line3DR(.StartCoordinates_mm.ToPoint3DR, .EndCoordinates_mm.ToPoint3DR)
                        endSupportId = .MemberId
                    End With
                Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.JackRafter"
                    With CType(_purlinEndSupportMember, JackRafter)
                        endSupportCoordinates_mm = New Drawing.Line3DR(.StartCoordinates_mm.ToPoint3DR, .EndCoordinates_mm.ToPoint3DR)
                        endSupportId = .MemberId
                    End With
            End Select
            ' The worker writes both new end points and both slope distances back through its
            ' ByRef parameters.
            PositionFromYOnPlan(y_mm, startSupportCoordinates_mm, endSupportCoordinates_mm, _sheetingDimension_mm, distanceAlongStartSupportOnSlope_mm, distanceAlongEndSupportOnSlope_mm, purlinStartCoordinates_ex_mm, purlinEndCoordinates_ex_mm)
            ' Whichever support id equals the parent member's id supplies DistanceAlongMember_mm.
            ' If both ids match, the start case wins. If neither matches, the value is left
            ' unchanged.
            Select Case _parent.Parent.ParentMemberId
                Case startSupportId : _distanceAlongMember_mm = distanceAlongStartSupportOnSlope_mm
                Case endSupportId : _distanceAlongMember_mm = distanceAlongEndSupportOnSlope_mm
            End Select
            ' The end points are replaced with new Coordinates built from the computed points, not
            ' edited in place.
            _startCoordinates_mm = New Coordinates(purlinStartCoordinates_ex_mm)
            _endCoordinates_mm = New Coordinates(purlinEndCoordinates_ex_mm)
        End If
    End Sub


    Public Sub PositionFromYOnPlan(ByVal yOnPlan_mm As Double, ByVal startSupportCoordinates_mm As Drawing.Line3DR, ByVal endSupportCoordinates_mm As Drawing.Line3DR, ByVal purlinSheetingDimension_mm As Double, ByRef distanceAlongStartSupportOnSlope_mm As Double, ByRef distanceAlongEndSupportOnSlope_mm As Double, ByRef purlinStartCoordinates_mm As Drawing.Point3DR, ByRef purlinEndCoordinates_mm As Drawing.Point3DR)
        ' The start support's slope in the YZ plane is used for both ends, including the end
        ' support's Z.
        Dim supportSlope_radians As Double = startSupportCoordinates_mm.AbsYZSlope_radiansR
        Dim SINsupportSlope_radians As Double = Math.Sin(supportSlope_radians)
        Dim purlinSheetingDimensionOffsetLength_mm As Double = SheetingDimensionOffsetLength_mm(supportSlope_radians, purlinSheetingDimension_mm)
        Dim purlinSheetingDimensionOffsetHeight_mm As Double = SheetingDimensionOffsetHeight_mm(supportSlope_radians, purlinSheetingDimension_mm)
        ' Plan run along Y from the start support's start point to the target Y, plus the sheeting
        ' length offset. Example: support start Y = 0, target 1000, slope 30 degrees and sheeting
        ' 100 give 1000 + 50 = 1050.
        Dim distanceAlongSupport_ex_mm As Double = Math.Abs(startSupportCoordinates_mm.StartPoint.Y - yOnPlan_mm) + purlinSheetingDimensionOffsetLength_mm
        Dim distanceAlongSupport_mm As Double = distanceAlongSupport_ex_mm
        ' Converts the plan run to a length up the slope: 1050 / cos 30 = 1212.4. This value is
        ' reused for both ends' Z.
        Dim distanceAlongSupportOnSlope_mm As Double = distanceAlongSupport_mm / Math.Cos(supportSlope_radians)
        Dim relativeDistanceAlongSupport_ex_mm As Double = distanceAlongSupportOnSlope_mm
        Dim plandDistanceAlongSupport_mm As Double
        ' Calculate the insertion point of the purlin.
        Dim supportPlanSlope_radians As Double = startSupportCoordinates_mm.AbsXYSlope_radiansR
        Dim plandDistanceAlongSupportOnPlan_mm As Double
        ' A support with zero plan slope gives the purlin start the same X as the support's start
        ' point.
        If supportPlanSlope_radians = 0 Then
            purlinStartCoordinates_mm.X = startSupportCoordinates_mm.StartPoint.X
        Else
            distanceAlongSupport_ex_mm = distanceAlongSupport_mm
            ' Otherwise the plan run is converted to an X offset through the tangent of the
            ' support's plan slope. A slope of pi/2 makes the offset almost zero.
            plandDistanceAlongSupportOnPlan_mm = distanceAlongSupport_ex_mm / Math.Tan(supportPlanSlope_radians)
            ' Comparing the sums of the X values (twice each line's X midpoint) tells which side
            ' the end support lies on, and so whether X moves down or up from the support start.
            If (startSupportCoordinates_mm.StartPoint.X + startSupportCoordinates_mm.EndPoint.X) > (endSupportCoordinates_mm.StartPoint.X + endSupportCoordinates_mm.EndPoint.X) Then
                purlinStartCoordinates_mm.X = startSupportCoordinates_mm.StartPoint.X - plandDistanceAlongSupportOnPlan_mm
            Else
                purlinStartCoordinates_mm.X = startSupportCoordinates_mm.StartPoint.X + plandDistanceAlongSupportOnPlan_mm
            End If
        End If
        ' Calculate the insertion point of the purlin.
        purlinStartCoordinates_mm.Y = yOnPlan_mm
        ' The vertical rise is the sine of the slope times the slope length. In the example, 0.5 ×
        ' 1212.4 = 606.2.
        distanceAlongSupport_ex_mm = SINsupportSlope_radians * relativeDistanceAlongSupport_ex_mm
        ' Z is the support start Z plus the rise plus the sheeting height offset. Example: 0 +
        ' 606.2 + 86.6 = 692.8.
        purlinStartCoordinates_mm.Z = startSupportCoordinates_mm.StartPoint.Z + distanceAlongSupport_ex_mm + purlinSheetingDimensionOffsetHeight_mm
        ' Calculate the distance along the support on slope.
        distanceAlongSupport_ex_mm = distanceAlongSupport_mm
        ' The plan run is divided by the sine of the start support's plan slope. From here on,
        ' distanceAlongSupport_mm holds this quotient, and the end-point step reuses it.
        plandDistanceAlongSupport_mm = distanceAlongSupport_ex_mm / Math.Sin(supportPlanSlope_radians)
        distanceAlongSupport_mm = plandDistanceAlongSupport_mm
        distanceAlongSupport_ex_mm = SINsupportSlope_radians * relativeDistanceAlongSupport_ex_mm
        ' The start distance on slope is the hypotenuse of that length and the rise. With a plan
        ' slope of pi/2, this is sqrt(1050² + 606.2²) = 1212.4, which equals the slope length.
        distanceAlongStartSupportOnSlope_mm = Math.Sqrt((distanceAlongSupport_mm ^ 2) + (distanceAlongSupport_ex_mm ^ 2))
        ' Calculate the ending insertion point of the purlin.
        Dim deltaX As Double = endSupportCoordinates_mm.StartPoint.Y - startSupportCoordinates_mm.StartPoint.Y
        ' Shifts the start's length by the Y gap between the two supports' start points. The sign
        ' depends on whether the end support runs toward decreasing or increasing Y.
        Dim purlinTemp As Double
        If endSupportCoordinates_mm.StartPoint.Y > endSupportCoordinates_mm.EndPoint.Y Then
            purlinTemp = distanceAlongSupport_mm + deltaX
        Else
            purlinTemp = distanceAlongSupport_mm - deltaX
        End If
        ' The end X is derived from the end support's own plan slope, but the direction test below
        ' still compares both lines' X sums, with the signs reversed from the start case.
        supportPlanSlope_radians = endSupportCoordinates_mm.AbsXYSlope_radiansR
        If supportPlanSlope_radians = 0 Then
            purlinEndCoordinates_mm.X = endSupportCoordinates_mm.StartPoint.X
        Else
            distanceAlongSupport_ex_mm = purlinTemp
            plandDistanceAlongSupportOnPlan_mm = distanceAlongSupport_ex_mm / Math.Tan(supportPlanSlope_radians)
            If (startSupportCoordinates_mm.StartPoint.X + startSupportCoordinates_mm.EndPoint.X) > (endSupportCoordinates_mm.StartPoint.X + endSupportCoordinates_mm.EndPoint.X) Then
                purlinEndCoordinates_mm.X = endSupportCoordinates_mm.StartPoint.X + plandDistanceAlongSupportOnPlan_mm
            Else
                purlinEndCoordinates_mm.X = endSupportCoordinates_mm.StartPoint.X - plandDistanceAlongSupportOnPlan_mm
            End If
        End If
        ' Calculate the insertion point of the purlin.
        purlinEndCoordinates_mm.Y = yOnPlan_mm
        ' The end Z reuses the start support's rise and sheeting height, measured from the end
        ' support's start Z.
        distanceAlongSupport_ex_mm = SINsupportSlope_radians * relativeDistanceAlongSupport_ex_mm
        purlinEndCoordinates_mm.Z = endSupportCoordinates_mm.StartPoint.Z + distanceAlongSupport_ex_mm + purlinSheetingDimensionOffsetHeight_mm
        ' Calculate the distance along the support on slope.
        distanceAlongSupport_ex_mm = purlinTemp
        ' The end distance on slope is computed like the start one, but from the shifted length
        ' and the end support's plan slope.
        plandDistanceAlongSupportOnPlan_mm = distanceAlongSupport_ex_mm / Math.Sin(supportPlanSlope_radians)
        distanceAlongSupport_mm = plandDistanceAlongSupportOnPlan_mm
        distanceAlongSupport_ex_mm = SINsupportSlope_radians * relativeDistanceAlongSupport_ex_mm
        distanceAlongEndSupportOnSlope_mm = Math.Sqrt((distanceAlongSupport_mm ^ 2) + (distanceAlongSupport_ex_mm ^ 2))
    End Sub


    ''' <summary>
    ''' Positions the purlin based on the x coordinate in millimetres.
    ''' </summary>
    ''' <param name="x_mm">The x coordinate in millimetres.</param>
    Public Sub PositionFromX(ByVal x_mm As Double)
        ' Same flow as PositionFromY, but it delegates to PositionFromXOnPlan, so the purlin's X
        ' is fixed and Y is derived.
        If _purlinStartSupportMember IsNot Nothing And _purlinEndSupportMember IsNot Nothing Then
            Dim distanceAlongStartSupportOnSlope_mm As Double, distanceAlongEndSupportOnSlope_mm As Double
            Dim startSupportId As String, endSupportId As String
            Dim startSupportCoordinates_mm As Drawing.Line3DR, endSupportCoordinates_mm As Drawing.Line3DR
            Dim purlinStartCoordinates_ex_mm As New Drawing.Point3DR, purlinEndCoordinates_ex_mm As New Drawing.Point3DR
            ' Get the start and end coordinates of the support.
            Select Case _purlinStartSupportMember.GetType.ToString
                ' The support type is matched by full name, as in PositionFromY. The line and
                ' MemberId are captured for the worker and the parent comparison.
                Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.Rafter"
                    With CType(_purlinStartSupportMember, Rafter)
                        startSupportCoordinates_mm = New Drawing.Line3DR(.StartCoordinates_mm.ToPoint3DR, .EndCoordinates_mm.ToPoint3DR)
                        startSupportId = .MemberId
                    End With
                Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.HipRaker"
                    With CType(_purlinStartSupportMember, HipRaker)
                        startSupportCoordinates_mm = New Drawing.Line3DR(.StartCoordinates_mm.ToPoint3DR, .EndCoordinates_mm.ToPoint3DR)
                        startSupportId = .MemberId
                    End With
                Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.JackRafter"
                    With CType(_purlinStartSupportMember, JackRafter)
                        startSupportCoordinates_mm = New Drawing.Line3DR(.StartCoordinates_mm.ToPoint3DR, .EndCoordinates_mm.ToPoint3DR)
                        startSupportId = .MemberId
                    End With
            End Select
            Select Case _purlinEndSupportMember.GetType.ToString
                Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.Rafter"
                    With CType(_purlinEndSupportMember, Rafter)
                        endSupportCoordinates_mm = New Drawing.Line3DR(.StartCoordinates_mm.ToPoint3DR, .EndCoordinates_mm.ToPoint3DR)
                        endSupportId = .MemberId
                    End With
                Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.HipRaker"
                    With CType(_purlinEndSupportMember, HipRaker)
                        endSupportCoordinates_mm = New Drawing.Line3DR(.StartCoordinates_mm.ToPoint3DR, .EndCoordinates_mm.ToPoint3DR)
                        endSupportId = .MemberId
                    End With
                Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.JackRafter"
                    With CType(_purlinEndSupportMember, JackRafter)
                        endSupportCoordinates_mm = New Drawing.Line3DR(.StartCoordinates_mm.ToPoint3DR, .EndCoordinates_mm.ToPoint3DR)
                        endSupportId = .MemberId
                    End With
            End Select
            ' Results come back through the ByRef arguments, as in the Y variant.
            PositionFromXOnPlan(x_mm, startSupportCoordinates_mm, endSupportCoordinates_mm, _sheetingDimension_mm, distanceAlongStartSupportOnSlope_mm, distanceAlongEndSupportOnSlope_mm, purlinStartCoordinates_ex_mm, purlinEndCoordinates_ex_mm)
            ' Same parent-id selection: start first, and the value is unchanged if neither id
            ' matches.
            Select Case _parent.Parent.ParentMemberId
                Case startSupportId : _distanceAlongMember_mm = distanceAlongStartSupportOnSlope_mm
                Case endSupportId : _distanceAlongMember_mm = distanceAlongEndSupportOnSlope_mm
            End Select
            ' The end points are replaced with new objects built from the computed points.
            _startCoordinates_mm = New Coordinates(purlinStartCoordinates_ex_mm)
            _endCoordinates_mm = New Coordinates(purlinEndCoordinates_ex_mm)
        End If
    End Sub


    Public Sub PositionFromXOnPlan(ByVal xOnPlan_mm As Double, ByVal startSupportCoordinates_mm As Drawing.Line3DR, ByVal endSupportCoordinates_mm As Drawing.Line3DR, ByVal purlinSheetingDimension_mm As Double, ByRef distanceAlongStartSupportOnSlope_mm As Double, ByRef distanceAlongEndSupportOnSlope_mm As Double, ByRef purlinStartCoordinates_mm As Drawing.Point3DR, ByRef purlinEndCoordinates_mm As Drawing.Point3DR)
        ' The mirror of PositionFromYOnPlan with X and Y swapped. Slope is taken in the XZ plane
        ' of the start support and is used for both ends' Z.
        Dim supportSlope_radians As Double = startSupportCoordinates_mm.AbsXZSlope_radiansR
        Dim SINsupportSlope_radians As Double = Math.Sin(supportSlope_radians)
        Dim purlinSheetingDimensionOffsetLength_mm As Double = SheetingDimensionOffsetLength_mm(supportSlope_radians, purlinSheetingDimension_mm)
        Dim purlinSheetingDimensionOffsetHeight_mm As Double = SheetingDimensionOffsetHeight_mm(supportSlope_radians, purlinSheetingDimension_mm)
        ' Plan run along X from the support start to the target X, plus the sheeting length
        ' offset. Example: 0 to 1000 at 30 degrees with sheeting 100 gives 1050.
        Dim distanceAlongSupport_ex_mm As Double = Math.Abs(startSupportCoordinates_mm.StartPoint.X - xOnPlan_mm) + purlinSheetingDimensionOffsetLength_mm
        Dim distanceAlongSupport_mm As Double = distanceAlongSupport_ex_mm
        Dim distanceAlongSupportOnSlope_mm As Double = distanceAlongSupport_mm / Math.Cos(supportSlope_radians)
        Dim relativeDistanceAlongSupport_ex_mm As Double = distanceAlongSupportOnSlope_mm
        Dim plandDistanceAlongSupport_mm As Double
        ' Calculate the insertion point of the purlin.
        Dim supportPlanSlope_radians As Double = startSupportCoordinates_mm.AbsYXSlope_radiansR
        Dim plandDistanceAlongSupportOnPlan_mm As Double
        ' Both ends take the requested X. Only Y and Z are derived.
        purlinStartCoordinates_mm.X = xOnPlan_mm
        ' Zero plan slope keeps the support start Y. Otherwise Y is offset by the run over the
        ' tangent, with the direction chosen by comparing the two lines' Y sums.
        If supportPlanSlope_radians = 0 Then
            purlinStartCoordinates_mm.Y = startSupportCoordinates_mm.StartPoint.Y
        Else
            distanceAlongSupport_ex_mm = distanceAlongSupport_mm
            plandDistanceAlongSupportOnPlan_mm = distanceAlongSupport_ex_mm / Math.Tan(supportPlanSlope_radians)
            If (startSupportCoordinates_mm.StartPoint.Y + startSupportCoordinates_mm.EndPoint.Y) > (endSupportCoordinates_mm.StartPoint.Y + endSupportCoordinates_mm.EndPoint.Y) Then
                purlinStartCoordinates_mm.Y = startSupportCoordinates_mm.StartPoint.Y - plandDistanceAlongSupportOnPlan_mm
            Else
                purlinStartCoordinates_mm.Y = startSupportCoordinates_mm.StartPoint.Y + plandDistanceAlongSupportOnPlan_mm
            End If
        End If
        ' Calculate the insertion point of the purlin.
        distanceAlongSupport_ex_mm = SINsupportSlope_radians * relativeDistanceAlongSupport_ex_mm
        ' Z is the support start Z plus sin(slope) × slope length plus the sheeting height. In the
        ' example: 0 + 606.2 + 86.6 = 692.8.
        purlinStartCoordinates_mm.Z = startSupportCoordinates_mm.StartPoint.Z + distanceAlongSupport_ex_mm + purlinSheetingDimensionOffsetHeight_mm
        ' Calculate the distance along the support on slope.
        distanceAlongSupport_ex_mm = distanceAlongSupport_mm
        ' This is the plan run over the sine of the start support's plan slope. It replaces
        ' distanceAlongSupport_mm and is the base for the end's shifted length.
        plandDistanceAlongSupport_mm = distanceAlongSupport_ex_mm / Math.Sin(supportPlanSlope_radians)
        distanceAlongSupport_mm = plandDistanceAlongSupport_mm
        distanceAlongSupport_ex_mm = SINsupportSlope_radians * relativeDistanceAlongSupport_ex_mm
        ' The start distance on slope is the hypotenuse of that length and the vertical rise.
        distanceAlongStartSupportOnSlope_mm = Math.Sqrt((distanceAlongSupport_mm ^ 2) + (distanceAlongSupport_ex_mm ^ 2))
        ' Calculate the ending insertion point of the purlin.
        Dim deltaY As Double = endSupportCoordinates_mm.StartPoint.X - startSupportCoordinates_mm.StartPoint.X
        Dim purlinTemp As Double
        ' Adds or subtracts the X gap between the two supports' start points, depending on which
        ' way the end support runs in X.
        If endSupportCoordinates_mm.StartPoint.X > endSupportCoordinates_mm.EndPoint.X Then
            purlinTemp = distanceAlongSupport_mm + deltaY
        Else
            purlinTemp = distanceAlongSupport_mm - deltaY
        End If
        ' The end support's own plan slope drives the end Y offset, with signs opposite to the
        ' start case.
        supportPlanSlope_radians = endSupportCoordinates_mm.AbsYXSlope_radiansR
        purlinEndCoordinates_mm.X = xOnPlan_mm
        If supportPlanSlope_radians = 0 Then
            purlinEndCoordinates_mm.Y = endSupportCoordinates_mm.StartPoint.Y
        Else
            distanceAlongSupport_ex_mm = purlinTemp
            plandDistanceAlongSupportOnPlan_mm = distanceAlongSupport_ex_mm / Math.Tan(supportPlanSlope_radians)
            If (startSupportCoordinates_mm.StartPoint.Y + startSupportCoordinates_mm.EndPoint.Y) > (endSupportCoordinates_mm.StartPoint.Y + endSupportCoordinates_mm.EndPoint.Y) Then
                purlinEndCoordinates_mm.Y = endSupportCoordinates_mm.StartPoint.Y + plandDistanceAlongSupportOnPlan_mm
            Else
                purlinEndCoordinates_mm.Y = endSupportCoordinates_mm.StartPoint.Y - plandDistanceAlongSupportOnPlan_mm
            End If
        End If
        ' Calculate the insertion point of the purlin.
        distanceAlongSupport_ex_mm = SINsupportSlope_radians * relativeDistanceAlongSupport_ex_mm
        ' The end Z reuses the start support's rise and sheeting height, measured from the end
        ' support's start Z.
        purlinEndCoordinates_mm.Z = endSupportCoordinates_mm.StartPoint.Z + distanceAlongSupport_ex_mm + purlinSheetingDimensionOffsetHeight_mm
        ' Calculate the distance along the support on slope.
        distanceAlongSupport_ex_mm = purlinTemp
        plandDistanceAlongSupportOnPlan_mm = distanceAlongSupport_ex_mm / Math.Sin(supportPlanSlope_radians)
        distanceAlongSupport_mm = plandDistanceAlongSupportOnPlan_mm
        distanceAlongSupport_ex_mm = SINsupportSlope_radians * relativeDistanceAlongSupport_ex_mm
        ' The end distance on slope combines the shifted length over the end support's plan slope
        ' sine with the same rise.
        distanceAlongEndSupportOnSlope_mm = Math.Sqrt((distanceAlongSupport_mm ^ 2) + (distanceAlongSupport_ex_mm ^ 2))
    End Sub


    ''' <summary>
    ''' Same guard, support resolution and write-back as PositionFromY. The input is a distance
    ''' measured up the slope instead of a plan coordinate.
    ''' </summary>
    Public Sub PositionFromNormalDistanceAlongSupport(ByVal normalDistanceAlongSupport_mm As Double)
        If _purlinStartSupportMember IsNot Nothing And _purlinEndSupportMember IsNot Nothing Then
            Dim distanceAlongStartSupportOnSlope_mm As Double, distanceAlongEndSupportOnSlope_mm As Double
            Dim startSupportId As String, endSupportId As String
            Dim startSupportCoordinates_mm As Drawing.Line3DR, endSupportCoordinates_mm As Drawing.Line3DR
            Dim purlinStartCoordinates_ex_mm As New Drawing.Point3DR, purlinEndCoordinates_ex_mm As New Drawing.Point3DR
            ' Get the start and end coordinates of the support.
            Select Case _purlinStartSupportMember.GetType.ToString
                ' The support is matched by full type name and turned into a line plus MemberId
                ' for the overload below.
                Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.Rafter"
                    With CType(_purlinStartSupportMember, Rafter)
                        startSupportCoordinates_mm = New Drawing.Line3DR(.StartCoordinates_mm.ToPoint3DR, .EndCoordinates_mm.ToPoint3DR)
                        startSupportId = .MemberId
                    End With
                Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.HipRaker"
                    With CType(_purlinStartSupportMember, HipRaker)
                        startSupportCoordinates_mm = New Drawing.Line3DR(.StartCoordinates_mm.ToPoint3DR, .EndCoordinates_mm.ToPoint3DR)
                        startSupportId = .MemberId
                    End With
                Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.JackRafter"
                    With CType(_purlinStartSupportMember, JackRafter)
                        startSupportCoordinates_mm = New Drawing.Line3DR(.StartCoordinates_mm.ToPoint3DR, .EndCoordinates_mm.ToPoint3DR)
                        startSupportId = .MemberId
                    End With
            End Select
            Select Case _purlinEndSupportMember.GetType.ToString
                Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.Rafter"
                    With CType(_purlinEndSupportMember, Rafter)
                        endSupportCoordinates_mm = New Drawing.Line3DR(.StartCoordinates_mm.ToPoint3DR, .EndCoordinates_mm.ToPoint3DR)
                        endSupportId = .MemberId
                    End With
                Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.HipRaker"
                    With CType(_purlinEndSupportMember, HipRaker)
                        endSupportCoordinates_mm = New Drawing.Line3DR(.StartCoordinates_mm.ToPoint3DR, .EndCoordinates_mm.ToPoint3DR)
                        endSupportId = .MemberId
                    End With
                Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.JackRafter"
                    With CType(_purlinEndSupportMember, JackRafter)
                        endSupportCoordinates_mm = New Drawing.Line3DR(.StartCoordinates_mm.ToPoint3DR, .EndCoordinates_mm.ToPoint3DR)
                        endSupportId = .MemberId
                    End With
            End Select
            ' Calls the eight-argument overload, which returns the points and slope distances
            ' through ByRef.
            PositionFromNormalDistanceAlongSupport(normalDistanceAlongSupport_mm, startSupportCoordinates_mm, endSupportCoordinates_mm, _sheetingDimension_mm, distanceAlongStartSupportOnSlope_mm, distanceAlongEndSupportOnSlope_mm, purlinStartCoordinates_ex_mm, purlinEndCoordinates_ex_mm)
            ' Start id takes precedence. If neither id equals the parent member's id,
            ' DistanceAlongMember_mm is left unchanged.
            Select Case _parent.Parent.ParentMemberId
                Case startSupportId : _distanceAlongMember_mm = distanceAlongStartSupportOnSlope_mm
                Case endSupportId : _distanceAlongMember_mm = distanceAlongEndSupportOnSlope_mm
            End Select
            ' Replaces both Coordinates objects with new ones.
            _startCoordinates_mm = New Coordinates(purlinStartCoordinates_ex_mm)
            _endCoordinates_mm = New Coordinates(purlinEndCoordinates_ex_mm)
        End If
    End Sub


    Public Sub PositionFromNormalDistanceAlongSupport(ByVal normalDistanceAlongSupportOnSlope_mm As Double, ByVal startSupportCoordinates_mm As Drawing.Line3DR, ByVal endSupportCoordinates_mm As Drawing.Line3DR, ByVal purlinSheetingDimension_mm As Double, ByRef distanceAlongStartSupportOnSlope_mm As Double, ByRef distanceAlongEndSupportOnSlope_mm As Double, ByRef purlinStartCoordinates_mm As Drawing.Point3DR, ByRef purlinEndCoordinates_mm As Drawing.Point3DR)
        ' The slope comes from the start support in the YZ plane, as in PositionFromYOnPlan, and
        ' is applied to both ends.
        Dim supportSlope_radians As Double = startSupportCoordinates_mm.AbsYZSlope_radiansR
        Dim SINsupportSlope_radians As Double = Math.Sin(supportSlope_radians)
        Dim purlinSheetingDimensionOffsetLength_mm As Double = SheetingDimensionOffsetLength_mm(supportSlope_radians, purlinSheetingDimension_mm)
        Dim purlinSheetingDimensionOffsetHeight_mm As Double = SheetingDimensionOffsetHeight_mm(supportSlope_radians, purlinSheetingDimension_mm)
        ' The slope distance is projected to plan with cosine, and no sheeting offset is added
        ' here. Example: 2000 mm at 30 degrees gives 1732.1 mm.
        Dim distanceAlongSupport_mm As Double = Math.Cos(supportSlope_radians) * normalDistanceAlongSupportOnSlope_mm
        Dim distanceAlongSupport_ex_mm As Double = distanceAlongSupport_mm
        ' Calculate the insertion point of the purlin.
        Dim supportPlanSlope_radians As Double = startSupportCoordinates_mm.AbsXYSlope_radiansR
        Dim plandDistanceAlongSupportOnPlan_mm As Double
        ' Zero plan slope keeps the support start X. Otherwise the plan length over the tangent
        ' gives the X offset, with the direction from the X-sum comparison.
        If supportPlanSlope_radians = 0 Then
            purlinStartCoordinates_mm.X = startSupportCoordinates_mm.StartPoint.X
        Else
            plandDistanceAlongSupportOnPlan_mm = distanceAlongSupport_ex_mm / Math.Tan(supportPlanSlope_radians)
            If (startSupportCoordinates_mm.StartPoint.X + startSupportCoordinates_mm.EndPoint.X) > (endSupportCoordinates_mm.StartPoint.X + endSupportCoordinates_mm.EndPoint.X) Then
                purlinStartCoordinates_mm.X = startSupportCoordinates_mm.StartPoint.X - plandDistanceAlongSupportOnPlan_mm
            Else
                purlinStartCoordinates_mm.X = startSupportCoordinates_mm.StartPoint.X + plandDistanceAlongSupportOnPlan_mm
            End If
        End If
        ' Calculate the insertion point of the purlin.
        If startSupportCoordinates_mm.StartPoint.Y > startSupportCoordinates_mm.EndPoint.Y Then
            ' The sheeting length offset is subtracted from the plan length before moving along Y,
            ' in the support's direction. Example: 1732.1 - 50 = 1682.1 mm from the support start
            ' Y.
            purlinStartCoordinates_mm.Y = startSupportCoordinates_mm.StartPoint.Y - (distanceAlongSupport_ex_mm - purlinSheetingDimensionOffsetLength_mm)
        Else
            purlinStartCoordinates_mm.Y = startSupportCoordinates_mm.StartPoint.Y + (distanceAlongSupport_ex_mm - purlinSheetingDimensionOffsetLength_mm)
        End If
        distanceAlongSupport_ex_mm = SINsupportSlope_radians * normalDistanceAlongSupportOnSlope_mm
        ' Z rises by sine times the slope input directly: 0.5 × 2000 = 1000, plus the 86.6 mm
        ' sheeting height.
        purlinStartCoordinates_mm.Z = startSupportCoordinates_mm.StartPoint.Z + distanceAlongSupport_ex_mm + purlinSheetingDimensionOffsetHeight_mm
        ' Calculate the distance along the support on slope.
        distanceAlongSupport_ex_mm = distanceAlongSupport_mm
        ' Divides by the sine of the start support's plan slope. The quotient becomes the base
        ' length for the end point.
        Dim plandDistanceAlongSupport_mm As Double = distanceAlongSupport_ex_mm / Math.Sin(supportPlanSlope_radians)
        distanceAlongSupport_mm = plandDistanceAlongSupport_mm
        distanceAlongSupport_ex_mm = SINsupportSlope_radians * normalDistanceAlongSupportOnSlope_mm
        ' Start distance on slope is the hypotenuse of that length and the rise. With a plan slope
        ' of pi/2 this is sqrt(1732.1² + 1000²) = 2000, the input.
        distanceAlongStartSupportOnSlope_mm = Math.Sqrt((distanceAlongSupport_mm ^ 2) + (distanceAlongSupport_ex_mm ^ 2))
        ' Calculate the ending insertion point of the purlin.
        Dim deltaZ As Double = endSupportCoordinates_mm.StartPoint.Y - startSupportCoordinates_mm.StartPoint.Y
        Dim purlinTemp As Double
        If endSupportCoordinates_mm.StartPoint.Y > endSupportCoordinates_mm.EndPoint.Y Then
            ' Shifts the base length by the Y gap between the supports' start points, with the
            ' sign set by the end support's Y direction.
            purlinTemp = distanceAlongSupport_mm + deltaZ
        Else
            purlinTemp = distanceAlongSupport_mm - deltaZ
        End If
        ' The end X uses the end support's plan slope, with signs reversed from the start case.
        supportPlanSlope_radians = endSupportCoordinates_mm.AbsXYSlope_radiansR
        If supportPlanSlope_radians = 0 Then
            purlinEndCoordinates_mm.X = endSupportCoordinates_mm.StartPoint.X
        Else
            distanceAlongSupport_ex_mm = purlinTemp
            plandDistanceAlongSupportOnPlan_mm = distanceAlongSupport_ex_mm / Math.Tan(supportPlanSlope_radians)
            If (startSupportCoordinates_mm.StartPoint.X + startSupportCoordinates_mm.EndPoint.X) > (endSupportCoordinates_mm.StartPoint.X + endSupportCoordinates_mm.EndPoint.X) Then
                purlinEndCoordinates_mm.X = endSupportCoordinates_mm.StartPoint.X + plandDistanceAlongSupportOnPlan_mm
            Else
                purlinEndCoordinates_mm.X = endSupportCoordinates_mm.StartPoint.X - plandDistanceAlongSupportOnPlan_mm
            End If
        End If
        distanceAlongSupport_ex_mm = purlinTemp
        ' The end Y moves from the end support's start Y by the shifted length less the sheeting
        ' length offset, in the direction the end support runs.
        If endSupportCoordinates_mm.StartPoint.Y > endSupportCoordinates_mm.EndPoint.Y Then
            purlinEndCoordinates_mm.Y = endSupportCoordinates_mm.StartPoint.Y - (distanceAlongSupport_ex_mm - purlinSheetingDimensionOffsetLength_mm)
        Else
            purlinEndCoordinates_mm.Y = endSupportCoordinates_mm.StartPoint.Y + (distanceAlongSupport_ex_mm - purlinSheetingDimensionOffsetLength_mm)
        End If
        distanceAlongSupport_ex_mm = SINsupportSlope_radians * normalDistanceAlongSupportOnSlope_mm
        ' The end Z reuses the start support's rise and sheeting height, added to the end
        ' support's start Z.
        purlinEndCoordinates_mm.Z = endSupportCoordinates_mm.StartPoint.Z + distanceAlongSupport_ex_mm + purlinSheetingDimensionOffsetHeight_mm
        ' Calculate the distance along the support on slope.
        distanceAlongSupport_ex_mm = purlinTemp
        plandDistanceAlongSupportOnPlan_mm = distanceAlongSupport_ex_mm / Math.Sin(supportPlanSlope_radians)
        distanceAlongSupport_mm = plandDistanceAlongSupportOnPlan_mm
        distanceAlongSupport_ex_mm = SINsupportSlope_radians * normalDistanceAlongSupportOnSlope_mm
        ' The end distance on slope is the hypotenuse of the shifted length over the end support's
        ' plan slope sine and the rise.
        distanceAlongEndSupportOnSlope_mm = Math.Sqrt((distanceAlongSupport_mm ^ 2) + (distanceAlongSupport_ex_mm ^ 2))
    End Sub

End Class
