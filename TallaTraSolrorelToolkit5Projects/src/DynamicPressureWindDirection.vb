''' <summary>
''' Holds the wind-loading inputs and results for one wind sector, and other code fills most of them
''' in through plain get/set properties. The two headline results, dynamic pressure q and size
''' effect factor Ca, each keep a calculated copy and an overridden copy. The un-suffixed property
''' picks one copy using the parent collection's OverrideCalculatedResults flag. A separate indexed
''' Ca property works out a fresh value: it loads the diagonal dimension into the shared BreApps
''' control, runs its calculation and reads the figure for this sector. Parent must be a
''' DynamicPressureWindDirections before the switching properties are used.
''' </summary>
Public Class DynamicPressureWindDirection

#Region " Private storage "
    ''' <summary>
    ''' Taken from BreApps.SharedInstance in the constructor, so every instance drives the same
    ''' control object.
    ''' </summary>
    Private _breApps As BreApps
    ''' <summary>
    ''' Typed as Object, but the switching properties cast it to DynamicPressureWindDirections and
    ''' read a member from it, so a parent that is Nothing or of another type makes them throw.
    ''' </summary>
    Private _parent As Object = Nothing
    ''' <summary>
    ''' Sector index, which WindAngle_degrees turns into degrees at 30 per step and which selects
    ''' the HybridCa entry for this direction.
    ''' </summary>
    Private _windSector As Integer
    ''' <summary>
    ''' Site geometry and fetch inputs are held as Single, while the derived factors from
    ''' TopographicIncrement_Sh onward are Double.
    ''' </summary>
    Private _crestHeight_Z As Single = 0
    Private _siteLocation_X As Single = 0
    Private _upwindLength_LU As Single = 0
    Private _downwindLength_LD As Single = 0
    Private _baseAltitude As Single = 0
    Private _obstructionHeight_Ho As Single = 0
    Private _obstructionSpacing_Xo As Single = 0
    Private _fetchesToSea As Single = 0
    Private _fetchesInTown As Single = 0
    Private _topographicIncrement_Sh As Double = 0
    Private _fetchFactor_Sc As Double = 0
    Private _fetchAdjustmentFactor_Tc As Double = 0
    Private _turbulenceFactor_St As Double = 0
    Private _turbulenceAdjustmentFactor_Tt As Double = 0
    Private _effectiveWindSpeed_Ve As Double = 0
    Private _directionFactor_Sd As Double = 0
    Private _distanceToSea_km As Double = 0
    Private _distanceToTown_km As Double = 0
    Private _altitudeFactor_Sa As Double = 0
    Private _obstructionHeight_Ho_m As Double = 0
    Private _obstructionSpacing_Xo_m As Double = 0
    Private _displacementHeight_Hd As Double = 0
    Private _effectiveHeight_He As Double = 0
    Private _gustPeakFactor_gt As Double = 0
    Private _siteWindSpeed_Vs As Double = 0
    Private _terrainAndBuildingFactor_Sb As Double = 0
    ''' <summary>
    ''' The calculated and overridden values are stored separately, so flipping the override flag
    ''' switches between them without losing either one.
    ''' </summary>
    Private _dynamicPressure_q_calculated As Double = 0
    Private _dynamicPressure_q_overriden As Double = 0
    Private _sizeEffectFactor_Ca_calculated As Double = 0
    Private _sizeEffectFactor_Ca_overriden As Double = 0
#End Region

#Region " Public methods "
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Both constructors pass through here, so _breApps is set whichever one is used.
        _breApps = BreApps.SharedInstance
    End Sub
    Public Sub New(ByVal parent As Object)
        ' Me.New() runs first, so the shared control is fetched before the parent is stored.
        Me.New()
        _parent = parent
    End Sub
#End Region

#Region " Public properties "
    ''' <summary>
    ''' XmlIgnore keeps the back-reference out of XML serialization, so after deserializing through
    ''' the parameterless constructor Parent is Nothing until something sets it, and
    ''' DynamicPressure_q and SizeEffectFactor_Ca cannot be used until then.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property Parent() As Object
        Get
            Return _parent
        End Get
        Set(ByVal Value As Object)
            _parent = Value
        End Set
    End Property
    Public Property WindSector() As Integer
        Get
            Return _windSector
        End Get
        Set(ByVal value As Integer)
            _windSector = value
        End Set
    End Property
    ''' <summary>
    ''' Wind direction in degrees
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property WindAngle_degrees() As Double
        Get
            ' 30 degrees per sector, wrapped at 360: sector 0 gives 0, sector 3 gives 90, sector
            ' 11 gives 330 and sector 12 wraps back to 0.
            Return ((_windSector * 30) Mod 360)
        End Get
    End Property
    Public Property CrestHeight_Z() As Single
        Get
            Return _crestHeight_Z
        End Get
        Set(ByVal value As Single)
            _crestHeight_Z = value
        End Set
    End Property
    Public Property SiteLocation_X() As Single
        Get
            Return _siteLocation_X
        End Get
        Set(ByVal value As Single)
            _siteLocation_X = value
        End Set
    End Property
    Public Property UpwindLength_LU() As Single
        Get
            Return _upwindLength_LU
        End Get
        Set(ByVal value As Single)
            _upwindLength_LU = value
        End Set
    End Property
    Public Property DownwindLength_LD() As Single
        Get
            Return _downwindLength_LD
        End Get
        Set(ByVal value As Single)
            _downwindLength_LD = value
        End Set
    End Property
    Public Property BaseAltitude() As Single
        Get
            Return _baseAltitude
        End Get
        Set(ByVal value As Single)
            _baseAltitude = value
        End Set
    End Property
    Public Property ObstructionHeight_Ho() As Single
        Get
            Return _obstructionHeight_Ho
        End Get
        Set(ByVal value As Single)
            _obstructionHeight_Ho = value
        End Set
    End Property
    Public Property ObstructionSpacing_Xo() As Single
        Get
            Return _obstructionSpacing_Xo
        End Get
        Set(ByVal value As Single)
            _obstructionSpacing_Xo = value
        End Set
    End Property
    Public Property FetchesToSea() As Single
        Get
            Return _fetchesToSea
        End Get
        Set(ByVal value As Single)
            _fetchesToSea = value
        End Set
    End Property
    Public Property FetchesInTown() As Single
        Get
            Return _fetchesInTown
        End Get
        Set(ByVal value As Single)
            _fetchesInTown = value
        End Set
    End Property
    Public Property TopographicIncrement_Sh() As Double
        Get
            Return _topographicIncrement_Sh
        End Get
        Set(ByVal value As Double)
            _topographicIncrement_Sh = value
        End Set
    End Property
    Public Property FetchFactor_Sc() As Double
        Get
            Return _fetchFactor_Sc
        End Get
        Set(ByVal value As Double)
            _fetchFactor_Sc = value
        End Set
    End Property
    Public Property FetchAdjustmentFactor_Tc() As Double
        Get
            Return _fetchAdjustmentFactor_Tc
        End Get
        Set(ByVal value As Double)
            _fetchAdjustmentFactor_Tc = value
        End Set
    End Property
    Public Property TurbulenceFactor_St() As Double
        Get
            Return _turbulenceFactor_St
        End Get
        Set(ByVal value As Double)
            _turbulenceFactor_St = value
        End Set
    End Property
    Public Property TurbulenceAdjustmentFactor_Tt() As Double
        Get
            Return _turbulenceAdjustmentFactor_Tt
        End Get
        Set(ByVal value As Double)
            _turbulenceAdjustmentFactor_Tt = value
        End Set
    End Property
    Public Property EffectiveWindSpeed_Ve() As Double
        Get
            Return _effectiveWindSpeed_Ve
        End Get
        Set(ByVal value As Double)
            _effectiveWindSpeed_Ve = value
        End Set
    End Property
    Public Property DirectionFactor_Sd() As Double
        Get
            Return _directionFactor_Sd
        End Get
        Set(ByVal value As Double)
            _directionFactor_Sd = value
        End Set
    End Property
    Public Property DistanceToSea_km() As Double
        Get
            Return _distanceToSea_km
        End Get
        Set(ByVal value As Double)
            _distanceToSea_km = value
        End Set
    End Property
    Public Property DistanceToTown_km() As Double
        Get
            Return _distanceToTown_km
        End Get
        Set(ByVal value As Double)
            _distanceToTown_km = value
        End Set
    End Property
    Public Property AltitudeFactor_Sa() As Double
        Get
            Return _altitudeFactor_Sa
        End Get
        Set(ByVal value As Double)
            _altitudeFactor_Sa = value
        End Set
    End Property
    Public Property ObstructionHeight_Ho_m() As Double
        Get
            Return _obstructionHeight_Ho_m
        End Get
        Set(ByVal value As Double)
            _obstructionHeight_Ho_m = value
        End Set
    End Property
    Public Property ObstructionSpacing_Xo_m() As Double
        Get
            Return _obstructionSpacing_Xo_m
        End Get
        Set(ByVal value As Double)
            _obstructionSpacing_Xo_m = value
        End Set
    End Property
    Public Property DisplacementHeight_Hd() As Double
        Get
            Return _displacementHeight_Hd
        End Get
        Set(ByVal value As Double)
            _displacementHeight_Hd = value
        End Set
    End Property
    Public Property EffectiveHeight_He() As Double
        Get
            Return _effectiveHeight_He
        End Get
        Set(ByVal value As Double)
            _effectiveHeight_He = value
        End Set
    End Property
    Public Property GustPeakFactor_gt() As Double
        Get
            Return _gustPeakFactor_gt
        End Get
        Set(ByVal value As Double)
            _gustPeakFactor_gt = value
        End Set
    End Property
    Public Property SiteWindSpeed_Vs() As Double
        Get
            Return _siteWindSpeed_Vs
        End Get
        Set(ByVal value As Double)
            _siteWindSpeed_Vs = value
        End Set
    End Property
    Public Property TerrainAndBuildingFactor_Sb() As Double
        Get
            Return _terrainAndBuildingFactor_Sb
        End Get
        Set(ByVal value As Double)
            _terrainAndBuildingFactor_Sb = value
        End Set
    End Property
    Public Property DynamicPressure_q_calculated() As Double
        Get
            Return _dynamicPressure_q_calculated
        End Get
        Set(ByVal value As Double)
            _dynamicPressure_q_calculated = value
        End Set
    End Property
    Public Property DynamicPressure_q_overriden() As Double
        Get
            Return _dynamicPressure_q_overriden
        End Get
        Set(ByVal value As Double)
            _dynamicPressure_q_overriden = value
        End Set
    End Property
    ''' <summary>
    ''' XmlIgnore because the value is already saved through DynamicPressure_q_calculated and
    ''' DynamicPressure_q_overriden, and this getter and setter need a parent that is not set while
    ''' XML is being read.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> Public Property DynamicPressure_q() As Double
        Get
            ' When the flag is True the overridden value is returned, otherwise the calculated
            ' one; with calculated 0.9 and overridden 1.1, this gives 1.1 only while the flag is
            ' set.
            If CType(_parent, DynamicPressureWindDirections).OverrideCalculatedResults = True Then
                Return _dynamicPressure_q_overriden
            Else
                Return _dynamicPressure_q_calculated
            End If
        End Get
        Set(ByVal value As Double)
            ' Writes go to the same copy that the getter reads, so a value set here reads back
            ' unchanged as long as the flag is not changed in between, and the other copy is left
            ' untouched.
            If CType(_parent, DynamicPressureWindDirections).OverrideCalculatedResults = True Then
                _dynamicPressure_q_overriden = value
            Else
                _dynamicPressure_q_calculated = value
            End If
        End Set
    End Property
    Public Property SizeEffectFactor_Ca_calculated() As Double
        Get
            Return _sizeEffectFactor_Ca_calculated
        End Get
        Set(ByVal value As Double)
            _sizeEffectFactor_Ca_calculated = value
        End Set
    End Property
    Public Property SizeEffectFactor_Ca_overriden() As Double
        Get
            Return _sizeEffectFactor_Ca_overriden
        End Get
        Set(ByVal value As Double)
            _sizeEffectFactor_Ca_overriden = value
        End Set
    End Property
    ''' <summary>
    ''' Uses the same calculated/overridden switch as DynamicPressure_q, driven by the same parent
    ''' flag, and is XmlIgnored for the same reason.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> Public Property SizeEffectFactor_Ca() As Double
        Get
            If CType(_parent, DynamicPressureWindDirections).OverrideCalculatedResults = True Then
                Return _sizeEffectFactor_Ca_overriden
            Else
                Return _sizeEffectFactor_Ca_calculated
            End If
        End Get
        Set(ByVal value As Double)
            If CType(_parent, DynamicPressureWindDirections).OverrideCalculatedResults = True Then
                _sizeEffectFactor_Ca_overriden = value
            Else
                _sizeEffectFactor_Ca_calculated = value
            End If
        End Set
    End Property
