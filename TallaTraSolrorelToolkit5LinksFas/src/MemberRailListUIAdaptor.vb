' Wraps a MemberRailList as a read-only object for property display, exposing only its parent
' member id under a readable label, with MemberRailListUISort supplying the property order.
Imports System.ComponentModel

<TypeConverter(GetType(MemberRailListUISort))> _
Public Class MemberRailListUIAdaptor
    Inherits DisplayNameObject

    Private _memberRailList As MemberRailList

    Public Sub New(ByVal memberRailList As MemberRailList)
        _memberRailList = memberRailList
    End Sub

    <DisplayName("Parent Member ID")> _
    Public ReadOnly Property ParentMemberId() As String
        Get
            Return _memberRailList.ParentMemberId
        End Get
    End Property

End Class

Friend Class MemberRailListUISort
    Inherits BaseSorter

    Public Sub New()
        SortOrder = New String() {"ParentMemberId"}
    End Sub
End Class
