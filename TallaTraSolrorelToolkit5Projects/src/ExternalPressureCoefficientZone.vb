''' <summary>
''' Stores one zone's geometry, its worst-case dynamic pressure q and size effect factor Ca, and a
''' pressure and a suction coefficient (Cpe), each kept as a calculated and an overridden value. The
''' override flag on the ExternalPressureCoefficients at the top of the tree decides which value of
''' each pair is read or written. The zone reaches that flag by climbing six Parent links: to its
''' zones, face, faces, frame and frames objects, then to the owner of the flag. Applied loads are q
''' times Ca times the selected coefficient, and ExternalAppliedLoads turns them into one display
''' string. The coefficient and load members work only once all those links are in place.
''' </summary>
Public Class ExternalPressureCoefficientZone
    ''' <summary>
    ''' Expected to be the owning ExternalPressureCoefficientZones, because the private lookups at
    ''' the end of the class cast it to that type.
    ''' </summary>
    Private _parent As Object = Nothing
    Private _zoneIndex As Integer

    Private _zoneString As String = ""
    ''' <summary>
    ''' Starts as Nothing, but the constructor replaces it with a new ZoneDimensions, which
    ''' ZoneDimensionsString relies on.
    ''' </summary>
    Private _zoneDimensions As ZoneDimensions = Nothing

    Private _theta_degrees As Single = 0.0
    Private _dim_L As Single = 0.0
    Private _dim_W As Single = 0.0
    Private _dim_H As Single = 0.0
    Private _dim_gap As Single = 0.0
    Private _roof_Pitch As Single = 0.0

    ''' <summary>
    ''' q and Ca are the first two factors of both applied loads; while either stays at zero, both
    ''' loads are zero.
    ''' </summary>
    Private _worstCase_DynamicPressure_q As Double = 0.0
    Private _worstCase_SizeEffectFactor_Ca As Double = 0.0

    ''' <summary>
    ''' Each coefficient has a calculated slot and an overridden slot, and both are serialized. The
    ''' unmarked Cpe properties below pick one of them by the override flag, so the two slots never
    ''' overwrite each other.
    ''' </summary>
    Private _externalCoefficientFactor_Cpe_Pressure_calculated As Double = 0.0
    Private _externalCoefficientFactor_Cpe_Pressure_overriden As Double = 0.0
    Private _externalCoefficientFactor_Cpe_Suction_calculated As Double = 0.0
    Private _externalCoefficientFactor_Cpe_Suction_overriden As Double = 0.0

    ''' <summary>
    ''' Values kept per case (normal or reversed, windward or leeward); this class only stores them
    ''' and uses none of them in its loads or in the display string.
    ''' </summary>
    Private _zoneString_Original As String = ""
    Private _roofPitch_Original_NormalWindward As Single = 0.0
    Private _roofPitch_Original_NormalLeeward As Single = 0.0
    Private _roofPitch_Original_ReversedWindward As Single = 0.0
    Private _roofPitch_Original_ReversedLeeward As Single = 0.0

    Private _externalCoefficientFactor_Cpe_Pressure_Original_NormalWindward As Double = 0.0
    Private _externalCoefficientFactor_Cpe_Pressure_Original_NormalLeeward As Double = 0.0
    Private _externalCoefficientFactor_Cpe_Pressure_Original_ReversedWindward As Double = 0.0
    Private _externalCoefficientFactor_Cpe_Pressure_Original_ReversedLeeward As Double = 0.0

    Private _externalCoefficientFactor_Cpe_Suction_Original_NormalWindward As Double = 0.0
    Private _externalCoefficientFactor_Cpe_Suction_Original_NormalLeeward As Double = 0.0
    Private _externalCoefficientFactor_Cpe_Suction_Original_ReversedWindward As Double = 0.0
    Private _externalCoefficientFactor_Cpe_Suction_Original_ReversedLeeward As Double = 0.0

    ''' <summary>
    ''' A stored flag; nothing in this class acts on it.
    ''' </summary>
    Private _purgeZone As Boolean = False


#Region "Properties"
    <Xml.Serialization.XmlIgnore()> _
    Public Property Parent() As Object
        Get
            Return Me._parent
        End Get
        Set(ByVal Value As Object)
            Me._parent = Value
        End Set
    End Property

    Public Property ZoneIndex() As Integer
        Get
            Return Me._zoneIndex
        End Get

        Set(ByVal Value As Integer)
            Me._zoneIndex = Value
        End Set
    End Property

    Public Property ZoneString() As String
        Get
            Return Me._zoneString
        End Get

        Set(ByVal Value As String)
            Me._zoneString = Value
        End Set
    End Property

    Public Property ZoneDimensions() As ZoneDimensions
        Get
            Return Me._zoneDimensions
        End Get

        Set(ByVal Value As ZoneDimensions)
            Me._zoneDimensions = Value
        End Set
    End Property

    Public ReadOnly Property ZoneDimensionsString() As String
        Get
            ' Reads through the zone dimensions object, so it throws if ZoneDimensions has been
            ' set to Nothing.
            Return Me._zoneDimensions.DimensionString
        End Get
    End Property

    Public Property Theta_degrees() As Single
        Get
            Return Me._theta_degrees
        End Get

        Set(ByVal Value As Single)
            Me._theta_degrees = Value
        End Set
    End Property

    Public Property Dim_L() As Single
        Get
            Return Me._dim_L
        End Get

        Set(ByVal Value As Single)
            Me._dim_L = Value
        End Set
    End Property

    Public Property Dim_W() As Single
        Get
            Return Me._dim_W
        End Get

        Set(ByVal Value As Single)
            Me._dim_W = Value
        End Set
    End Property

    Public Property Dim_H() As Single
        Get
            Return Me._dim_H
        End Get

        Set(ByVal Value As Single)
            Me._dim_H = Value
        End Set
    End Property

    Public Property Dim_gap() As Single
        Get
            Return Me._dim_gap
        End Get

        Set(ByVal Value As Single)
            Me._dim_gap = Value
        End Set
    End Property

    Public Property Roof_Pitch() As Single
        Get
            Return Me._roof_Pitch
        End Get

        Set(ByVal Value As Single)
            Me._roof_Pitch = Value
        End Set
    End Property

    Public Property WorstCase_DynamicPressure_q() As Double
        Get
            Return Me._worstCase_DynamicPressure_q
        End Get

        Set(ByVal Value As Double)
            Me._worstCase_DynamicPressure_q = Value
        End Set
    End Property

    Public Property WorstCase_SizeEffectFactor_Ca() As Double
        Get
            Return Me._worstCase_SizeEffectFactor_Ca
        End Get

        Set(ByVal Value As Double)
            Me._worstCase_SizeEffectFactor_Ca = Value
        End Set
    End Property

    Public Property ExternalCoefficientFactor_Cpe_Pressure_Calculated() As Double
        Get
            Return Me._externalCoefficientFactor_Cpe_Pressure_calculated
        End Get

        Set(ByVal Value As Double)
            Me._externalCoefficientFactor_Cpe_Pressure_calculated = Value
        End Set
    End Property

    Public Property ExternalCoefficientFactor_Cpe_Pressure_overriden() As Double
        Get
            Return Me._externalCoefficientFactor_Cpe_Pressure_overriden
        End Get

        Set(ByVal Value As Double)
            Me._externalCoefficientFactor_Cpe_Pressure_overriden = Value
        End Set
    End Property

    ''' <summary>
    ''' Excluded from XML because its getter and setter climb the Parent chain, and Parent is itself
    ''' not serialized; the two slots it routes to are saved instead.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property ExternalCoefficientFactor_Cpe_Pressure() As Double
        Get
            ' The flag lives on ExternalPressureCoefficients, and every read walks the Parent
            ' chain up to it, so a zone that is not attached to a full tree throws here.
            If Me.expceframes.OverrideCalculatedResults = True Then
                Return Me._externalCoefficientFactor_Cpe_Pressure_overriden
            Else
                Return Me._externalCoefficientFactor_Cpe_Pressure_calculated
            End If
        End Get

        Set(ByVal Value As Double)
            ' A write goes only to the slot that the flag selects. With the flag on, a user value
            ' lands in the overridden slot and the calculated one survives, so switching the flag
            ' off shows the calculated value again.
            If Me.expceframes.OverrideCalculatedResults = True Then
                Me._externalCoefficientFactor_Cpe_Pressure_overriden = Value
            Else
                Me._externalCoefficientFactor_Cpe_Pressure_calculated = Value
            End If
        End Set
    End Property

    Public Property ExternalCoefficientFactor_Cpe_Suction_calculated() As Double
        Get
            Return Me._externalCoefficientFactor_Cpe_Suction_calculated
        End Get

        Set(ByVal Value As Double)
            Me._externalCoefficientFactor_Cpe_Suction_calculated = Value
        End Set
    End Property

    Public Property ExternalCoefficientFactor_Cpe_Suction_overriden() As Double
        Get
            Return Me._externalCoefficientFactor_Cpe_Suction_overriden
        End Get

        Set(ByVal Value As Double)
            Me._externalCoefficientFactor_Cpe_Suction_overriden = Value
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public Property ExternalCoefficientFactor_Cpe_Suction() As Double
        Get
            ' Same routing as the pressure coefficient, applied to the suction pair.
            If Me.expceframes.OverrideCalculatedResults = True Then
                Return Me._externalCoefficientFactor_Cpe_Suction_overriden
            Else
                Return Me._externalCoefficientFactor_Cpe_Suction_calculated
            End If
        End Get

        Set(ByVal Value As Double)
            ' A write with the flag on leaves the calculated suction value as it was.
            If Me.expceframes.OverrideCalculatedResults = True Then
                Me._externalCoefficientFactor_Cpe_Suction_overriden = Value
            Else
                Me._externalCoefficientFactor_Cpe_Suction_calculated = Value
            End If
        End Set
    End Property

    Public ReadOnly Property ExternalAppliedLoad_Pressure() As Double
        Get
            ' Example: q = 0.8, Ca = 0.9 and a selected pressure Cpe of 0.7 give 0.8 × 0.9 × 0.7 =
            ' 0.504.
            Return Me._worstCase_DynamicPressure_q * Me._worstCase_SizeEffectFactor_Ca * Me.ExternalCoefficientFactor_Cpe_Pressure
        End Get
    End Property

    Public ReadOnly Property ExternalAppliedLoad_Suction() As Double
        Get
            ' Keeps the sign of the suction coefficient, so a negative Cpe yields a negative load;
            ' ExternalAppliedLoads flips that sign for display.
            Return Me._worstCase_DynamicPressure_q * Me._worstCase_SizeEffectFactor_Ca * Me.ExternalCoefficientFactor_Cpe_Suction
        End Get
    End Property

    Public ReadOnly Property ExternalAppliedLoads() As String
        Get
            Dim formatResult As String
            Dim returnValue As String = ""

            ' The third format section, #, renders an exact zero as an empty string, so a zero
            ' coefficient leaves its load out. The test looks at the coefficient, not the load, so
            ' a zero q or Ca still prints +0.000.
            formatResult = Format(Me.ExternalCoefficientFactor_Cpe_Pressure, "+0.000;-0.000;#")
            If formatResult.Trim() <> "" Then
                returnValue = Format(Me.ExternalAppliedLoad_Pressure, "+0.000;-0.000")
            End If

            formatResult = Format(Me.ExternalCoefficientFactor_Cpe_Suction, "+0.000;-0.000;#")
            If formatResult.Trim() <> "" Then
                If returnValue.Trim() <> "" Then
                    ' The separator is added only when a pressure part already exists, so a result
                    ' with suction alone has no leading comma.
                    returnValue += ", "
                End If

                ' Continuing the example, a suction Cpe of -0.5 gives a load of 0.72 × -0.5 =
                ' -0.36, printed as +0.360, so the full string reads +0.504, +0.360 kN/m².
                returnValue += Format(Me.ReverseSign(Me.ExternalAppliedLoad_Suction), "+0.000;-0.000")
            End If

            ' When both coefficients are zero the string stays empty, without the unit.
            If returnValue.Trim() <> "" Then
                returnValue += " kN/m²"
            End If

            Return returnValue
        End Get
    End Property

    Public Property ZoneString_Original() As String
        Get
            Return Me._zoneString_Original
        End Get

        Set(ByVal Value As String)
            Me._zoneString_Original = Value
        End Set
    End Property

    Public Property RoofPitch_Original_NormalWindward() As Single
        Get
            Return Me._roofPitch_Original_NormalWindward
        End Get

        Set(ByVal Value As Single)
            Me._roofPitch_Original_NormalWindward = Value
        End Set
    End Property

    Public Property RoofPitch_Original_NormalLeeward() As Single
        Get
            Return Me._roofPitch_Original_NormalLeeward
        End Get

        Set(ByVal Value As Single)
            Me._roofPitch_Original_NormalLeeward = Value
        End Set
    End Property

    Public Property RoofPitch_Original_ReversedWindward() As Single
        Get
            Return Me._roofPitch_Original_ReversedWindward
        End Get

        Set(ByVal Value As Single)
            Me._roofPitch_Original_ReversedWindward = Value
        End Set
    End Property

    Public Property RoofPitch_Original_ReversedLeeward() As Single
        Get
            Return Me._roofPitch_Original_ReversedLeeward
        End Get

        Set(ByVal Value As Single)
            Me._roofPitch_Original_ReversedLeeward = Value
        End Set
    End Property

    Public Property ExternalCoefficientFactor_Cpe_Pressure_Original_NormalWindward() As Double
        Get
            Return Me._externalCoefficientFactor_Cpe_Pressure_Original_NormalWindward
        End Get

        Set(ByVal Value As Double)
            Me._externalCoefficientFactor_Cpe_Pressure_Original_NormalWindward = Value
        End Set
    End Property

    Public Property ExternalCoefficientFactor_Cpe_Pressure_Original_NormalLeeward() As Double
        Get
            Return Me._externalCoefficientFactor_Cpe_Pressure_Original_NormalLeeward
        End Get

        Set(ByVal Value As Double)
            Me._externalCoefficientFactor_Cpe_Pressure_Original_NormalLeeward = Value
        End Set
    End Property

    Public Property ExternalCoefficientFactor_Cpe_Pressure_Original_ReversedWindward() As Double
        Get
            Return Me._externalCoefficientFactor_Cpe_Pressure_Original_ReversedWindward
        End Get

        Set(ByVal Value As Double)
            Me._externalCoefficientFactor_Cpe_Pressure_Original_ReversedWindward = Value
        End Set
    End Property

    Public Property ExternalCoefficientFactor_Cpe_Pressure_Original_ReversedLeeward() As Double
        Get
            Return Me._externalCoefficientFactor_Cpe_Pressure_Original_ReversedLeeward
        End Get

        Set(ByVal Value As Double)
            Me._externalCoefficientFactor_Cpe_Pressure_Original_ReversedLeeward = Value
        End Set
    End Property

    Public Property ExternalCoefficientFactor_Cpe_Suction_Original_NormalWindward() As Double
        Get
            Return Me._externalCoefficientFactor_Cpe_Suction_Original_NormalWindward
        End Get

        Set(ByVal Value As Double)
            Me._externalCoefficientFactor_Cpe_Suction_Original_NormalWindward = Value
        End Set
    End Property

    Public Property ExternalCoefficientFactor_Cpe_Suction_Original_NormalLeeward() As Double
        Get
            Return Me._externalCoefficientFactor_Cpe_Suction_Original_NormalLeeward
        End Get

        Set(ByVal Value As Double)
            Me._externalCoefficientFactor_Cpe_Suction_Original_NormalLeeward = Value
        End Set
    End Property

    Public Property ExternalCoefficientFactor_Cpe_Suction_Original_ReversedWindward() As Double
        Get
            Return Me._externalCoefficientFactor_Cpe_Suction_Original_ReversedWindward
        End Get

        Set(ByVal Value As Double)
            Me._externalCoefficientFactor_Cpe_Suction_Original_ReversedWindward = Value
        End Set
    End Property

    Public Property ExternalCoefficientFactor_Cpe_Suction_Original_ReversedLeeward() As Double
        Get
            Return Me._externalCoefficientFactor_Cpe_Suction_Original_ReversedLeeward
        End Get

        Set(ByVal Value As Double)
            Me._externalCoefficientFactor_Cpe_Suction_Original_ReversedLeeward = Value
        End Set
    End Property

    Public Property PurgeZone() As Boolean
        Get
            Return Me._purgeZone
        End Get

        Set(ByVal Value As Boolean)
            Me._purgeZone = Value
        End Set
    End Property
