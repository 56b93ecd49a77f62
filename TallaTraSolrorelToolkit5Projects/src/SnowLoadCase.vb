' Snow Load Case: This module contains the settings and properties associated with the snow drift load case.

Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Imports TallaTra.Drawing
Imports TallaTra.Solrorel.Toolkit5.Sections

''' <summary>
''' Holds one snow drift load case: the user-set drift type, scenario, horizontal dimensions and
''' obstruction heights (whole millimetres), and from them the drift lengths, shape coefficients,
''' drift loads and rectangular plan footprints for up to two drifts. Lengths and coefficients are
''' worked out in metres from the millimetre fields. The site snow load comes from the parent, cast
''' to SnowLoadCases, and the drift widths come from the shared project's building dimensions. So
''' the parent must be set before any coefficient, load or Index is read. Each setter that changes
''' geometry rebuilds the cached footprint polygons at once, and the polygon getters rebuild any
''' that are still empty.
''' </summary>
Public Class SnowLoadCase

#Region "Enumerated Types"

    ' Enumerated values for the drift pathway - these have been aligned with an older version of the spreadsheet to
    ' linking these values to the scenarios
    <TypeConverter(GetType(DriftScenarioConverter))> Public Enum DriftScenarios
        ''' <summary>
        ''' DriftInValleysMultispanRoof, SignificantObstructionOnFlatRoof and
        ''' SignificantObstructionOnPitchedRoof are the three scenarios that have a second drift.
        ''' Drift2Applicable, DriftLoad_Sd2_kNm2, ShapeCoefficient_u2 and DriftLength_Ls2_m each
        ''' test for them separately. If a scenario is added or its second drift changes, keep all
        ''' four in step.
        ''' </summary>
        DriftInValleysMultispanRoof = 0
        SnowBehindParapetAtEaves = 1
        SnowInAreaOfAbruptChangeOfHeightPitchedRoof = 2
        SnowInAreaOfAbruptChangeOfHeightFlatOrMonopitchRoof = 3
        SnowDriftBehindParapetFlatRoof = 4
        SignificantObstructionOnFlatRoof = 5
        SignificantObstructionOnPitchedRoof = 6
        SnowOnDoorCanopy = 7
    End Enum

    ' Enumerated values for the drift type
    <TypeConverter(GetType(DriftTypeConverter))> Public Enum DriftTypes
        ''' <summary>
        ''' Sets which plan axis carries which extent. Across the building, the drift width lies on
        ''' X and the drift length on Y. Along the building, the two swap.
        ''' </summary>
        DriftAlongBuilding
        DriftAcrossBuilding
    End Enum

#End Region

#Region "Member Variables"
    ''' <summary>
    ''' Expected to be the owning SnowLoadCases collection. Index, the shape coefficients, the drift
    ''' loads and the minimum-load flags all cast it to that type and read through it.
    ''' </summary>
    Private _parent As Object = Nothing
    ''' <summary>
    ''' Kept out of XML serialization, so a case read back from XML has no parent until one is
    ''' assigned again.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Public Property Parent() As Object
        Get
            Return _parent
        End Get
        Set(ByVal value As Object)
            _parent = value
        End Set
    End Property
    ''' <summary>
    ''' New cases start as drifts across the building.
    ''' </summary>
    Private _driftType As DriftTypes = DriftTypes.DriftAcrossBuilding
    ' The drift type to be applied across/along the building axes, and the drift scenario to be investigated
    ' These each have associated enumerated values specific to them
    Public Property DriftType() As DriftTypes
        Get
            Return _driftType
        End Get
        Set(ByVal value As DriftTypes)
            ' The type swaps the X and Y extents of both rectangles, so both cached polygons are
            ' rebuilt. The field is assigned first because the polygon builders read the fields,
            ' not the incoming value.
            If value <> _driftType Then
                _driftType = value
                _drift1_PlanPolygon = Drift1_PlanToPolygon2DF
                _drift2_PlanPolygon = Drift2_PlanToPolygon2DF
            End If
        End Set
    End Property

    ''' <summary>
    ''' New cases start with the parapet-at-eaves scenario.
    ''' </summary>
    Private _driftScenario As DriftScenarios = DriftScenarios.SnowBehindParapetAtEaves
    ' Scenario driving the location and shape of the drift
    ' These each have associated enumerated values specific to them
    Public Property DriftScenario() As DriftScenarios
        Get
            Return _driftScenario
        End Get
        Set(ByVal value As DriftScenarios)
            ' The scenario picks the drift length formulas, so both footprints are rebuilt after
            ' the field is updated.
            If value <> _driftScenario Then
                _driftScenario = value
                _drift1_PlanPolygon = Drift1_PlanToPolygon2DF
                _drift2_PlanPolygon = Drift2_PlanToPolygon2DF
            End If
        End Set
    End Property

    ' Horizontal dimensions specific to each drift scenario - note that the vertical heights are in metres unless
    ' otherwise noted. These member variables are used where the appropriate accompanying properties are not
    ' directly editable by the user
    Private _horizontalDimension_b1_mm As Integer
    ''' <summary>
    ''' b1 feeds DriftLength_Ls1_m in every scenario, and in the valley scenario it also shifts the
    ''' interpolated height. A change therefore rebuilds both footprints.
    ''' </summary>
    Public Property HorizontalDimension_b1_mm() As Integer
        Get
            Return _horizontalDimension_b1_mm
        End Get
        Set(ByVal value As Integer)
            If value <> _horizontalDimension_b1_mm Then
                _horizontalDimension_b1_mm = value
                _drift1_PlanPolygon = Drift1_PlanToPolygon2DF
                _drift2_PlanPolygon = Drift2_PlanToPolygon2DF
            End If
        End Set
    End Property
    Private _horizontalDimension_b2_mm As Integer
    ''' <summary>
    ''' b2 is the second drift length in the valley scenario and the capped second length in the
    ''' obstruction scenarios. It also sets Ho = max(b1, b2) in the non-valley coefficients.
    ''' </summary>
    Public Property HorizontalDimension_b2_mm() As Integer
        Get
            Return _horizontalDimension_b2_mm
        End Get
        Set(ByVal value As Integer)
            If value <> _horizontalDimension_b2_mm Then
                _horizontalDimension_b2_mm = value
                _drift1_PlanPolygon = Drift1_PlanToPolygon2DF
                _drift2_PlanPolygon = Drift2_PlanToPolygon2DF
            End If
        End Set
    End Property
    Private _horizontalDimension_b3_mm As Integer
    ''' <summary>
    ''' b3 is read only by the valley-scenario u1 formula and does not change either footprint's
    ''' size. The setter still rebuilds both polygons, like the other dimensions.
    ''' </summary>
    Public Property HorizontalDimension_b3_mm() As Integer
        Get
            Return _horizontalDimension_b3_mm
        End Get
        Set(ByVal value As Integer)
            If value <> _horizontalDimension_b3_mm Then
                _horizontalDimension_b3_mm = value
                _drift1_PlanPolygon = Drift1_PlanToPolygon2DF
                _drift2_PlanPolygon = Drift2_PlanToPolygon2DF
            End If
        End Set
    End Property
    Private _obstructionVerticalHeights_ho1_mm As Integer
    ''' <summary>
    ''' ho1 limits the first drift length to 5 × ho1. Its 1 m threshold also switches between the
    ''' capped-at-8 and capped-at-5 coefficient formulas.
    ''' </summary>
    Public Property ObstructionVerticalHeights_ho1_mm() As Integer
        Get
            Return _obstructionVerticalHeights_ho1_mm
        End Get
        Set(ByVal value As Integer)
            If value <> _obstructionVerticalHeights_ho1_mm Then
                _obstructionVerticalHeights_ho1_mm = value
                _drift1_PlanPolygon = Drift1_PlanToPolygon2DF
                _drift2_PlanPolygon = Drift2_PlanToPolygon2DF
            End If
        End Set
    End Property
    Private _obstructionVerticalHeights_ho2_mm As Integer
    ''' <summary>
    ''' ho2 plays the same role for the second drift as ho1 does for the first, but only in the
    ''' obstruction scenarios. In the valley scenario it is the far height in the Ho interpolation.
    ''' </summary>
    Public Property ObstructionVerticalHeights_ho2_mm() As Integer
        Get
            Return _obstructionVerticalHeights_ho2_mm
        End Get
        Set(ByVal value As Integer)
            If value <> _obstructionVerticalHeights_ho2_mm Then
                _obstructionVerticalHeights_ho2_mm = value
                _drift1_PlanPolygon = Drift1_PlanToPolygon2DF
                _drift2_PlanPolygon = Drift2_PlanToPolygon2DF
            End If
        End Set
    End Property

    ' Width of the 1st drift: i.e. distance along one of the building edges
    ' This is determined by the building shape, so is not editable by the user
    Public ReadOnly Property DriftWidth_Ws1_mm() As Integer
        Get
            ' Across the building, the width is the overall length less the offsets from faces 2
            ' and 4. Along it, the width is the overall width less the offsets from faces 1 and 3.
            ' For example, a length of 20000 with offsets of 100 and 100 gives 19800. CInt rounds
            ' the result to whole millimetres.
            Dim buildingDimensions As BuildingDimensions
            buildingDimensions = Project.SharedInstance.BuildingDimensions
            If _driftType = DriftTypes.DriftAcrossBuilding Then
                Return CInt(CSng(buildingDimensions.OverallLength_mm - (buildingDimensions.OffsetFromFace2_mm + buildingDimensions.OffsetFromFace4_mm)))
            Else
                Return CInt(CSng(buildingDimensions.OverallWidth_mm - (buildingDimensions.OffsetFromFace1_mm + buildingDimensions.OffsetFromFace3_mm)))
            End If
        End Get
    End Property

    ' Width of the 2nd drift: i.e. distance along one of the building edges
    ' This is determined by the building shape, so is not editable by the user.
    Public ReadOnly Property DriftWidth_Ws2_mm() As Integer
        Get
            ' Uses the same width formula as the first drift. For scenarios without a second
            ' drift, Nothing in an Integer property returns 0, so the second footprint has zero
            ' width.
            If Drift2Applicable Then
                Dim buildingDimensions As BuildingDimensions
                buildingDimensions = Project.SharedInstance.BuildingDimensions
                If _driftType = DriftTypes.DriftAcrossBuilding Then
                    Return CInt(CSng(buildingDimensions.OverallLength_mm - (buildingDimensions.OffsetFromFace2_mm + buildingDimensions.OffsetFromFace4_mm)))
                Else
                    Return CInt(CSng(buildingDimensions.OverallWidth_mm - (buildingDimensions.OffsetFromFace1_mm + buildingDimensions.OffsetFromFace3_mm)))
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property

    ' The origin of the 1st drift - this is adjacent to the edge of the building
    ' In both cases this had to be offset from the X and/or Y axes by 0.1m to enusre that the drift lines
    ' were visible on all drawings
    Private _drift1_Origin_mm As Point3D
    ''' <summary>
    ''' The converter attribute controls how the origin is shown and edited as text. The same
    ''' converter produces FormattedDrift1_Origin_mm.
    ''' </summary>
    <TypeConverter(GetType(DriftOriginConverter))> Public Property Drift1_Origin_mm() As Point3D
        Get
            Return _drift1_Origin_mm
        End Get
        Set(ByVal value As Point3D)
            ' Only the first footprint depends on this origin, so only its polygon is rebuilt.
            If Not value.Equals(_drift1_Origin_mm) Then
                _drift1_Origin_mm = value
                _drift1_PlanPolygon = Drift1_PlanToPolygon2DF
            End If
        End Set
    End Property
    ' The origin of the 2nd drift - this is adjacent to the edge of the building 
    ' In both cases this had to be offset from the X and/or Y axes by 0.1m to enusre that the drift lines
    ' were visible on all drawings
    Private _drift2_Origin_mm As Point3D
    <TypeConverter(GetType(DriftOriginConverter))> Public Property Drift2_Origin_mm() As Point3D
        Get
            Return _drift2_Origin_mm
        End Get
        Set(ByVal value As Point3D)
            ' Only the second footprint depends on this origin, so only its polygon is rebuilt.
            If Not value.Equals(_drift2_Origin_mm) Then
                _drift2_Origin_mm = value
                _drift2_PlanPolygon = Drift2_PlanToPolygon2DF
            End If
        End Set
    End Property

    ' The polygons representing the two drift footprints as a 2d rectangle
    Private _drift1_PlanPolygon As Polygon2DF
    ' The polygons representing the two drift footprints as a 2d rectangle
    Public Property Drift1_PlanPolygon() As Polygon2DF
        Get
            ' An empty polygon is built on first read, so a case whose setters have never fired
            ' still returns a footprint. The cached copy reflects the building dimensions at its
            ' last rebuild. Changing the shared building dimensions does not trigger a rebuild
            ' here.
            If _drift1_PlanPolygon.IsEmpty Then
                _drift1_PlanPolygon = Drift1_PlanToPolygon2DF
            End If
            Return _drift1_PlanPolygon
        End Get
        Set(ByVal value As Polygon2DF)
            ' The assigned polygon is stored as given, with no check against the origin or
            ' dimensions. The next geometry setter replaces it.
            _drift1_PlanPolygon = value
        End Set
    End Property
    Private _drift2_PlanPolygon As Polygon2DF
    ' The polygons representing the two drift footprints as a 2d rectangle
    Public Property Drift2_PlanPolygon() As Polygon2DF
        Get
            ' Rebuilt on read when empty, just as the first polygon is.
            If _drift2_PlanPolygon.IsEmpty Then
                _drift2_PlanPolygon = Drift2_PlanToPolygon2DF
            End If
            Return _drift2_PlanPolygon
        End Get
        Set(ByVal value As Polygon2DF)
            _drift2_PlanPolygon = value
        End Set
    End Property

