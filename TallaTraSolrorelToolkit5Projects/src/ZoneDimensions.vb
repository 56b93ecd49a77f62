' Computes and holds the plan size of one roof pressure zone for a building. The detailed
' constructor reads the scale length, breadth, depth, roof type, wind angle and zone letter from a
' control object. It derives the X and Y extents for that case, marks the result valid only when
' both are positive, and then builds the matching ZoneAreas from the same inputs. DimensionString
' turns the stored extents into display text.
Imports System.Xml.Serialization

Public Class ZoneDimensions

#Region " Properties "

    ''' <summary>
    ''' Set only through the constructors or the property; no calculation in this class reads it.
    ''' </summary>
    Private _parent As Object = Nothing
    ''' <summary>
    ''' Kept out of XML serialization, so a serialized zone carries its dimensions and flags but not
    ''' its owner.
    ''' </summary>
    <XmlIgnore()> _
    Public Property Parent() As Object
        Get
            Return _parent
        End Get
        Set(ByVal value As Object)
            _parent = value
        End Set
    End Property

    ''' <summary>
    ''' Extent along the building breadth. It stays 0 when no case in the detailed constructor
    ''' matches, which later makes Valid False.
    ''' </summary>
    Private _dimensionX As Double = 0
    Public Property DimensionX() As Double
        Get
            Return _dimensionX
        End Get
        Set(ByVal value As Double)
            _dimensionX = value
        End Set
    End Property

    ''' <summary>
    ''' Extent across the breadth. A value of 0 also tells DimensionString to show X alone.
    ''' </summary>
    Private _dimensionY As Double = 0
    Public Property DimensionY() As Double
        Get
            Return _dimensionY
        End Get
        Set(ByVal value As Double)
            _dimensionY = value
        End Set
    End Property

    ''' <summary>
    ''' When True, DimensionString returns an empty string whatever the stored extents are.
    ''' </summary>
    Private _displayAsBlank As Boolean = False
    Public Property DisplayAsBlank() As Boolean
        Get
            Return _displayAsBlank
        End Get
        Set(ByVal value As Boolean)
            _displayAsBlank = value
        End Set
    End Property

    ''' <summary>
    ''' Set by the detailed constructor from the sign of both extents; the other constructors leave
    ''' it False.
    ''' </summary>
    Private _valid As Boolean = False
    Public Property Valid() As Boolean
        Get
            Return _valid
        End Get
        Set(ByVal value As Boolean)
            _valid = value
        End Set
    End Property

    Private _zoneAreas As ZoneAreas
    Public Property ZoneAreas() As ZoneAreas
        Get
            Return _zoneAreas
        End Get
        Set(ByVal value As ZoneAreas)
            _zoneAreas = value
        End Set
    End Property

    ''' <summary>
    ''' Blank takes priority over the Y check. For example, X = 5 and Y = 2 give "5.000 m, 2.000 m",
    ''' while X = 5 and Y = 0 give "5.000 m".
    ''' </summary>
    Public ReadOnly Property DimensionString() As String
        Get
            If _displayAsBlank = True Then Return ""
            If _dimensionY = 0 Then Return Format(_dimensionX, "0.000") & " m"
            Return Format(_dimensionX, "0.000") & " m, " & Format(_dimensionY, "0.000") & " m"
        End Get
    End Property

#End Region

#Region " Constructors "

    ''' <summary>
    ''' A public parameterless constructor is what XmlSerializer needs to rebuild the object.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal parent As Object)
        Me.New()
        Me.Parent = parent
    End Sub

    ''' <summary>
    ''' breCpControl is typed Object, so its members are resolved by late binding at run time. If a
    ''' member is missing, the call fails when this constructor runs, not at compile time.
    ''' </summary>
    Public Sub New(ByVal parent As Object, ByVal breCpControl As Object, ByVal frame As BuildingDimensionsFrame, ByVal buildingDimensions As BuildingDimensions)
        Me.New(parent)

        Dim scaleB As Single
        Dim depth As Single
        Dim breadth As Single
        ' These values are read into Single locals. Every formula below is built only from these
        ' three values plus the type, angle and zone selectors.
        scaleB = breCpControl.Scale_b
        breadth = breCpControl.Breadth
        depth = breCpControl.Depth
        ' The cases are chosen by roof type, then by wind angle, then by zone string. If any level
        ' has no match, both extents stay 0.
        Select Case breCpControl.TypeIndex
            Case BreApps.BreCpBuildingTypes.FlatRoof
                ' The 0/180, 90 and 270 branches use the same flat-roof formulas, so a change to
                ' one must be copied to the others.
                Select Case breCpControl.Theta
                    Case 0, 180
                        Select Case breCpControl.ZoneString
                            Case "A"
                                ' With scaleB = 20, zone A is 5 by 2.
                                _dimensionX = scaleB / 4
                                _dimensionY = scaleB / 10
                            Case "B"
                                ' The middle strip is the breadth minus the two corner A widths.
                                ' With breadth = 30 and scaleB = 20, this is 30 - 10 = 20. If
                                ' breadth is below scaleB / 2, it turns negative and Valid ends
                                ' False.
                                _dimensionX = breadth - (scaleB / 4 * 2)
                                _dimensionY = scaleB / 10
                            Case "C"
                                _dimensionX = breadth
                                ' The band between the edge strip and the scaleB/2 line. With
                                ' scaleB = 20, that is 10 - 2 = 8.
                                _dimensionY = (scaleB / 2 - (scaleB / 10))
                            Case "D"
                                _dimensionX = breadth
                                ' The rest of the depth. With depth = 15 and scaleB = 20, that is
                                ' 5.
                                _dimensionY = depth - scaleB / 2
                        End Select
                    Case 90
                        Select Case breCpControl.ZoneString
                            Case "A"
                                _dimensionX = scaleB / 4
                                _dimensionY = scaleB / 10
                            Case "B"
                                _dimensionX = breadth - (scaleB / 4 * 2)
                                _dimensionY = scaleB / 10
                            Case "C"
                                _dimensionX = breadth
                                _dimensionY = (scaleB / 2 - (scaleB / 10))
                            Case "D"
                                _dimensionX = breadth
                                _dimensionY = depth - scaleB / 2
                        End Select
                    Case 270
                        Select Case breCpControl.ZoneString
                            Case "A"
                                _dimensionX = scaleB / 4
                                _dimensionY = scaleB / 10
                            Case "B"
                                _dimensionX = breadth - (scaleB / 4 * 2)
                                _dimensionY = scaleB / 10
                            Case "C"
                                _dimensionX = breadth
                                _dimensionY = (scaleB / 2 - (scaleB / 10))
                            Case "D"
                                _dimensionX = breadth
                                _dimensionY = depth - scaleB / 2
                        End Select
                End Select

            ' At 0/180 the corner zones are scaleB/2 wide, not scaleB/4 as on flat roofs, and no
            ' zone D exists.
            Case BreApps.BreCpBuildingTypes.MonoPitchedRoof
                Select Case breCpControl.Theta
                    Case 0, 180
                        Select Case breCpControl.ZoneString
                            Case "A"
                                _dimensionX = scaleB / 2
                                _dimensionY = scaleB / 10
                            Case "B"
                                ' With breadth = 30 and scaleB = 20, this is 30 - 20 = 10.
                                _dimensionX = breadth - (scaleB / 2 * 2)
                                _dimensionY = scaleB / 10
                            Case "C"
                                _dimensionX = breadth
                                ' With depth = 15 and scaleB = 20, this is 15 - 2 = 13.
                                _dimensionY = depth - scaleB / 10
                        End Select
                    ' The Theta value must equal one of these literals exactly. An angle such as
                    ' 89.95 matches none of the cases and leaves both extents 0.
                    Case 89.9, 90
                        Select Case breCpControl.ZoneString
                            ' AU and AL get identical sizes here; the zone string only selects the
                            ' case.
                            Case "AU"
                                _dimensionX = scaleB / 4
                                _dimensionY = scaleB / 10
                            Case "AL"
                                _dimensionX = scaleB / 4
                                _dimensionY = scaleB / 10
                            Case "B"
                                _dimensionX = breadth - (scaleB / 4 * 2)
                                _dimensionY = scaleB / 10
                            Case "C"
                                _dimensionX = breadth
                                _dimensionY = (scaleB / 2 - (scaleB / 10))
                            Case "D"
                                _dimensionX = breadth
                                _dimensionY = depth - scaleB / 2
                        End Select
                    Case 270, 270.1
                        Select Case breCpControl.ZoneString
                            Case "AU"
                                _dimensionX = scaleB / 4
                                _dimensionY = scaleB / 10
                            Case "AL"
                                _dimensionX = scaleB / 4
                                _dimensionY = scaleB / 10
                            Case "B"
                                _dimensionX = breadth - (scaleB / 4 * 2)
                                _dimensionY = scaleB / 10
                            Case "C"
                                _dimensionX = breadth
                                _dimensionY = (scaleB / 2 - (scaleB / 10))
                            Case "D"
                                _dimensionX = breadth
                                _dimensionY = depth - scaleB / 2
                        End Select
                End Select
            ' At 0/180, zones E, F and G repeat A, B and C, so the two roof faces get equal sizes.
            Case BreApps.BreCpBuildingTypes.DuoPitchedRoof
                Select Case breCpControl.Theta
                    Case 0, 180
                        Select Case breCpControl.ZoneString
                            Case "A"
                                _dimensionX = scaleB / 2
                                _dimensionY = scaleB / 10
                            Case "B"
                                _dimensionX = breadth - (scaleB / 2 * 2)
                                _dimensionY = scaleB / 10
                            Case "C"
                                _dimensionX = breadth
                                ' The depth minus both edge strips, shared between two faces. With
                                ' depth = 15 and scaleB = 20, this is (15 - 4) / 2 = 5.5.
                                _dimensionY = (depth - (scaleB / 10 * 2)) / 2
                            Case "E"
                                _dimensionX = scaleB / 2
                                _dimensionY = scaleB / 10
                            Case "F"
                                _dimensionX = breadth - (scaleB / 2 * 2)
                                _dimensionY = scaleB / 10
                            Case "G"
                                _dimensionX = breadth
                                _dimensionY = (depth - (scaleB / 10 * 2)) / 2
                        End Select
                    ' At 90 and 270, the X extents come from fractions of the breadth, not from
                    ' scaleB. With breadth = 30, A and B are each 7.5 and C and D are each 15.
                    Case 90
                        Select Case breCpControl.ZoneString
                            Case "A"
                                _dimensionX = (breadth / 4)
                                _dimensionY = scaleB / 10
                            Case "B"
                                _dimensionX = (breadth / 4)
                                _dimensionY = scaleB / 10
                            Case "C"
                                _dimensionX = breadth / 2
                                _dimensionY = (scaleB / 2 - (scaleB / 10))
                            Case "D"
                                _dimensionX = breadth / 2
                                _dimensionY = depth - scaleB / 2
                        End Select
                    Case 270
                        Select Case breCpControl.ZoneString
                            Case "A"
                                _dimensionX = breadth / 4
                                _dimensionY = scaleB / 10
                            Case "B"
                                _dimensionX = breadth / 4
                                _dimensionY = scaleB / 10
                            Case "C"
                                _dimensionX = breadth / 2
                                _dimensionY = (scaleB / 2 - (scaleB / 10))
                            Case "D"
                                _dimensionX = breadth / 2
                                _dimensionY = depth - scaleB / 2
                        End Select
                End Select
            ' The hipped-roof result does not depend on angle or zone. With scaleB = 20, every
            ' zone gets 2 by 10.
            Case BreApps.BreCpBuildingTypes.HippedRoof
                _dimensionX = scaleB / 10
                _dimensionY = scaleB / 2
        End Select

        ' A zero extent (no case matched) or a negative one (building too small for the scale)
        ' marks the zone invalid.
        If _dimensionX > 0 And _dimensionY > 0 Then
            _valid = True
        Else
            _valid = False
        End If

        ' ZoneAreas is built after the extents and Valid are set. Any read of them through the
        ' passed instance sees the final values.
        Me._zoneAreas = New ZoneAreas(Me, breCpControl, frame, buildingDimensions)

    End Sub

#End Region

End Class
