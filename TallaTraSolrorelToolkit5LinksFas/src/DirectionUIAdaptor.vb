Imports System.ComponentModel

''' <summary>
''' Read-only grid view of one Direction. Each getter reads the wrapped object, so later changes
''' to the Direction show up.
''' </summary>
<TypeConverter(GetType(Fastrak.DirectionUISort))> _
    Public Class DirectionUIAdaptor
    Inherits Fastrak.DisplayNameObject

    ''' <summary>
    ''' Set once by the constructor and never replaced, so one adaptor always shows the same
    ''' Direction. The grid cannot edit through it because every property here is read-only.
    ''' </summary>
    Private _direction As Direction

    Public Sub New(ByVal direction As Direction)
        ' Nothing is not rejected here, so an adaptor built on Nothing fails only when a getter is
        ' first read.
        _direction = direction
    End Sub

    ''' <summary>
    ''' The attribute text becomes the grid caption, while the sort list below still refers to the
    ''' property name WindDirection_Degree.
    ''' </summary>
    <Fastrak.DisplayName("Wind Direction (Degrees)")> _
    Public ReadOnly Property WindDirection_Degree() As Int16
        Get
            Return _direction.WindDirection_Degree
        End Get
    End Property

    <Fastrak.DisplayName("Ground Roughness")> _
    Public ReadOnly Property GroundRoughness() As Direction.GroundRoughnessTypes
        Get
            Return _direction.GroundRoughness
        End Get
    End Property

    <Fastrak.DisplayName("Ho - Obstruction Height (m)")> _
    Public ReadOnly Property ObstructionHeight_Ho_m() As Integer
        Get
            Return _direction.ObstructionHeight_Ho_m
        End Get
    End Property

    ''' <summary>
    ''' DirectionUISort does not name this property, so this row and the two distance rows follow
    ''' the seven listed ones, even though they come earlier in this class.
    ''' </summary>
    <Fastrak.DisplayName("Xo - Obstruction Spacing (m)")> _
    Public ReadOnly Property ObstructionSpacing_Xo_m() As Integer
        Get
            Return _direction.ObstructionSpacing_Xo_m
        End Get
    End Property

    <Fastrak.DisplayName("Distance To Sea (km)")> _
    Public ReadOnly Property DistanceToSea_km() As Integer
        Get
            Return _direction.DistanceToSea_km
        End Get
    End Property

    <Fastrak.DisplayName("Distance To Town (km)")> _
    Public ReadOnly Property DistanceToTown_km() As Integer
        Get
            Return _direction.DistanceToTown_km
        End Get
    End Property

    <Fastrak.DisplayName("Sa - Altitude Factor")> _
    Public ReadOnly Property AltitudeFactor_Sa() As Double
        Get
            ' The Double factors are passed through without rounding or conversion.
            Return _direction.AltitudeFactor_Sa
        End Get
    End Property

    <Fastrak.DisplayName("Ss - Seasonal Factor")> _
    Public ReadOnly Property SeasonalFactor_Ss() As Double
        Get
            Return _direction.SeasonalFactor_Ss
        End Get
    End Property

    <Fastrak.DisplayName("Sp - Probability Factor")> _
    Public ReadOnly Property ProbabilityFactor_Sp() As Double
        Get
            Return _direction.ProbabilityFactor_Sp
        End Get
    End Property

    ''' <summary>
    ''' This is the last of the seven sorted rows, so the grid shows it seventh, just before the
    ''' unlisted spacing and distance rows.
    ''' </summary>
    <Fastrak.DisplayName("Sh - Topographic Increment")> _
    Public ReadOnly Property TopographicIncrement_Sh() As Double
        Get
            Return _direction.TopographicIncrement_Sh
        End Get
    End Property

End Class 'DirectionUIAdaptor

Friend Class DirectionUISort
    Inherits BaseSorter

    ''' <summary>
    ''' Rows appear in this order: Wind Direction, Ground Roughness, Ho, Sa, Ss, Sp, Sh, then Xo,
    ''' Distance To Sea and Distance To Town. Renaming a property without editing this array moves
    ''' its row into that trailing group.
    ''' </summary>
    Public Sub New()
        ' Entries must match property names exactly. Any property left out is placed after the
        ' listed ones.
        MyBase.SortOrder = New String() {"WindDirection_Degree", "GroundRoughness", "ObstructionHeight_Ho_m", "AltitudeFactor_Sa", "SeasonalFactor_Ss", "ProbabilityFactor_Sp", "TopographicIncrement_Sh"}
    End Sub

End Class 'DirectionUISort
