' Builds and stores the plan-view rectangles of roof zones for one zone label of one building. The
' detailed constructor reads three lengths, a roof type, an angle and a zone label from a
' late-bound control object. It picks a corner of the plan as origin, from the building dimensions
' for flat roofs and from the frame for the other roof types. It then appends one or two ZoneArea
' rectangles through Add, which sets each rectangle's Parent to this collection. The angle only
' moves the origin corner and swaps the axes the bands follow. A type, angle or label that matches
' no case leaves the collection empty.
Imports System.Math
Imports TallaTra.Solrorel.Sections
Imports TallaTra.Drawing
Imports System.Xml.Serialization
Imports TallaTra.Configuration

''' <summary>
''' Typed list built on CollectionBase: Item casts elements back to ZoneArea, and Add sets each
''' element's Parent before storing it. Elements keep insertion order. In every branch that builds
''' two pieces for one label, the piece nearer the origin corner is added first, so index 0 is the
''' origin-end piece and index 1 the far-end piece.
''' </summary>
Public Class ZoneAreas
    Inherits CollectionBase

    ''' <summary>
    ''' XmlSerializer skips this property, so the owner reference is neither written nor read back.
    ''' After deserialization it stays Nothing, set by the parameterless constructor, until a caller
    ''' assigns it again. It is declared as Object, so any kind of owner can be stored.
    ''' </summary>
    <XmlIgnoreAttribute()> _
    Public Property Parent() As Object
        Get
            Return _parent
        End Get
        Set(ByVal value As Object)
            _parent = value

        End Set
    End Property
    ''' <summary>
    ''' Backing store for Parent. Nothing in this class reads it except the property, and the zones
    ''' added here point at the collection itself, not at this owner.
    ''' </summary>
    Private _parent As Object

    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor to rebuild a collection type, and
    ''' this is the one it would use. Both other constructors chain through it.
    ''' </summary>
    Public Sub New()
        ' A field already starts as Nothing, so this line only makes the empty state explicit. The
        ' chained constructors run this body first and then overwrite the field.
        _parent = Nothing

    End Sub


    ''' <summary>
    ''' Records an owner but builds no zones, so Count stays 0 until Add is called.
    ''' </summary>
    Public Sub New(ByVal parent As Object)
        ' Chaining runs the parameterless body first, so the assignment below is the value that
        ' remains in _parent.
        Me.New()
        _parent = parent
    End Sub


    ''' <summary>
    ''' Appends the polygons for the single zone named by breCpControl.ZoneString, so one instance
    ''' holds the pieces of one label only. Every member of breCpControl is resolved at run time
    ''' through late binding, and a missing member raises MissingMemberException only when its line
    ''' runs. The flat-roof branch reads buildingDimensions and never touches frame. The other three
    ''' roof types read frame and never touch buildingDimensions.
    ''' </summary>
    Public Sub New(ByVal parent As Object, ByVal breCpControl As Object, ByVal frame As BuildingDimensionsFrame, ByVal buildingDimensions As BuildingDimensions)
        Me.New(parent)
        ' These three Single lengths drive every polygon below. The breadth always runs along the
        ' plan edge that holds the origin. The value named height always runs across the plan,
        ' away from that edge. The depth value never locates an edge; it only sets band widths as
        ' fractions: 1/10, 1/4 and 1/2.
        Dim hrBuildingDepth_mm, hrBuildingBreadth_mm, hrBuildingHeight_mm As Single
        ' Scale_b times 1000 gives the depth used for band widths. Worked example used throughout:
        ' Scale_b = 10 gives 10000, so the D/10 band is 1000, D/4 is 2500 and D/2 is 5000.
        hrBuildingDepth_mm = breCpControl.Scale_b * 1000
        ' Breadth times 1000. In the examples, Breadth = 20 gives 20000, the length of the edge
        ' that holds the origin.
        hrBuildingBreadth_mm = breCpControl.Breadth * 1000
        ' The control's Depth property, times 1000, becomes the extent named height. In the
        ' examples, Depth = 30 gives 30000, the full distance across the plan from the origin
        ' edge. The last band of each layout ends there.
        hrBuildingHeight_mm = breCpControl.Depth * 1000
        ' One variable is reassigned for every piece. Each New ZoneArea creates a separate object,
        ' so reassigning the variable after Add leaves earlier pieces in the list unchanged. Only
        ' PlanPolygon is set on each piece.
        Dim myZoneArea As ZoneArea
        ' In every branch, originPos and myNewLocation are set to the same point. All polygon
        ' corners are written as offsets from myNewLocation.
        Dim originPos As PointF
        ' Holds a face length taken from the frame in the duo-pitched and hipped branches. It is
        ' reassigned before each piece that uses it, because two pieces of the same zone can need
        ' different faces.
        Dim FD As Single
        Dim myNewLocation As PointF

        ' Chooses among four roof layouts. Any other TypeIndex value matches no case, and the
        ' constructor ends with Count = 0.
        Select Case breCpControl.TypeIndex
            ' Flat roof: bands across the plan at D/10, D/2 and the full height. The corner pieces
            ' are D/4 long along the edge. Labels are A, B, C and D at all four angles.
            Case BreApps.BreCpBuildingTypes.FlatRoof
                ' Theta is compared for exact equality with 180, 270, 0 and 90. Any other angle,
                ' such as 45 or 90.5, adds nothing.
                Select Case breCpControl.Theta
                    Case 180
                        ' Origin is the plan corner at maximum X and maximum Y. With the example
                        ' numbers and OverallOrigin_mm at (0,0), it is (20000, 30000), and every
                        ' piece below extends toward smaller X and smaller Y.
                        originPos = New PointF(buildingDimensions.OverallOrigin_mm.X + hrBuildingBreadth_mm, buildingDimensions.OverallOrigin_mm.Y + hrBuildingHeight_mm)
                        myNewLocation = originPos
                        Select Case breCpControl.ZoneString

                            ' Zone A gives two D/10-deep corner pieces at the two ends of the
                            ' origin edge.
                            Case "A"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    ' Corner piece at the origin. With the example numbers it
                                    ' covers X 17500..20000 and Y 29000..30000.
                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y), _
                                    New PointF(myNewLocation.X, myNewLocation.Y - (hrBuildingDepth_mm / 10)), _
                                    New PointF(myNewLocation.X - (hrBuildingDepth_mm / 4), myNewLocation.Y - (hrBuildingDepth_mm / 10)), _
                                    New PointF(myNewLocation.X - (hrBuildingDepth_mm / 4), myNewLocation.Y) _
                                    })

                                End With
                                ' Added first, so the origin-end corner sits at the lower index.
                                Add(myZoneArea)
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    ' Mirror piece at the other end of the edge, from breadth
                                    ' minus D/4 to the full breadth. Example: X 0..2500 and Y
                                    ' 29000..30000.
                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm + (hrBuildingDepth_mm / 4), myNewLocation.Y), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm + (hrBuildingDepth_mm / 4), myNewLocation.Y - (hrBuildingDepth_mm / 10)), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm, myNewLocation.Y - (hrBuildingDepth_mm / 10)), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm, myNewLocation.Y) _
                                    })

                                End With
                                Add(myZoneArea)

                            ' Zone B fills the D/10 strip between the two A corners. Its length
                            ' along the edge is breadth minus D/2, so it is positive only while
                            ' breadth exceeds D/2. Example: X 2500..17500, Y 29000..30000.
                            Case "B"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X - (hrBuildingDepth_mm / 4), myNewLocation.Y), _
                                    New PointF(myNewLocation.X - (hrBuildingDepth_mm / 4), myNewLocation.Y - (hrBuildingDepth_mm / 10)), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm + (hrBuildingDepth_mm / 4), myNewLocation.Y - (hrBuildingDepth_mm / 10)), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm + (hrBuildingDepth_mm / 4), myNewLocation.Y) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' Zone C is one full-breadth band from D/10 to D/2 away from the edge.
                            ' Example: Y 25000..29000 across X 0..20000.
                            Case "C"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y - (hrBuildingDepth_mm / 10)), _
                                    New PointF(myNewLocation.X, myNewLocation.Y - (hrBuildingDepth_mm / 2)), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm, myNewLocation.Y - (hrBuildingDepth_mm / 2)), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm, myNewLocation.Y - (hrBuildingDepth_mm / 10)) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' Zone D spans from D/2 out to the full height, so it has positive
                            ' depth only when the height exceeds D/2. Example: Y 0..25000 across
                            ' the whole breadth.
                            Case "D"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y - (hrBuildingDepth_mm / 2)), _
                                    New PointF(myNewLocation.X, myNewLocation.Y - hrBuildingHeight_mm), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm, myNewLocation.Y - hrBuildingHeight_mm), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm, myNewLocation.Y - (hrBuildingDepth_mm / 2)) _
                                    })

                                End With
                                Add(myZoneArea)
                        End Select
                    Case 270
                        ' Origin at (O.X + height, O.Y), the maximum-X, minimum-Y corner. The edge
                        ' now runs along +Y for the breadth, and the bands step toward smaller X.
                        ' Example origin: (30000, 0).
                        originPos = New PointF(buildingDimensions.OverallOrigin_mm.X + hrBuildingHeight_mm, buildingDimensions.OverallOrigin_mm.Y)
                        myNewLocation = originPos
                        Select Case breCpControl.ZoneString
                            ' Same A layout as at 180, turned a quarter: the D/10 depth lies along
                            ' X and the D/4 length lies along Y.
                            Case "A"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    ' Origin-end corner. Example: X 29000..30000, Y 0..2500.
                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y), _
                                    New PointF(myNewLocation.X - (hrBuildingDepth_mm / 10), myNewLocation.Y), _
                                    New PointF(myNewLocation.X - (hrBuildingDepth_mm / 10), myNewLocation.Y + (hrBuildingDepth_mm / 4)), _
                                    New PointF(myNewLocation.X, myNewLocation.Y + (hrBuildingDepth_mm / 4)) _
                                    })

                                End With
                                Add(myZoneArea)

                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    ' Far-end corner, from breadth minus D/4 to the breadth along
                                    ' Y. Example: X 29000..30000, Y 17500..20000.
                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y + hrBuildingBreadth_mm - (hrBuildingDepth_mm / 4)), _
                                    New PointF(myNewLocation.X - (hrBuildingDepth_mm / 10), myNewLocation.Y + hrBuildingBreadth_mm - (hrBuildingDepth_mm / 4)), _
                                    New PointF(myNewLocation.X - (hrBuildingDepth_mm / 10), myNewLocation.Y + hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X, myNewLocation.Y + hrBuildingBreadth_mm) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' B strip between the corners. Example: X 29000..30000, Y 2500..17500.
                            Case "B"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y + (hrBuildingDepth_mm / 4)), _
                                    New PointF(myNewLocation.X - (hrBuildingDepth_mm / 10), myNewLocation.Y + (hrBuildingDepth_mm / 4)), _
                                    New PointF(myNewLocation.X - (hrBuildingDepth_mm / 10), myNewLocation.Y + hrBuildingBreadth_mm - (hrBuildingDepth_mm / 4)), _
                                    New PointF(myNewLocation.X, myNewLocation.Y + hrBuildingBreadth_mm - (hrBuildingDepth_mm / 4)) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' C band from D/10 to D/2 in from the origin edge, along X, over the
                            ' whole breadth in Y. Example: X 25000..29000, Y 0..20000.
                            Case "C"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X - (hrBuildingDepth_mm / 10), myNewLocation.Y), _
                                    New PointF(myNewLocation.X - (hrBuildingDepth_mm / 2), myNewLocation.Y), _
                                    New PointF(myNewLocation.X - (hrBuildingDepth_mm / 2), myNewLocation.Y + hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X - (hrBuildingDepth_mm / 10), myNewLocation.Y + hrBuildingBreadth_mm) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' D band from D/2 to the full height. Example: X 0..25000, Y 0..20000.
                            Case "D"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X - (hrBuildingDepth_mm / 2), myNewLocation.Y), _
                                    New PointF(myNewLocation.X - hrBuildingHeight_mm, myNewLocation.Y), _
                                    New PointF(myNewLocation.X - hrBuildingHeight_mm, myNewLocation.Y + hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X - (hrBuildingDepth_mm / 2), myNewLocation.Y + hrBuildingBreadth_mm) _
                                    })

                                End With
                                Add(myZoneArea)
                        End Select
                    Case 0
                        ' Origin at OverallOrigin_mm itself, the minimum-X, minimum-Y corner.
                        ' Pieces grow toward +X along the edge and +Y across the plan, which
                        ' mirrors the 180 case through the plan centre.
                        originPos = New PointF(buildingDimensions.OverallOrigin_mm.X, buildingDimensions.OverallOrigin_mm.Y)
                        myNewLocation = originPos
                        Select Case breCpControl.ZoneString
                            ' Example: the first corner covers X 0..2500, Y 0..1000.
                            Case "A"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y), _
                                    New PointF(myNewLocation.X, myNewLocation.Y + (hrBuildingDepth_mm / 10)), _
                                    New PointF(myNewLocation.X + (hrBuildingDepth_mm / 4), myNewLocation.Y + (hrBuildingDepth_mm / 10)), _
                                    New PointF(myNewLocation.X + (hrBuildingDepth_mm / 4), myNewLocation.Y) _
                                    })

                                End With
                                Add(myZoneArea)
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    ' Far corner starts at breadth minus D/4. Example: X
                                    ' 17500..20000, Y 0..1000.
                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm - (hrBuildingDepth_mm / 4), myNewLocation.Y), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm - (hrBuildingDepth_mm / 4), myNewLocation.Y + (hrBuildingDepth_mm / 10)), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm, myNewLocation.Y + (hrBuildingDepth_mm / 10)), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm, myNewLocation.Y) _
                                    })

                                End With
                                Add(myZoneArea)

                            ' Strip between the corners. Example: X 2500..17500, Y 0..1000.
                            Case "B"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X + (hrBuildingDepth_mm / 4), myNewLocation.Y), _
                                    New PointF(myNewLocation.X + (hrBuildingDepth_mm / 4), myNewLocation.Y + (hrBuildingDepth_mm / 10)), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm - (hrBuildingDepth_mm / 4), myNewLocation.Y + (hrBuildingDepth_mm / 10)), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm - (hrBuildingDepth_mm / 4), myNewLocation.Y) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' Example: Y 1000..5000 over X 0..20000.
                            Case "C"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y + (hrBuildingDepth_mm / 10)), _
                                    New PointF(myNewLocation.X, myNewLocation.Y + (hrBuildingDepth_mm / 2)), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm, myNewLocation.Y + (hrBuildingDepth_mm / 2)), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm, myNewLocation.Y + (hrBuildingDepth_mm / 10)) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' Example: Y 5000..30000 over the full breadth.
                            Case "D"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y + (hrBuildingDepth_mm / 2)), _
                                    New PointF(myNewLocation.X, myNewLocation.Y + hrBuildingHeight_mm), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm, myNewLocation.Y + hrBuildingHeight_mm), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm, myNewLocation.Y + (hrBuildingDepth_mm / 2)) _
                                    })

                                End With
                                Add(myZoneArea)
                        End Select
                    Case 90
                        ' Origin at (O.X, O.Y + breadth), the minimum-X, maximum-Y corner. The
                        ' edge runs toward −Y and the bands run toward +X. Example origin: (0,
                        ' 20000).
                        originPos = New PointF(buildingDimensions.OverallOrigin_mm.X, buildingDimensions.OverallOrigin_mm.Y + hrBuildingBreadth_mm)
                        myNewLocation = originPos
                        Select Case breCpControl.ZoneString
                            ' Example: origin-end corner X 0..1000, Y 17500..20000; far corner X
                            ' 0..1000, Y 0..2500.
                            Case "A"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y), _
                                    New PointF(myNewLocation.X + (hrBuildingDepth_mm / 10), myNewLocation.Y), _
                                    New PointF(myNewLocation.X + (hrBuildingDepth_mm / 10), myNewLocation.Y - (hrBuildingDepth_mm / 4)), _
                                    New PointF(myNewLocation.X, myNewLocation.Y - (hrBuildingDepth_mm / 4)) _
                                    })

                                End With
                                Add(myZoneArea)
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    ' Far corner ends exactly breadth below the origin, at the
                                    ' plan's minimum Y.
                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y - hrBuildingBreadth_mm + (hrBuildingDepth_mm / 4)), _
                                    New PointF(myNewLocation.X + (hrBuildingDepth_mm / 10), myNewLocation.Y - hrBuildingBreadth_mm + (hrBuildingDepth_mm / 4)), _
                                    New PointF(myNewLocation.X + (hrBuildingDepth_mm / 10), myNewLocation.Y - hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X, myNewLocation.Y - hrBuildingBreadth_mm) _
                                    })

                                End With
                                Add(myZoneArea)
                            Case "B"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y - (hrBuildingDepth_mm / 4)), _
                                    New PointF(myNewLocation.X + (hrBuildingDepth_mm / 10), myNewLocation.Y - (hrBuildingDepth_mm / 4)), _
                                    New PointF(myNewLocation.X + (hrBuildingDepth_mm / 10), myNewLocation.Y - hrBuildingBreadth_mm + (hrBuildingDepth_mm / 4)), _
                                    New PointF(myNewLocation.X, myNewLocation.Y - hrBuildingBreadth_mm + (hrBuildingDepth_mm / 4)) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' Example: C band covers X 1000..5000 over Y 0..20000.
                            Case "C"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X + (hrBuildingDepth_mm / 10), myNewLocation.Y), _
                                    New PointF(myNewLocation.X + (hrBuildingDepth_mm / 2), myNewLocation.Y), _
                                    New PointF(myNewLocation.X + (hrBuildingDepth_mm / 2), myNewLocation.Y - hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X + (hrBuildingDepth_mm / 10), myNewLocation.Y - hrBuildingBreadth_mm) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' Example: D band covers X 5000..30000 over Y 0..20000.
                            Case "D"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X + (hrBuildingDepth_mm / 2), myNewLocation.Y), _
                                    New PointF(myNewLocation.X + hrBuildingHeight_mm, myNewLocation.Y), _
                                    New PointF(myNewLocation.X + hrBuildingHeight_mm, myNewLocation.Y - hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X + (hrBuildingDepth_mm / 2), myNewLocation.Y - hrBuildingBreadth_mm) _
                                    })

                                End With
                                Add(myZoneArea)

                        End Select
                End Select
            ' Mono-pitched roof: the origin comes from frame. At 0 and 180 the corners are D/2
            ' long and C runs from D/10 all the way to the height, with no D zone. At 90 and 270
            ' the layout matches the flat roof, but the corners are labelled AL and AU, so asking
            ' for "A" at those angles adds nothing.
            Case BreApps.BreCpBuildingTypes.MonoPitchedRoof
                Select Case breCpControl.Theta
                    Case 180
                        ' Same maximum-X, maximum-Y origin corner as the flat roof at 180, but
                        ' read from frame.OverallOrigin_mm. Example origin: (20000, 30000).
                        originPos = New PointF(frame.OverallOrigin_mm.X + hrBuildingBreadth_mm, frame.OverallOrigin_mm.Y + hrBuildingHeight_mm)
                        myNewLocation = originPos
                        Select Case breCpControl.ZoneString

                            ' Corners are D/2 long here, not the flat roof's D/4. Example: X
                            ' 15000..20000 and X 0..5000, both at Y 29000..30000.
                            Case "A"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y), _
                                    New PointF(myNewLocation.X, myNewLocation.Y - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y) _
                                    })

                                End With
                                Add(myZoneArea)
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    ' Second corner from breadth minus D/2 to the breadth.
                                    ' Example: X 0..5000.
                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm + hrBuildingDepth_mm / 2, myNewLocation.Y), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm + hrBuildingDepth_mm / 2, myNewLocation.Y - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm, myNewLocation.Y - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm, myNewLocation.Y) _
                                    })

                                End With
                                Add(myZoneArea)

                            ' B strip of length breadth minus D (both halves removed), positive
                            ' only when breadth exceeds D. Example: X 5000..15000.
                            Case "B"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm + hrBuildingDepth_mm / 2, myNewLocation.Y - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm + hrBuildingDepth_mm / 2, myNewLocation.Y) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' C covers everything from D/10 to the full height, taking the place
                            ' of the flat roof's separate C and D. Example: Y 0..29000 across the
                            ' breadth.
                            Case "C"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X, myNewLocation.Y - hrBuildingHeight_mm), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm, myNewLocation.Y - hrBuildingHeight_mm), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm, myNewLocation.Y - hrBuildingDepth_mm / 10)})

                                End With
                                Add(myZoneArea)
                        End Select
                    ' Exact matches only: 270 or 270.1 selects this layout, and a value between
                    ' them, such as 270.05, matches neither.
                    Case 270, 270.1

                        ' Example origin: (30000, 0). Pieces run toward +Y along the edge and
                        ' toward −X across it.
                        originPos = New PointF(frame.OverallOrigin_mm.X + hrBuildingHeight_mm, frame.OverallOrigin_mm.Y)
                        myNewLocation = originPos
                        Select Case breCpControl.ZoneString
                            ' AL is the corner at the lower-Y end of the edge. Example: X
                            ' 29000..30000, Y 0..2500.
                            Case "AL"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y + hrBuildingDepth_mm / 4), _
                                    New PointF(myNewLocation.X, myNewLocation.Y + hrBuildingDepth_mm / 4)})

                                End With

                                Add(myZoneArea)

                            ' AU is the corner at the higher-Y end. Example: X 29000..30000, Y
                            ' 17500..20000. The 90-degree branch keeps the same rule: AU is always
                            ' the higher-Y corner.
                            Case "AU"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(New PointF() { _
                                        New PointF(myNewLocation.X, myNewLocation.Y + hrBuildingBreadth_mm - (hrBuildingDepth_mm / 4)), _
                                        New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y + hrBuildingBreadth_mm - (hrBuildingDepth_mm / 4)), _
                                        New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y + hrBuildingBreadth_mm), _
                                        New PointF(myNewLocation.X, myNewLocation.Y + hrBuildingBreadth_mm)})
                                End With

                                Add(myZoneArea)
                            ' Example: X 29000..30000, Y 2500..17500.
                            Case "B"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(New PointF() { _
                                        New PointF(myNewLocation.X, myNewLocation.Y + hrBuildingDepth_mm / 4), _
                                        New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y + hrBuildingDepth_mm / 4), _
                                        New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y + hrBuildingBreadth_mm - hrBuildingDepth_mm / 4), _
                                        New PointF(myNewLocation.X, myNewLocation.Y + hrBuildingBreadth_mm - hrBuildingDepth_mm / 4)})
                                End With

                                Add(myZoneArea)
                            ' Unlike mono at 0 and 180, this angle splits the remainder into C
                            ' (D/10..D/2) and D (D/2..height). Example: C covers X 25000..29000.
                            Case "C"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(New PointF() { _
                                        New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y), _
                                        New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y), _
                                        New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y + hrBuildingBreadth_mm), _
                                        New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y + hrBuildingBreadth_mm)})
                                End With

                                Add(myZoneArea)

                            ' Example: X 0..25000 over the full breadth.
                            Case "D"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(New PointF() { _
                                        New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y), _
                                        New PointF(myNewLocation.X - hrBuildingHeight_mm, myNewLocation.Y), _
                                        New PointF(myNewLocation.X - hrBuildingHeight_mm, myNewLocation.Y + hrBuildingBreadth_mm), _
                                        New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y + hrBuildingBreadth_mm)})
                                End With

                                Add(myZoneArea)

                        End Select

                    Case 0
                        ' Example origin: (0, 0), with pieces toward +X and +Y.
                        originPos = New PointF(frame.OverallOrigin_mm.X, frame.OverallOrigin_mm.Y)
                        myNewLocation = originPos
                        Select Case breCpControl.ZoneString
                            ' Example: corners at X 0..5000 and X 15000..20000, both at Y 0..1000.
                            Case "A"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(New PointF() { _
                                        New PointF(myNewLocation.X, myNewLocation.Y), _
                                        New PointF(myNewLocation.X, myNewLocation.Y + hrBuildingDepth_mm / 10), _
                                        New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y + hrBuildingDepth_mm / 10), _
                                        New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y)})

                                End With
                                Add(myZoneArea)

                                ' Far corner from breadth minus D/2 to the breadth.
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(New PointF() { _
                                        New PointF(myNewLocation.X + hrBuildingBreadth_mm - hrBuildingDepth_mm / 2, myNewLocation.Y), _
                                        New PointF(myNewLocation.X + hrBuildingBreadth_mm - hrBuildingDepth_mm / 2, myNewLocation.Y + hrBuildingDepth_mm / 10), _
                                        New PointF(myNewLocation.X + hrBuildingBreadth_mm, myNewLocation.Y + hrBuildingDepth_mm / 10), _
                                        New PointF(myNewLocation.X + hrBuildingBreadth_mm, myNewLocation.Y)})
                                End With

                                Add(myZoneArea)
                            Case "B"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(New PointF() { _
                                        New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y), _
                                        New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y + hrBuildingDepth_mm / 10), _
                                        New PointF(myNewLocation.X + hrBuildingBreadth_mm - hrBuildingDepth_mm / 2, myNewLocation.Y + hrBuildingDepth_mm / 10), _
                                        New PointF(myNewLocation.X + hrBuildingBreadth_mm - hrBuildingDepth_mm / 2, myNewLocation.Y)})
                                End With

                                Add(myZoneArea)
                            ' C runs from D/10 to the full height. Example: Y 1000..30000.
                            Case "C"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(New PointF() { _
                                        New PointF(myNewLocation.X, myNewLocation.Y + hrBuildingDepth_mm / 10), _
                                        New PointF(myNewLocation.X, myNewLocation.Y + hrBuildingHeight_mm), _
                                        New PointF(myNewLocation.X + hrBuildingBreadth_mm, myNewLocation.Y + hrBuildingHeight_mm), _
                                        New PointF(myNewLocation.X + hrBuildingBreadth_mm, myNewLocation.Y + hrBuildingDepth_mm / 10)})

                                End With
                                Add(myZoneArea)
                        End Select
                    ' Exact matches only: 89.9 or 90.
                    Case 89.9, 90
                        ' Example origin: (0, 20000). The edge runs toward −Y, so the origin
                        ' corner is the higher-Y one, which is why it is labelled AU here.
                        originPos = New PointF(frame.OverallOrigin_mm.X, frame.OverallOrigin_mm.Y + hrBuildingBreadth_mm)
                        myNewLocation = originPos
                        Select Case breCpControl.ZoneString
                            ' Example: X 0..1000, Y 17500..20000.
                            Case "AU"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y - hrBuildingDepth_mm / 4), _
                                    New PointF(myNewLocation.X, myNewLocation.Y - hrBuildingDepth_mm / 4) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' Lower-Y corner, ending at breadth below the origin. Example: X
                            ' 0..1000, Y 0..2500.
                            Case "AL"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y - hrBuildingBreadth_mm + hrBuildingDepth_mm / 4), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y - hrBuildingBreadth_mm + hrBuildingDepth_mm / 4), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y - hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X, myNewLocation.Y - hrBuildingBreadth_mm) _
                                    })

                                End With
                                Add(myZoneArea)

                            ' Example: X 0..1000, Y 2500..17500.
                            Case "B"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y - hrBuildingDepth_mm / 4), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y - hrBuildingDepth_mm / 4), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y - hrBuildingBreadth_mm + hrBuildingDepth_mm / 4), _
                                    New PointF(myNewLocation.X, myNewLocation.Y - hrBuildingBreadth_mm + hrBuildingDepth_mm / 4) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' Example: X 1000..5000 over Y 0..20000.
                            Case "C"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y - hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y - hrBuildingBreadth_mm) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' Example: X 5000..30000 over Y 0..20000.
                            Case "D"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y), _
                                    New PointF(myNewLocation.X + hrBuildingHeight_mm, myNewLocation.Y), _
                                    New PointF(myNewLocation.X + hrBuildingHeight_mm, myNewLocation.Y - hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y - hrBuildingBreadth_mm)})
                                End With
                                Add(myZoneArea)

                        End Select
                End Select
            ' Duo-pitched roof: the flat-style bands are repeated from a second line set by a
            ' frame face length. Face1Length_mm is always measured from the higher-Y side of the
            ' plan and Face3Length_mm from the lower-Y side. At 90 and 270, each zone gets one
            ' piece per face. The examples take Face1Length_mm = 6000 and Face3Length_mm = 8000.
            Case BreApps.BreCpBuildingTypes.DuoPitchedRoof
                Select Case breCpControl.Theta
                    Case 180
                        ' Example origin: (20000, 30000). Only Face1 is used at this angle,
                        ' because the bands run down from the higher-Y side.
                        originPos = New PointF(frame.OverallOrigin_mm.X + hrBuildingBreadth_mm, frame.OverallOrigin_mm.Y + hrBuildingHeight_mm)
                        myNewLocation = originPos
                        Select Case breCpControl.ZoneString
                            ' Same as the mono corners: D/2 long and D/10 deep at both ends.
                            ' Example: X 15000..20000 and X 0..5000 at Y 29000..30000.
                            Case "A"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y), _
                                    New PointF(myNewLocation.X, myNewLocation.Y - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y) _
                                    })

                                End With
                                Add(myZoneArea)

                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm + hrBuildingDepth_mm / 2, myNewLocation.Y), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm + hrBuildingDepth_mm / 2, myNewLocation.Y - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm, myNewLocation.Y - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm, myNewLocation.Y) _
                                    })

                                End With
                                Add(myZoneArea)

                            ' Example: X 5000..15000, Y 29000..30000.
                            Case "B"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm + hrBuildingDepth_mm / 2, myNewLocation.Y - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm + hrBuildingDepth_mm / 2, myNewLocation.Y) _
                                    })

                                End With
                                Add(myZoneArea)
                            Case "C"
                                ' C runs from D/10 to the Face1 line. It has positive depth only
                                ' when the face length exceeds D/10. Example: Y 24000..29000.
                                FD = frame.Face1Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y - (hrBuildingDepth_mm / 10)), _
                                    New PointF(myNewLocation.X, myNewLocation.Y - (FD)), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm, myNewLocation.Y - (FD)), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm, myNewLocation.Y - (hrBuildingDepth_mm / 10)) _
                                    })

                                End With
                                Add(myZoneArea)
                            Case "E"
                                ' E repeats the A corners, but starting at the Face1 line instead
                                ' of the outer edge. Example: Y 23000..24000, at X 15000..20000
                                ' and X 0..5000.
                                FD = frame.Face1Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y - (FD)), _
                                    New PointF(myNewLocation.X, myNewLocation.Y - (FD) - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y - (FD) - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y - (FD)) _
                                    })

                                End With
                                Add(myZoneArea)
                                ' Far E corner at the same band.
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm + hrBuildingDepth_mm / 2, myNewLocation.Y - (FD)), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm + hrBuildingDepth_mm / 2, myNewLocation.Y - (FD) - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm, myNewLocation.Y - (FD) - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm, myNewLocation.Y - (FD)) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' F repeats B at the Face1 line. Example: X 5000..15000, Y
                            ' 23000..24000.
                            Case "F"
                                FD = frame.Face1Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y - (FD)), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y - (FD) - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm + hrBuildingDepth_mm / 2, myNewLocation.Y - (FD) - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm + hrBuildingDepth_mm / 2, myNewLocation.Y - (FD)) _
                                    })

                                End With
                                Add(myZoneArea)
                            Case "G"
                                ' G covers from the Face1 line plus D/10 out to the full height.
                                ' Example: Y 0..23000 across the breadth.
                                FD = frame.Face1Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y - (FD) - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X, myNewLocation.Y - hrBuildingHeight_mm), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm, myNewLocation.Y - hrBuildingHeight_mm), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm, myNewLocation.Y - (FD) - hrBuildingDepth_mm / 10) _
                                    })

                                End With
                                Add(myZoneArea)

                        End Select
                    Case 270
                        ' Example origin: (30000, 0). The edge runs along +Y. The lower-Y end uses
                        ' Face3 and the higher-Y end uses Face1, so each zone below has one piece
                        ' per face.
                        originPos = New PointF(frame.OverallOrigin_mm.X + hrBuildingHeight_mm, frame.OverallOrigin_mm.Y)
                        myNewLocation = originPos
                        Select Case breCpControl.ZoneString
                            Case "A"
                                ' FD is Face3 for the lower-Y piece. Example: A covers X
                                ' 29000..30000, Y 0..4000, which is half of 8000.
                                FD = frame.Face3Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea
                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y + FD / 2), _
                                    New PointF(myNewLocation.X, myNewLocation.Y + FD / 2) _
                                    })

                                End With
                                Add(myZoneArea)

                                ' FD switches to Face1 before the higher-Y piece. Example: Y
                                ' 17000..20000, which is 20000 minus half of 6000. If these two
                                ' assignments were moved, the wrong face would size a piece.
                                FD = frame.Face1Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y + hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y + hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y + hrBuildingBreadth_mm - FD / 2), _
                                    New PointF(myNewLocation.X, myNewLocation.Y + hrBuildingBreadth_mm - FD / 2) _
                                    })

                                End With

                                Add(myZoneArea)
                            ' B covers the second half of each face length. Example: Y 4000..8000,
                            ' then Y 14000..17000.
                            Case "B"
                                FD = frame.Face3Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y + FD / 2), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y + FD / 2), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y + FD), _
                                    New PointF(myNewLocation.X, myNewLocation.Y + FD) _
                                    })

                                End With
                                Add(myZoneArea)
                                FD = frame.Face1Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y + hrBuildingBreadth_mm - FD / 2), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y + hrBuildingBreadth_mm - FD / 2), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y + hrBuildingBreadth_mm - FD), _
                                    New PointF(myNewLocation.X, myNewLocation.Y + hrBuildingBreadth_mm - FD) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' C runs from D/10 to D/2 across the plan, over each full face length.
                            ' Example: X 25000..29000 over Y 0..8000 and over Y 14000..20000.
                            Case "C"
                                FD = frame.Face3Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea
                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y + FD), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y + FD) _
                                    })

                                End With
                                Add(myZoneArea)
                                FD = frame.Face1Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y + hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y + hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y + hrBuildingBreadth_mm - FD), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y + hrBuildingBreadth_mm - FD) _
                                    })

                                End With

                                Add(myZoneArea)
                            ' D runs from D/2 to the full height over the same face lengths.
                            ' Example: X 0..25000. The stretch between the two face lengths, Y
                            ' 8000..14000 here, gets no piece from any label.
                            Case "D"
                                FD = frame.Face3Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y), _
                                    New PointF(myNewLocation.X - hrBuildingHeight_mm, myNewLocation.Y), _
                                    New PointF(myNewLocation.X - hrBuildingHeight_mm, myNewLocation.Y + FD), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y + FD) _
                                    })

                                End With
                                Add(myZoneArea)
                                FD = frame.Face1Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y + hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X - hrBuildingHeight_mm, myNewLocation.Y + hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X - hrBuildingHeight_mm, myNewLocation.Y + hrBuildingBreadth_mm - FD), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y + hrBuildingBreadth_mm - FD) _
                                    })

                                End With
                                Add(myZoneArea)

                        End Select
                    Case 0
                        ' Example origin: (0, 0). Only Face3 is used, because the bands run up
                        ' from the lower-Y side.
                        originPos = New PointF(frame.OverallOrigin_mm.X, frame.OverallOrigin_mm.Y)
                        myNewLocation = originPos
                        Select Case breCpControl.ZoneString

                            ' Example: corners at X 0..5000 and X 15000..20000, Y 0..1000.
                            Case "A"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y), _
                                    New PointF(myNewLocation.X, myNewLocation.Y + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y) _
                                    })

                                End With
                                Add(myZoneArea)

                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm - hrBuildingDepth_mm / 2, myNewLocation.Y), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm - hrBuildingDepth_mm / 2, myNewLocation.Y + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm, myNewLocation.Y + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm, myNewLocation.Y) _
                                    })

                                End With
                                Add(myZoneArea)

                            Case "B"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm - hrBuildingDepth_mm / 2, myNewLocation.Y + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm - hrBuildingDepth_mm / 2, myNewLocation.Y) _
                                    })

                                End With
                                Add(myZoneArea)

                            ' Example: C covers Y 1000..8000, up to the Face3 line.
                            Case "C"
                                FD = frame.Face3Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X, myNewLocation.Y + FD), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm, myNewLocation.Y + FD), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm, myNewLocation.Y + hrBuildingDepth_mm / 10) _
                                    })

                                End With
                                Add(myZoneArea)

                            ' E corners start at the Face3 line. Example: Y 8000..9000, at both
                            ' ends of the breadth.
                            Case "E"
                                FD = frame.Face3Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y + FD), _
                                    New PointF(myNewLocation.X, myNewLocation.Y + FD + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y + FD + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y + FD) _
                                    })

                                End With
                                Add(myZoneArea)
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm - hrBuildingDepth_mm / 2, myNewLocation.Y + FD), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm - hrBuildingDepth_mm / 2, myNewLocation.Y + FD + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm, myNewLocation.Y + FD + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm, myNewLocation.Y + FD) _
                                    })

                                End With
                                Add(myZoneArea)

                            ' Example: X 5000..15000, Y 8000..9000.
                            Case "F"
                                FD = frame.Face3Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y + FD), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y + FD + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm - hrBuildingDepth_mm / 2, myNewLocation.Y + FD + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm - hrBuildingDepth_mm / 2, myNewLocation.Y + FD) _
                                    })

                                End With
                                Add(myZoneArea)

                            ' Example: G covers Y 9000..30000 across the breadth.
                            Case "G"
                                FD = frame.Face3Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y + FD + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X, myNewLocation.Y + hrBuildingHeight_mm), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm, myNewLocation.Y + hrBuildingHeight_mm), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm, myNewLocation.Y + FD + hrBuildingDepth_mm / 10) _
                                    })

                                End With
                                Add(myZoneArea)

                        End Select
                    Case 90
                        ' Example origin: (0, 20000). The edge runs toward −Y. The origin end is
                        ' the higher-Y side, so Face1 sizes the first piece of each zone and Face3
                        ' the second.
                        originPos = New PointF(frame.OverallOrigin_mm.X, frame.OverallOrigin_mm.Y + hrBuildingBreadth_mm)
                        myNewLocation = originPos

                        Select Case breCpControl.ZoneString
                            ' Example: the Face1 piece covers X 0..1000, Y 17000..20000; the Face3
                            ' piece covers Y 0..4000.
                            Case "A"
                                FD = frame.Face1Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y - FD / 2), _
                                    New PointF(myNewLocation.X, myNewLocation.Y - FD / 2) _
                                    })
                                End With
                                Add(myZoneArea)
                                FD = frame.Face3Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y - hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y - hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y - hrBuildingBreadth_mm + FD / 2), _
                                    New PointF(myNewLocation.X, myNewLocation.Y - hrBuildingBreadth_mm + FD / 2) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' Second halves of each face. Example: Y 14000..17000 with Face1, then
                            ' Y 4000..8000 with Face3.
                            Case "B"
                                FD = frame.Face1Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { New PointF(myNewLocation.X, myNewLocation.Y - FD / 2), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y - FD / 2), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y - FD), _
                                    New PointF(myNewLocation.X, myNewLocation.Y - FD) _
                                    })

                                End With

                                Add(myZoneArea)
                                FD = frame.Face3Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y - hrBuildingBreadth_mm + FD / 2), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y - hrBuildingBreadth_mm + FD / 2), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y - hrBuildingBreadth_mm + FD), _
                                    New PointF(myNewLocation.X, myNewLocation.Y - hrBuildingBreadth_mm + FD) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' Example: X 1000..5000 over Y 14000..20000 and over Y 0..8000.
                            Case "C"

                                FD = frame.Face1Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y - FD), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y - FD) _
                                    })
                                End With
                                Add(myZoneArea)

                                FD = frame.Face3Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y - hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y - hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y - hrBuildingBreadth_mm + FD), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y - hrBuildingBreadth_mm + FD) _
                                    })

                                End With
                                Add(myZoneArea)

                            ' Example: X 5000..30000 over the same two face spans.
                            Case "D"
                                FD = frame.Face1Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y), _
                                    New PointF(myNewLocation.X + hrBuildingHeight_mm, myNewLocation.Y), _
                                    New PointF(myNewLocation.X + hrBuildingHeight_mm, myNewLocation.Y - FD), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y - FD) _
                                    })
                                End With
                                Add(myZoneArea)

                                FD = frame.Face3Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y - hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X + hrBuildingHeight_mm, myNewLocation.Y - hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X + hrBuildingHeight_mm, myNewLocation.Y - hrBuildingBreadth_mm + FD), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y - hrBuildingBreadth_mm + FD) _
                                    })

                                End With

                                Add(myZoneArea)
                        End Select
                End Select
            ' Hipped roof: uses the same labels and polygons as the duo-pitched branch, but each
            ' Theta selects the duo layout of the opposite angle. Hipped 0 builds duo 180, 90
            ' builds duo 270, 180 builds duo 0, and 270 builds duo 90. The face-to-side rule
            ' therefore still holds: Face1 on the higher-Y side and Face3 on the lower-Y side.
            Case BreApps.BreCpBuildingTypes.HippedRoof
                Select Case breCpControl.Theta
                    Case 0

                        ' Maximum-X, maximum-Y corner, the same origin the duo branch uses at 180.
                        ' Example: (20000, 30000).
                        originPos = New PointF(frame.OverallOrigin_mm.X + hrBuildingBreadth_mm, frame.OverallOrigin_mm.Y + hrBuildingHeight_mm)
                        myNewLocation = originPos
                        ' HalfL_mm offsets the outer vertex of each A corner along the edge. At 0,
                        ' both A polygons are plain rectangles, identical to the duo A pieces.
                        Dim HalfL_mm, HalfD_mm As Single
                        HalfL_mm = 0
                        HalfD_mm = 0

                        Select Case breCpControl.ZoneString

                            Case "A"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    ' Second vertex is shifted by HalfL_mm. With it at 0, the
                                    ' piece is the rectangle X 15000..20000, Y 29000..30000 in the
                                    ' example.
                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y), _
                                    New PointF(myNewLocation.X - HalfL_mm, myNewLocation.Y - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y) _
                                    })

                                End With
                                Add(myZoneArea)
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    ' Third vertex is shifted inward by HalfL_mm from the far end.
                                    ' With it at 0, the piece is X 0..5000.
                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm + hrBuildingDepth_mm / 2, myNewLocation.Y), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm + hrBuildingDepth_mm / 2, myNewLocation.Y - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm + HalfL_mm, myNewLocation.Y - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm, myNewLocation.Y) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' Identical to duo B. Example: X 5000..15000, Y 29000..30000.
                            Case "B"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm + hrBuildingDepth_mm / 2, myNewLocation.Y - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm + hrBuildingDepth_mm / 2, myNewLocation.Y) _
                                    })
                                End With
                                Add(myZoneArea)
                            ' Face1 line, as in the duo branch at 180. Example: Y 24000..29000.
                            Case "C"
                                FD = frame.Face1Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X, myNewLocation.Y - FD), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm, myNewLocation.Y - FD), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm, myNewLocation.Y - hrBuildingDepth_mm / 10) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' Example: Y 23000..24000 at both ends.
                            Case "E"
                                FD = frame.Face1Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y - FD), _
                                    New PointF(myNewLocation.X, myNewLocation.Y - FD - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y - FD - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y - FD) _
                                    })

                                End With
                                Add(myZoneArea)
                                myZoneArea = New ZoneArea
                                With myZoneArea
                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm + hrBuildingDepth_mm / 2, myNewLocation.Y - FD), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm + hrBuildingDepth_mm / 2, myNewLocation.Y - FD - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm, myNewLocation.Y - FD - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm, myNewLocation.Y - FD) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' Example: X 5000..15000, Y 23000..24000.
                            Case "F"
                                FD = frame.Face1Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y - FD), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y - FD - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm + hrBuildingDepth_mm / 2, myNewLocation.Y - FD - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm + hrBuildingDepth_mm / 2, myNewLocation.Y - FD) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' Example: Y 0..23000.
                            Case "G"
                                FD = frame.Face1Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { New PointF(myNewLocation.X, myNewLocation.Y - FD - hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X, myNewLocation.Y - hrBuildingHeight_mm), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm, myNewLocation.Y - hrBuildingHeight_mm), _
                                    New PointF(myNewLocation.X - hrBuildingBreadth_mm, myNewLocation.Y - FD - hrBuildingDepth_mm / 10) _
                                    })

                                End With
                                Add(myZoneArea)

                        End Select
                    Case 90
                        ' Same origin as duo at 270. Example: (30000, 0), with Face3 at the
                        ' lower-Y end and Face1 at the higher-Y end.
                        originPos = New PointF(frame.OverallOrigin_mm.X + hrBuildingHeight_mm, frame.OverallOrigin_mm.Y)
                        myNewLocation = originPos
                        Select Case breCpControl.ZoneString
                            ' Example: Y 0..4000 using Face3, then Y 17000..20000 using Face1.
                            Case "A"
                                FD = frame.Face3Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y + FD / 2), _
                                    New PointF(myNewLocation.X, myNewLocation.Y + FD / 2) _
                                    })

                                End With
                                Add(myZoneArea)
                                FD = frame.Face1Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y + hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y + hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y + hrBuildingBreadth_mm - FD / 2), _
                                    New PointF(myNewLocation.X, myNewLocation.Y + hrBuildingBreadth_mm - FD / 2) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' Example: Y 4000..8000, then Y 14000..17000.
                            Case "B"
                                FD = frame.Face3Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y + FD / 2), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y + FD / 2), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y + FD), _
                                    New PointF(myNewLocation.X, myNewLocation.Y + FD) _
                                    })

                                End With
                                Add(myZoneArea)
                                FD = frame.Face1Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y + hrBuildingBreadth_mm - FD / 2), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y + hrBuildingBreadth_mm - FD / 2), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y + hrBuildingBreadth_mm - FD), _
                                    New PointF(myNewLocation.X, myNewLocation.Y + hrBuildingBreadth_mm - FD) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' Example: X 25000..29000 over Y 0..8000 and over Y 14000..20000.
                            Case "C"
                                FD = frame.Face3Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y + FD), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y + FD) _
                                    })

                                End With
                                Add(myZoneArea)
                                FD = frame.Face1Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y + hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y + hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y + hrBuildingBreadth_mm - FD), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 10, myNewLocation.Y + hrBuildingBreadth_mm - FD) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' Example: X 0..25000 over the same spans.
                            Case "D"
                                FD = frame.Face3Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y), _
                                    New PointF(myNewLocation.X - hrBuildingHeight_mm, myNewLocation.Y), _
                                    New PointF(myNewLocation.X - hrBuildingHeight_mm, myNewLocation.Y + FD), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y + FD) _
                                    })

                                End With
                                Add(myZoneArea)
                                FD = frame.Face1Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y + hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X - hrBuildingHeight_mm, myNewLocation.Y + hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X - hrBuildingHeight_mm, myNewLocation.Y + hrBuildingBreadth_mm - FD), _
                                    New PointF(myNewLocation.X - hrBuildingDepth_mm / 2, myNewLocation.Y + hrBuildingBreadth_mm - FD) _
                                    })

                                End With
                                Add(myZoneArea)
                        End Select
                    Case 180
                        ' Same origin as duo at 0. Example: (0, 0), using Face3 only.
                        originPos = New PointF(frame.OverallOrigin_mm.X, frame.OverallOrigin_mm.Y)
                        myNewLocation = originPos
                        Select Case breCpControl.ZoneString
                            ' Example: corners X 0..5000 and X 15000..20000, Y 0..1000.
                            Case "A"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y), _
                                    New PointF(myNewLocation.X, myNewLocation.Y + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y) _
                                    })

                                End With
                                Add(myZoneArea)

                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm - hrBuildingDepth_mm / 2, myNewLocation.Y), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm - hrBuildingDepth_mm / 2, myNewLocation.Y + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm, myNewLocation.Y + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm, myNewLocation.Y) _
                                    })

                                End With
                                Add(myZoneArea)
                            Case "B"
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm - hrBuildingDepth_mm / 2, myNewLocation.Y + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm - hrBuildingDepth_mm / 2, myNewLocation.Y) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' Example: Y 1000..8000.
                            Case "C"
                                FD = frame.Face3Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X, myNewLocation.Y + FD), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm, myNewLocation.Y + FD), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm, myNewLocation.Y + hrBuildingDepth_mm / 10) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' Example: E corners at Y 8000..9000.
                            Case "E"
                                FD = frame.Face3Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y + FD), _
                                    New PointF(myNewLocation.X, myNewLocation.Y + FD + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y + FD + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y + FD) _
                                    })

                                End With
                                Add(myZoneArea)
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm - hrBuildingDepth_mm / 2, myNewLocation.Y + FD), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm - hrBuildingDepth_mm / 2, myNewLocation.Y + FD + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm, myNewLocation.Y + FD + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm, myNewLocation.Y + FD) _
                                    })

                                End With
                                Add(myZoneArea)
                            Case "F"
                                FD = frame.Face3Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y + FD), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y + FD + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm - hrBuildingDepth_mm / 2, myNewLocation.Y + FD + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm - hrBuildingDepth_mm / 2, myNewLocation.Y + FD) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' Example: G covers Y 9000..30000.
                            Case "G"
                                FD = frame.Face3Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y + FD + hrBuildingDepth_mm / 10), _
                                    New PointF(myNewLocation.X, myNewLocation.Y + hrBuildingHeight_mm), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm, myNewLocation.Y + hrBuildingHeight_mm), _
                                    New PointF(myNewLocation.X + hrBuildingBreadth_mm, myNewLocation.Y + FD + hrBuildingDepth_mm / 10) _
                                    })

                                End With
                                Add(myZoneArea)
                        End Select
                    Case 270
                        ' Same origin as duo at 90. Example: (0, 20000), using Face1 for the first
                        ' piece and Face3 for the second.
                        originPos = New PointF(frame.OverallOrigin_mm.X, frame.OverallOrigin_mm.Y + hrBuildingBreadth_mm)
                        myNewLocation = originPos
                        Select Case breCpControl.ZoneString
                            ' Example: Y 17000..20000, then Y 0..4000.
                            Case "A"
                                FD = frame.Face1Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y - FD / 2), _
                                    New PointF(myNewLocation.X, myNewLocation.Y - FD / 2) _
                                    })

                                End With
                                Add(myZoneArea)
                                FD = frame.Face3Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y - hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y - hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y - hrBuildingBreadth_mm + FD / 2), _
                                    New PointF(myNewLocation.X, myNewLocation.Y - hrBuildingBreadth_mm + FD / 2) _
                                    })
                                End With
                                Add(myZoneArea)
                            ' Example: Y 14000..17000, then Y 4000..8000.
                            Case "B"
                                FD = frame.Face1Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y - FD / 2), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y - FD / 2), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y - FD), _
                                    New PointF(myNewLocation.X, myNewLocation.Y - FD) _
                                    })

                                End With
                                Add(myZoneArea)
                                FD = frame.Face3Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X, myNewLocation.Y - hrBuildingBreadth_mm + FD / 2), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y - hrBuildingBreadth_mm + FD / 2), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y - hrBuildingBreadth_mm + FD), _
                                    New PointF(myNewLocation.X, myNewLocation.Y - hrBuildingBreadth_mm + FD) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' Example: X 1000..5000 over Y 14000..20000 and Y 0..8000.
                            Case "C"
                                FD = frame.Face1Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y - FD), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y - FD) _
                                    })

                                End With
                                Add(myZoneArea)
                                FD = frame.Face3Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y - hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y - hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y - hrBuildingBreadth_mm + FD), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 10, myNewLocation.Y - hrBuildingBreadth_mm + FD) _
                                    })

                                End With
                                Add(myZoneArea)
                            ' Example: X 5000..30000 over the same spans.
                            Case "D"
                                FD = frame.Face1Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y), _
                                    New PointF(myNewLocation.X + hrBuildingHeight_mm, myNewLocation.Y), _
                                    New PointF(myNewLocation.X + hrBuildingHeight_mm, myNewLocation.Y - FD), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y - FD) _
                                    })

                                End With
                                Add(myZoneArea)
                                FD = frame.Face3Length_mm
                                myZoneArea = New ZoneArea
                                With myZoneArea

                                    .PlanPolygon = New Drawing.Polygon2DF(
                                    New PointF() { _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y - hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X + hrBuildingHeight_mm, myNewLocation.Y - hrBuildingBreadth_mm), _
                                    New PointF(myNewLocation.X + hrBuildingHeight_mm, myNewLocation.Y - hrBuildingBreadth_mm + FD), _
                                    New PointF(myNewLocation.X + hrBuildingDepth_mm / 2, myNewLocation.Y - hrBuildingBreadth_mm + FD) _
                                    })

                                End With
                                Add(myZoneArea)
                        End Select
                End Select

        End Select
    End Sub


    ''' <summary>
    ''' Typed default indexer, so callers can write zones(i) and get a ZoneArea. An index outside
    ''' 0..Count-1 raises ArgumentOutOfRangeException from the underlying list.
    ''' </summary>
    Public Default ReadOnly Property Item(ByVal index As Integer) As ZoneArea
        Get
            ' Elements placed through the IList interface that CollectionBase implements skip Add.
            ' They get no Parent, and any element that is not a ZoneArea makes this cast throw
            ' InvalidCastException.
            Return DirectCast(List(index), ZoneArea)
        End Get

    End Property
    ''' <summary>
    ''' Returns the index at which the zone was stored, which is the Count before the call. Passing
    ''' Nothing throws NullReferenceException on the next line, before the list changes.
    ''' </summary>
    Public Function Add(ByVal value As ZoneArea) As Integer
        ' The zone's Parent becomes this collection, not the owner held in _parent. Code starting
        ' from a zone reaches that owner in two steps: zone.Parent, then that collection's Parent.
        value.Parent = Me
        ' tell the zone area about its parent.    
        Return List.Add(value)
    End Function

End Class
