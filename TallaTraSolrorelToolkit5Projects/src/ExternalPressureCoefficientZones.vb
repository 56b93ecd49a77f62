' Holds the external pressure coefficient zones for one building frame under wind on one face, and
' rebuilds them from the shared BreCpControl. Calculate loads the control with the frame's roof
' shape and dimensions, marks every zone for purging, and lets AddZone query the control for zone
' indices 0 to 25, refreshing or creating each zone it keeps. The zones still marked are then
' removed. The surviving coefficients are rewritten per roof type, face and frame, scaled by
' relieving factors, and stamped with the worst-case q and Ca taken from twelve 30-degree wind
' directions. The binding interfaces give data-bound grids a fixed set of seven columns.
Imports System.Xml.Serialization
Imports System.ComponentModel

Public Class ExternalPressureCoefficientZones
    Inherits System.Collections.CollectionBase
    Implements IBindingList
    Implements ITypedList

#Region "fields"

    ''' <summary>
    ''' Every constructor sets this to BreApps.SharedInstance, so all collections drive the same
    ''' BreCpControl. Calculate and AddZone change its inputs (TypeIndex, ZoneIndex, Theta,
    ''' Roof_Pitch, Suction) in place and leave them changed for the next caller.
    ''' </summary>
    Private _breApps As BreApps
    ''' <summary>
    ''' Owner reference kept for callers. Calculate takes its project as an argument rather than
    ''' reading this field.
    ''' </summary>
    Private _parent As Object = Nothing

#End Region 'fields

#Region "constructors"

    ''' <summary>
    ''' Binds the collection to the shared control before any zone exists. Calculate and AddZone
    ''' dereference _breApps.BreCpControl directly, so this assignment must have run first.
    ''' </summary>
    Public Sub New()
        _breApps = BreApps.SharedInstance
    End Sub 'New

    Public Sub New(ByVal parent As Object)
        ' MyClass.New runs the parameterless constructor first, so a collection built with an
        ' owner is bound to the shared control too.
        MyClass.New()
        _Parent = parent
    End Sub 'New

#End Region 'constructors

#Region "properties"

    ''' <summary>
    ''' Positional access. DirectCast throws InvalidCastException if the underlying list holds
    ''' anything other than a zone, and an index outside 0 to Count - 1 raises
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As ExternalPressureCoefficientZone
        Get
            Return DirectCast(List(index), ExternalPressureCoefficientZone)
        End Get
    End Property 'Item


    ''' <summary>
    ''' Linear search on ZoneString_Original, not ZoneString. Calculate rewrites ZoneString into
    ''' labels such as "A-ve", while the original letter stays as the control reported it. AddZone
    ''' and the linked-zone lookups in Calculate both depend on this. It returns the first match, or
    ''' Nothing when no zone carries that string.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal originalZoneString As String) As ExternalPressureCoefficientZone
        Get
            Dim retVal As ExternalPressureCoefficientZone = Nothing
            For Each cpvar As ExternalPressureCoefficientZone In Me
                If cpvar.ZoneString_Original = originalZoneString Then
                    retVal = cpvar
                    Exit For
                End If
            Next cpvar
            ' Nothing comes back both for an empty collection and for an unmatched string, so
            ' callers must test the result before using it.
            Return retVal
        End Get
    End Property 'Item


    ''' <summary>
    ''' XmlIgnore keeps XmlSerializer from writing the owner reference, which is typed only as
    ''' Object.
    ''' </summary>
    <XmlIgnore()> _
    Public Property Parent() As Object
        Get
            Return _parent
        End Get
        Set(ByVal Value As Object)
            _parent = Value
        End Set
    End Property

#End Region 'properties

#Region "methods"

    ''' <summary>
    ''' Sets the zone's Parent to this collection before inserting it, so every zone added here
    ''' points back to its owner. Returns the index the underlying list assigned.
    ''' </summary>
    Public Overloads Function Add(ByVal value As ExternalPressureCoefficientZone) As Integer
        value.Parent = Me
        Return MyBase.List.Add(value)
    End Function 'Add


    ''' <summary>
    ''' Calculate drops purged zones through this method even though AllowRemove reports False. That
    ''' flag only tells bound controls not to offer removal.
    ''' </summary>
    Public Overloads Sub Remove(ByVal value As ExternalPressureCoefficientZone)
        MyBase.List.Remove(value)
    End Sub 'Remove

#End Region 'methods

#Region "methods"

    ''' <summary>
    ''' Rebuilds the zones for one frame under wind on one face. The steps run in a fixed order:
    ''' configure the control, find worst-case q and Ca, mark for purging, add zones, delete
    ''' leftovers, adjust per roof type, apply relieving factors, then stamp q and Ca. Each later
    ''' step works on the zones the earlier ones left, so reordering them changes the results.
    ''' </summary>
    Public Sub Calculate(ByVal parentProject As Project, ByVal frameNumber As Integer, ByVal face As Project.Faces)
        Dim bd As BuildingDimensions = parentProject.BuildingDimensions
        ' frameNumber is 1-based, so frame 1 reads element 0 of BuildingDimensionsFrames.
        Dim bdf As BuildingDimensionsFrame = bd.BuildingDimensionsFrames(frameNumber - 1)
        ' Marks the far end of the building. In the frameNumber selections below, the last frame
        ' is the leeward end for face 1 wind and the windward end for face 3 wind.
        Dim numberOfFrames As Integer = parentProject.BuildingDimensions.NumberOfFrames

        ' Solidity, Dim_gap and Barrel_r are zeroed for every roof type. Each branch below sets
        ' all four shape inputs and the three dimensions, so nothing from an earlier frame carries
        ' over. A RoofType outside the seven cases leaves TypeIndex and the dimensions as an
        ' earlier caller set them.
        With _breApps.BreCpControl
            'With ximp control
            .Solidity = 0
            .Dim_gap = 0
            .Barrel_r = 0
            ' The four flat variants differ only in which eaves or parapet input is non-zero, and
            ' take length and width from the whole building. The mono, duo and hipped variants
            ' take length and width from the frame. Every variant uses the frame's apex height as
            ' Dim_H.
            Select Case bdf.RoofType
                Case BuildingDimensions.RoofTypes.FlatWithSharpEaves
                    .TypeIndex = BreApps.BreCpBuildingTypes.FlatRoof
                    .Eaves_Pitch = 0
                    .Eaves_Radius = 0
                    .Parapet_H = 0
                    .Dim_L = bd.OverallLength_m
                    .Dim_W = bd.OverallWidth_m
                    .Dim_H = bdf.ApexHeight_m

                Case BuildingDimensions.RoofTypes.FlatWithParapets
                    .TypeIndex = BreApps.BreCpBuildingTypes.FlatRoof
                    .Eaves_Pitch = 0
                    .Eaves_Radius = 0
                    .Parapet_H = bdf.ParapetHeight_m
                    .Dim_L = bd.OverallLength_m
                    .Dim_W = bd.OverallWidth_m
                    .Dim_H = bdf.ApexHeight_m

                Case BuildingDimensions.RoofTypes.FlatWithCurvedEaves
                    .TypeIndex = BreApps.BreCpBuildingTypes.FlatRoof
                    .Eaves_Pitch = 0
                    .Eaves_Radius = bdf.EavesRadius_m
                    .Parapet_H = 0
                    .Dim_L = bd.OverallLength_m
                    .Dim_W = bd.OverallWidth_m
                    .Dim_H = bdf.ApexHeight_m

                Case BuildingDimensions.RoofTypes.FlatWithMansardEaves
                    .TypeIndex = BreApps.BreCpBuildingTypes.FlatRoof
                    ' A mansard roof is passed to the control as a flat roof whose eaves pitch is
                    ' the mansard slope.
                    .Eaves_Pitch = bdf.MansardSlope_degrees
                    .Eaves_Radius = 0
                    .Parapet_H = 0
                    .Dim_L = bd.OverallLength_m
                    .Dim_W = bd.OverallWidth_m
                    .Dim_H = bdf.ApexHeight_m

                Case BuildingDimensions.RoofTypes.MonoPitched
                    .TypeIndex = BreApps.BreCpBuildingTypes.MonoPitchedRoof
                    .Eaves_Pitch = 0
                    .Eaves_Radius = 0
                    .Parapet_H = 0
                    .Dim_L = bdf.OverallLength_m
                    .Dim_W = bdf.OverallWidth_m
                    .Dim_H = bdf.ApexHeight_m

                Case BuildingDimensions.RoofTypes.DuoPitched
                    .TypeIndex = BreApps.BreCpBuildingTypes.DuoPitchedRoof
                    .Eaves_Pitch = 0
                    .Eaves_Radius = 0
                    .Parapet_H = 0
                    .Dim_L = bdf.OverallLength_m
                    .Dim_W = bdf.OverallWidth_m
                    .Dim_H = bdf.ApexHeight_m

                Case BuildingDimensions.RoofTypes.Hipped
                    .TypeIndex = BreApps.BreCpBuildingTypes.HippedRoof
                    .Eaves_Pitch = 0
                    .Eaves_Radius = 0
                    .Parapet_H = 0
                    .Dim_L = bdf.OverallLength_m
                    .Dim_W = bdf.OverallWidth_m
                    .Dim_H = bdf.ApexHeight_m
            End Select

            ' When the orientation is unknown, the worst-case search ignores the angle and face
            ' and scans every wind direction. Otherwise it searches 45 degrees either side of the
            ' face normal. The q and Ca outputs always come from the same direction or
            ' interpolated angle, and they stay 0 if no q times Ca product exceeds 0.
            Dim buildingOrientationUnknown As Boolean = parentProject.Site.BuildingOrientationUnknown
            Dim orientationAngle_degrees As Double = parentProject.Site.OrientationAngle_degrees
            Dim worstDynamicPressure_q As Double
            Dim worstSizeEffectFactor_Ca As Double
            GetWorstCaseDynamicPressureValues(parentProject, buildingOrientationUnknown, orientationAngle_degrees, face, worstDynamicPressure_q, worstSizeEffectFactor_Ca)

            ' Reused as the loop variable by every For Each over the zones below, and as a plain
            ' reference in the removal loop.
            Dim vCP As ExternalPressureCoefficientZone
            ' Every existing zone is first marked for purging. AddZone clears the mark on each
            ' zone the control still reports as valid and whose ZoneDimensions are valid, and the
            ' reverse loop below removes whatever is still marked. The collection therefore ends
            ' up holding exactly the zones valid for this frame, face and roof shape, and zones
            ' that survive keep their object identity.
            For Each vCP In Me
                vCP.PurgeZone = True
            Next

            'calc 2 ext pressure zones for mono pitched roof
            If .TypeIndex = BreApps.BreCpBuildingTypes.MonoPitchedRoof Then
                Select Case face
                    Case Project.Faces.Face1
                        .Theta = 0
                    Case Project.Faces.Face2
                        ' For a mono-pitched roof, zone 0 is first queried at exactly 90 degrees.
                        ' Theta is then moved 0.1 degree off for the main loop. Because zones are
                        ' matched by ZoneString, the loop's zone 0 updates the same object if the
                        ' control reports the same label again.
                        .Theta = 90
                        .ZoneIndex = 0
                        AddZone(_breApps.BreCpControl, .ZoneIndex, face, bdf, bd)
                        .Theta = 89.9
                    Case Project.Faces.Face3
                        .Theta = 180
                    Case Project.Faces.Face4
                        .Theta = 270
                        ' Same as face 2, mirrored: zone 0 is queried at exactly 270 degrees, then
                        ' Theta moves to 270.1 for the main loop.
                        .ZoneIndex = 0
                        AddZone(_breApps.BreCpControl, .ZoneIndex, face, bdf, bd)
                        .Theta = 270.1
                End Select
            Else
                ' Other roof types use only the four principal angles, so each face gives one
                ' query per zone index.
                Select Case face
                    Case Project.Faces.Face1
                        .Theta = 0
                    Case Project.Faces.Face2
                        .Theta = 90
                    Case Project.Faces.Face3
                        .Theta = 180
                    Case Project.Faces.Face4
                        .Theta = 270
                End Select
            End If

            Dim i As Integer
            ' Twenty-six zone indices, 0 to 25, are offered to the control. AddZone keeps only
            ' those the control reports Valid and whose ZoneDimensions are valid, so how many
            ' survive depends on the control and the frame.
            For i = 0 To 25
                ' AddZone records its zoneIndex argument on the zone but never sets the control's
                ' ZoneIndex, so it has to be set here before each call.
                .ZoneIndex = i
                AddZone(_breApps.BreCpControl, i, face, bdf, bd)
            Next

            'if the ext Cp var for this zone is not reqd, then delete it
            Dim j As Integer
            ' Runs from the end so that removing an element does not shift the indices still to be
            ' visited. A forward loop would skip the element after each removal.
            For j = Me.Count - 1 To 0 Step -1
                vCP = Me(j)
                If vCP.PurgeZone Then Me.Remove(vCP)
            Next

            'do extra stuff for ext Cp var
            Select Case .TypeIndex
                Case BreApps.BreCpBuildingTypes.FlatRoof
                    'this is done in the BRE control

                Case BreApps.BreCpBuildingTypes.MonoPitchedRoof
                    'change leeward Cps to 0 if they are +ve if not suction loads
                    'change leeward Cps to -0.4 if they are +ve if not suction loads
                    Dim okToProcessLeewardAndWindwardSlopes As Boolean = False
                    Select Case face
                        Case Project.Faces.Face1
                            ' Only face 1 wind at frames other than 1, and face 3 wind at frames
                            ' other than the last, set the flag. Faces 2 and 4 leave it False, so
                            ' their zones are not touched.
                            okToProcessLeewardAndWindwardSlopes = frameNumber <> 1
                        Case Project.Faces.Face2
                        Case Project.Faces.Face3
                            okToProcessLeewardAndWindwardSlopes = frameNumber <> numberOfFrames
                        Case Project.Faces.Face4
                    End Select

                    If okToProcessLeewardAndWindwardSlopes Then
                        For Each vCP In Me
                            ' A zone showing positive pressure loses it and has its suction raised
                            ' to at least 0.4. Pressure 0.3 with suction 0.2 becomes pressure 0
                            ' and suction 0.4, while suction 0.7 stays 0.7. Zones whose pressure
                            ' is already 0 are left alone.
                            If vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated > 0.0 Then
                                vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated = 0.0
                                vCP.ExternalCoefficientFactor_Cpe_Suction_calculated = Math.Max(vCP.ExternalCoefficientFactor_Cpe_Suction_calculated, 0.4)
                            End If
                        Next
                    End If

                ' Duo-pitched zones are relabelled and reassigned per face and frame. The face 1
                ' and face 3 branches mirror each other, with frame 1 and the last frame swapping
                ' roles.
                Case BreApps.BreCpBuildingTypes.DuoPitchedRoof
                    Select Case face
                        Case Project.Faces.Face1
                            For Each vCP In Me
                                'the alternate arrangement only
                                If bdf.Face1RoofPitch_degrees > 0.0 And Math.Abs(bdf.Face1RoofPitch_degrees - bdf.Face3RoofPitch_degrees) > 10.0 Then
                                    ' Select Case takes the first matching case, so with a single
                                    ' frame, frame 1 is handled as the windward end.
                                    Select Case frameNumber
                                        Case 1 'windward slope
                                            Select Case vCP.ZoneString_Original
                                                ' Zones A, B and C are re-evaluated by switching the
                                                ' shared control to the mono-pitched type with this
                                                ' zone's stored pitch, index and angle. Both Cpe
                                                ' readings are then clipped exactly as AddZone clips
                                                ' them.
                                                Case "A", "B", "C" 'W
                                                    'convert what would have been an edge zone 
                                                    'to the remover of the upwards lift value
                                                    .TypeIndex = BreApps.BreCpBuildingTypes.MonoPitchedRoof
                                                    .Roof_Pitch = vCP.Roof_Pitch
                                                    .ZoneIndex = vCP.ZoneIndex
                                                    .Theta = vCP.Theta_degrees
                                                    .Suction = False
                                                    If .Cpe < 0.0 Then
                                                        vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated = 0.0
                                                    Else
                                                        vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated = .Cpe
                                                    End If

                                                    .Suction = True
                                                    If .Cpe > 0.0 Then
                                                        vCP.ExternalCoefficientFactor_Cpe_Suction_calculated = 0.0
                                                    Else
                                                        vCP.ExternalCoefficientFactor_Cpe_Suction_calculated = Me.ReverseSign(.Cpe)
                                                    End If
                                                    ' TypeIndex must go back to DuoPitchedRoof. The
                                                    ' relieving-factor block below branches on it, and
                                                    ' AddZone reads it on the next Calculate.
                                                    .TypeIndex = BreApps.BreCpBuildingTypes.DuoPitchedRoof

                                                ' E, F and G take the letter four character codes
                                                ' lower, so E becomes "A-ve", F "B-ve" and G "C-ve".
                                                ' They take the values computed with the leeward
                                                ' pitch reversed.
                                                Case "E", "F", "G" 'L
                                                    'scale leeward loads back to 
                                                    'original Cp values
                                                    vCP.ZoneString = Chr(Asc(vCP.ZoneString_Original) - 4) & "-ve"
                                                    vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated = vCP.ExternalCoefficientFactor_Cpe_Pressure_Original_ReversedLeeward
                                                    vCP.ExternalCoefficientFactor_Cpe_Suction_calculated = vCP.ExternalCoefficientFactor_Cpe_Suction_Original_ReversedLeeward
                                            End Select

                                        ' At the leeward end, A, B and C borrow their partner's
                                        ' values, while E, F and G are recomputed with the
                                        ' control.
                                        Case numberOfFrames 'leeward slope
                                            Select Case vCP.ZoneString_Original
                                                Case "A", "B", "C" 'W
                                                    'convert what would have been an edge zone 
                                                    'to the remover of the upwards lift value
                                                    Dim leewardVCP_linkedZoneString As String
                                                    ' Each windward letter is paired with the letter
                                                    ' four codes higher: A with E, B with F, C with G.
                                                    ' The label carries the opposite sign to the zone's
                                                    ' pitch, so pitch 15 gives "E-ve" and pitch -15
                                                    ' gives "E+ve".
                                                    leewardVCP_linkedZoneString = Chr(Asc(vCP.ZoneString_Original) + 4)
                                                    vCP.ZoneString = leewardVCP_linkedZoneString & IIf(vCP.Roof_Pitch < 0.0, "+", "-").ToString & "ve"
                                                    ' The partner must be present, because Item returns
                                                    ' Nothing when no zone has that original letter and
                                                    ' its fields are read straight away.
                                                    Dim leewardVCP As ExternalPressureCoefficientZone = Me.Item(leewardVCP_linkedZoneString)
                                                    ' The values come from the partner's
                                                    ' reversed-windward readings, not from this zone's
                                                    ' own.
                                                    vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated = leewardVCP.ExternalCoefficientFactor_Cpe_Pressure_Original_ReversedWindward
                                                    vCP.ExternalCoefficientFactor_Cpe_Suction_calculated = leewardVCP.ExternalCoefficientFactor_Cpe_Suction_Original_ReversedWindward
                                                    leewardVCP = Nothing

                                                Case "E", "F", "G" 'L
                                                    'scale leeward loads back to original Cp values
                                                    'convert additional zone into original leeward zone
                                                    .TypeIndex = BreApps.BreCpBuildingTypes.MonoPitchedRoof
                                                    ' Recomputes the zone as mono-pitched, using the
                                                    ' normal leeward pitch and the zone index four
                                                    ' lower, the same offset as the letter shift.
                                                    ' Clipping and the TypeIndex restore work as in the
                                                    ' windward case.
                                                    .Roof_Pitch = vCP.RoofPitch_Original_NormalLeeward
                                                    .ZoneIndex = vCP.ZoneIndex - 4
                                                    .Theta = vCP.Theta_degrees
                                                    .Suction = False
                                                    If .Cpe < 0.0 Then
                                                        vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated = 0.0
                                                    Else
                                                        vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated = .Cpe
                                                    End If

                                                    .Suction = True
                                                    If .Cpe > 0.0 Then
                                                        vCP.ExternalCoefficientFactor_Cpe_Suction_calculated = 0.0
                                                    Else
                                                        vCP.ExternalCoefficientFactor_Cpe_Suction_calculated = Me.ReverseSign(.Cpe)
                                                    End If
                                                    .TypeIndex = BreApps.BreCpBuildingTypes.DuoPitchedRoof
                                            End Select

                                        ' Central frames treat A, B and C exactly as the leeward
                                        ' end does. E, F and G keep their letter and gain a
                                        ' suffix.
                                        Case Else 'central frames
                                            Select Case vCP.ZoneString_Original
                                                Case "A", "B", "C" 'W
                                                    'convert what would have been an edge zone 
                                                    'to the remover of the upwards lift value
                                                    Dim leewardVCP_linkedZoneString As String
                                                    leewardVCP_linkedZoneString = Chr(Asc(vCP.ZoneString_Original) + 4)
                                                    vCP.ZoneString = leewardVCP_linkedZoneString & IIf(vCP.Roof_Pitch < 0.0, "+", "-").ToString & "ve"
                                                    Dim leewardVCP As ExternalPressureCoefficientZone = Me.Item(leewardVCP_linkedZoneString)
                                                    vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated = leewardVCP.ExternalCoefficientFactor_Cpe_Pressure_Original_ReversedWindward
                                                    vCP.ExternalCoefficientFactor_Cpe_Suction_calculated = leewardVCP.ExternalCoefficientFactor_Cpe_Suction_Original_ReversedWindward
                                                    leewardVCP = Nothing

                                                Case "E", "F", "G" 'L
                                                    ' IIf returns Object, so ToString turns the chosen
                                                    ' sign into text. Here the suffix follows the pitch
                                                    ' sign (pitch 10 gives "E+ve"), whereas the A to C
                                                    ' relabels use the opposite sign.
                                                    vCP.ZoneString = vCP.ZoneString_Original & IIf(vCP.Roof_Pitch < 0.0, "-", "+").ToString & "ve"
                                                    vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated = vCP.ExternalCoefficientFactor_Cpe_Pressure_Original_ReversedLeeward
                                                    vCP.ExternalCoefficientFactor_Cpe_Suction_calculated = vCP.ExternalCoefficientFactor_Cpe_Suction_Original_ReversedLeeward
                                            End Select

                                    End Select

                                Else 'normal adoption of Cps
                                    ' Outside the alternate arrangement, frame 1 keeps every
                                    ' zone's letter with a pitch-sign suffix. A, B and C keep the
                                    ' normal windward values AddZone stored, while E, F and G
                                    ' switch to their normal leeward values.
                                    Select Case frameNumber
                                        Case 1 'windward slope
                                            vCP.ZoneString = vCP.ZoneString_Original & IIf(vCP.Roof_Pitch < 0.0, "-", "+").ToString & "ve"
                                            Select Case vCP.ZoneString_Original
                                                Case "E", "F", "G" 'L
                                                    vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated = vCP.ExternalCoefficientFactor_Cpe_Pressure_Original_NormalLeeward
                                                    vCP.ExternalCoefficientFactor_Cpe_Suction_calculated = vCP.ExternalCoefficientFactor_Cpe_Suction_Original_NormalLeeward
                                            End Select

                                        ' Every other frame links A, B and C to their leeward
                                        ' partner's reversed-windward values, as in the alternate
                                        ' case, and gives E, F and G their normal leeward values.
                                        Case Else 'all other slopes
                                            Select Case vCP.ZoneString_Original
                                                Case "A", "B", "C" 'W
                                                    'convert what would have been an edge zone 
                                                    'to the remover of the upwards lift value
                                                    Dim leewardVCP_linkedZoneString As String
                                                    leewardVCP_linkedZoneString = Chr(Asc(vCP.ZoneString_Original) + 4)
                                                    vCP.ZoneString = leewardVCP_linkedZoneString & IIf(vCP.Roof_Pitch < 0.0, "+", "-").ToString & "ve"
                                                    Dim leewardVCP As ExternalPressureCoefficientZone = Me.Item(leewardVCP_linkedZoneString)
                                                    vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated = leewardVCP.ExternalCoefficientFactor_Cpe_Pressure_Original_ReversedWindward
                                                    vCP.ExternalCoefficientFactor_Cpe_Suction_calculated = leewardVCP.ExternalCoefficientFactor_Cpe_Suction_Original_ReversedWindward
                                                    leewardVCP = Nothing

                                                Case "E", "F", "G" 'L
                                                    vCP.ZoneString = vCP.ZoneString_Original & IIf(vCP.Roof_Pitch < 0.0, "-", "+").ToString & "ve"
                                                    vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated = vCP.ExternalCoefficientFactor_Cpe_Pressure_Original_NormalLeeward
                                                    vCP.ExternalCoefficientFactor_Cpe_Suction_calculated = vCP.ExternalCoefficientFactor_Cpe_Suction_Original_NormalLeeward
                                            End Select
                                    End Select
                                End If
                            Next

                        Case Project.Faces.Face2
                            ' With equal slope pitches, face 2 wind changes nothing. With unequal
                            ' pitches, each zone takes the larger of its normal windward and
                            ' normal leeward values, separately for pressure and suction: windward
                            ' 0.2 and leeward 0.5 give 0.5.
                            If bdf.Face1RoofPitch_degrees = bdf.Face3RoofPitch_degrees Then
                                Exit Select
                            Else
                                For Each vCP In Me
                                    vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated = Math.Max(vCP.ExternalCoefficientFactor_Cpe_Pressure_Original_NormalWindward, vCP.ExternalCoefficientFactor_Cpe_Pressure_Original_NormalLeeward)
                                    vCP.ExternalCoefficientFactor_Cpe_Suction_calculated = Math.Max(vCP.ExternalCoefficientFactor_Cpe_Suction_Original_NormalWindward, vCP.ExternalCoefficientFactor_Cpe_Suction_Original_NormalLeeward)
                                Next
                            End If

                        Case Project.Faces.Face3
                            For Each vCP In Me
                                'the alternate arrangement only
                                If bdf.Face1RoofPitch_degrees > 0.0 And Math.Abs(bdf.Face1RoofPitch_degrees - bdf.Face3RoofPitch_degrees) > 10.0 Then
                                    Select Case frameNumber
                                        ' The last frame is the windward end here, so this branch
                                        ' matches the face 1 frame 1 branch.
                                        Case numberOfFrames 'windward slope
                                            Select Case vCP.ZoneString_Original
                                                Case "A", "B", "C" 'W
                                                    'convert what would have been an edge zone 
                                                    'to the remover of the upwards lift value
                                                    .TypeIndex = BreApps.BreCpBuildingTypes.MonoPitchedRoof
                                                    .Roof_Pitch = vCP.Roof_Pitch
                                                    .ZoneIndex = vCP.ZoneIndex
                                                    .Theta = vCP.Theta_degrees
                                                    .Suction = False
                                                    If .Cpe < 0.0 Then
                                                        vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated = 0.0
                                                    Else
                                                        vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated = .Cpe
                                                    End If

                                                    .Suction = True
                                                    If .Cpe > 0.0 Then
                                                        vCP.ExternalCoefficientFactor_Cpe_Suction_calculated = 0.0
                                                    Else
                                                        vCP.ExternalCoefficientFactor_Cpe_Suction_calculated = Me.ReverseSign(.Cpe)
                                                    End If
                                                    .TypeIndex = BreApps.BreCpBuildingTypes.DuoPitchedRoof

                                                Case "E", "F", "G" 'L
                                                    'scale leeward loads back to 
                                                    'original Cp values
                                                    vCP.ZoneString = Chr(Asc(vCP.ZoneString_Original) - 4) & "-ve"
                                                    vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated = vCP.ExternalCoefficientFactor_Cpe_Pressure_Original_ReversedLeeward
                                                    vCP.ExternalCoefficientFactor_Cpe_Suction_calculated = vCP.ExternalCoefficientFactor_Cpe_Suction_Original_ReversedLeeward
                                            End Select

                                        ' Frame 1 is the leeward end under face 3 wind, so this
                                        ' branch matches the face 1 last-frame branch.
                                        Case 1 'leeward slope
                                            Select Case vCP.ZoneString_Original
                                                Case "A", "B", "C" 'W
                                                    'convert what would have been an edge zone 
                                                    'to the remover of the upwards lift value
                                                    Dim leewardVCP_linkedZoneString As String
                                                    leewardVCP_linkedZoneString = Chr(Asc(vCP.ZoneString_Original) + 4)
                                                    vCP.ZoneString = leewardVCP_linkedZoneString & IIf(vCP.Roof_Pitch < 0.0, "+", "-").ToString & "ve"
                                                    Dim leewardVCP As ExternalPressureCoefficientZone = Me.Item(leewardVCP_linkedZoneString)
                                                    vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated = leewardVCP.ExternalCoefficientFactor_Cpe_Pressure_Original_ReversedWindward
                                                    vCP.ExternalCoefficientFactor_Cpe_Suction_calculated = leewardVCP.ExternalCoefficientFactor_Cpe_Suction_Original_ReversedWindward
                                                    leewardVCP = Nothing

                                                Case "E", "F", "G" 'L
                                                    'scale leeward loads back to original Cp values
                                                    'convert additional zone into original leeward zone
                                                    .TypeIndex = BreApps.BreCpBuildingTypes.MonoPitchedRoof
                                                    .Roof_Pitch = vCP.RoofPitch_Original_NormalLeeward
                                                    .ZoneIndex = vCP.ZoneIndex - 4
                                                    .Theta = vCP.Theta_degrees
                                                    .Suction = False
                                                    If .Cpe < 0.0 Then
                                                        vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated = 0.0
                                                    Else
                                                        vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated = .Cpe
                                                    End If

                                                    .Suction = True
                                                    If .Cpe > 0.0 Then
                                                        vCP.ExternalCoefficientFactor_Cpe_Suction_calculated = 0.0
                                                    Else
                                                        vCP.ExternalCoefficientFactor_Cpe_Suction_calculated = Me.ReverseSign(.Cpe)
                                                    End If
                                                    .TypeIndex = BreApps.BreCpBuildingTypes.DuoPitchedRoof
                                            End Select

                                        ' Central frames match the face 1 central-frame handling.
                                        Case Else 'central frames
                                            Select Case vCP.ZoneString_Original
                                                Case "A", "B", "C" 'W
                                                    'convert what would have been an edge zone 
                                                    'to the remover of the upwards lift value
                                                    Dim leewardVCP_linkedZoneString As String
                                                    leewardVCP_linkedZoneString = Chr(Asc(vCP.ZoneString_Original) + 4)
                                                    vCP.ZoneString = leewardVCP_linkedZoneString & IIf(vCP.Roof_Pitch < 0.0, "+", "-").ToString & "ve"
                                                    Dim leewardVCP As ExternalPressureCoefficientZone = Me.Item(leewardVCP_linkedZoneString)
                                                    vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated = leewardVCP.ExternalCoefficientFactor_Cpe_Pressure_Original_ReversedWindward
                                                    vCP.ExternalCoefficientFactor_Cpe_Suction_calculated = leewardVCP.ExternalCoefficientFactor_Cpe_Suction_Original_ReversedWindward
                                                    leewardVCP = Nothing

                                                Case "E", "F", "G" 'L
                                                    vCP.ZoneString = vCP.ZoneString_Original & IIf(vCP.Roof_Pitch < 0.0, "-", "+").ToString & "ve"
                                                    vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated = vCP.ExternalCoefficientFactor_Cpe_Pressure_Original_ReversedLeeward
                                                    vCP.ExternalCoefficientFactor_Cpe_Suction_calculated = vCP.ExternalCoefficientFactor_Cpe_Suction_Original_ReversedLeeward
                                            End Select
                                    End Select
                                Else 'normal adoption of Cps
                                    Select Case frameNumber
                                        ' Without the alternate arrangement, the last frame under
                                        ' face 3 wind plays the part frame 1 plays under face 1
                                        ' wind.
                                        Case numberOfFrames 'windward slope
                                            vCP.ZoneString = vCP.ZoneString_Original & IIf(vCP.Roof_Pitch < 0.0, "-", "+").ToString & "ve"
                                            Select Case vCP.ZoneString_Original
                                                Case "E", "F", "G" 'L
                                                    vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated = vCP.ExternalCoefficientFactor_Cpe_Pressure_Original_NormalLeeward
                                                    vCP.ExternalCoefficientFactor_Cpe_Suction_calculated = vCP.ExternalCoefficientFactor_Cpe_Suction_Original_NormalLeeward
                                            End Select

                                        Case Else 'all other slopes
                                            Select Case vCP.ZoneString_Original
                                                Case "A", "B", "C" 'W
                                                    'convert what would have been an edge zone 
                                                    'to the remover of the upwards lift value
                                                    Dim leewardVCP_linkedZoneString As String
                                                    leewardVCP_linkedZoneString = Chr(Asc(vCP.ZoneString_Original) + 4)
                                                    vCP.ZoneString = leewardVCP_linkedZoneString & IIf(vCP.Roof_Pitch < 0.0, "+", "-").ToString & "ve"
                                                    Dim leewardVCP As ExternalPressureCoefficientZone = Me.Item(leewardVCP_linkedZoneString)
                                                    vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated = leewardVCP.ExternalCoefficientFactor_Cpe_Pressure_Original_ReversedWindward
                                                    vCP.ExternalCoefficientFactor_Cpe_Suction_calculated = leewardVCP.ExternalCoefficientFactor_Cpe_Suction_Original_ReversedWindward
                                                    leewardVCP = Nothing

                                                Case "E", "F", "G" 'L
                                                    vCP.ZoneString = vCP.ZoneString_Original & IIf(vCP.Roof_Pitch < 0.0, "-", "+").ToString & "ve"
                                                    vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated = vCP.ExternalCoefficientFactor_Cpe_Pressure_Original_NormalLeeward
                                                    vCP.ExternalCoefficientFactor_Cpe_Suction_calculated = vCP.ExternalCoefficientFactor_Cpe_Suction_Original_NormalLeeward
                                            End Select
                                    End Select
                                End If
                            Next

                        Case Project.Faces.Face4
                            ' Same rule as face 2, written as a direct inequality test.
                            If bdf.Face1RoofPitch_degrees <> bdf.Face3RoofPitch_degrees Then
                                For Each vCP In Me
                                    vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated = Math.Max(vCP.ExternalCoefficientFactor_Cpe_Pressure_Original_NormalWindward, vCP.ExternalCoefficientFactor_Cpe_Pressure_Original_NormalLeeward)
                                    vCP.ExternalCoefficientFactor_Cpe_Suction_calculated = Math.Max(vCP.ExternalCoefficientFactor_Cpe_Suction_Original_NormalWindward, vCP.ExternalCoefficientFactor_Cpe_Suction_Original_NormalLeeward)
                                Next
                            End If
                    End Select

                ' Hipped roofs keep the values AddZone computed.
                Case BreApps.BreCpBuildingTypes.HippedRoof
            End Select

            ' Relieving factors apply to every non-flat roof type, and only for face 1 or face 3
            ' wind, to whatever values the branches above left. All factors are positive, so every
            ' value stays 0 or above.
            If _
                .TypeIndex <> BreApps.BreCpBuildingTypes.FlatRoof _
                AndAlso (face = Project.Faces.Face1 Or face = Project.Faces.Face3) _
            Then
                For Each vCP In Me
                    Select Case face
                        Case Project.Faces.Face1
                            'windward slope
                            Select Case frameNumber
                                ' Frame 1 under face 1 wind is scaled only for E, F and G of a
                                ' duo-pitched roof in the alternate arrangement, by 0.8. Every
                                ' other zone and roof type at frame 1 keeps full value.
                                Case 1

                                    If .TypeIndex = BreApps.BreCpBuildingTypes.DuoPitchedRoof Then
                                        'the alternate arrangement only
                                        If bdf.Face1RoofPitch_degrees > 0.0 And Math.Abs(bdf.Face1RoofPitch_degrees - bdf.Face3RoofPitch_degrees) > 10.0 Then

                                            Select Case vCP.ZoneString_Original
                                                Case "E", "F", "G" 'L
                                                    'AS/NZS 1170-2002: sheets 85-88
                                                    '        ;relieving factor for large mansard / pitched / duo-pitched types
                                                    vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated *= 0.8
                                                    vCP.ExternalCoefficientFactor_Cpe_Suction_calculated *= 0.8
                                            End Select
                                        End If
                                    End If
                                ' Case order matters: with two frames, frame 2 is caught here and
                                ' never reaches the last-frame case.
                                Case 2
                                    'apply relieving factor to second frame
                                    'depends on type of zone and width of roof pitch
                                    Dim relieve_loads As Double = 0.8
                                    If .TypeIndex = BreApps.BreCpBuildingTypes.DuoPitchedRoof Then
                                        If bdf.Face1RoofPitch_degrees > 0.0 And Math.Abs(bdf.Face1RoofPitch_degrees - bdf.Face3RoofPitch_degrees) > 10.0 Then
                                            Select Case vCP.ZoneString_Original
                                                Case "E", "F", "G" 'L
                                                    relieve_loads = 0.6
                                            End Select
                                        End If
                                    End If
                                    vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated *= relieve_loads
                                    vCP.ExternalCoefficientFactor_Cpe_Suction_calculated *= relieve_loads

                                Case numberOfFrames
                                    'leeward slope
                                    Dim relieve_loads As Double = 0.6
                                    If .TypeIndex = BreApps.BreCpBuildingTypes.DuoPitchedRoof Then
                                        If bdf.Face1RoofPitch_degrees > 0.0 And Math.Abs(bdf.Face1RoofPitch_degrees - bdf.Face3RoofPitch_degrees) > 10.0 Then
                                            Select Case vCP.ZoneString_Original
                                                Case "E", "F", "G" 'L
                                                    relieve_loads = 1.0
                                            End Select
                                        End If
                                    End If
                                    vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated *= relieve_loads
                                    vCP.ExternalCoefficientFactor_Cpe_Suction_calculated *= relieve_loads

                                ' Reached by frames from 3 up to one before the last.
                                Case Else
                                    'apply relieving factor of 0.6 to all other mono pitched roof slope frames
                                    vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated *= 0.6
                                    vCP.ExternalCoefficientFactor_Cpe_Suction_calculated *= 0.6
                            End Select
                            'AS/NZS 1170-2002: sheets 85-88
                            '        ;relieving factor for large mansard / pitched / duo-pitched types

                        Case Project.Faces.Face3
                            'leeward slope
                            'AS/NZS 1170-2002: sheets 85-88
                            '        ;relieving factor for large mansard / pitched / duo-pitched types
                            Select Case frameNumber
                                ' Face 3 wind runs the scheme from the other end. The last frame
                                ' is left unscaled by this empty case, the frame before it takes
                                ' 0.8, and every earlier frame, including frame 1, takes 0.6. With
                                ' two frames, frame 1 is numberOfFrames - 1 and takes 0.8. The
                                ' duo-pitched exceptions used for face 1 are not applied here.
                                Case numberOfFrames
                                Case numberOfFrames - 1
                                    vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated *= 0.8
                                    vCP.ExternalCoefficientFactor_Cpe_Suction_calculated *= 0.8
                                Case Else
                                    vCP.ExternalCoefficientFactor_Cpe_Pressure_Calculated *= 0.6
                                    vCP.ExternalCoefficientFactor_Cpe_Suction_calculated *= 0.6
                            End Select
                    End Select
                Next
            End If

            'update dp q and CA combination values
            For Each vCP In Me
                ' Every remaining zone gets the same q and Ca, because these depend only on the
                ' project, orientation and face, not on the zone.
                vCP.WorstCase_DynamicPressure_q = worstDynamicPressure_q
                vCP.WorstCase_SizeEffectFactor_Ca = worstSizeEffectFactor_Ca
            Next
        End With
    End Sub

    ''' <summary>
    ''' Queries the control at its current ZoneIndex and Theta, then refreshes the matching zone or
    ''' creates one. The caller must set TypeIndex, ZoneIndex and Theta; this method sets Roof_Pitch
    ''' and Suction itself and reads Cpe eight times. It leaves Roof_Pitch at the reversed leeward
    ''' pitch, which the next call overwrites before reading anything.
    ''' </summary>
    Private Sub AddZone(breCpControl As Object, zoneIndex As Integer, face As Project.Faces, frame As BuildingDimensionsFrame, buildingDimensions As BuildingDimensions)
        'sub to add and calc the ExternalZones using the values in the BeainCoeffidient object
        'arguments:
        '   breCpControl: OLE reference to the breCpControl object
        'reference BRE library:
        'BREcp.dll
        With breCpControl
            ' All four pitches start at 0, so a TypeIndex outside the cases below is evaluated as
            ' level.
            Dim windwardSlopeDegreesAngle As Single = 0.0
            Dim leewardSlopeDegreesAngle As Single = 0.0
            Dim windwardReversedRoofPitchDegrees As Single = 0.0
            Dim leewardReversedRoofPitchDegrees As Single = 0.0

            ' Flat roofs use 0. Mono-pitched and hipped roofs use the frame's single pitch for
            ' both slopes. Duo-pitched roofs take face 1's pitch as windward and face 3's as
            ' leeward, except under face 3 wind, where the two swap.
            Select Case .TypeIndex
                Case BreApps.BreCpBuildingTypes.FlatRoof
                    windwardSlopeDegreesAngle = 0.0
                    leewardSlopeDegreesAngle = 0.0

                Case BreApps.BreCpBuildingTypes.MonoPitchedRoof
                    windwardSlopeDegreesAngle = frame.RoofPitch_degrees
                    leewardSlopeDegreesAngle = frame.RoofPitch_degrees

                Case BreApps.BreCpBuildingTypes.DuoPitchedRoof
                    Select Case face
                        Case Project.Faces.Face1
                            windwardSlopeDegreesAngle = frame.Face1RoofPitch_degrees
                            leewardSlopeDegreesAngle = frame.Face3RoofPitch_degrees
                        Case Project.Faces.Face2
                            windwardSlopeDegreesAngle = frame.Face1RoofPitch_degrees
                            leewardSlopeDegreesAngle = frame.Face3RoofPitch_degrees
                        Case Project.Faces.Face3
                            windwardSlopeDegreesAngle = frame.Face3RoofPitch_degrees
                            leewardSlopeDegreesAngle = frame.Face1RoofPitch_degrees
                        Case Project.Faces.Face4
                            windwardSlopeDegreesAngle = frame.Face1RoofPitch_degrees
                            leewardSlopeDegreesAngle = frame.Face3RoofPitch_degrees
                    End Select

                Case BreApps.BreCpBuildingTypes.HippedRoof
                    windwardSlopeDegreesAngle = frame.HippedRoofPitch_degrees
                    leewardSlopeDegreesAngle = frame.HippedRoofPitch_degrees

            End Select

            ' The reversed variants are the same pitches with the sign flipped: windward 15 and
            ' leeward 20 give -15 and -20.
            windwardReversedRoofPitchDegrees = -windwardSlopeDegreesAngle
            leewardReversedRoofPitchDegrees = -leewardSlopeDegreesAngle

            ' Validity and the zone label are read with the windward pitch in place.
            .Roof_Pitch = windwardSlopeDegreesAngle
            ' Nothing is created or updated unless the control reports this zone Valid. An
            ' existing zone then keeps its purge mark, and Calculate removes it.
            If .Valid Then
                Dim ezvar_IsnewEZ As Boolean = False
                ' The control's label is matched against ZoneString_Original, so a zone already
                ' relabelled by an earlier Calculate is found and reused, not duplicated.
                Dim ezvar As ExternalPressureCoefficientZone = Me.Item(.ZoneString)
                If ezvar Is Nothing Then
                    ezvar_IsnewEZ = True
                    ezvar = New ExternalPressureCoefficientZone(Me)
                End If

                ' If the dimensions are invalid, a new zone is never added. An existing zone stays
                ' marked for purging, and none of its fields are refreshed.
                Dim zd As New ZoneDimensions(ezvar, breCpControl, frame, buildingDimensions)
                If zd.Valid Then
                    ' Clearing the mark here is the only thing that spares the zone from
                    ' Calculate's removal loop.
                    ezvar.PurgeZone = False
                    ezvar.ZoneIndex = zoneIndex
                    ezvar.ZoneString = .ZoneString
                    ' ZoneString and ZoneString_Original both start as the control's label;
                    ' Calculate later rewrites only ZoneString.
                    ezvar.ZoneString_Original = .ZoneString
                    ezvar.ZoneDimensions = zd
                    ezvar.Theta_degrees = .Theta
                    ezvar.Dim_L = .Dim_L
                    ezvar.Dim_W = .Dim_W
                    ezvar.Dim_H = .Dim_H
                    ezvar.Dim_gap = .Dim_gap
                    ' The stored pitch is the windward one, and Calculate uses its sign to choose
                    ' the "+ve" or "-ve" suffix.
                    ezvar.Roof_Pitch = .Roof_Pitch
                    ezvar.RoofPitch_Original_NormalWindward = .Roof_Pitch
                    ' Every reading follows one rule. With Suction False, a negative Cpe is stored
                    ' as 0 and a positive one as it is. With Suction True, a positive Cpe is
                    ' stored as 0 and a negative one with its sign reversed. A suction Cpe of -0.9
                    ' is stored as 0.9, so every stored value is 0 or positive.
                    .Suction = False '(+ve cpe_pressure = pressure / upwards load)
                    If .Cpe < 0.0 Then
                        ezvar.ExternalCoefficientFactor_Cpe_Pressure_Calculated = 0.0
                    Else
                        ezvar.ExternalCoefficientFactor_Cpe_Pressure_Calculated = .Cpe
                    End If
                    ' Keeps a copy of the normal windward pair, so Calculate can still read it, as
                    ' in the face 2 and 4 maximum, after the calculated fields are overwritten.
                    ezvar.ExternalCoefficientFactor_Cpe_Pressure_Original_NormalWindward = ezvar.ExternalCoefficientFactor_Cpe_Pressure_Calculated
                    .Suction = True '(-ve cpe_suction = suction / downwards load)
                    If .Cpe > 0.0 Then
                        ezvar.ExternalCoefficientFactor_Cpe_Suction_calculated = 0.0
                    Else
                        ezvar.ExternalCoefficientFactor_Cpe_Suction_calculated = Me.ReverseSign(.Cpe)
                    End If
                    ezvar.ExternalCoefficientFactor_Cpe_Suction_Original_NormalWindward = ezvar.ExternalCoefficientFactor_Cpe_Suction_calculated

                    'add leeward slope ext pRESSURE ZONES TO COLLECTION
                    .Roof_Pitch = leewardSlopeDegreesAngle
                    ' From here on, only the _Original_ fields change. The calculated fields stay
                    ' at the normal windward values.
                    ezvar.RoofPitch_Original_NormalLeeward = .Roof_Pitch
                    .Suction = False '(+ve cpe_pressure = pressure / upwards load)
                    If .Cpe < 0.0 Then
                        ezvar.ExternalCoefficientFactor_Cpe_Pressure_Original_NormalLeeward = 0.0
                    Else
                        ezvar.ExternalCoefficientFactor_Cpe_Pressure_Original_NormalLeeward = .Cpe
                    End If
                    .Suction = True '(-ve cpe_suction = suction / downwards load)
                    If .Cpe > 0.0 Then
                        ezvar.ExternalCoefficientFactor_Cpe_Suction_Original_NormalLeeward = 0.0
                    Else
                        ezvar.ExternalCoefficientFactor_Cpe_Suction_Original_NormalLeeward = Me.ReverseSign(.Cpe)
                    End If

                    'add windward slope ext pRESSURE ZONES TO COLLECTION
                    .Roof_Pitch = windwardReversedRoofPitchDegrees
                    ' The same pair of readings with the windward pitch sign-flipped. Calculate
                    ' copies them onto A, B and C from their E, F or G partner.
                    ezvar.RoofPitch_Original_ReversedWindward = .Roof_Pitch
                    .Suction = False '(+ve cpe_pressure = pressure / upwards load)
                    If .Cpe < 0.0 Then
                        ezvar.ExternalCoefficientFactor_Cpe_Pressure_Original_ReversedWindward = 0.0
                    Else
                        ezvar.ExternalCoefficientFactor_Cpe_Pressure_Original_ReversedWindward = .Cpe
                    End If
                    .Suction = True '(-ve cpe_suction = suction / downwards load)
                    If .Cpe > 0.0 Then
                        ezvar.ExternalCoefficientFactor_Cpe_Suction_Original_ReversedWindward = 0.0
                    Else
                        ezvar.ExternalCoefficientFactor_Cpe_Suction_Original_ReversedWindward = Me.ReverseSign(.Cpe)
                    End If

                    'add leeward slope ext SUCTION ZONES TO COLLECTION
                    .Roof_Pitch = leewardReversedRoofPitchDegrees
                    ' Reversed leeward readings. Calculate gives them to relabelled E, F and G
                    ' zones in the alternate arrangement and at central frames.
                    ezvar.RoofPitch_Original_ReversedLeeward = .Roof_Pitch
                    .Suction = False '(+ve cpe_pressure = pressure / upwards load)
                    If .Cpe < 0.0 Then
                        ezvar.ExternalCoefficientFactor_Cpe_Pressure_Original_ReversedLeeward = 0.0
                    Else
                        ezvar.ExternalCoefficientFactor_Cpe_Pressure_Original_ReversedLeeward = .Cpe
                    End If
                    .Suction = True '(-ve cpe_suction = suction / downwards load)
                    If .Cpe > 0.0 Then
                        ezvar.ExternalCoefficientFactor_Cpe_Suction_Original_ReversedLeeward = 0.0
                    Else
                        ezvar.ExternalCoefficientFactor_Cpe_Suction_Original_ReversedLeeward = Me.ReverseSign(.Cpe)
                    End If

                    ' A new zone is added only after all its fields are set, so it joins the
                    ' collection complete; Add also sets its Parent.
                    If ezvar_IsnewEZ Then Me.Add(ezvar)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Turns a clipped suction reading into a positive magnitude: -0.9 becomes 0.9.
    ''' </summary>
    Private Function ReverseSign(ByVal value As Double) As Double
        Return -value
    End Function

    ''' <summary>
    ''' Picks the wind direction, or interpolated angle, with the largest product of dynamic
    ''' pressure q and size effect factor Ca, and returns that pair through the ByRef arguments. The
    ''' test is strictly greater, so the first of several equal products wins. If no product exceeds
    ''' 0, the arguments keep whatever the caller passed in.
    ''' </summary>
    Private Sub GetWorstCaseDynamicPressureValues( _
            parentProject As Project, _
            orientationUnknown As Boolean, _
            orientationAngle_degrees As Double, _
            face As Project.Faces, _
            ByRef maxDynamicPressure_q As Double, _
            ByRef maxSizeEffectFactor_Ca As Double _
            )

        Dim maxProduct As Double = 0.0
        Dim d As Double = 0.0
        Dim c As Double = 0.0
        Dim product As Double

        ' With an unknown orientation, every direction in the list is a candidate, and
        ' orientationAngle_degrees and face play no part.
        If orientationUnknown Then
            With parentProject.DynamicPressures
                For Each dv As DynamicPressureWindDirection In .RoofDynamicPressureWindDirections
                    With dv
                        d = .DynamicPressure_q
                        c = .SizeEffectFactor_Ca
                        product = d * c
                        If product > maxProduct Then
                            maxProduct = product
                            maxDynamicPressure_q = d
                            maxSizeEffectFactor_Ca = c
                        End If
                    End With
                Next
            End With
        Else
            'need to look at angles 1.5 face either side at 30 degree increaments, rounded to the 'greater' value
            Dim normalAngle_degrees As Double
            ' The search sector runs from a, 45 degrees below the face normal, to b, 45 degrees
            ' above it.
            normalAngle_degrees = Me.AngleNormalToFace_degrees(orientationAngle_degrees, face)
            'get increment below face normal angle
            Dim a As Double = normalAngle_degrees - 45.0
            Dim startPrevIncrement_degrees As Integer
            ' The start is a rounded up to the next multiple of 30. For a = 15, AngleToPositive
            ' gives 375, 375 Mod 30 = 15, so the start is 15 + (30 - 15) = 30. For a = -15 it
            ' gives 345, so the start is 0. An on-grid a is used as it is, because the formula
            ' would push it a full 30 degrees higher.
            If a Mod 30.0 = 0.0 Then
                startPrevIncrement_degrees = CInt(a)
            Else
                startPrevIncrement_degrees = CInt(a + (30.0 - Me.AngleToPositive_degrees(a) Mod 30.0))
            End If
            Dim startPrevIncrementIndex As Integer = Me.AngleToIndex(startPrevIncrement_degrees)
            'get increment above face normal angle
            Dim b As Double = normalAngle_degrees + 45.0
            ' The end is b rounded down to a multiple of 30; for an on-grid b this gives b itself.
            ' A normal of 60 gives a = 15 and b = 105, so the loop visits 30, 60 and 90. A normal
            ' of 45 gives a = 0 and b = 90, so it visits 0, 30, 60 and 90.
            Dim endNextIncrement_degrees As Integer = CInt(b + (30.0 - Me.AngleToPositive_degrees(b) Mod 30.0) - 30.0)
            Dim endNextIncrementIndex As Integer = Me.AngleToIndex(endNextIncrement_degrees)
            'increment through angles and stack best value
            With parentProject.DynamicPressures
                Dim z As Integer
                For z = startPrevIncrement_degrees To endNextIncrement_degrees Step 30
                    ' z may be negative or above 359; AngleToIndex wraps it, so -30 reads index
                    ' 11. The direction list is read as twelve entries 30 degrees apart, with
                    ' index 0 at 0 degrees.
                    With .RoofDynamicPressureWindDirections(Me.AngleToIndex(z))
                        d = .DynamicPressure_q
                        c = .SizeEffectFactor_Ca
                        product = d * c
                        If product > maxProduct Then
                            maxProduct = product
                            maxDynamicPressure_q = d
                            maxSizeEffectFactor_Ca = c
                        End If
                    End With
                Next
                ''possible intermediate angle analysis
                If a Mod 30.0 <> 0.0 Then
                    ' Adding 12 before Mod makes a start index of 0 give i1 = 11 rather than -1.
                    Dim i1 As Integer = (12 + (startPrevIncrementIndex - 1)) Mod 12
                    Dim i2 As Integer = startPrevIncrementIndex
                    Dim a1 As Integer = CInt(Me.IndexToAngle_degrees(i1))
                    Dim a2 As Integer = CInt(Me.IndexToAngle_degrees(i2))
                    d = Me.ValueForIntermediateAngle _
                    ( _
                        a1, a2, _
                        .RoofDynamicPressureWindDirections(i1).DynamicPressure_q, .RoofDynamicPressureWindDirections(i2).DynamicPressure_q, _
                        a _
                    )
                    c = Me.ValueForIntermediateAngle _
                    ( _
                        a1, a2, _
                        .RoofDynamicPressureWindDirections(i1).SizeEffectFactor_Ca, .RoofDynamicPressureWindDirections(i2).SizeEffectFactor_Ca, _
                        a _
                    )
                    product = d * c
                    If product > maxProduct Then
                        maxProduct = product
                        'this is definately the best value, so use it
                        maxDynamicPressure_q = d
                        maxSizeEffectFactor_Ca = c
                    End If
                End If
                ' This tests a rather than b because b is a plus 90, a multiple of 30, so both are
                ' on or off the grid together. For b = 105 the end index is 3, so the values at 90
                ' and 120 degrees are interpolated at 105.
                If a Mod 30.0 <> 0.0 Then
                    Dim i1 As Integer = endNextIncrementIndex
                    ' The Mod 12 wraps an end index of 11 round to 0.
                    Dim i2 As Integer = (12 + (endNextIncrementIndex + 1)) Mod 12
                    Dim a1 As Integer = CInt(Me.IndexToAngle_degrees(i1))
                    Dim a2 As Integer = CInt(Me.IndexToAngle_degrees(i2))
                    d = Me.ValueForIntermediateAngle _
                    ( _
                        a1, a2, _
                        .RoofDynamicPressureWindDirections(i1).DynamicPressure_q, .RoofDynamicPressureWindDirections(i2).DynamicPressure_q, _
                        b _
                    )
                    c = Me.ValueForIntermediateAngle _
                    ( _
                        a1, a2, _
                        .RoofDynamicPressureWindDirections(i1).SizeEffectFactor_Ca, .RoofDynamicPressureWindDirections(i2).SizeEffectFactor_Ca, _
                        b _
                    )
                    product = d * c
                    If product > maxProduct Then
                        maxProduct = product
                        'this is definately the best value, so use it
                        maxDynamicPressure_q = d
                        maxSizeEffectFactor_Ca = c
                    End If
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Applies the same selection as GetWorstCaseDynamicPressureValues, visiting the same
    ''' candidates in the same order with the same strictly-greater test. It returns only the q of
    ''' the winning pair, or 0 when no product exceeds 0. The variable c holds that q.
    ''' </summary>
    Private ReadOnly Property WorstCase_DynamicPressure_q(parentProject As Project, orientationUnknown As Boolean, orientationAngle_degrees As Double, face As Project.Faces) As Double
        Get
            'get the dynamic pressure q value (N/m2)
            'for wind, that produces the max loading response of the structure
            'from the selected wind directions data

            Dim product As Double
            Dim maxProduct As Double = 0.0
            Dim q As Double
            Dim c As Double = 0.0

            'if building orientation is known then select windword CA and q values on face
            'else get maximum used
            If orientationUnknown Then
                With parentProject.DynamicPressures
                    For Each dv As DynamicPressureWindDirection In .RoofDynamicPressureWindDirections
                        With dv
                            q = .DynamicPressure_q
                            product = q * .SizeEffectFactor_Ca
                            If product > maxProduct Then
                                maxProduct = product
                                c = q
                            End If
                        End With
                    Next
                End With
            Else
                'need to look at angles 1.5 face either side at 30 degree increaments, rounded to the 'greater' value
                Dim normalAngle_degrees As Double
                normalAngle_degrees = Me.AngleNormalToFace_degrees(orientationAngle_degrees, face)
                'get increment below face normal angle
                Dim a As Double = normalAngle_degrees - 45.0
                Dim startPrevIncrement_degrees As Integer
                If a Mod 30.0 = 0.0 Then
                    startPrevIncrement_degrees = CInt(a)
                Else
                    startPrevIncrement_degrees = CInt(a + (30.0 - Me.AngleToPositive_degrees(a) Mod 30.0))
                End If
                Dim startPrevIncrementIndex As Integer = Me.AngleToIndex(startPrevIncrement_degrees)
                'get increment above face normal angle
                Dim b As Double = normalAngle_degrees + 45.0
                Dim endNextIncrement_degrees As Integer = CInt(b + (30.0 - Me.AngleToPositive_degrees(b) Mod 30.0) - 30.0)
                Dim endNextIncrementIndex As Integer = Me.AngleToIndex(endNextIncrement_degrees)
                'increment through angles and stack best value
                With parentProject.DynamicPressures
                    Dim z As Integer

                    For z = startPrevIncrement_degrees To endNextIncrement_degrees Step 30
                        With .RoofDynamicPressureWindDirections(Me.AngleToIndex(z))
                            q = .DynamicPressure_q
                            product = q * .SizeEffectFactor_Ca
                            If product > maxProduct Then
                                maxProduct = product
                                c = q
                            End If
                        End With
                    Next

                    ''possible intermediate angle analysis
                    Dim sca As Double
                    If a Mod 30.0 <> 0.0 Then
                        Dim i1 As Integer = (12 + (startPrevIncrementIndex - 1)) Mod 12
                        Dim i2 As Integer = startPrevIncrementIndex
                        Dim a1 As Integer = CInt(Me.IndexToAngle_degrees(i1))
                        Dim a2 As Integer = CInt(Me.IndexToAngle_degrees(i2))
                        q = Me.ValueForIntermediateAngle _
                        ( _
                            a1, a2, _
                            .RoofDynamicPressureWindDirections(i1).DynamicPressure_q, _
                            .RoofDynamicPressureWindDirections(i2).DynamicPressure_q, _
                            a _
                        )
                        sca = Me.ValueForIntermediateAngle _
                        ( _
                            a1, a2, _
                            .RoofDynamicPressureWindDirections(i1).SizeEffectFactor_Ca, _
                            .RoofDynamicPressureWindDirections(i2).SizeEffectFactor_Ca, _
                            a _
                        )
                        product = q * sca
                        If product > maxProduct Then
                            maxProduct = product
                            'this is definately the best value, so use it
                            c = q
                        End If
                    End If
                    If a Mod 30.0 <> 0.0 Then
                        Dim i1 As Integer = endNextIncrementIndex
                        Dim i2 As Integer = (12 + (endNextIncrementIndex + 1)) Mod 12
                        Dim a1 As Integer = CInt(Me.IndexToAngle_degrees(i1))
                        Dim a2 As Integer = CInt(Me.IndexToAngle_degrees(i2))
                        q = Me.ValueForIntermediateAngle _
                        ( _
                            a1, a2, _
                            .RoofDynamicPressureWindDirections(i1).DynamicPressure_q, _
                            .RoofDynamicPressureWindDirections(i2).DynamicPressure_q, _
                            b _
                        )
                        sca = Me.ValueForIntermediateAngle _
                        ( _
                            a1, a2, _
                            .RoofDynamicPressureWindDirections(i1).SizeEffectFactor_Ca, _
                            .RoofDynamicPressureWindDirections(i2).SizeEffectFactor_Ca, _
                            b _
                        )
                        product = q * sca
                        If product > maxProduct Then
                            maxProduct = product
                            'this is definately the best value, so use it
                            c = q
                        End If
                    End If
                End With
            End If

            Return c
        End Get
    End Property

    ''' <summary>
    ''' Works like the q property but returns the Ca of the winning pair, again 0 when no product
    ''' exceeds 0. Here c holds a Ca.
    ''' </summary>
    Private ReadOnly Property WorstCase_SizeEffectFactor_Ca(parentProject As Project, orientationUnknown As Boolean, orientationAngle_degrees As Double, face As Project.Faces) As Double
        Get
            'get the size effect factor value (Ca)
            'for wind, that produces the max loading response of the structure
            'from the selected wind directions data

            Dim product As Double
            Dim maxProduct As Double = 0.0
            Dim q As Double
            Dim c As Double = 0.0
            Dim ca As Double

            'if building orientation is known then select windword CA and q values on face
            'else get maximum used
            If orientationUnknown Then
                With parentProject.DynamicPressures
                    For Each dv As DynamicPressureWindDirection In .RoofDynamicPressureWindDirections
                        With dv
                            ca = .SizeEffectFactor_Ca
                            product = .DynamicPressure_q * ca
                            If product > maxProduct Then
                                maxProduct = product
                                c = ca
                            End If
                        End With
                    Next
                End With
            Else
                'need to look at angles 1.5 face either side at 30 degree increaments, rounded to the 'greater' value
                Dim normalAngle_degrees As Double
                normalAngle_degrees = Me.AngleNormalToFace_degrees(orientationAngle_degrees, face)
                'get increment below face normal angle
                Dim a As Double = normalAngle_degrees - 45.0
                Dim startPrevIncrement_degrees As Integer
                If a Mod 30.0 = 0.0 Then
                    startPrevIncrement_degrees = CInt(a)
                Else
                    startPrevIncrement_degrees = CInt(a + (30.0 - Me.AngleToPositive_degrees(a) Mod 30.0))
                End If
                Dim startPrevIncrementIndex As Integer = Me.AngleToIndex(startPrevIncrement_degrees)
                'get increment above face normal angle
                Dim b As Double = normalAngle_degrees + 45.0
                Dim endNextIncrement_degrees As Integer = CInt(b + (30.0 - Me.AngleToPositive_degrees(b) Mod 30.0) - 30.0)
                Dim endNextIncrementIndex As Integer = Me.AngleToIndex(endNextIncrement_degrees)
                'increment through angles and stack best value
                With parentProject.DynamicPressures
                    Dim z As Integer
                    For z = startPrevIncrement_degrees To endNextIncrement_degrees Step 30
                        With .RoofDynamicPressureWindDirections(Me.AngleToIndex(z))
                            ca = .SizeEffectFactor_Ca
                            product = .DynamicPressure_q * ca
                            If product > maxProduct Then
                                maxProduct = product
                                c = ca
                            End If
                        End With
                    Next
                    ''possible intermediate angle analysis
                    If a Mod 30.0 <> 0.0 Then
                        Dim i1 As Integer = (12 + (startPrevIncrementIndex - 1)) Mod 12
                        Dim i2 As Integer = startPrevIncrementIndex
                        Dim a1 As Integer = CInt(Me.IndexToAngle_degrees(i1))
                        Dim a2 As Integer = CInt(Me.IndexToAngle_degrees(i2))
                        q = Me.ValueForIntermediateAngle _
                        ( _
                            a1, a2, _
                            .RoofDynamicPressureWindDirections(i1).DynamicPressure_q, .RoofDynamicPressureWindDirections(i2).DynamicPressure_q, _
                            a _
                        )
                        ca = Me.ValueForIntermediateAngle _
                        ( _
                            a1, a2, _
                            .RoofDynamicPressureWindDirections(i1).SizeEffectFactor_Ca, .RoofDynamicPressureWindDirections(i2).SizeEffectFactor_Ca, _
                            a _
                        )
                        product = q * ca
                        If product > maxProduct Then
                            maxProduct = product
                            'this is definately the best value, so use it
                            c = ca
                        End If
                    End If
                    If a Mod 30.0 <> 0.0 Then
                        Dim i1 As Integer = endNextIncrementIndex
                        Dim i2 As Integer = (12 + (endNextIncrementIndex + 1)) Mod 12
                        Dim a1 As Integer = CInt(Me.IndexToAngle_degrees(i1))
                        Dim a2 As Integer = CInt(Me.IndexToAngle_degrees(i2))
                        q = Me.ValueForIntermediateAngle _
                        ( _
                            a1, a2, _
                            .RoofDynamicPressureWindDirections(i1).DynamicPressure_q, .RoofDynamicPressureWindDirections(i2).DynamicPressure_q, _
                            b _
                        )
                        ca = Me.ValueForIntermediateAngle _
                        ( _
                            a1, a2, _
                            .RoofDynamicPressureWindDirections(i1).SizeEffectFactor_Ca, .RoofDynamicPressureWindDirections(i2).SizeEffectFactor_Ca, _
                            b _
                        )
                        product = q * ca
                        If product > maxProduct Then
                            maxProduct = product
                            'this is definately the best value, so use it
                            c = ca
                        End If
                    End If
                End With
            End If

            Return c
        End Get
    End Property

    ''' <summary>
    ''' Linear interpolation between two bearings that may straddle 0 degrees. A higher angle that
    ''' is numerically lower moves up by 360, and the target shifts by 360 into the same turn: lower
    ''' 300, higher 330 and target -45 interpolate at 315. Lower 0 with value 1000, higher 30 with
    ''' value 1300 and target 15 give (-300 / -30) * 15 + 1000 = 1150. The two angles must differ,
    ''' or the slope divides by zero.
    ''' </summary>
    Public Function ValueForIntermediateAngle( _
            ByVal angleLowerThanTarget_degrees As Double, ByVal angleHigherThanTarget_degrees As Double, _
            ByVal valueLowerThanTarget As Double, ByVal valueHigherThanTarget As Double, _
            ByVal targetAngle_degrees As Double _
    ) As Double
        Dim w As Double
        If angleHigherThanTarget_degrees < angleLowerThanTarget_degrees Then angleHigherThanTarget_degrees += 360.0
        If targetAngle_degrees > angleHigherThanTarget_degrees Then targetAngle_degrees -= 360.0
        If targetAngle_degrees < angleLowerThanTarget_degrees Then targetAngle_degrees += 360.0
        w = _
        ( _
            (valueLowerThanTarget - valueHigherThanTarget) / _
            (angleLowerThanTarget_degrees - angleHigherThanTarget_degrees) _
        ) * _
        (targetAngle_degrees - angleLowerThanTarget_degrees) _
        + _
        valueLowerThanTarget
        Return w

    End Function

    ''' <summary>
    ''' Rounds to the nearest 30-degree direction: add 15, floor-divide by 30, then wrap with Mod
    ''' 12. The extra 360 from AngleToPositive is a multiple of 30, so it does not change the index.
    ''' An angle of 44 gives Int(419 / 30) = 13, index 1; 46 gives index 2; -30 gives Int(345 / 30)
    ''' = 11.
    ''' </summary>
    Private Function AngleToIndex(ByVal angle_degrees As Double) As Integer
        Return CInt(Int((Me.AngleToPositive_degrees(angle_degrees) + 15.0) / 30.0)) Mod 12
    End Function

    ''' <summary>
    ''' Reverses AngleToIndex for 0 to 11: index 11 gives 330.
    ''' </summary>
    Public Function IndexToAngle_degrees(ByVal index As Integer) As Double
        Return (index * 30) Mod 360
    End Function

    ''' <summary>
    ''' VB Mod keeps the sign of the dividend, so the result lies between 0 and 720 rather than
    ''' being a normalised bearing: 15 gives 375 and -15 gives 345. Callers use it only Mod 30 or
    ''' through AngleToIndex's Mod 12, where the extra 360 drops out.
    ''' </summary>
    Private Function AngleToPositive_degrees(ByVal angle_degrees As Double) As Double
        Return 360.0 + angle_degrees Mod 360.0
    End Function

    ''' <summary>
    ''' Adds a fixed offset per face, 270 for face 1, 0 for face 2, 90 for face 3 and 180 for face
    ''' 4, then applies Mod 360: orientation 30 on face 1 gives 300. A negative orientation can give
    ''' a negative result, such as -100 on face 2, which AngleToPositive and AngleToIndex absorb.
    ''' Any other face value gives 0.
    ''' </summary>
    Private Function AngleNormalToFace_degrees(ByVal orientationAngle_degrees As Double, ByVal face As Project.Faces) As Double
        Dim result As Double
        Select Case face
            Case Project.Faces.Face1
                result = orientationAngle_degrees + 270.0
            Case Project.Faces.Face2
                result = orientationAngle_degrees + 0.0
            Case Project.Faces.Face3
                result = orientationAngle_degrees + 90.0
            Case Project.Faces.Face4
                result = orientationAngle_degrees + 180.0
        End Select
        Return result Mod 360.0
    End Function