#End Region


#Region "Constructor Methods"
    ''' <summary>
    ''' Every field is reset explicitly, repeating the field initializers, so a new zone always
    ''' starts from zeroed coefficients and loads.
    ''' </summary>
    Public Sub New()
        Me._parent = Nothing

        Me._zoneString = ""
        Me._zoneDimensions = Nothing

        Me._theta_degrees = 0.0
        Me._dim_L = 0.0
        Me._dim_W = 0.0
        Me._dim_H = 0.0
        Me._dim_gap = 0.0
        Me._roof_Pitch = 0.0

        Me._worstCase_DynamicPressure_q = 0.0
        Me._worstCase_SizeEffectFactor_Ca = 0.0

        Me._externalCoefficientFactor_Cpe_Pressure_calculated = 0.0
        Me._externalCoefficientFactor_Cpe_Pressure_overriden = 0.0
        Me._externalCoefficientFactor_Cpe_Suction_calculated = 0.0
        Me._externalCoefficientFactor_Cpe_Suction_overriden = 0.0

        Me._zoneString_Original = ""
        Me._roofPitch_Original_NormalWindward = 0.0
        Me._roofPitch_Original_NormalLeeward = 0.0
        Me._roofPitch_Original_ReversedWindward = 0.0
        Me._roofPitch_Original_ReversedLeeward = 0.0

        Me._externalCoefficientFactor_Cpe_Pressure_Original_NormalWindward = 0.0
        Me._externalCoefficientFactor_Cpe_Pressure_Original_NormalLeeward = 0.0
        Me._externalCoefficientFactor_Cpe_Pressure_Original_ReversedWindward = 0.0
        Me._externalCoefficientFactor_Cpe_Pressure_Original_ReversedLeeward = 0.0

        Me._externalCoefficientFactor_Cpe_Suction_Original_NormalWindward = 0.0
        Me._externalCoefficientFactor_Cpe_Suction_Original_NormalLeeward = 0.0
        Me._externalCoefficientFactor_Cpe_Suction_Original_ReversedWindward = 0.0
        Me._externalCoefficientFactor_Cpe_Suction_Original_ReversedLeeward = 0.0

        Me._purgeZone = False

        ' Done last so that each zone owns its own ZoneDimensions and ZoneDimensionsString works
        ' right after construction.
        Me._zoneDimensions = New ZoneDimensions
    End Sub

    ''' <summary>
    ''' Chains to the parameterless constructor first, so all defaults and the new ZoneDimensions
    ''' are in place before the parent is stored.
    ''' </summary>
    Public Sub New(ByVal parent As Object)
        Me.New()
        Me._parent = parent
    End Sub
