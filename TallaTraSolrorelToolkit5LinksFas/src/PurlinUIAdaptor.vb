' Presents one Purlin as read-only display properties with readable labels, passing most values
' straight through and splitting its SectionSize into three separate fields. The two support
' member properties turn the purlin's start and end support objects into member ids. They do this
' by matching the object's full type name against Rafter, HipRaker and JackRafter. PurlinUISort
' sets the display order of the first ten properties by their code names.
Imports System.ComponentModel

<TypeConverter(GetType(PurlinUISort))> _
Public Class PurlinUIAdaptor
    Inherits DisplayNameObject

    Private _purlin As Purlin

    Public Sub New(ByVal purlin As Purlin)
        _purlin = purlin
    End Sub

    <DisplayName("Member ID")> _
    Public ReadOnly Property MemberId() As String
        Get
            Return _purlin.MemberId
        End Get
    End Property

    <DisplayName("Sheeting Dimension (mm)")> _
    Public ReadOnly Property SheetingDimension_mm() As Double
        Get
            Return _purlin.SheetingDimension_mm
        End Get
    End Property

    <DisplayName("Distance Along Member (mm)")> _
    Public ReadOnly Property DistanceAlongMember_mm() As Double
        Get
            Return _purlin.DistanceAlongMember_mm
        End Get
    End Property

    <DisplayName("Start Coordinates (mm)")> _
    Public ReadOnly Property StartCoordinates_mm() As Coordinates
        Get
            Return _purlin.StartCoordinates_mm
        End Get
    End Property

    <DisplayName("End Coordinates (mm)")> _
    Public ReadOnly Property EndCoordinates_mm() As Coordinates
        Get
            Return _purlin.EndCoordinates_mm
        End Get
    End Property

    <DisplayName("Section Name")> _
    Public ReadOnly Property SectionName() As String
        Get
            Return _purlin.SectionSize.SectionName
        End Get
    End Property

    <DisplayName("Manufacturer")> _
    Public ReadOnly Property Manufacturer() As String
        Get
            Return _purlin.SectionSize.Manufacturer
        End Get
    End Property

    <DisplayName("Range Name")> _
    Public ReadOnly Property RangeName() As String
        Get
            Return _purlin.SectionSize.RangeName
        End Get
    End Property

    <DisplayName("Purlin Start Support Member")> _
    Public ReadOnly Property PurlinStartSupportMemberID() As String
        Get
            ' The support object is typed as Object, so its type name decides the cast; a missing
            ' support returns a message string in place of an id, so the display shows the
            ' problem.
            Dim supportMember As Object = _purlin.PurlinStartSupportMember
            If supportMember Is Nothing Then
                Return "Unexpected Error: No support at Purlin start coordinates"
            Else
                ' GetType.ToString gives the namespace-qualified name, so only these exact types
                ' match; any other type falls out of the Select, and the property returns Nothing,
                ' the default for a String property.
                Select Case supportMember.GetType.ToString
                    Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.Rafter"
                        Return DirectCast(supportMember, Rafter).MemberId
                    Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.HipRaker"
                        Return DirectCast(supportMember, HipRaker).MemberId
                    Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.JackRafter"
                        Return DirectCast(supportMember, JackRafter).MemberId
                End Select
            End If
        End Get
    End Property

    <DisplayName("Purlin End Support Member")> _
    Public ReadOnly Property PurlinEndSupportMemberID() As String
        Get
            ' Resolves the end support member the same way as the start support, with its own
            ' message when no support is found.
            Dim supportMember As Object = _purlin.PurlinEndSupportMember
            If supportMember Is Nothing Then
                Return "Unexpected Error: No support at Purlin end coordinates"
            Else
                Select Case supportMember.GetType.ToString
                    Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.Rafter"
                        Return DirectCast(supportMember, Rafter).MemberId
                    Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.HipRaker"
                        Return DirectCast(supportMember, HipRaker).MemberId
                    Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.JackRafter"
                        Return DirectCast(supportMember, JackRafter).MemberId
                End Select
            End If
        End Get
    End Property

    ''' <summary>
    ''' BackOfWebOnLeft and the two plan angle properties are not in PurlinUISort's order list.
    ''' </summary>
    <DisplayName("Back of web on left")> _
    Public ReadOnly Property BackOfWebOnLeft() As Boolean
        Get
            Return _purlin.BackOfWebOnLeft
        End Get
    End Property

    <DisplayName("Plan Slope (degrees)")> _
    Public ReadOnly Property PlanSlope_degrees() As Double
        Get
            ' Both angle values come from Purlin method calls made on each read, not from fields
            ' stored in this adaptor.
            Return _purlin.PlanSlope_degrees()
        End Get
    End Property

    <DisplayName("Plan Angle (degrees)")> _
    Public ReadOnly Property PlanAngle_degrees() As Double
        Get
            Return _purlin.PlanAngle_degrees()
        End Get
    End Property

End Class

Friend Class PurlinUISort
    Inherits BaseSorter

    Public Sub New()
        ' Entries are the property code names, not their DisplayName labels.
        SortOrder = New String() {"MemberId", "SheetingDimension_mm", "DistanceAlongMember_mm", "StartCoordinates_mm", "EndCoordinates_mm", "SectionName", "Manufacturer", "RangeName", "PurlinStartSupportMemberID", "PurlinEndSupportMemberID"}
    End Sub
End Class
