''' <summary>
''' Wraps a MemberRestraintList for display, exposing its parent member id and cladding dimension as
''' read-only properties with display names. The type converter names MemberRestraintListUISort,
''' whose SortOrder lists those two property names in the order they should appear.
''' </summary>
<System.ComponentModel.TypeConverter(GetType(MemberRestraintListUISort))>
Public Class MemberRestraintListUIAdaptor
    Inherits DisplayNameObject
    Private _memberRestraintList As MemberRestraintList

    Public Sub New(ByVal memberRestraintList As MemberRestraintList
                   )
        _memberRestraintList = memberRestraintList
    End Sub


    <DisplayName("Parent Member ID")>
    Public ReadOnly Property ParentMemberId() As String
        Get
            Return _memberRestraintList.ParentMemberId
        End Get
    End Property

    <DisplayName("Cladding Dimension (mm)")>
    Public ReadOnly Property CladdingDimension() As Integer
        Get
            Return _memberRestraintList.CladdingDimension
        End Get
    End Property
End Class

Friend Class MemberRestraintListUISort
    Inherits BaseSorter

    Public Sub New()
        MyBase.New()
        SortOrder = New String() {"ParentMemberId", "CladdingDimension"}
    End Sub
End Class
