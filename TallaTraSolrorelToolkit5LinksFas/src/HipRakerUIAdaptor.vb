Imports System.ComponentModel

''' <summary>
''' The grid order comes from HipRakerUISort.
''' </summary>
<TypeConverter(GetType(HipRakerUISort))> _
Public Class HipRakerUIAdaptor
    Inherits DisplayNameObject

    ''' <summary>
    ''' Holds a reference to the raker, not a copy of its values, so each getter shows the raker's
    ''' current state.
    ''' </summary>
    Private _hipRaker As HipRaker

    ''' <summary>
    ''' Every getter reads through this raker, so it must not be Nothing.
    ''' </summary>
    Public Sub New(ByVal hipRaker As HipRaker)
        _hipRaker = hipRaker
    End Sub

    <DisplayName("Member ID")> _
    Public ReadOnly Property MemberId() As String
        Get
            Return _hipRaker.MemberId
        End Get
    End Property

    <DisplayName("Section Name")> _
    Public ReadOnly Property SectionName() As String
        Get
            Return _hipRaker.SectionName
        End Get
    End Property

    <DisplayName("Start Coordinates (mm)")> _
    Public ReadOnly Property StartCoordinates_mm() As Coordinates
        Get
            Return _hipRaker.StartCoordinates_mm
        End Get
    End Property

    <DisplayName("End Coordinates (mm)")> _
    Public ReadOnly Property EndCoordinates_mm() As Coordinates
        Get
            Return _hipRaker.EndCoordinates_mm
        End Get
    End Property

    <DisplayName("Pitch (degrees)")> _
    Public ReadOnly Property Pitch_degrees() As Double
        Get
            ' Shows 90, -90 or NaN when both ends share a y value.
            Return _hipRaker.Pitch_degrees
        End Get
    End Property

    ''' <summary>
    ''' Recomputed on each read from both end points through a Line3DR, so changes to the raker show
    ''' at once.
    ''' </summary>
    <DisplayName("Plan Slope (degrees)")> _
    Public ReadOnly Property PlanSlope_degrees() As Double
        Get
            Return _hipRaker.PlanSlope_degrees()
        End Get
    End Property

    ''' <summary>
    ''' Measured from plan x towards y, going from start to end, so swapping the ends moves it by
    ''' 180 degrees.
    ''' </summary>
    <DisplayName("Plan Angle (degrees)")> _
    Public ReadOnly Property PlanAngle_degrees() As Double
        Get
            ' Ranges from -180 to 180 degrees.
            Return _hipRaker.PlanAngle_degrees()
        End Get
    End Property
End Class

''' <summary>
''' Friend scope keeps the sorter inside this assembly. The TypeConverter attribute on
''' HipRakerUIAdaptor selects it by type.
''' </summary>
Friend Class HipRakerUISort
    Inherits BaseSorter

    Public Sub New()
        ' Entries are property names. Pitch and the two plan angles are not listed.
        MyBase.SortOrder = New String() { _
            "MemberId", _
            "SectionName", _
            "StartCoordinates_mm", _
            "EndCoordinates_mm" _
        }
    End Sub
End Class