#End Region

#Region " Public default properties "
    ''' <summary>
    ''' Unlike the parameterless SizeEffectFactor_Ca, this overload ignores the stored values and
    ''' the override flag and asks the shared BreVeControl for a fresh figure.
    ''' </summary>
    Public ReadOnly Property SizeEffectFactor_Ca(ByVal diagonalDimension_a_m As Single) As Double
        Get
            ' Declared Single, so the control's value is narrowed to Single and then widened back
            ' to Double on return, and it is returned as 0 if the check below fails.
            Dim result As Single
            With _breApps.BreVeControl
                ' Nothing is set or calculated unless this check on the control returns True.
                If .derestrict(13240897) Then
                    ' A non-positive diagonal is replaced by 1, so 0 or -5 both run the
                    ' calculation with A = 1, while 12.5 runs it with A = 12.5.
                    If diagonalDimension_a_m <= 0 Then
                        .A = 1
                    Else
                        ' A is written to the shared control and stays there after this property
                        ' returns, so it affects any later Calculate on that control.
                        .A = diagonalDimension_a_m
                    End If

                    ' Must run after A is set and before HybridCa is read; otherwise the value
                    ' read reflects whatever A the control held before.
                    .Calculate()

                    ' HybridCa is indexed by _windSector, so the figure returned is the one for
                    ' this instance's direction.
                    result = .HybridCa(_windSector)
                End If
            End With
            Return result
        End Get
    End Property
#End Region


End Class
