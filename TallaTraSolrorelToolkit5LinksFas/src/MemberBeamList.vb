' Groups eaves beams under one parent member, identified by id, and belongs to an EavesBeamList.
' Setting ParentMemberId resolves the id to a member object by searching the frame geometry
' reached through Parent.Parent, so Parent must be set first. Import and Export round-trip the id
' and the contained eaves beams, and the bound properties simply pass through to the eaves beams.
Imports System.Xml


''' <summary>
''' Summary description for MemberBeamList
''' </summary>
Public Class MemberBeamList
    Private _parent As EavesBeamList
    ''' <summary>
    ''' Typed as Object because it can hold a Rafter, a HipRaker or a JackRafter, or Nothing when
    ''' the id matches none of them.
    ''' </summary>
    Private _parentMember As Object
    Private _parentMemberId As String
    Private _eavesBeams As EavesBeams

    Public Property Parent() As EavesBeamList
        Get
            Return _parent
        End Get
        Set(ByVal value As EavesBeamList)
            _parent = value
        End Set
    End Property

    Public ReadOnly Property ParentMember() As Object
        Get
            Return _parentMember
        End Get
    End Property

    Public Property ParentMemberId() As String
        Get
            Return _parentMemberId
        End Get
        Set(ByVal value As String)
            ' Only a changed id starts a search; assigning the current id again leaves
            ' ParentMember as it is.
            If value <> _parentMemberId Then
                _parentMemberId = value
                With _parent.Parent.FrameGeometry
                    ' Cleared first, so an id with no match leaves Nothing rather than the
                    ' previous member.
                    _parentMember = Nothing
                    ' Searches rafters, then hip rakers, then jack rafters, keeping the first
                    ' member whose id matches, so a rafter wins over a hip or jack rafter with the
                    ' same id.
                    For Each rafterMember As Rafter In .RafterList
                        If rafterMember.MemberId = _parentMemberId Then
                            _parentMember = rafterMember
                            Exit For
                        End If
                    Next
                    If _parentMember Is Nothing Then
                        For Each hipRakerMember As HipRaker In .HipRakerList
                            If hipRakerMember.MemberId = _parentMemberId Then
                                _parentMember = hipRakerMember
                                Exit For
                            End If
                        Next
                    End If
                    If _parentMember Is Nothing Then
                        For Each jackRafterMember As JackRafter In .JackRafterList
                            If jackRafterMember.MemberId = _parentMemberId Then
                                _parentMember = jackRafterMember
                                Exit For
                            End If
                        Next
                    End If
                End With
            End If
        End Set
    End Property

    Public Property EavesBeams() As EavesBeams
        Get
            Return _eavesBeams
        End Get
        Set(ByVal value As EavesBeams)
            _eavesBeams = value
        End Set
    End Property

    Public Sub New()
        _eavesBeams = New EavesBeams()
        ' Gives the eaves beams a back reference to this list; a collection assigned later through
        ' EavesBeams keeps whatever Parent it already had.
        _eavesBeams.Parent = Me
    End Sub

    Friend Sub Import(ByVal sourceAttributes As XmlAttributeCollection, ByVal sourceNodes As XmlNodeList)
        For Each attr As XmlAttribute In sourceAttributes
            With attr
                Select Case attr.Name
                    Case "ParentId"
                        ' Stores the id directly, bypassing the setter, so Import neither looks up
                        ' ParentMember nor needs Parent. A later assignment of this same id is
                        ' then skipped by the setter's change check.
                        _parentMemberId = attr.InnerText

                End Select
            End With
        Next

        ' Every child node is passed to the eaves beams' own Import.
        _eavesBeams.Import(sourceNodes)
    End Sub

    Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)
        With xmlTextWriter
            ' Writes ParentId, the attribute name Import reads, then nests the eaves beams inside
            ' this element.
            .WriteStartElement("MemberBeamList", Nothing)
            .WriteAttributeString("ParentId", _parentMemberId)

            _eavesBeams.Export(xmlTextWriter)

            .WriteEndElement()
        End With
    End Sub

    Public ReadOnly Property MinimumXCoordinate_mm() As Double
        Get
            ' Each of the six bound properties returns the eaves beams' value unchanged.
            Return _eavesBeams.MinimumXCoordinate_mm
        End Get
    End Property

    Public ReadOnly Property MinimumYCoordinate_mm() As Double
        Get
            Return _eavesBeams.MinimumYCoordinate_mm
        End Get
    End Property

    Public ReadOnly Property MinimumZCoordinate_mm() As Double
        Get
            Return _eavesBeams.MinimumZCoordinate_mm
        End Get
    End Property

    Public ReadOnly Property MaximumXCoordinate_mm() As Double
        Get
            Return _eavesBeams.MaximumXCoordinate_mm
        End Get
    End Property

    Public ReadOnly Property MaximumYCoordinate_mm() As Double
        Get
            Return _eavesBeams.MaximumYCoordinate_mm
        End Get
    End Property

    Public ReadOnly Property MaximumZCoordinate_mm() As Double
        Get
            Return _eavesBeams.MaximumZCoordinate_mm
        End Get
    End Property
End Class
