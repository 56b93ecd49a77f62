''' <summary>
''' Collection of stay member ids, stored in XML as one space-separated StayMemberId element. Export
''' writes each id followed by a space, and Import trims the text and splits it again, so the
''' trailing space does not add an item.
''' </summary>
Public Class StayMembers
    Inherits System.Collections.CollectionBase

    Default Public ReadOnly Property Item(ByVal index As Integer) As TallaTra.Solrorel.Toolkit5.Links.Fastrak.StayMember
        Get
            Return CType(Me.List(index), TallaTra.Solrorel.Toolkit5.Links.Fastrak.StayMember)
        End Get
    End Property

    Public Function Add(ByVal value As TallaTra.Solrorel.Toolkit5.Links.Fastrak.StayMember) As Integer
        Return Me.List.Add(value)
    End Function

    Friend Sub Import(ByVal innerText As String)
        'Split the string
        Dim itemArray As String()
        ' Splitting on a single space means repeated spaces give empty ids, and empty text gives
        ' one StayMember with an empty id.
        itemArray = Split(innerText.Trim, " ")

        Dim supportMemberId As String
        Dim supportMember As StayMember
        For Each supportMemberId In itemArray
            supportMember = New StayMember
            supportMember.MemberId = supportMemberId
            Add(supportMember)
        Next
    End Sub

    Public Sub Export(ByVal xmlTextWriter As System.Xml.XmlTextWriter)
        ' An empty collection writes no element at all.
        If Count > 0 Then
            Dim holdArray As String
            holdArray = ""
            Dim memberItem As StayMember
            For Each memberItem In Me
                holdArray = holdArray & memberItem.MemberId & " "
            Next
            xmlTextWriter.WriteElementString("StayMemberId", holdArray)
        End If
    End Sub
End Class