#End Region

#Region "General Functions"
    ''' <summary>
    ''' Subtracts from zero, so -0.36 becomes 0.36; in this class it serves only to show suction
    ''' loads with the opposite sign.
    ''' </summary>
    Private Function ReverseSign(ByVal value As Double) As Double
        Return 0.0 - value
    End Function

    ''' <summary>
    ''' Each lookup below casts one more Parent link: zones, then face, faces, frame and finally
    ''' frames. A Parent of the wrong type throws InvalidCastException, and a Nothing link makes the
    ''' next step throw NullReferenceException.
    ''' </summary>
    Private ReadOnly Property expcez() As ExternalPressureCoefficientZones
        Get
            Return CType(Me._parent, ExternalPressureCoefficientZones)
        End Get
    End Property

    Private ReadOnly Property expceface() As ExternalPressureCoefficientFace
        Get
            Return CType(Me.expcez.Parent, ExternalPressureCoefficientFace)
        End Get
    End Property

    Private ReadOnly Property expcefaces() As ExternalPressureCoefficientFaces
        Get
            Return CType(Me.expceface.Parent, ExternalPressureCoefficientFaces)
        End Get
    End Property

    Private ReadOnly Property expceframe() As ExternalPressureCoefficientFrame
        Get
            Return CType(Me.expcefaces.Parent, ExternalPressureCoefficientFrame)
        End Get
    End Property

    ''' <summary>
    ''' This is the top of the climb, and the flag read from here is itself forwarded to the frames
    ''' collection's ExternalPressureCoefficients parent.
    ''' </summary>
    Private ReadOnly Property expceframes() As ExternalPressureCoefficientFrames
        Get
            Return CType(Me.expceframe.Parent, ExternalPressureCoefficientFrames)
        End Get
    End Property
#End Region

End Class
