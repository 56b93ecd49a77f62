' Holds a multibeam's section dimensions, plan end points, dimension-label settings, failure flag
' and cover-area polygon, as the base for concrete multibeam graphics derived from ShapeGraphic.
' Values arrive either through the individual properties or through the SetProperties,
' SetPositionDetails, SetSectionDetails and SetSectionStatusDetails groups, which let a caller
' refresh position, section sizes or status separately. Section depth and flange width keep the
' inherited shape size in step, and each position-setting method recomputes the inherited position
' from the start point. The groups differ in how they handle rotation: some derive it from the end
' points, while others take it as a value.
Imports System.Drawing
Imports TallaTra.Drawing

Public MustInherit Class MultibeamGraphic : Inherits ShapeGraphic


#Region " Declarations "
    ''' <summary>
    ''' These fields are protected so derived classes and the bulk setters below can assign values
    ''' without the size and position side effects of the property setters.
    ''' </summary>
    Protected m_sectionDepth_mm As Single
    Protected m_flangeWidth_mm As Single
    Protected m_middleWebHeight_mm As Single
    Protected m_thickness_mm As Single
    Protected m_lipWidth_mm As Single
    Protected m_lipHeight_mm As Single
    Protected m_webArcRadiusOuter_mm As Single
    Protected m_webArcRadiusInner_mm As Single
    Protected m_flangeArcRadiusOuter_mm As Single
    Protected m_flangeArcRadiusInner_mm As Single
    Protected m_webIndent_mm As Single
    Protected m_outerWebHeight_mm As Single
    Protected m_startCoordinates_mm As TallaTra.Drawing.Point3DR
    Protected m_endCoordinates_mm As TallaTra.Drawing.Point3DR
    ''' <summary>
    ''' The back-of-web and dimension fields are only stored here; no member of this class acts on
    ''' them.
    ''' </summary>
    Protected _backOfWebOnLeft As Boolean
    Protected _dimensionVisible As Boolean
    Protected _dimensionFromEaves As Boolean
    Protected _dimensionText As String
    ''' <summary>
    ''' Several setting methods replace _sectionFailed and _coverAreaPolygon together. The
    ''' rotation-taking SetProperties overloads set only the flag, and the SetPositionDetails
    ''' overload that takes a polygon sets only the polygon.
    ''' </summary>
    Protected _sectionFailed As Boolean
    ''' <summary>
    ''' This field is private, unlike the others, so derived classes reach the name only through
    ''' SectionName.
    ''' </summary>
    Private _sectionName As String
    Protected _coverAreaPolygon As TallaTra.Drawing.Polygon2DF
    Protected _viewPurlinCoverZone As Boolean
#End Region

    ''' <summary>
    ''' The name is stored as given; no member here checks it against the section dimensions.
    ''' </summary>
    Public Property SectionName() As String
        Get
            Return _sectionName
        End Get
        Set(ByVal value As String)
            _sectionName = value
        End Set
    End Property