#End Region

#Region "Properties"

    ' The index of this item in the case ArrayList
    Public ReadOnly Property Index() As Integer
        Get
            ' Position of this case within its parent collection. The case numbering below depends
            ' on it.
            Return CType(_parent, SnowLoadCases).IndexOf(Me)
        End Get
    End Property

    ' The case number and formatted case number - these are the index in the list and index plus one as string
    Public ReadOnly Property CaseNumber() As Integer
        Get
            ' Turns the zero-based index into a one-based number, so index 0 gives 1 and the text
            ' "Case 1".
            Return Me.Index + 1
        End Get
    End Property
    Public ReadOnly Property FormattedCaseNumber() As String
        Get
            Return "Case " + Me.CaseNumber.ToString
        End Get
    End Property

    ' Horizontal dimensions specific to each drift scenario - note that the vertical heights are in metres unless
    ' otherwise noted
    Public ReadOnly Property HorizontalDimension_b1_m() As Double
        Get
            ' In VB the / operator divides as Double, so 2500 mm gives 2.5 m, not a truncated 2.
            Return _horizontalDimension_b1_mm / 1000
        End Get
    End Property
    Public ReadOnly Property HorizontalDimension_b2_m() As Double
        Get
            Return _horizontalDimension_b2_mm / 1000
        End Get
    End Property
    Public ReadOnly Property HorizontalDimension_b3_m() As Double
        Get
            Return _horizontalDimension_b3_mm / 1000
        End Get
    End Property
    Public ReadOnly Property ObstructionVerticalHeights_ho1_m() As Double
        Get
            Return _obstructionVerticalHeights_ho1_mm / 1000
        End Get
    End Property
    Public ReadOnly Property ObstructionVerticalHeights_ho2_m() As Double
        Get
            Return _obstructionVerticalHeights_ho2_mm / 1000
        End Get
    End Property

    ' Shape coefficients derived from the drift scenario and relevant horizontal and vertical dimensions
    Public ReadOnly Property ShapeCoefficient_u1() As Double
        Get
            ' In the valley case, Ho interpolates linearly from ho1 towards ho2 at the fraction
            ' b1/(b1 + b2). For b1 = 6, b2 = 4, ho1 = 1, ho2 = 2, Ho = 6 × 1/10 + 1 = 1.6. With b3
            ' = 8 and So = 0.5, u1 = min(16/10, 3.2/0.5, 5) = min(1.6, 6.4, 5) = 1.6. If b1 and b2
            ' are both 0, Ho is 0/0 = NaN, and Math.Min passes the NaN on.
            Dim Ho As Double

            Dim snowLoadCases As SnowLoadCases = CType(_parent, SnowLoadCases)
            Dim shapeCoefficient As Double

            Select Case _driftScenario
                Case DriftScenarios.DriftInValleysMultispanRoof
                    Ho = HorizontalDimension_b1_m * (ObstructionVerticalHeights_ho2_m - ObstructionVerticalHeights_ho1_m) / _
                            (HorizontalDimension_b1_m + HorizontalDimension_b2_m) + ObstructionVerticalHeights_ho1_m
                    shapeCoefficient = Math.Min(Math.Min((2 * HorizontalDimension_b3_m) / (DriftLength_Ls1_m + DriftLength_Ls2_m), _
                            (2 * Ho) / snowLoadCases.SiteSnowLoad_So_kNm2), 5.0)
                ' In both parapet scenarios, Ho here is the larger horizontal dimension, not a
                ' height. For ho1 = 0.6, So = 0.5, b1 = 3, b2 = 2: Ls1 = min(3, 3, 15) = 3, so u1
                ' = min(2.4, 2 × 3/3, 8) = 2.
                Case DriftScenarios.SnowBehindParapetAtEaves, DriftScenarios.SnowDriftBehindParapetFlatRoof
                    Ho = Math.Max(HorizontalDimension_b1_m, (HorizontalDimension_b2_m))
                    shapeCoefficient = Math.Min(Math.Min((2 * ObstructionVerticalHeights_ho1_m) / snowLoadCases.SiteSnowLoad_So_kNm2, _
                                                        (2 * Ho / DriftLength_Ls1_m)), 8.0)
                Case DriftScenarios.SnowInAreaOfAbruptChangeOfHeightPitchedRoof, DriftScenarios.SnowInAreaOfAbruptChangeOfHeightFlatOrMonopitchRoof, _
                        DriftScenarios.SignificantObstructionOnFlatRoof, DriftScenarios.SignificantObstructionOnPitchedRoof
                    ' Obstructions taller than 1 m use the length-limited formula capped at 8.
                    ' Lower ones use only 2 × ho1/So capped at 5. For example, ho1 = 0.8 and So =
                    ' 0.5 give min(3.2, 5) = 3.2.
                    If ObstructionVerticalHeights_ho1_m > 1.0 Then
                        Ho = Math.Max(HorizontalDimension_b1_m, (HorizontalDimension_b2_m))
                        shapeCoefficient = Math.Min(Math.Min((2 * ObstructionVerticalHeights_ho1_m) / snowLoadCases.SiteSnowLoad_So_kNm2, _
                                                            (2 * Ho / DriftLength_Ls1_m)), 8.0)
                    Else
                        Ho = Math.Max(HorizontalDimension_b1_m, (HorizontalDimension_b2_m))
                        shapeCoefficient = Math.Min((2 * ObstructionVerticalHeights_ho1_m) / snowLoadCases.SiteSnowLoad_So_kNm2, 5.0)
                        If _driftScenario = DriftScenarios.SnowOnDoorCanopy Then shapeCoefficient = Math.Min(shapeCoefficient, (2 * Ho / DriftLength_Ls1_m))
                    End If
                Case DriftScenarios.SnowOnDoorCanopy
                    ' The door canopy switches on b1 above 5 m, not on the height. The lower
                    ' branch keeps the 5 cap and also applies the 2 × Ho/Ls1 limit. For example,
                    ' b1 = 4, b2 = 2, ho1 = 1, So = 0.5 give Ls1 = min(4, 5) = 4 and u1 = min(4,
                    ' 5, 2) = 2.
                    If HorizontalDimension_b1_m > 5.0 Then
                        Ho = Math.Max(HorizontalDimension_b1_m, (HorizontalDimension_b2_m))
                        shapeCoefficient = Math.Min(Math.Min((2 * ObstructionVerticalHeights_ho1_m) / snowLoadCases.SiteSnowLoad_So_kNm2, _
                                                            (2 * Ho / DriftLength_Ls1_m)), 8.0)
                    Else
                        Ho = Math.Max(HorizontalDimension_b1_m, (HorizontalDimension_b2_m))
                        shapeCoefficient = Math.Min((2 * ObstructionVerticalHeights_ho1_m) / snowLoadCases.SiteSnowLoad_So_kNm2, 5.0)
                        If _driftScenario = DriftScenarios.SnowOnDoorCanopy Then shapeCoefficient = Math.Min(shapeCoefficient, (2 * Ho / DriftLength_Ls1_m))
                    End If
            End Select

            Return shapeCoefficient
        End Get
    End Property
    Public ReadOnly Property ShapeCoefficient_u2() As Double
        Get
            Dim Ho As Double

            Dim snowLoadCases As SnowLoadCases = CType(_parent, SnowLoadCases)
            Dim shapeCoefficient As Double

            ' Only the valley and obstruction scenarios set a value here. Every other scenario
            ' returns the Double default of 0.
            Select Case _driftScenario
                Case DriftScenarios.DriftInValleysMultispanRoof
                    ' In the valley scenario, both drifts share the first coefficient.
                    shapeCoefficient = ShapeCoefficient_u1
                Case DriftScenarios.SignificantObstructionOnFlatRoof, DriftScenarios.SignificantObstructionOnPitchedRoof
                    ' This mirrors the first-drift obstruction rule but uses ho2 and Ls2. Above 1
                    ' m the cap is 8, and otherwise it is 2 × ho2/So capped at 5.
                    If ObstructionVerticalHeights_ho2_m > 1.0 Then
                        Ho = Math.Max(HorizontalDimension_b1_m, (HorizontalDimension_b2_m))
                        shapeCoefficient = Math.Min(Math.Min((2 * ObstructionVerticalHeights_ho2_m) / snowLoadCases.SiteSnowLoad_So_kNm2, _
                                                                (2 * Ho / DriftLength_Ls2_m)), 8.0)
                    Else
                        shapeCoefficient = Math.Min((2 * ObstructionVerticalHeights_ho2_m) / snowLoadCases.SiteSnowLoad_So_kNm2, 5.0)
                    End If
            End Select

            Return shapeCoefficient
        End Get
    End Property

    ' Snow drift load for Sd1 (sometimes known as an area of concentrated snow.
    Public ReadOnly Property DriftLoad_Sd1_kNm2() As Double
        Get
            Dim snowLoadCases As SnowLoadCases = CType(_parent, SnowLoadCases)
            Dim driftLoad As Double
            ' The load is So × u1, raised to a floor of 0.6. For example, So = 0.5 with u1 = 1.6
            ' gives 0.8. With u1 = 1 the product is 0.5, which is raised to 0.6.
            driftLoad = snowLoadCases.SiteSnowLoad_So_kNm2 * ShapeCoefficient_u1
            If driftLoad < 0.6 Then driftLoad = 0.6
            Return driftLoad
        End Get
    End Property
    ' Snow drift load for Sd2 (sometimes known as the windward slope) case. 
    ' Not applicable for all drift scenario cases
    Public ReadOnly Property DriftLoad_Sd2_kNm2() As Double
        Get
            ' The same three-scenario test as Drift2Applicable. Other scenarios return Nothing,
            ' which is 0.0 for Double, and this value is never raised to the 0.6 floor.
            If _driftScenario = DriftScenarios.DriftInValleysMultispanRoof Or _
                    _driftScenario = DriftScenarios.SignificantObstructionOnFlatRoof Or _
                    _driftScenario = DriftScenarios.SignificantObstructionOnPitchedRoof Then
                Dim snowLoadCases As SnowLoadCases = CType(_parent, SnowLoadCases)
                Dim driftLoad As Double
                driftLoad = snowLoadCases.SiteSnowLoad_So_kNm2 * ShapeCoefficient_u2
                If driftLoad < 0.6 Then driftLoad = 0.6
                Return driftLoad
            Else
                Return Nothing
            End If
        End Get
    End Property

    ' Parameters to determining if the snow drift load has been reset to the minimum snow load of 0.6kN/m2
    Public ReadOnly Property Sd1SetToMinimumUniformSnow() As Boolean
        Get
            Dim snowLoadCases As SnowLoadCases = CType(_parent, SnowLoadCases)
            Dim driftLoad_Sd1_kNm2 As Double
            ' The unclamped product is recomputed here because DriftLoad_Sd1_kNm2 has already been
            ' raised. The flag is True exactly when the floor was applied.
            driftLoad_Sd1_kNm2 = snowLoadCases.SiteSnowLoad_So_kNm2 * ShapeCoefficient_u1
            Return driftLoad_Sd1_kNm2 < 0.6
        End Get
    End Property
    Public ReadOnly Property Sd2SetToMinimumUniformSnow() As Boolean
        Get
            Dim snowLoadCases As SnowLoadCases = CType(_parent, SnowLoadCases)
            Dim driftLoad_Sd2_kNm2 As Double
            ' For scenarios without a second drift, u2 is 0, so this product is 0 and the flag
            ' reads True.
            driftLoad_Sd2_kNm2 = snowLoadCases.SiteSnowLoad_So_kNm2 * ShapeCoefficient_u2
            Return driftLoad_Sd2_kNm2 < 0.6
        End Get
    End Property

    ' Drift length - i.e. how far the drift extends beyond the building face. As with the drift width this is driven
    ' by one of the drift scenarios and does not appear editable by the user
    Public ReadOnly Property DriftLength_Ls1_m() As Double
        Get
            Dim driftLength As Double

            ' Every scenario is handled here. In most cases the length is the smallest of b1, five
            ' times ho1 and 15 m. The 15 m cap can only bind when ho1 exceeds 3 m, so the branches
            ' that leave it out for ho1 up to 1 m give the same result.
            Select Case _driftScenario
                Case DriftScenarios.DriftInValleysMultispanRoof
                    ' In valleys, the first drift spans the whole first horizontal dimension.
                    driftLength = HorizontalDimension_b1_m
                Case DriftScenarios.SnowBehindParapetAtEaves
                    driftLength = Math.Min(Math.Min(HorizontalDimension_b1_m, 5 * ObstructionVerticalHeights_ho1_m), 15.0)
                Case DriftScenarios.SnowInAreaOfAbruptChangeOfHeightPitchedRoof
                    If ObstructionVerticalHeights_ho1_m > 1.0 Then
                        driftLength = Math.Min(Math.Min(HorizontalDimension_b1_m, 5 * ObstructionVerticalHeights_ho1_m), 15.0)
                    Else
                        driftLength = Math.Min(HorizontalDimension_b1_m, 5 * ObstructionVerticalHeights_ho1_m)
                    End If
                Case DriftScenarios.SnowInAreaOfAbruptChangeOfHeightFlatOrMonopitchRoof
                    If ObstructionVerticalHeights_ho1_m > 1.0 Then
                        driftLength = Math.Min(Math.Min(HorizontalDimension_b1_m, 5 * ObstructionVerticalHeights_ho1_m), 15.0)
                    Else
                        driftLength = Math.Min(HorizontalDimension_b1_m, 5 * ObstructionVerticalHeights_ho1_m)
                    End If
                Case DriftScenarios.SnowDriftBehindParapetFlatRoof
                    driftLength = Math.Min(Math.Min(HorizontalDimension_b1_m, 5 * ObstructionVerticalHeights_ho1_m), 15.0)
                Case DriftScenarios.SignificantObstructionOnFlatRoof, DriftScenarios.SignificantObstructionOnPitchedRoof
                    If ObstructionVerticalHeights_ho1_m > 1.0 Then
                        driftLength = Math.Min(Math.Min(HorizontalDimension_b1_m, 5 * ObstructionVerticalHeights_ho1_m), 15.0)
                    Else
                        driftLength = Math.Min(HorizontalDimension_b1_m, 5 * ObstructionVerticalHeights_ho1_m)
                    End If
                Case DriftScenarios.SnowOnDoorCanopy
                    ' The door canopy branches on b1 rather than ho1. For example, b1 = 6 and ho1
                    ' = 2 give min(6, 10, 15) = 6.
                    If HorizontalDimension_b1_m > 5.0 Then
                        driftLength = Math.Min(Math.Min(HorizontalDimension_b1_m, 5 * ObstructionVerticalHeights_ho1_m), 15.0)
                    Else
                        driftLength = Math.Min(HorizontalDimension_b1_m, 5 * ObstructionVerticalHeights_ho1_m)
                    End If
            End Select

            Return driftLength
        End Get
    End Property
    Public ReadOnly Property DriftLength_Ls2_m() As Double
        Get
            Dim driftLength As Double

            ' Only the valley and obstruction scenarios give a second length. Any other scenario
            ' returns 0, and the second footprint and gradient depend on that.
            Select Case _driftScenario
                Case DriftScenarios.DriftInValleysMultispanRoof
                    driftLength = HorizontalDimension_b2_m
                Case DriftScenarios.SignificantObstructionOnFlatRoof, DriftScenarios.SignificantObstructionOnPitchedRoof
                    If ObstructionVerticalHeights_ho2_m > 1.0 Then
                        driftLength = Math.Min(Math.Min(HorizontalDimension_b2_m, 5 * ObstructionVerticalHeights_ho2_m), 15.0)
                    Else
                        driftLength = Math.Min(HorizontalDimension_b2_m, 5 * ObstructionVerticalHeights_ho2_m)
                    End If
            End Select

            Return driftLength
        End Get
    End Property

    ' The drift lengths expressed in millimetres
    Public ReadOnly Property DriftLength_Ls1_mm() As Integer
        Get
            Dim driftLength As Integer
            ' CInt rounds to the nearest whole millimetre instead of truncating. A metre value
            ' slightly off its exact decimal after dividing by 1000 therefore comes back to the
            ' intended integer, for example 2.9999999 m gives 3000.
            driftLength = CInt(DriftLength_Ls1_m * 1000)
            Return driftLength
        End Get
    End Property
    Public ReadOnly Property DriftLength_Ls2_mm() As Integer
        Get
            Dim driftLength As Integer
            driftLength = CInt(DriftLength_Ls2_m * 1000)
            Return driftLength
        End Get
    End Property

    ' The origin of the drifts in a formatted string for display
    Public ReadOnly Property FormattedDrift1_Origin_mm() As String
        Get
            ' Uses the same TypeConverter as the property editor, so the report text matches what
            ' is shown there.
            Dim driftOriginConverter As DriftOriginConverter = New DriftOriginConverter
            Return driftOriginConverter.ConvertToString(Drift1_Origin_mm)
        End Get
    End Property
    Public ReadOnly Property FormattedDrift2_Origin_mm() As String
        Get
            ' Returns an empty string rather than formatting a zero-width drift.
            If Drift2Applicable Then
                Dim driftOriginConverter As DriftOriginConverter = New DriftOriginConverter
                Return driftOriginConverter.ConvertToString(Drift2_Origin_mm)
            Else
                Return ""
            End If
        End Get
    End Property

    ' The delimited polygon string
    Public ReadOnly Property FormattedDrift1_Position_mm() As String
        Get
            ' Corners run from the origin, up Y, across X, then back down, as in
            ' Drift1_PlanToPolygon2DF: across the building the length is on Y and the width on X,
            ' along it the two swap.
            Dim extentY_mm As Integer = If(_driftType = DriftTypes.DriftAcrossBuilding, DriftLength_Ls1_mm, DriftWidth_Ws1_mm)
            Dim extentX_mm As Integer = If(_driftType = DriftTypes.DriftAcrossBuilding, DriftWidth_Ws1_mm, DriftLength_Ls1_mm)
            ' Lists the four corners in the same order Drift1_PlanToPolygon2DF uses. Take origin
            ' (100, 100), drift across, Ws1 = 19800 and Ls1 = 3000. The result is "(100, 100),
            ' (100, 3100), (19900, 3100), (19900, 100)".
            Dim formatString As String = "({0}, {1}), ({2}, {3}), ({4}, {5}), ({6}, {7})"
            Dim formattedCoordinate1a_mm As String = String.Format(formatString, _
                                                  _drift1_Origin_mm.X, _
                                                  _drift1_Origin_mm.Y, _
                                                  _drift1_Origin_mm.X, _
                                                  _drift1_Origin_mm.Y + extentY_mm, _
                                                  _drift1_Origin_mm.X + extentX_mm, _
                                                  _drift1_Origin_mm.Y + extentY_mm, _
                                                  _drift1_Origin_mm.X + extentX_mm, _
                                                  _drift1_Origin_mm.Y)
            Return formattedCoordinate1a_mm
        End Get
    End Property
    Public ReadOnly Property FormattedDrift2_Position_mm() As String
        Get
            ' Follows the same corner order and axis swap as the first drift, for the three
            ' scenarios that have a second one.
            If Drift2Applicable Then
                Dim extentY_mm As Integer = If(_driftType = DriftTypes.DriftAcrossBuilding, DriftLength_Ls2_mm, DriftWidth_Ws2_mm)
                Dim extentX_mm As Integer = If(_driftType = DriftTypes.DriftAcrossBuilding, DriftWidth_Ws2_mm, DriftLength_Ls2_mm)
                Dim formatString As String = "({0}, {1}), ({2}, {3}), ({4}, {5}), ({6}, {7})"
                Dim formattedCoordinate2a_mm As String = String.Format(formatString, _
                                                      _drift2_Origin_mm.X, _
                                                      _drift2_Origin_mm.Y, _
                                                      _drift2_Origin_mm.X, _
                                                      _drift2_Origin_mm.Y + extentY_mm, _
                                                      _drift2_Origin_mm.X + extentX_mm, _
                                                      _drift2_Origin_mm.Y + extentY_mm, _
                                                      _drift2_Origin_mm.X + extentX_mm, _
                                                      _drift2_Origin_mm.Y)
                Return formattedCoordinate2a_mm
            Else
                Return ""
            End If

        End Get
    End Property

    ' Indicates if drift no. 2 is applicable for the drift scenario selected
    Public ReadOnly Property Drift2Applicable() As Boolean
        Get
            ' Any scenario not listed falls through to False. This hides the second drift's
            ' origin, position text and width.
            Select Case _driftScenario
                Case DriftScenarios.DriftInValleysMultispanRoof, DriftScenarios.SignificantObstructionOnFlatRoof, DriftScenarios.SignificantObstructionOnPitchedRoof
                    Return True
            End Select
            Return False
        End Get
    End Property