#End Region 'methods


#Region "Implementation of IBindingList"

    ''' <summary>
    ''' Indexing is not offered, so this does nothing.
    ''' </summary>
    Public Sub AddIndex(ByVal [property] As System.ComponentModel.PropertyDescriptor) Implements System.ComponentModel.IBindingList.AddIndex
    End Sub

    ''' <summary>
    ''' With no Return statement, VB returns Nothing. AllowNew reports False, so bound controls
    ''' should not call this.
    ''' </summary>
    Public Function AddNew() As Object Implements System.ComponentModel.IBindingList.AddNew
    End Function

    ''' <summary>
    ''' Bound controls may edit zone properties in place.
    ''' </summary>
    Public ReadOnly Property AllowEdit() As Boolean Implements System.ComponentModel.IBindingList.AllowEdit
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property AllowNew() As Boolean Implements System.ComponentModel.IBindingList.AllowNew
        Get
            Return False        ' no explicit adding to this colln !! 
        End Get
    End Property

    Public ReadOnly Property AllowRemove() As Boolean Implements System.ComponentModel.IBindingList.AllowRemove
        Get
            Return False        ' no explicit removing from this colln !! 
        End Get
    End Property

    ''' <summary>
    ''' Does nothing; SupportsSorting reports False.
    ''' </summary>
    Public Sub ApplySort(ByVal [property] As System.ComponentModel.PropertyDescriptor, ByVal direction As System.ComponentModel.ListSortDirection) Implements System.ComponentModel.IBindingList.ApplySort
    End Sub

    ''' <summary>
    ''' With no Return statement this yields 0, and SupportsSearching reports False.
    ''' </summary>
    Public Function Find(ByVal [property] As System.ComponentModel.PropertyDescriptor, ByVal key As Object) As Integer Implements System.ComponentModel.IBindingList.Find
    End Function

    ''' <summary>
    ''' The empty getter returns False, the Boolean default.
    ''' </summary>
    Public ReadOnly Property IsSorted() As Boolean Implements System.ComponentModel.IBindingList.IsSorted
        Get
        End Get
    End Property

    ''' <summary>
    ''' SupportsChangeNotification reports False, which tells bound controls not to wait for this
    ''' event.
    ''' </summary>
    Public Event ListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs) Implements IBindingList.ListChanged

    Public Sub RemoveIndex(ByVal [property] As System.ComponentModel.PropertyDescriptor) Implements System.ComponentModel.IBindingList.RemoveIndex
    End Sub

    Public Sub RemoveSort() Implements System.ComponentModel.IBindingList.RemoveSort
    End Sub

    ''' <summary>
    ''' The empty getter returns the enum default, Ascending.
    ''' </summary>
    Public ReadOnly Property SortDirection() As System.ComponentModel.ListSortDirection Implements System.ComponentModel.IBindingList.SortDirection
        Get
        End Get
    End Property

    ''' <summary>
    ''' The empty getter returns Nothing.
    ''' </summary>
    Public ReadOnly Property SortProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.IBindingList.SortProperty
        Get
        End Get
    End Property

    Public ReadOnly Property SupportsChangeNotification() As Boolean Implements System.ComponentModel.IBindingList.SupportsChangeNotification
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property SupportsSearching() As Boolean Implements System.ComponentModel.IBindingList.SupportsSearching
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property SupportsSorting() As Boolean Implements System.ComponentModel.IBindingList.SupportsSorting
        Get
            Return False
        End Get
    End Property

#End Region

#Region "Implementation of ITypedList"

    ''' <summary>
    ''' Exposes exactly seven zone properties as the columns a bound grid shows, in the order of the
    ''' Add calls below. The earlier Sort affects only the scan order, not the result. Names are
    ''' matched exactly, so renaming one of these properties leaves its descriptor Nothing here.
    ''' listAccessors is ignored.
    ''' </summary>
    Public Function GetItemProperties(ByVal listAccessors() As System.ComponentModel.PropertyDescriptor) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ITypedList.GetItemProperties
        Dim _zoneStringPD, _zoneDimensionStringPD, _dynamicPressureQPD, _sizeEffectFactorCaPD, _cpePressurePD, _cpeSuctionPD, _externalAppliedLoadsPD As PropertyDescriptor

        Dim result As New PropertyDescriptorCollection(Nothing)
        Dim properties As PropertyDescriptorCollection = System.ComponentModel.TypeDescriptor.GetProperties(GetType(ExternalPressureCoefficientZone))
        properties = properties.Sort()
        For Each pd As System.ComponentModel.PropertyDescriptor In properties
            Dim s As String = pd.Name
            Select Case s
                Case "ZoneString" : _zoneStringPD = pd
                Case "ZoneDimensionsString" : _zoneDimensionStringPD = pd
                Case "WorstCase_DynamicPressure_q" : _dynamicPressureQPD = pd
                Case "WorstCase_SizeEffectFactor_Ca" : _sizeEffectFactorCaPD = pd

                Case "ExternalCoefficientFactor_Cpe_Pressure" : _cpePressurePD = pd
                Case "ExternalCoefficientFactor_Cpe_Suction" : _cpeSuctionPD = pd
                Case "ExternalAppliedLoads" : _externalAppliedLoadsPD = pd
            End Select
        Next

        result.Add(_zoneStringPD)
        result.Add(_zoneDimensionStringPD)
        result.Add(_dynamicPressureQPD)
        result.Add(_sizeEffectFactorCaPD)

        result.Add(_cpePressurePD)
        result.Add(_cpeSuctionPD)
        result.Add(_externalAppliedLoadsPD)

        Return result
    End Function

    ''' <summary>
    ''' Fixed name reported to binding clients, ignoring listAccessors.
    ''' </summary>
    Public Function GetListName(ByVal listAccessors() As System.ComponentModel.PropertyDescriptor) As String Implements System.ComponentModel.ITypedList.GetListName
        Return "ExternalPressureCoefficientZones"
    End Function

#End Region

End Class
