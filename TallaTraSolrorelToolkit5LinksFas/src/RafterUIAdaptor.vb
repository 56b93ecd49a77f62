' Wraps one Rafter for display in a property browser, exposing its identity, end points, member
' type and angle values as read-only, labelled properties. Each getter calls the wrapped rafter at
' read time, so the angle values are recomputed from its current coordinates on every read.
' RafterUISort, attached through the TypeConverter attribute, supplies the property names for
' BaseSorter.
Imports System.ComponentModel

<TypeConverter(GetType(RafterUISort))> _
Public Class RafterUIAdaptor
	Inherits DisplayNameObject

#Region "Private Member Variables"
    Private _rafter As Rafter
#End Region

#Region "Constructors"

    Sub New(ByVal rafter As Rafter)
        ' All properties read through this field; nothing is stored here apart from it.
        _rafter = rafter
    End Sub

#End Region

#Region "Public Properties"

    <DisplayName("Member ID")> _
    Public ReadOnly Property MemberId() As String
        Get
            Return _rafter.MemberId
        End Get
    End Property
    <DisplayName("Section Name")> _
    Public ReadOnly Property SectionName() As String
        Get
            Return _rafter.SectionName
        End Get
    End Property
    <DisplayName("Start Coordinates (mm)")> _
    Public ReadOnly Property StartCoordinates_mm() As Coordinates
        Get
            Return _rafter.StartCoordinates_mm
        End Get
    End Property
    <DisplayName("End Coordinates (mm)")> _
    Public ReadOnly Property EndCoordinates_mm() As Coordinates
        Get
            Return _rafter.EndCoordinates_mm
        End Get
    End Property
    <DisplayName("Member Type")> _
    Public ReadOnly Property MemberType() As Rafter.MemberTypes
        Get
            ' Passes the enum through as is, whereas Export turns it into text such as Mansard RH
            ' Rafter 1.
            Return _rafter.MemberType
        End Get
    End Property
    <DisplayName("Pitch (degrees)")> _
    Public ReadOnly Property Pitch_degrees() As Double
        Get
            Return _rafter.Pitch_degrees
        End Get
    End Property
    <DisplayName("Plan Slope (degrees)")> _
    Public ReadOnly Property PlanSlope_degrees() As Double
        Get
            ' PlanSlope_degrees and the angle values below are functions on Rafter, wrapped here
            ' as properties so a property browser can list them.
            Return _rafter.PlanSlope_degrees
        End Get
    End Property
    <DisplayName("Plan Angle (degrees)")> _
    Public ReadOnly Property PlanAngle_degrees() As Double
        Get
            Return _rafter.PlanAngle_degrees
        End Get
    End Property
    <DisplayName("Along Angle (degrees)")> _
    Public ReadOnly Property AlongAngle_degrees() As Double
        Get
            Return _rafter.AlongAngle_degrees
        End Get
    End Property
    <DisplayName("Along Slope (degrees)")> _
    Public ReadOnly Property AlongSlope_degrees() As Double
        Get
            Return _rafter.AlongSlope_degrees
        End Get
    End Property

#End Region

End Class

Friend Class RafterUISort
	Inherits BaseSorter

    Public Sub New()
        ' Names the same four properties as JackRafterUISort, with MemberType as a fifth. The
        ' angle properties are not named.
        SortOrder = New String() {"MemberId", "SectionName", "StartCoordinates_mm", _
            "EndCoordinates_mm", "MemberType"}
    End Sub

End Class