#End Region

#Region "Methods"
    ' Create the two drift polygons - these are rectangular ad are represented as arrays of points
    Public ReadOnly Property Drift1_PlanToPolygon2DF() As Polygon2DF
        Get
            ' Builds the corners anticlockwise from the origin: up Y, across X, then back down.
            ' The corners are gathered in an ArrayList and copied into a PointF array for the
            ' polygon. Each read builds a new polygon from the current fields. The setters store
            ' that result as the cached footprint.
            Dim polygonPointArray As New ArrayList
            If _driftType = DriftTypes.DriftAcrossBuilding Then
                polygonPointArray.Add(New PointF(_drift1_Origin_mm.X, _drift1_Origin_mm.Y))
                polygonPointArray.Add(New PointF(_drift1_Origin_mm.X, _drift1_Origin_mm.Y + DriftLength_Ls1_mm))
                polygonPointArray.Add(New PointF(_drift1_Origin_mm.X + DriftWidth_Ws1_mm, _drift1_Origin_mm.Y + DriftLength_Ls1_mm))
                polygonPointArray.Add(New PointF(_drift1_Origin_mm.X + DriftWidth_Ws1_mm, _drift1_Origin_mm.Y))
            Else
                polygonPointArray.Add(New PointF(_drift1_Origin_mm.X, _drift1_Origin_mm.Y))
                polygonPointArray.Add(New PointF(_drift1_Origin_mm.X, _drift1_Origin_mm.Y + DriftWidth_Ws1_mm))
                polygonPointArray.Add(New PointF(_drift1_Origin_mm.X + DriftLength_Ls1_mm, _drift1_Origin_mm.Y + DriftWidth_Ws1_mm))
                polygonPointArray.Add(New PointF(_drift1_Origin_mm.X + DriftLength_Ls1_mm, _drift1_Origin_mm.Y))
            End If
            Dim polygon As New Polygon2DF(CType(polygonPointArray.ToArray(GetType(PointF)), PointF()))

            Return polygon
        End Get
    End Property

    Public ReadOnly Property Drift2_PlanToPolygon2DF() As Polygon2DF
        Get
            Dim polygonPointArray As New ArrayList
            ' For scenarios without a second drift, Ls2 and Ws2 are both 0, so all four corners
            ' sit on the second origin.
            If _driftType = DriftTypes.DriftAcrossBuilding Then
                polygonPointArray.Add(New PointF(_drift2_Origin_mm.X, _drift2_Origin_mm.Y))
                polygonPointArray.Add(New PointF(_drift2_Origin_mm.X, _drift2_Origin_mm.Y + DriftLength_Ls2_mm))
                polygonPointArray.Add(New PointF(_drift2_Origin_mm.X + DriftWidth_Ws2_mm, _drift2_Origin_mm.Y + DriftLength_Ls2_mm))
                polygonPointArray.Add(New PointF(_drift2_Origin_mm.X + DriftWidth_Ws2_mm, _drift2_Origin_mm.Y))
            Else
                polygonPointArray.Add(New PointF(_drift2_Origin_mm.X, _drift2_Origin_mm.Y))
                polygonPointArray.Add(New PointF(_drift2_Origin_mm.X, _drift2_Origin_mm.Y + DriftWidth_Ws2_mm))
                polygonPointArray.Add(New PointF(_drift2_Origin_mm.X + DriftLength_Ls2_mm, _drift2_Origin_mm.Y + DriftWidth_Ws2_mm))
                polygonPointArray.Add(New PointF(_drift2_Origin_mm.X + DriftLength_Ls2_mm, _drift2_Origin_mm.Y))
            End If
            Dim polygon As New Polygon2DF(CType(polygonPointArray.ToArray(GetType(PointF)), PointF()))

            Return polygon
        End Get
    End Property

    Public ReadOnly Property Drift1_UnfactoredSnowDriftLoadGradient() As Double
        Get
            ' The load falls over the drift length in kN/m² per metre. For example, Sd1 = 0.8 over
            ' Ls1 = 3 gives about 0.267. When Ls1 is 0, for example when ho1 is 0, the Double
            ' division gives Infinity, because Sd1 is at least 0.6.
            Return DriftLoad_Sd1_kNm2 / DriftLength_Ls1_m
        End Get
    End Property

    Public ReadOnly Property Drift2_UnfactoredSnowDriftLoadGradient() As Double
        Get
            ' For scenarios without a second drift, both Sd2 and Ls2 are 0, so the result is 0/0 =
            ' NaN.
            Return DriftLoad_Sd2_kNm2 / DriftLength_Ls2_m
        End Get
    End Property
#End Region

    ''' <summary>
    ''' XML deserialization needs a parameterless constructor, and a case made this way has no
    ''' parent until one is assigned. Neither constructor builds polygons. The getters do that
    ''' lazily.
    ''' </summary>
    Public Sub New()
        _parent = Nothing
    End Sub
    Public Sub New(ByVal parent As Object)
        ' The parent passed here should be the owning SnowLoadCases, because later casts expect
        ' that type.
        _parent = parent
    End Sub

End Class
