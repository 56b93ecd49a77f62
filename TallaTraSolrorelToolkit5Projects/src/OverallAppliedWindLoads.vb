' Holds the project's roof wind-load results and derives per-purlin loads from them. Calculate
' casts the parent to the project and rebuilds the frames, faces and zones beneath it.
' CalculateUnfactoredAppliedWindLoads must run after that, because it reads the zone results of
' one frame. It overlaps each zone's plan area with a purlin's span cover zones to get
' area-weighted pressure and uplift intensities per face, plus a worst case. The two result
' objects are replaced on every such call, so callers should read them only after it returns.
Option Explicit On
Option Strict On

#Region "Imports statements"
Imports TallaTra.Drawing
Imports TallaTra.Solrorel.Sections
#End Region

Public Class OverallAppliedWindLoads

#Region " Properties "

    ' Stores a reference to the parent object that this collection is owned by
    Private _parent As Object = Nothing

    ''' <summary>
    ''' Root of the results tree: frames, each holding faces, each holding zones. Both constructors
    ''' create it.
    ''' </summary>
    Private _roofOverallAppliedWindLoadFrames As OverallAppliedWindLoadFrames

    ''' <summary>
    ''' Pressure intensities per face and their maximum, replaced on each
    ''' CalculateUnfactoredAppliedWindLoads call.
    ''' </summary>
    Private _unfactoredPressureLoads As UnfactoredAppliedWindLoads

    Private _unfactoredUpliftLoads As UnfactoredAppliedWindLoads

    Private _applyWindPressuresToPurlins As Boolean = False

    ''' <summary>
    ''' This collection has been added to expose
    ''' the application parent object that this
    ''' collection is owned by
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property Parent() As Object
        Get
            Parent = _parent
        End Get
        Set(ByVal Value As Object)
            _parent = Value
        End Set
    End Property

    Public Property RoofOverallAppliedWindLoadFrames() As OverallAppliedWindLoadFrames
        Get
            Return _roofOverallAppliedWindLoadFrames
        End Get
        Set(ByVal Value As OverallAppliedWindLoadFrames)
            _roofOverallAppliedWindLoadFrames = Value
        End Set
    End Property

    Public Property UnfactoredPressureLoads() As UnfactoredAppliedWindLoads
        Get
            Return _unfactoredPressureLoads
        End Get
        Set(ByVal Value As UnfactoredAppliedWindLoads)
            _unfactoredPressureLoads = Value
        End Set
    End Property

    Public Property UnfactoredUpliftLoads() As UnfactoredAppliedWindLoads
        Get
            Return _unfactoredUpliftLoads
        End Get
        Set(ByVal Value As UnfactoredAppliedWindLoads)
            _unfactoredUpliftLoads = Value
        End Set
    End Property

    Public Property ApplyWindPressuresToPurlins() As Boolean
        Get
            Return _applyWindPressuresToPurlins
        End Get
        Set(ByVal Value As Boolean)
            _applyWindPressuresToPurlins = Value
        End Set
    End Property

#End Region

#Region " Constructors "

    Public Sub New()
        _roofOverallAppliedWindLoadFrames = New OverallAppliedWindLoadFrames(Me)
    End Sub

    ''' <summary>
    ''' This constructor has been added to expose
    ''' the application parent object that this
    ''' collection is owned by
    ''' </summary>
    ''' <param name="parent">Application object that is parent to collection</param>
    Public Sub New(ByVal parent As Object)
        MyClass.New()
        '
        ' Store the owning application object
        ' This is one way to keep a 'link' to
        ' parent related objects - there are 
        ' funtional limitations in using this
        ' method as the parent object stored 
        ' as generic type Object is access by
        ' by the Parent property - this requires
        ' the using class to cast Parent to the 
        ' required class type when calling object
        ' methods from the parent
        '
        _parent = parent
    End Sub

#End Region

