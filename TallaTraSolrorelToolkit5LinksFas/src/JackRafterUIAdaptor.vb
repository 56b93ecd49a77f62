' Presents a single JackRafter to a property browser as read-only, labelled values, reading each
' one from the wrapped member at the moment it is asked for. The TypeConverter attribute ties the
' adaptor to JackRafterUISort, which supplies a list of property names to BaseSorter.
Imports System.ComponentModel

<TypeConverter(GetType(JackRafterUISort))> _
Public Class JackRafterUIAdaptor
	Inherits DisplayNameObject

#Region "Private Member Variables"
    Private _jackRafter As JackRafter
#End Region

#Region "Constructors"

    Sub New(ByVal jackRafter As JackRafter)
        ' Every property below reads through this field, so none of them holds a value of its own.
        _jackRafter = jackRafter
    End Sub

#End Region

#Region "Public Properties"

    <DisplayName("Member ID")> _
    Public ReadOnly Property MemberId() As String
        Get
            Return _jackRafter.MemberId
        End Get
    End Property
    <DisplayName("Section Name")> _
    Public ReadOnly Property SectionName() As String
        Get
            Return _jackRafter.SectionName
        End Get
    End Property
    <DisplayName("Start Coordinates (mm)")> _
    Public ReadOnly Property StartCoordinates_mm() As Coordinates
        Get
            Return _jackRafter.StartCoordinates_mm
        End Get
    End Property
    <DisplayName("End Coordinates (mm)")> _
    Public ReadOnly Property EndCoordinates_mm() As Coordinates
        Get
            Return _jackRafter.EndCoordinates_mm
        End Get
    End Property
    <DisplayName("Pitch (degrees)")> _
    Public ReadOnly Property Pitch_degrees() As Double
        Get
            Return _jackRafter.Pitch_degrees
        End Get
    End Property
    <DisplayName("Plan Slope (degrees)")> _
    Public ReadOnly Property PlanSlope_degrees() As Double
        Get
            Return _jackRafter.PlanSlope_degrees
        End Get
    End Property
    <DisplayName("Plan Angle (degrees)")> _
    Public ReadOnly Property PlanAngle_degrees() As Double
        Get
            Return _jackRafter.PlanAngle_degrees
        End Get
    End Property
#End Region

End Class

Friend Class JackRafterUISort
	Inherits BaseSorter

    Public Sub New()
        ' Names MemberId, SectionName and both coordinate properties for BaseSorter. The pitch and
        ' angle properties are not named in this array.
        SortOrder = New String() {"MemberId", "SectionName", "StartCoordinates_mm", "EndCoordinates_mm"}
    End Sub

End Class
