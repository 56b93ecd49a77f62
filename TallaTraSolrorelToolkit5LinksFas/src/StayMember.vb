''' <summary>
''' Holds one stay member id as plain text, with no lookup of the member.
''' </summary>
Public Class StayMember
    Dim _memberId As String
    Public Property MemberId() As String
        Get
            Return _memberId
        End Get
        Set(ByVal Value As String)
            _memberId = Value
        End Set
    End Property
End Class
