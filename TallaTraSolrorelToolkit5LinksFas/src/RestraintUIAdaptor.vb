''' <summary>
''' Wraps a Restraint for display as two read-only properties with display names: the distance in
''' millimetres and the restraint type. RestraintUISort sets the order in which the two property
''' names are listed.
''' </summary>
<System.ComponentModel.TypeConverter(GetType(RestraintUISort))>
Public Class RestraintUIAdaptor
    Inherits DisplayNameObject

    Private _restraint As Restraint

    Public Sub New(ByVal restraint As Restraint)
        _restraint = restraint
    End Sub


    <DisplayName("Distance Along Member (mm)")>
    Public ReadOnly Property DistanceAlongMember_mm() As Double
        Get
            Return _restraint.DistanceAlongMember_mm
        End Get
    End Property

    <DisplayName("Restraint Type")>
    Public ReadOnly Property RestraintType() As Restraint.RestraintTypes
        Get
            Return _restraint.RestraintType
        End Get
    End Property

End Class

Friend Class RestraintUISort
    Inherits BaseSorter

    Public Sub New()
        MyBase.New()
        SortOrder = New String() {"DistanceAlongMember_mm", "RestraintType"}
    End Sub
End Class