#Region " Properties "
    Public Property SectionDepth_mm() As Single
        Get
            Return m_sectionDepth_mm
        End Get
        Set(ByVal Value As Single)
            m_sectionDepth_mm = Value
            ' CInt rounds half to even before the value becomes the shape height: 152.5 gives 152
            ' and 153.5 gives 154.
            m_size.Height = CInt(m_sectionDepth_mm)
        End Set
    End Property

    Public Property FlangeWidth_mm() As Single
        Get
            Return m_flangeWidth_mm
        End Get
        Set(ByVal Value As Single)
            m_flangeWidth_mm = Value
            ' Flange width sets the shape width the same way, so the size tracks depth by flange
            ' width.
            m_size.Width = CInt(m_flangeWidth_mm)
        End Set
    End Property

    Public Property MiddleWebHeight_mm() As Single
        Get
            Return m_middleWebHeight_mm
        End Get
        Set(ByVal Value As Single)
            m_middleWebHeight_mm = Value
        End Set
    End Property

    Public Property Thickness_mm() As Single
        Get
            Return m_thickness_mm
        End Get
        Set(ByVal Value As Single)
            m_thickness_mm = Value
        End Set
    End Property

    Public Property LipWidth_mm() As Single
        Get
            Return m_lipWidth_mm
        End Get
        Set(ByVal Value As Single)
            m_lipWidth_mm = Value
        End Set
    End Property

    Public Property LipHeight_mm() As Single
        Get
            Return m_lipHeight_mm
        End Get
        Set(ByVal Value As Single)
            m_lipHeight_mm = Value
        End Set
    End Property

    Public Property WebArcRadiusOuter_mm() As Single
        Get
            Return m_webArcRadiusOuter_mm
        End Get
        Set(ByVal Value As Single)
            m_webArcRadiusOuter_mm = Value
        End Set
    End Property

    Public Property WebArcRadiusInner_mm() As Single
        Get
            Return m_webArcRadiusInner_mm
        End Get
        Set(ByVal Value As Single)
            m_webArcRadiusInner_mm = Value
        End Set
    End Property

    Public Property FlangeArcRadiusOuter_mm() As Single
        Get
            Return m_flangeArcRadiusOuter_mm
        End Get
        Set(ByVal Value As Single)
            m_flangeArcRadiusOuter_mm = Value
        End Set
    End Property

    Public Property FlangeArcRadiusInner_mm() As Single
        Get
            Return m_flangeArcRadiusInner_mm
        End Get
        Set(ByVal Value As Single)
            m_flangeArcRadiusInner_mm = Value
        End Set
    End Property

    Public Property WebIndent_mm() As Single
        Get
            Return m_webIndent_mm
        End Get
        Set(ByVal Value As Single)
            m_webIndent_mm = Value
        End Set
    End Property

    Public Property OuterWebHeight_mm() As Single
        Get
            Return m_outerWebHeight_mm
        End Get
        Set(ByVal Value As Single)
            m_outerWebHeight_mm = Value
        End Set
    End Property

    ''' <summary>
    ''' This property is overridable. Here, setting the start only moves the position to its rounded
    ''' X and Y, and unlike EavesBeamGraphic it leaves the rotation unchanged.
    ''' </summary>
    Public Overridable Property StartCoordinates_mm() As TallaTra.Drawing.Point3DR
        Get
            Return m_startCoordinates_mm
        End Get
        Set(ByVal Value As TallaTra.Drawing.Point3DR)
            m_startCoordinates_mm = Value
            m_position = New Point(CInt(m_startCoordinates_mm.X), CInt(m_startCoordinates_mm.Y))
        End Set
    End Property

    Public Overridable Property EndCoordinates_mm() As TallaTra.Drawing.Point3DR
        Get
            Return m_endCoordinates_mm
        End Get
        Set(ByVal Value As TallaTra.Drawing.Point3DR)
            ' Setting the end alone neither moves the position nor changes the rotation. Use a
            ' SetProperties or SetPositionDetails overload to keep the rotation in step with the
            ' end points.
            m_endCoordinates_mm = Value
        End Set
    End Property

    Public Property BackOfWebOnLeft() As Boolean
        Get
            Return _backOfWebOnLeft
        End Get
        Set(ByVal value As Boolean)
            _backOfWebOnLeft = value
        End Set
    End Property

    Public Property DimensionVisible() As Boolean
        Get
            Return _dimensionVisible
        End Get
        Set(ByVal value As Boolean)
            _dimensionVisible = value
        End Set
    End Property

    Public Property DimensionFromEaves() As Boolean
        Get
            Return _dimensionFromEaves
        End Get
        Set(ByVal value As Boolean)
            _dimensionFromEaves = value
        End Set
    End Property

    Public Property DimensionText() As String
        Get
            Return _dimensionText
        End Get
        Set(ByVal value As String)
            _dimensionText = value
        End Set
    End Property

    Public Property SectionFailed() As Boolean
        Get
            Return _sectionFailed
        End Get
        Set(ByVal value As Boolean)
            _sectionFailed = value
        End Set
    End Property

    Public Property CoverAreaPolygon() As TallaTra.Drawing.Polygon2DF
        Get
            Return _coverAreaPolygon
        End Get
        Set(ByVal value As TallaTra.Drawing.Polygon2DF)
            _coverAreaPolygon = value
        End Set
    End Property

    ''' <summary>
    ''' This property has no access modifier, so like other class members it defaults to Public.
    ''' </summary>
    Property ViewPurlinCoverZone() As Boolean
        Get
            Return _viewPurlinCoverZone
        End Get
        Set(ByVal value As Boolean)
            _viewPurlinCoverZone = value
        End Set
    End Property

#End Region

#Region " Set Properties "
    ''' <summary>
    ''' Writes the end points straight to the fields, bypassing the overridable coordinate
    ''' properties. It then derives the position from the start, sets the rotation from start to end
    ''' through the Rotation property, and replaces the failure flag and the cover polygon.
    ''' </summary>
    Sub SetProperties(ByVal startCoordinates_mm As TallaTra.Drawing.Point3DR, ByVal endCoordinates_mm As TallaTra.Drawing.Point3DR, ByVal sectionFailed As Boolean, ByVal coverAreaPolygon As TallaTra.Drawing.Polygon2DF)
        m_startCoordinates_mm = startCoordinates_mm
        m_endCoordinates_mm = endCoordinates_mm
        ' For example, a start of (1200.6, 300.4, 50) gives the position (1201, 300), and Z is
        ' dropped.
        m_position = New Point(CInt(m_startCoordinates_mm.X), CInt(m_startCoordinates_mm.Y))
        Rotation = TallaTra.Drawing.Line2DF.AngleF(m_startCoordinates_mm.ToPointF, m_endCoordinates_mm.ToPointF)
        _sectionFailed = sectionFailed
        _coverAreaPolygon = coverAreaPolygon

    End Sub

    ''' <summary>
    ''' Runs the four-argument overload first for position, rotation and status, then stores the
    ''' section sizes. Depth and flange width go through their properties so m_size follows, while
    ''' the other sizes are written straight to the fields.
    ''' </summary>
    Sub SetProperties(ByVal startCoordinates_mm As TallaTra.Drawing.Point3DR, ByVal endCoordinates_mm As TallaTra.Drawing.Point3DR, ByVal sectionFailed As Boolean, ByVal coverAreaPolygon As TallaTra.Drawing.Polygon2DF, ByVal sectionName As String, ByVal sectionDepth_mm As Single, ByVal flangeWidth_mm As Single, ByVal middleWebHeight_mm As Single, ByVal thickness_mm As Single, ByVal lipWidth_mm As Single, ByVal lipHeight_mm As Single, ByVal webArcRadiusOuter_mm As Single, ByVal webArcRadiusInner_mm As Single, ByVal flangeArcRadiusOuter_mm As Single, ByVal flangeArcRadiusInner_mm As Single, ByVal webIndent_mm As Single, ByVal outerWebHeight_mm As Single)
        SetProperties(startCoordinates_mm, endCoordinates_mm, sectionFailed, coverAreaPolygon)

        _sectionName = sectionName
        Me.SectionDepth_mm = sectionDepth_mm
        Me.FlangeWidth_mm = flangeWidth_mm
        m_middleWebHeight_mm = middleWebHeight_mm
        m_thickness_mm = thickness_mm
        m_lipWidth_mm = lipWidth_mm
        m_lipHeight_mm = lipHeight_mm
        m_webArcRadiusOuter_mm = webArcRadiusOuter_mm
        m_webArcRadiusInner_mm = webArcRadiusInner_mm
        m_flangeArcRadiusOuter_mm = flangeArcRadiusOuter_mm
        m_flangeArcRadiusInner_mm = flangeArcRadiusInner_mm
        m_webIndent_mm = webIndent_mm
        m_outerWebHeight_mm = outerWebHeight_mm

    End Sub

    ''' <summary>
    ''' Takes the rotation as a given value and writes it to m_rotation directly rather than through
    ''' the Rotation property, so the stored angle need not match the line from start to end. The
    ''' cover-area polygon keeps its earlier value.
    ''' </summary>
    Sub SetProperties(ByVal startCoordinates_mm As TallaTra.Drawing.Point3DR, ByVal endCoordinates_mm As TallaTra.Drawing.Point3DR, ByVal rotation As Single, ByVal dimensionText As String, ByVal backOfWebOnLeft As Boolean, ByVal dimensionFromEaves As Boolean, ByVal sectionFailed As Boolean)
        m_startCoordinates_mm = startCoordinates_mm
        m_endCoordinates_mm = endCoordinates_mm
        m_position = New Point(CInt(m_startCoordinates_mm.X), CInt(m_startCoordinates_mm.Y))
        m_rotation = rotation
        _dimensionText = dimensionText
        _backOfWebOnLeft = backOfWebOnLeft
        _dimensionFromEaves = dimensionFromEaves
        _sectionFailed = sectionFailed

    End Sub

    ''' <summary>
    ''' Uses the same layering as the second overload: position, label settings and failure flag
    ''' come from the seven-argument overload, then the section sizes are stored.
    ''' </summary>
    Sub SetProperties(ByVal startCoordinates_mm As TallaTra.Drawing.Point3DR, ByVal endCoordinates_mm As TallaTra.Drawing.Point3DR, ByVal rotation As Single, ByVal dimensionText As String, ByVal backOfWebOnLeft As Boolean, ByVal dimensionFromEaves As Boolean, ByVal sectionFailed As Boolean, ByVal sectionName As String, ByVal sectionDepth_mm As Single, ByVal flangeWidth_mm As Single, ByVal middleWebHeight_mm As Single, ByVal thickness_mm As Single, ByVal lipWidth_mm As Single, ByVal lipHeight_mm As Single, ByVal webArcRadiusOuter_mm As Single, ByVal webArcRadiusInner_mm As Single, ByVal flangeArcRadiusOuter_mm As Single, ByVal flangeArcRadiusInner_mm As Single, ByVal webIndent_mm As Single, ByVal outerWebHeight_mm As Single)
        SetProperties(startCoordinates_mm, endCoordinates_mm, rotation, dimensionText, backOfWebOnLeft, dimensionFromEaves, sectionFailed)

        _sectionName = sectionName
        Me.SectionDepth_mm = sectionDepth_mm
        Me.FlangeWidth_mm = flangeWidth_mm
        m_middleWebHeight_mm = middleWebHeight_mm
        m_thickness_mm = thickness_mm
        m_lipWidth_mm = lipWidth_mm
        m_lipHeight_mm = lipHeight_mm
        m_webArcRadiusOuter_mm = webArcRadiusOuter_mm
        m_webArcRadiusInner_mm = webArcRadiusInner_mm
        m_flangeArcRadiusOuter_mm = flangeArcRadiusOuter_mm
        m_flangeArcRadiusInner_mm = flangeArcRadiusInner_mm
        m_webIndent_mm = webIndent_mm
        m_outerWebHeight_mm = outerWebHeight_mm

    End Sub

    ''' <summary>
    ''' Updates placement and cover area only, leaving the failure flag and the section sizes as
    ''' they were. The rotation is derived from the end points through the Rotation property.
    ''' </summary>
    Sub SetPositionDetails(ByVal startCoordinates_mm As TallaTra.Drawing.Point3DR, ByVal endCoordinates_mm As TallaTra.Drawing.Point3DR, ByVal coverAreaPolygon As TallaTra.Drawing.Polygon2DF)
        m_startCoordinates_mm = startCoordinates_mm
        m_endCoordinates_mm = endCoordinates_mm
        m_position = New Point(CInt(m_startCoordinates_mm.X), CInt(m_startCoordinates_mm.Y))
        Me.Rotation = TallaTra.Drawing.Line2DF.AngleF(m_startCoordinates_mm.ToPointF, m_endCoordinates_mm.ToPointF)

        _coverAreaPolygon = coverAreaPolygon
    End Sub

    ''' <summary>
    ''' Sets placement and label settings, with the supplied rotation written to the field. The
    ''' failure flag and the cover polygon are not touched.
    ''' </summary>
    Sub SetPositionDetails(ByVal startCoordinates_mm As TallaTra.Drawing.Point3DR, ByVal endCoordinates_mm As TallaTra.Drawing.Point3DR, ByVal dimensionText As String, ByVal backOfWebOnLeft As Boolean, ByVal dimensionFromEaves As Boolean, ByVal rotation As Single)
        m_startCoordinates_mm = startCoordinates_mm
        m_endCoordinates_mm = endCoordinates_mm
        m_position = New Point(CInt(m_startCoordinates_mm.X), CInt(m_startCoordinates_mm.Y))
        m_rotation = rotation
        _dimensionText = dimensionText
        _backOfWebOnLeft = backOfWebOnLeft
        _dimensionFromEaves = dimensionFromEaves

    End Sub

    ''' <summary>
    ''' Replaces the section sizes, name, failure flag and cover polygon without touching the end
    ''' points, position or rotation. It can therefore be combined with a SetPositionDetails call in
    ''' either order.
    ''' </summary>
    Sub SetSectionDetails(ByVal sectionName As String, ByVal sectionDepth_mm As Single, ByVal flangeWidth_mm As Single, ByVal middleWebHeight_mm As Single, ByVal thickness_mm As Single, ByVal lipWidth_mm As Single, ByVal lipHeight_mm As Single, ByVal webArcRadiusOuter_mm As Single, ByVal webArcRadiusInner_mm As Single, ByVal flangeArcRadiusOuter_mm As Single, ByVal flangeArcRadiusInner_mm As Single, ByVal webIndent_mm As Single, ByVal outerWebHeight_mm As Single, ByVal sectionFailed As Boolean, ByVal coverAreaPolygon As TallaTra.Drawing.Polygon2DF)
        _sectionName = sectionName
        Me.SectionDepth_mm = sectionDepth_mm
        Me.FlangeWidth_mm = flangeWidth_mm
        m_middleWebHeight_mm = middleWebHeight_mm
        m_thickness_mm = thickness_mm
        m_lipWidth_mm = lipWidth_mm
        m_lipHeight_mm = lipHeight_mm
        m_webArcRadiusOuter_mm = webArcRadiusOuter_mm
        m_webArcRadiusInner_mm = webArcRadiusInner_mm
        m_flangeArcRadiusOuter_mm = flangeArcRadiusOuter_mm
        m_flangeArcRadiusInner_mm = flangeArcRadiusInner_mm
        m_webIndent_mm = webIndent_mm
        m_outerWebHeight_mm = outerWebHeight_mm
        _sectionFailed = sectionFailed
        _coverAreaPolygon = coverAreaPolygon

    End Sub

    ''' <summary>
    ''' Changes only the failure flag and the cover polygon, leaving the geometry and section sizes
    ''' as they are.
    ''' </summary>
    Sub SetSectionStatusDetails(ByVal sectionFailed As Boolean, ByVal coverAreaPolygon As TallaTra.Drawing.Polygon2DF)
        _sectionFailed = sectionFailed
        _coverAreaPolygon = coverAreaPolygon
    End Sub
#End Region

End Class
