' Presents one BayPurlin in a property grid as a set of read-only, display-ready properties
' grouped by category: identification, geometry, standard loads, downward and upward load checks,
' deflection and section. Each getter reads the wrapped purlin when the grid asks for it, so the
' grid shows the purlin's values at that moment rather than a copy taken at construction. Lengths,
' loads, slopes and ratios are turned into strings with fixed three-decimal formats and unit
' suffixes, and flags become "Yes" or "No". Enumerations, integers, the critical dead load factor
' and the applied-loads object pass through unchanged, and some values arrive already formatted by
' BayPurlin. BayPurlinUISort, attached through the TypeConverter attribute, sets the order of the
' rows by listing the property names as strings.
Imports TallaTra.Solrorel.Sections

#Region "   Design Level Unit Type  "

''' <summary>
''' The converter named here is BayPurlinUISort, whose SortOrder array matches these properties by
''' name as strings, so renaming or adding a property here needs the same change in that array.
''' </summary>
<ComponentModel.TypeConverter(GetType(BayPurlinUISort))> _
Public Class BayPurlinUIAdaptor
    Inherits DisplayNameObject

#Region "   Property Grid Proxy Properties  "

#Region "   Purlin  "

    ''' <summary>
    ''' The adaptor's only state, assigned once in the constructor and never replaced. Every getter
    ''' reads through it, so if it is Nothing each getter throws NullReferenceException as soon as
    ''' the grid reads that row.
    ''' </summary>
    Private _bayPurlin As BayPurlin

    ''' <summary>
    ''' None of the adaptor's properties has a setter, so the grid cannot write any value back
    ''' through the adaptor.
    ''' </summary>
    <ComponentModel.Category("Purlin")> _
    <DisplayName("Member ID")> _
    Public ReadOnly Property MemberID() As String
        Get
            ' Passed through as the purlin's own string, with no formatting or fallback for an
            ' empty value.
            Return _bayPurlin.MemberID
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Run Number")> _
    Public ReadOnly Property PurlinRunNumber() As Integer
        Get
            ' Returned as a plain Integer so the grid shows it unformatted.
            Return _bayPurlin.PurlinRunNumber
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Frame Number")> _
    Public ReadOnly Property FrameNumber() As Integer
        Get
            ' Reads through the purlin's Frame, so this row needs both the purlin and its Frame to
            ' be set; a missing Frame throws here rather than showing an empty value.
            Return _bayPurlin.Frame.FrameNumber
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Bay Number (Start)")> _
    Public ReadOnly Property StartBayNumber() As Integer
        Get
            ' The start and end bay numbers come from two separate bay objects, Span1Bay here and
            ' Span2Bay below, so each row depends on its own object being present.
            Return _bayPurlin.Span1Bay.BayNumber
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Bay Number (End)")> _
    Public ReadOnly Property EndBayNumber() As Integer
        Get
            ' Mirrors StartBayNumber but through Span2Bay.
            Return _bayPurlin.Span2Bay.BayNumber
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Bay Location")> _
    Public ReadOnly Property BayLocation() As BayPurlin.BayLocations
        Get
            ' The enumeration is returned as is, so the grid shows the member name of
            ' BayPurlin.BayLocations rather than a formatted string.
            Return _bayPurlin.BayLocation
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Bay Slope")> _
    Public ReadOnly Property BaySlope_degrees() As String
        Get
            ' The custom pattern rounds to three decimals and appends the degree sign as a
            ' literal, so a slope of 5 shows as "5.000°" and 7.12345 as "7.123°"; the decimal
            ' separator follows the current culture.
            Return Format(_bayPurlin.BaySlope_degrees, "0.000°")
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Purlin Closest to Eaves?")> _
    Public ReadOnly Property IsPurlinClosestToEaves() As String
        Get
            ' IIf returns Object, which is why ToString is needed to get a String; both branches
            ' are literals, so IIf evaluating both of them does no harm. True shows "Yes", False
            ' shows "No".
            Return IIf(_bayPurlin.IsPurlinClosestToEaves, "Yes", "No").ToString
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Purlin Closest to Apex?")> _
    Public ReadOnly Property IsPurlinClosestToApex() As String
        Get
            ' Same Yes/No conversion as the eaves flag, applied to the apex flag.
            Return IIf(_bayPurlin.IsPurlinClosestToApex, "Yes", "No").ToString
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Distance From Apex (on-slope)")> _
    Public ReadOnly Property DistanceFromApexOnSlope_mm() As String
        Get
            ' The pattern has no grouping separator, so 12345.6 shows as "12345.600 mm"; every
            ' "0.000 mm" row below follows this rule.
            Return Format(_bayPurlin.DistanceFromApexOnSlope_mm, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Distance From Apex (on-plan)")> _
    Public ReadOnly Property DistanceFromApexOnPlan_mm() As String
        Get
            Return Format(_bayPurlin.DistanceFromApexOnPlan_mm, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Distance From Eaves (on-slope)")> _
    Public ReadOnly Property DistanceFromEavesOnSlope_mm() As String
        Get
            Return Format(_bayPurlin.DistanceFromEavesOnSlope_mm, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Distance From Eaves (on-plan)")> _
    Public ReadOnly Property DistanceFromEavesOnPlan_mm() As String
        Get
            Return Format(_bayPurlin.DistanceFromEavesOnPlan_mm, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Distance From Support Start (on-slope)")> _
    Public ReadOnly Property DistanceFromSupportStartOnSlope_mm() As String
        Get
            ' Like the apex and eaves rows, each distance comes as an on-slope and on-plan pair,
            ' read from two separate BayPurlin properties rather than worked out here.
            Return Format(_bayPurlin.DistanceFromSupportStartOnSlope_mm, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Distance From Support Start (on-plan)")> _
    Public ReadOnly Property DistanceFromSupportStartOnPlan_mm() As String
        Get
            Return Format(_bayPurlin.DistanceFromSupportStartOnPlan_mm, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("System Type")> _
    Public ReadOnly Property SystemType() As BayPurlin.SystemTypes
        Get
            ' Returned as the BayPurlin.SystemTypes enumeration, displayed by its member name.
            Return _bayPurlin.SystemType
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Span Type")> _
    Public ReadOnly Property SpanType() As BayPurlin.SpanTypes
        Get
            Return _bayPurlin.SpanType
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Equal Span?")> _
    Public ReadOnly Property IsEqualSpan() As String
        Get
            ' Converted to "Yes" or "No" the same way as the eaves and apex flags.
            Return IIf(_bayPurlin.IsEqualSpan, "Yes", "No").ToString
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Span 1")> _
    Public ReadOnly Property Span1_mm() As String
        Get
            ' Span 1 and Span 2 use the same millimetre format, so 6000 shows as "6000.000 mm".
            Return Format(_bayPurlin.Span1_mm, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Span 2")> _
    Public ReadOnly Property Span2_mm() As String
        Get
            Return Format(_bayPurlin.Span2_mm, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Centres Down Slope (on-slope)")> _
    Public ReadOnly Property CentresDownSlopeOnSlope_mm() As String
        Get
            ' The centres and cover rows below are each read straight from the purlin and only
            ' formatted here; none of them is calculated in the adaptor.
            Return Format(_bayPurlin.CentresDownSlopeOnSlope_mm, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Centres Down Slope (on-plan)")> _
    Public ReadOnly Property CentresDownSlopeOnPlan_mm() As String
        Get
            Return Format(_bayPurlin.CentresDownSlopeOnPlan_mm, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Centres Up Slope (on-slope)")> _
    Public ReadOnly Property CentresUpSlopeOnSlope_mm() As String
        Get
            Return Format(_bayPurlin.CentresUpSlopeOnSlope_mm, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Centres Up Slope (on-plan)")> _
    Public ReadOnly Property CentresUpSlopeOnPlan_mm() As String
        Get
            Return Format(_bayPurlin.CentresUpSlopeOnPlan_mm, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Cover Down Slope (on-slope)")> _
    Public ReadOnly Property CoverDownSlopeOnSlope_mm() As String
        Get
            Return Format(_bayPurlin.CoverDownSlopeOnSlope_mm, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Cover Down Slope (on-plan)")> _
    Public ReadOnly Property CoverDownSlopeOnPlan_mm() As String
        Get
            Return Format(_bayPurlin.CoverDownSlopeOnPlan_mm, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Cover Up Slope (on-slope)")> _
    Public ReadOnly Property CoverUpSlopeOnSlope_mm() As String
        Get
            Return Format(_bayPurlin.CoverUpSlopeOnSlope_mm, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Cover Up Slope (on-plan)")> _
    Public ReadOnly Property CoverUpSlopeOnPlan_mm() As String
        Get
            Return Format(_bayPurlin.CoverUpSlopeOnPlan_mm, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Cover Width (on-slope)")> _
    Public ReadOnly Property CoverWidthOnSlope_mm() As String
        Get
            Return Format(_bayPurlin.CoverWidthOnSlope_mm, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Cover Width (on-plan)")> _
    Public ReadOnly Property CoverWidthOnPlan_mm() As String
        Get
            Return Format(_bayPurlin.CoverWidthOnPlan_mm, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Cover Width Down Slope from Eaves (on-slope)")> _
    Public ReadOnly Property CoverWidthDownSlopeFromEavesOnSlope_mm() As String
        Get
            ' The eight cover width rows from here on run eaves before apex, and within each down
            ' slope before up slope for on-slope, then the same for on-plan; BayPurlinUISort lists
            ' them in this same order.
            Return Format(_bayPurlin.CoverWidthDownSlopeFromEavesOnSlope_mm, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Cover Width Up Slope from Eaves (on-slope)")> _
    Public ReadOnly Property CoverWidthUpSlopeFromEavesOnSlope_mm() As String
        Get
            Return Format(_bayPurlin.CoverWidthUpSlopeFromEavesOnSlope_mm, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Cover Width Down Slope from Eaves (on-plan)")> _
    Public ReadOnly Property CoverWidthDownSlopeFromEavesOnPlan_mm() As String
        Get
            Return Format(_bayPurlin.CoverWidthDownSlopeFromEavesOnPlan_mm, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Cover Width Up Slope from Eaves (on-plan)")> _
    Public ReadOnly Property CoverWidthUpSlopeFromEavesOnPlan_mm() As String
        Get
            Return Format(_bayPurlin.CoverWidthUpSlopeFromEavesOnPlan_mm, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Cover Width Down Slope from Apex (on-slope)")> _
    Public ReadOnly Property CoverWidthDownSlopeFromApexOnSlope_mm() As String
        Get
            Return Format(_bayPurlin.CoverWidthDownSlopeFromApexOnSlope_mm, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Cover Width Up Slope from Apex (on-slope)")> _
    Public ReadOnly Property CoverWidthUpSlopeFromApexOnSlope_mm() As String
        Get
            Return Format(_bayPurlin.CoverWidthUpSlopeFromApexOnSlope_mm, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Cover Width Down Slope from Apex (on-plan)")> _
    Public ReadOnly Property CoverWidthDownSlopeFromApexOnPlan_mm() As String
        Get
            Return Format(_bayPurlin.CoverWidthDownSlopeFromApexOnPlan_mm, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Cover Width Up Slope from Apex (on-plan)")> _
    Public ReadOnly Property CoverWidthUpSlopeFromApexOnPlan_mm() As String
        Get
            Return Format(_bayPurlin.CoverWidthUpSlopeFromApexOnPlan_mm, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Purlin")> _
    <DisplayName("Applied Loads")> _
    Public ReadOnly Property BayPurlinAppliedLoads() As BayPurlinAppliedLoads
        Get
            ' Unlike the other rows this returns the BayPurlinAppliedLoads object itself, so how
            ' it appears in the grid is decided by that type, not by this adaptor.
            Return _bayPurlin.BayPurlinAppliedLoads
        End Get
    End Property

#End Region

#Region "   Standard Loads  "

    <ComponentModel.Category("Standard Loads")> _
    <DisplayName("Critical Dead Load Factor")> _
    Public ReadOnly Property CriticalDeadLoadFactor() As Double
        Get
            ' Left as a raw Double with no rounding or unit, unlike the formatted load rows that
            ' follow.
            Return _bayPurlin.CriticalDeadLoadFactor
        End Get
    End Property

    <ComponentModel.Category("Standard Loads")> _
    <DisplayName("Unfactored Dead Load")> _
    Public ReadOnly Property UnfactoredDeadLoad_kNm2() As String
        Get
            ' Loads use three decimals and a literal "kN/m²" suffix, so 0.25 shows as "0.250
            ' kN/m²".
            Return Format(_bayPurlin.UnfactoredDeadLoad_kNm2, "0.000 kN/m²")
        End Get
    End Property

    <ComponentModel.Category("Standard Loads")> _
    <DisplayName("Unfactored Service Load")> _
    Public ReadOnly Property UnfactoredServiceLoad_kNm2() As String
        Get
            Return Format(_bayPurlin.UnfactoredServiceLoad_kNm2, "0.000 kN/m²")
        End Get
    End Property

    <ComponentModel.Category("Standard Loads")> _
    <DisplayName("Unfactored Superimposed Load")> _
    Public ReadOnly Property UnfactoredSuperimposedLoad_kNm2() As String
        Get
            Return Format(_bayPurlin.UnfactoredSuperimposedLoad_kNm2, "0.000 kN/m²")
        End Get
    End Property

    <ComponentModel.Category("Standard Loads")> _
    <DisplayName("Unfactored Wind Pressure Load")> _
    Public ReadOnly Property UnfactoredWindPressureLoad_kNm2() As String
        Get
            Return Format(_bayPurlin.UnfactoredWindPressureLoad_kNm2, "0.000 kN/m²")
        End Get
    End Property

    <ComponentModel.Category("Standard Loads")> _
    <DisplayName("Unfactored Wind Uplift Load")> _
    Public ReadOnly Property UnfactoredWindUpliftLoad_kNm2() As String
        Get
            Return Format(_bayPurlin.UnfactoredWindUpliftLoad_kNm2, "0.000 kN/m²")
        End Get
    End Property

    <ComponentModel.Category("Standard Loads")> _
    <DisplayName("Unfactored Snow Drift Along Load")> _
    Public ReadOnly Property UnfactoredSnowDriftAlongLoad_kNm2() As String
        Get
            Return Format(_bayPurlin.UnfactoredSnowDriftAlongLoad_kNm2, "0.000 kN/m²")
        End Get
    End Property

    <ComponentModel.Category("Standard Loads")> _
    <DisplayName("Snow Drift Along Length")> _
    Public ReadOnly Property SnowDriftAlongLength_m() As String
        Get
            ' This length is shown in metres rather than millimetres, so 1.2 shows as "1.200 m".
            Return Format(_bayPurlin.SnowDriftAlongLength_m, "0.000 m")
        End Get
    End Property

#End Region

#Region "   Downward Load  "

    <ComponentModel.Category("Downward Load")> _
    <DisplayName("Unfactored Worst Case Applied Downward Load Combination")> _
    Public ReadOnly Property WorstCaseAppliedLoadCombination_Unfactored_Downward_kNm2() As String
        Get
            ' The downward rows pair the unfactored and factored worst-case combinations with the
            ' ultimate capacity, all read from the purlin and formatted with the same kN/m²
            ' pattern.
            Return Format(_bayPurlin.WorstCaseAppliedLoadCombination_Unfactored_Downward_kNm2, "0.000 kN/m²")
        End Get
    End Property

    <ComponentModel.Category("Downward Load")> _
    <DisplayName("Factored Worst Case Applied Downward Load Combination")> _
    Public ReadOnly Property WorstCaseAppliedLoadCombination_Factored_Downward_kNm2() As String
        Get
            Return Format(_bayPurlin.WorstCaseAppliedLoadCombination_Factored_Downward_kNm2, "0.000 kN/m²")
        End Get
    End Property

    <ComponentModel.Category("Downward Load")> _
    <DisplayName("Ultimate Downward Capacity")> _
    Public ReadOnly Property UltimateCapacity_Downward_kNm2() As String
        Get
            Return Format(_bayPurlin.UltimateCapacity_Downward_kNm2, "0.000 kN/m²")
        End Get
    End Property

    <ComponentModel.Category("Downward Load")> _
    <DisplayName("Downward Applied/Capacity")> _
    Public ReadOnly Property FormattedAppliedCapacity_Downward_Ratio() As String
        Get
            ' BayPurlin already supplies this ratio as a string, so it is shown exactly as given
            ' with no further formatting.
            Return _bayPurlin.FormattedAppliedCapacity_Downward_Ratio
        End Get
    End Property

    <ComponentModel.Category("Downward Load")> _
    <DisplayName("Span X Snow Drift Along Applied/Capacity")> _
    Public ReadOnly Property SpanX_AppliedCapacity_SnowDriftAlong_Ratio() As String
        Get
            ' Parentheses and letters in the pattern are copied literally, so a ratio of 0.85
            ' shows as "0.850 (Ratio)" and 1.2 as "1.200 (Ratio)".
            Return Format(_bayPurlin.SpanX_AppliedCapacity_SnowDriftAlong_Ratio, "0.000 (Ratio)")
        End Get
    End Property

    <ComponentModel.Category("Downward Load")> _
    <DisplayName("Span Y Snow Drift Along Applied/Capacity")> _
    Public ReadOnly Property SpanY_AppliedCapacity_SnowDriftAlong_Ratio() As String
        Get
            ' Same ratio format as the Span X row, read from the Span Y value.
            Return Format(_bayPurlin.SpanY_AppliedCapacity_SnowDriftAlong_Ratio, "0.000 (Ratio)")
        End Get
    End Property

#End Region

#Region "   Upward Load  "

    <ComponentModel.Category("Upward Load")> _
    <DisplayName("Unfactored Worst Case Applied Upward Load Combination")> _
    Public ReadOnly Property WorstCaseAppliedLoadCombination_Unfactored_Upward_kNm2() As String
        Get
            ' The upward group repeats the downward group's layout, minus the snow drift ratio
            ' rows.
            Return Format(_bayPurlin.WorstCaseAppliedLoadCombination_Unfactored_Upward_kNm2, "0.000 kN/m²")
        End Get
    End Property

    <ComponentModel.Category("Upward Load")> _
    <DisplayName("Factored Worst Case Applied Upward Load Combination")> _
    Public ReadOnly Property WorstCaseAppliedLoadCombination_Factored_Upward_kNm2() As String
        Get
            Return Format(_bayPurlin.WorstCaseAppliedLoadCombination_Factored_Upward_kNm2, "0.000 kN/m²")
        End Get
    End Property

    <ComponentModel.Category("Upward Load")> _
    <DisplayName("Ultimate Upward Capacity")> _
    Public ReadOnly Property UltimateCapacity_Upward_kNm2() As String
        Get
            Return Format(_bayPurlin.UltimateCapacity_Upward_kNm2, "0.000 kN/m²")
        End Get
    End Property

    <ComponentModel.Category("Upward Load")> _
    <DisplayName("Upward Applied/Capacity")> _
    Public ReadOnly Property FormattedAppliedCapacity_Upward_Ratio() As String
        Get
            ' Already formatted by BayPurlin, like the downward applied/capacity ratio.
            Return _bayPurlin.FormattedAppliedCapacity_Upward_Ratio
        End Get
    End Property

#End Region

#Region "   Deflection"

    <ComponentModel.Category("Deflection")> _
    <DisplayName("Downward Deflection Limit")> _
    Public ReadOnly Property DeflectionLimit_Downward() As Integer
        Get
            ' The limit is returned as a raw Integer, while the deflection values beside it arrive
            ' as preformatted strings.
            Return _bayPurlin.DeflectionLimit_Downward
        End Get
    End Property

    <ComponentModel.Category("Deflection")> _
    <DisplayName("Downward Deflection")> _
    Public ReadOnly Property FormattedDeflection_Downward_mm() As String
        Get
            ' The deflection values and ratios in this group are all strings formatted by
            ' BayPurlin and passed through unchanged.
            Return _bayPurlin.FormattedDeflection_Downward_mm
        End Get
    End Property

    <ComponentModel.Category("Deflection")> _
    <DisplayName("Downward Deflection Ratio")> _
    Public ReadOnly Property FormattedDeflection_Downward_Ratio() As String
        Get
            Return _bayPurlin.FormattedDeflection_Downward_Ratio
        End Get
    End Property

    <ComponentModel.Category("Deflection")> _
    <DisplayName("Upward Deflection Limit")> _
    Public ReadOnly Property DeflectionLimit_Upward() As Integer
        Get
            ' Upward deflection has a single limit but two pairs of results, one for wind pressure
            ' and one for wind suction.
            Return _bayPurlin.DeflectionLimit_Upward
        End Get
    End Property

    <ComponentModel.Category("Deflection")> _
    <DisplayName("Upward Wind Pressure Deflection")> _
    Public ReadOnly Property FormattedDeflection_UpwardWindPressure_mm() As String
        Get
            Return _bayPurlin.FormattedDeflection_UpwardWindPressure_mm
        End Get
    End Property

    <ComponentModel.Category("Deflection")> _
    <DisplayName("Upward Wind Pressure Deflection Ratio")> _
    Public ReadOnly Property FormattedDeflection_UpwardWindPressure_Ratio() As String
        Get
            Return _bayPurlin.FormattedDeflection_UpwardWindPressure_Ratio
        End Get
    End Property

    <ComponentModel.Category("Deflection")> _
    <DisplayName("Upward Wind Suction Deflection")> _
    Public ReadOnly Property FormattedDeflection_UpwardWindSuction_mm() As String
        Get
            Return _bayPurlin.FormattedDeflection_UpwardWindSuction_mm
        End Get
    End Property

    <ComponentModel.Category("Deflection")> _
    <DisplayName("Upward Wind Suction Deflection Ratio")> _
    Public ReadOnly Property FormattedDeflection_UpwardWindSuction_Ratio() As String
        Get
            Return _bayPurlin.FormattedDeflection_UpwardWindSuction_Ratio
        End Get
    End Property

#End Region

#Region "   Section  "

    <ComponentModel.Category("Section")> _
    <DisplayName("Selected Section")> _
    Public ReadOnly Property SelectedSectionName() As String
        Get
            ' Read from the purlin directly, while the two span rows below read through its
            ' SelectedSection, which must be set for those rows.
            Return _bayPurlin.SelectedSectionName
        End Get
    End Property

    <ComponentModel.Category("Section")> _
    <DisplayName("Section Weight")> _
    Public ReadOnly Property FormattedSectionWeight_kgm() As String
        Get
            ' Preformatted by BayPurlin like the deflection strings.
            Return _bayPurlin.FormattedSectionWeight_kgm
        End Get
    End Property

    <ComponentModel.Category("Section")> _
    <DisplayName("Minimum Recommended Span")> _
    Public ReadOnly Property MinimumRecommendedSpan_m() As String
        Get
            ' The value is scaled by 1000 to millimetres before formatting, so 4.5 shows as
            ' "4500.000 mm"; the property keeps its _m name because BayPurlinUISort refers to it
            ' by that name.
            Return Format(_bayPurlin.SelectedSection.MinimumRecommendedSpan_m * 1000, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Section")> _
    <DisplayName("Maximum Recommended Span")> _
    Public ReadOnly Property MaximumRecommendedSpan_m() As String
        Get
            ' Same conversion as the minimum span, so 7.25 shows as "7250.000 mm".
            Return Format(_bayPurlin.SelectedSection.MaximumRecommendedSpan_m * 1000, "0.000 mm")
        End Get
    End Property

    <ComponentModel.Category("Section")> _
    <DisplayName("Section Condition")> _
    Public ReadOnly Property SectionCondition() As BayPurlin.SectionConditions
        Get
            ' Returned as the BayPurlin.SectionConditions enumeration and displayed by its member
            ' name.
            Return _bayPurlin.SectionCondition
        End Get
    End Property

#End Region

#End Region

#Region "   Constructors    "

    ''' <summary>
    ''' The purlin is not checked for Nothing here, so a missing purlin shows up only when the grid
    ''' first reads a property.
    ''' </summary>
    Public Sub New(ByVal bayPurlin As BayPurlin)

        ' The purlin is stored for later reads and not read at this point, so every displayed
        ' value comes from the purlin at the time the grid reads it.
        Me._bayPurlin = bayPurlin

    End Sub

#End Region

End Class

''' <summary>
''' Class used to sort the property grid
''' </summary>
''' <remarks></remarks>
Class BayPurlinUISort
    Inherits BaseSorter

    ''' <summary>
    ''' Fills the SortOrder inherited from BaseSorter; each string must match a property name of
    ''' BayPurlinUISort's target exactly, since the entries are plain text and a misspelling is not
    ''' caught at compile time.
    ''' </summary>
    Public Sub New()
        ' The seventy names cover each of the adaptor's seventy properties once, in the order they
        ' are declared there, so the grid rows follow the region layout from identification
        ' through geometry, loads, load checks, deflection and section.
        SortOrder = New String() {"MemberID", _
                                  "PurlinRunNumber", _
                                  "FrameNumber", _
                                  "StartBayNumber", _
                                  "EndBayNumber", _
                                  "BayLocation", _
                                  "BaySlope_degrees", _
                                  "IsPurlinClosestToEaves", _
                                  "IsPurlinClosestToApex", _
                                  "DistanceFromApexOnSlope_mm", _
                                  "DistanceFromApexOnPlan_mm", _
                                  "DistanceFromEavesOnSlope_mm", _
                                  "DistanceFromEavesOnPlan_mm", _
                                  "DistanceFromSupportStartOnSlope_mm", _
                                  "DistanceFromSupportStartOnPlan_mm", _
                                  "SystemType", _
                                  "SpanType", _
                                  "IsEqualSpan", _
                                  "Span1_mm", _
                                  "Span2_mm", _
                                  "CentresDownSlopeOnSlope_mm", _
                                  "CentresDownSlopeOnPlan_mm", _
                                  "CentresUpSlopeOnSlope_mm", _
                                  "CentresUpSlopeOnPlan_mm", _
                                  "CoverDownSlopeOnSlope_mm", _
                                  "CoverDownSlopeOnPlan_mm", _
                                  "CoverUpSlopeOnSlope_mm", _
                                  "CoverUpSlopeOnPlan_mm", _
                                  "CoverWidthOnSlope_mm", _
                                  "CoverWidthOnPlan_mm", _
                                  "CoverWidthDownSlopeFromEavesOnSlope_mm", _
                                  "CoverWidthUpSlopeFromEavesOnSlope_mm", _
                                  "CoverWidthDownSlopeFromEavesOnPlan_mm", _
                                  "CoverWidthUpSlopeFromEavesOnPlan_mm", _
                                  "CoverWidthDownSlopeFromApexOnSlope_mm", _
                                  "CoverWidthUpSlopeFromApexOnSlope_mm", _
                                  "CoverWidthDownSlopeFromApexOnPlan_mm", _
                                  "CoverWidthUpSlopeFromApexOnPlan_mm", _
                                  "BayPurlinAppliedLoads", _
                                  "CriticalDeadLoadFactor", _
                                  "UnfactoredDeadLoad_kNm2", _
                                  "UnfactoredServiceLoad_kNm2", _
                                  "UnfactoredSuperimposedLoad_kNm2", _
                                  "UnfactoredWindPressureLoad_kNm2", _
                                  "UnfactoredWindUpliftLoad_kNm2", _
                                  "UnfactoredSnowDriftAlongLoad_kNm2", _
                                  "SnowDriftAlongLength_m", _
                                  "WorstCaseAppliedLoadCombination_Unfactored_Downward_kNm2", _
                                  "WorstCaseAppliedLoadCombination_Factored_Downward_kNm2", _
                                  "UltimateCapacity_Downward_kNm2", _
                                  "FormattedAppliedCapacity_Downward_Ratio", _
                                  "SpanX_AppliedCapacity_SnowDriftAlong_Ratio", _
                                  "SpanY_AppliedCapacity_SnowDriftAlong_Ratio", _
                                  "WorstCaseAppliedLoadCombination_Unfactored_Upward_kNm2", _
                                  "WorstCaseAppliedLoadCombination_Factored_Upward_kNm2", _
                                  "UltimateCapacity_Upward_kNm2", _
                                  "FormattedAppliedCapacity_Upward_Ratio", _
                                  "DeflectionLimit_Downward", _
                                  "FormattedDeflection_Downward_mm", _
                                  "FormattedDeflection_Downward_Ratio", _
                                  "DeflectionLimit_Upward", _
                                  "FormattedDeflection_UpwardWindPressure_mm", _
                                  "FormattedDeflection_UpwardWindPressure_Ratio", _
                                  "FormattedDeflection_UpwardWindSuction_mm", _
                                  "FormattedDeflection_UpwardWindSuction_Ratio", _
                                  "SelectedSectionName", _
                                  "FormattedSectionWeight_kgm", _
                                  "MinimumRecommendedSpan_m", _
                                  "MaximumRecommendedSpan_m", _
                                  "SectionCondition"}
    End Sub

End Class

#End Region