#Region " Methods "

    Public Sub Calculate()
        ' Requires construction with the project as parent; with the parameterless constructor the
        ' parent is Nothing and the cast yields Nothing.
        Dim parentProject As Project = CType(_parent, Project)
        _roofOverallAppliedWindLoadFrames.Calculate(parentProject)
    End Sub

    Public Sub CalculateUnfactoredAppliedWindLoads(ByVal frameIndex As Integer, ByVal bayPurlin As BayPurlin, ByVal alongTheBuildingBays As Boolean)
        ' The flag is taken from the shared project instance's OverallAppliedWindLoads, not from
        ' this object's own field, so the two agree only when this is that instance. When it is
        ' False, pressure totals stay at 0 and every face's pressure result is 0, while uplift is
        ' still summed.
        Dim applyPressuresToPurlins As Boolean = Project.SharedInstance.OverallAppliedWindLoads.ApplyWindPressuresToPurlins
        _unfactoredPressureLoads = New UnfactoredAppliedWindLoads
        _unfactoredUpliftLoads = New UnfactoredAppliedWindLoads
        Dim tributaryArea_m2 As Double
        Dim isDoubleSpan As Boolean
        Dim tributaryWidth_mm As Double
        Dim tributaryWidth_m As Double

        tributaryWidth_mm = bayPurlin.CoverWidthOnSlope_mm
        ' Cover width along the slope in millimetres, converted to metres for the tributary area.
        tributaryWidth_m = tributaryWidth_mm / 1000

        isDoubleSpan = (bayPurlin.SpanType = BayPurlin.SpanTypes.DoubleSpan)
        Dim span1CoverZoneOnSlopePolygon2DF As Polygon2DF
        Dim span2CoverZoneOnSlopePolygon2DF As Polygon2DF
        Dim tributaryWidthOfSpan1_m As Double
        Dim tributaryWidthOfSpan2_m As Double
        '
        span1CoverZoneOnSlopePolygon2DF = bayPurlin.Span1CoverZoneOnSlopeToPolygon2DF
        ' Span lengths are converted from millimetres to metres; the second span and its polygon
        ' are read only for double-span purlins.
        tributaryWidthOfSpan1_m = bayPurlin.Span1_mm / 1000
        If isDoubleSpan Then
            span2CoverZoneOnSlopePolygon2DF = bayPurlin.Span2CoverZoneOnSlopeToPolygon2DF
            tributaryWidthOfSpan2_m = bayPurlin.Span2_mm / 1000
        End If
        ' Initialise the worse case factored loads
        Dim worstCaseFactoredPressureLoad_kNm2 As Double = 0
        Dim worstCaseFactoredUpliftLoad_kNm2 As Double = 0
        ' With no calculated frames the loop is skipped and both worst cases stay 0, while the
        ' per-face values keep whatever a new UnfactoredAppliedWindLoads holds.
        If Me.RoofOverallAppliedWindLoadFrames.Count > 0 Then
            ' frameIndex is zero-based here, unlike the one-based FrameNumber stored on each
            ' frame.
            Dim roofOverallAppliedWindLoadFrame As OverallAppliedWindLoadFrame = Me.RoofOverallAppliedWindLoadFrames.Item(frameIndex)
            ' Calculate Zones loads
            For faceIndex As Integer = 0 To 3
                Dim roofOverallAppliedWindLoadFace As OverallAppliedWindLoadFace = roofOverallAppliedWindLoadFrame.OverallAppliedWindLoadFaces.Item(faceIndex)
                ' Calculate cover-width loads in each zone and sum them
                Dim face1Span1TotalPressureLoad_kN As Double = 0
                Dim face1Span1TotalSuctionLoad_kN As Double = 0
                Dim face1Span2TotalPressureLoad_kN As Double = 0
                Dim face1Span2TotalSuctionLoad_kN As Double = 0
                '
                For Each overallAppliedWindLoadZone As OverallAppliedWindLoadZone In roofOverallAppliedWindLoadFace.OverallAppliedWindLoadZones
                    Dim zonePressureLoad_kN As Double = overallAppliedWindLoadZone.OverallAppliedLoad_Pressure
                    Dim zoneSuctionLoad_kN As Double = overallAppliedWindLoadZone.OverallAppliedLoad_Suction
                    '
                    For Each zoneArea As ZoneArea In overallAppliedWindLoadZone.ZoneDimensions.ZoneAreas
                        ' Calculate the loads in each span
                        CalculateSpanLoads(span1CoverZoneOnSlopePolygon2DF, zoneArea, zonePressureLoad_kN, zoneSuctionLoad_kN, applyPressuresToPurlins, face1Span1TotalPressureLoad_kN, face1Span1TotalSuctionLoad_kN)
                        If isDoubleSpan Then
                            CalculateSpanLoads(span2CoverZoneOnSlopePolygon2DF, zoneArea, zonePressureLoad_kN, zoneSuctionLoad_kN, applyPressuresToPurlins, face1Span2TotalPressureLoad_kN, face1Span2TotalSuctionLoad_kN)
                        End If
                    Next
                Next
                ' Tributary area
                tributaryArea_m2 = tributaryWidth_m * tributaryWidthOfSpan1_m
                ' Calculate factored pressure and suction loads on face using larger load
                Dim factoredPressureLoadOnSpan1_kNm2 As Double = face1Span1TotalPressureLoad_kN / tributaryArea_m2
                ' Suction totals are turned into positive magnitudes so they can be compared as
                ' uplift.
                Dim factoredSuctionLoadOnSpan1_kNm2 As Double = System.Math.Abs(face1Span1TotalSuctionLoad_kN / tributaryArea_m2)
                '
                ' Tributary area
                If (isDoubleSpan) Then
                    tributaryArea_m2 = tributaryWidth_m * tributaryWidthOfSpan2_m
                    ' Calculate factored pressure and suction loads on face using larger load
                    Dim factoredPressureLoadOnSpan2_kNm2 As Double = face1Span2TotalPressureLoad_kN / tributaryArea_m2

                    ' For a double span the face takes the larger intensity of the two spans,
                    ' separately for pressure and uplift, and the span-1 variables then hold the
                    ' governing values.
                    If factoredPressureLoadOnSpan2_kNm2 > factoredPressureLoadOnSpan1_kNm2 Then
                        factoredPressureLoadOnSpan1_kNm2 = factoredPressureLoadOnSpan2_kNm2
                    End If
                    '
                    Dim factoredSuctionLoadOnSpan2_kNm2 As Double = System.Math.Abs(face1Span2TotalSuctionLoad_kN / tributaryArea_m2)
                    If factoredSuctionLoadOnSpan2_kNm2 > factoredSuctionLoadOnSpan1_kNm2 Then
                        factoredSuctionLoadOnSpan1_kNm2 = factoredSuctionLoadOnSpan2_kNm2
                    End If
                End If
                ' Assign load to appropriate face
                Select Case faceIndex
                    Case 0
                        UnfactoredPressureLoads.UnfactoredLoad_Face1_kNm2 = factoredPressureLoadOnSpan1_kNm2
                        UnfactoredUpliftLoads.UnfactoredLoad_Face1_kNm2 = factoredSuctionLoadOnSpan1_kNm2
                    Case 1
                        UnfactoredPressureLoads.UnfactoredLoad_Face2_kNm2 = factoredPressureLoadOnSpan1_kNm2
                        UnfactoredUpliftLoads.UnfactoredLoad_Face2_kNm2 = factoredSuctionLoadOnSpan1_kNm2
                    Case 2
                        UnfactoredPressureLoads.UnfactoredLoad_Face3_kNm2 = factoredPressureLoadOnSpan1_kNm2
                        UnfactoredUpliftLoads.UnfactoredLoad_Face3_kNm2 = factoredSuctionLoadOnSpan1_kNm2
                    Case 3
                        UnfactoredPressureLoads.UnfactoredLoad_Face4_kNm2 = factoredPressureLoadOnSpan1_kNm2
                        UnfactoredUpliftLoads.UnfactoredLoad_Face4_kNm2 = factoredSuctionLoadOnSpan1_kNm2
                End Select
                ' Test for worst case loads
                If factoredPressureLoadOnSpan1_kNm2 > worstCaseFactoredPressureLoad_kNm2 Then worstCaseFactoredPressureLoad_kNm2 = factoredPressureLoadOnSpan1_kNm2
                If factoredSuctionLoadOnSpan1_kNm2 > worstCaseFactoredUpliftLoad_kNm2 Then worstCaseFactoredUpliftLoad_kNm2 = factoredSuctionLoadOnSpan1_kNm2
            Next
        End If
        ' Assign worse case factored load found
        UnfactoredPressureLoads.UnfactoredLoad_WorstCase_kNm2 = worstCaseFactoredPressureLoad_kNm2
        UnfactoredUpliftLoads.UnfactoredLoad_WorstCase_kNm2 = worstCaseFactoredUpliftLoad_kNm2

    End Sub

    Private Sub CalculateSpanLoads(ByVal spanZonePolygon As Polygon2DF, ByVal zoneArea As ZoneArea, ByVal zonePressureLoad_kN As Double, ByVal zoneSuctionLoad_kN As Double, ByVal applyWindPressuresToPurlins As Boolean, ByRef totalSpanPressureLoad_kN As Double, ByRef totalSpanSuctionLoad_kN As Double)
        ' Only the part of the zone's plan polygon that overlaps the span's cover polygon
        ' contributes, so a zone that misses the span adds nothing.
        Dim spanRoofLoadZonePolygon As Polygon2DF = zoneArea.PlanPolygon.Intersect(spanZonePolygon)
        If Not spanRoofLoadZonePolygon.IsEmpty Then
            ' The overlap area is scaled by 1/1,000,000 and negated before it weights the zone
            ' loads, so the sign of each contribution depends on the sign Area returns.
            Dim roofLoadZone_kN As Double = -spanRoofLoadZonePolygon.Area / 1000000
            Dim zonePressureLoad_N As Double = zonePressureLoad_kN * roofLoadZone_kN
            Dim zoneSuctionLoad_N As Double = zoneSuctionLoad_kN * roofLoadZone_kN
            ' Pressure is summed only when the caller's flag is set, while suction is always
            ' summed. Both totals are passed by reference, so repeated calls accumulate.
            If applyWindPressuresToPurlins Then
                totalSpanPressureLoad_kN += zonePressureLoad_N
            End If
            totalSpanSuctionLoad_kN += zoneSuctionLoad_N
        End If

    End Sub
#End Region

#Region " File operations "

    Private Sub Log(ByVal logText As String)
        ' Appends a line, prefixed with the current local time, to a file named by today's
        ' day-month-year date in the entry assembly's folder.
        Dim logFile As New System.IO.StreamWriter(ApplicationStartupPath() & "\" & Now.ToString("dd-MM-yyyy") & ".log", True)
        logFile.WriteLine(Now.ToString & " : " & logText)
        logFile.Close()
    End Sub

    Private Function ApplicationStartupPath() As String
        Return System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location)
    End Function

#End Region

End Class
