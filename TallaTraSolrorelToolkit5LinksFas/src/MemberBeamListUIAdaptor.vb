' Wraps a MemberBeamList for display, showing only its parent member id, read-only, under the
' label Parent Member ID, with property order set by MemberBeamListUISort.
Imports System.ComponentModel
Imports TallaTra.Solrorel.Toolkit5.Projects


<TypeConverter(GetType(MemberBeamListUISort))> _
Public Class MemberBeamListUIAdaptor
    Inherits DisplayNameObject

    Private _memberBeamList As MemberBeamList

    Public Sub New(ByVal memberBeamList As MemberBeamList)
        _memberBeamList = memberBeamList
    End Sub

    <DisplayName("Parent Member ID")> _
    Public ReadOnly Property ParentMemberId() As String
        Get
            Return _memberBeamList.ParentMemberId
        End Get
    End Property
End Class

Friend Class MemberBeamListUISort
    Inherits BaseSorter

    Public Sub New()
        ' Lists property names in display order; the single entry has to match the adaptor
        ' property's name.
        MyBase.SortOrder = New String() { _
            "ParentMemberId" _
        }
    End Sub
End Class
