' Holds the rails and sleeves attached to one roof member, named by a parent member id, and moves
' them to and from XML. Import reads the ParentId attribute and passes the same child node list to
' both Rails and Sleeves. Export writes them back inside one MemberRailList element, in the same
' order. Setting ParentMemberId resolves the id to a live Rafter, HipRaker or JackRafter through
' Parent.Parent.FrameGeometry, so Parent must be set first. The coordinate extents come from Rails
' alone.
Imports System.Xml

Public Class MemberRailList

    ''' <summary>
    ''' Back-reference to the owning RailList, whose own Parent supplies the FrameGeometry searched
    ''' when ParentMemberId is set.
    ''' </summary>
    Private _parent As RailList
    Public Property Parent() As RailList
        Get
            Return _parent
        End Get
        Set(ByVal value As RailList)
            _parent = value
        End Set
    End Property

    ''' <summary>
    ''' The member object found for _parentMemberId, typed as Object because it may be a Rafter,
    ''' HipRaker or JackRafter; Nothing until a lookup finds a match.
    ''' </summary>
    Private _parentMember As Object
    Public ReadOnly Property ParentMember() As Object
        Get
            Return _parentMember
        End Get
    End Property

    Private _parentMemberId As String
    Public Property ParentMemberId() As String
        Get
            Return _parentMemberId
        End Get
        Set(ByVal value As String)
            ' The lookup runs only when the id changes, so assigning the id already held,
            ' including one stored by Import, leaves ParentMember as it is.
            If value <> _parentMemberId Then
                _parentMemberId = value
                With Parent.Parent.FrameGeometry
                    ' Cleared before searching so an id with no match leaves Nothing rather than
                    ' the previous member; rafters are searched first, then hip rakers, then jack
                    ' rafters, and the first MemberId match wins.
                    _parentMember = Nothing
                    For Each candidateRafter As Rafter In .RafterList
                        If candidateRafter.MemberId = _parentMemberId Then
                            _parentMember = candidateRafter
                            Exit For
                        End If
                    Next
                    If _parentMember Is Nothing Then
                        For Each candidateHipRaker As HipRaker In .HipRakerList
                            If candidateHipRaker.MemberId = _parentMemberId Then
                                _parentMember = candidateHipRaker
                                Exit For
                            End If
                        Next
                    End If
                    If _parentMember Is Nothing Then
                        For Each candidateJackRafter As JackRafter In .JackRafterList
                            If candidateJackRafter.MemberId = _parentMemberId Then
                                _parentMember = candidateJackRafter
                                Exit For
                            End If
                        Next
                    End If
                End With
            End If
        End Set
    End Property

    Private _rails As Rails
    Public Property Rails() As Rails
        Get
            Return _rails
        End Get
        Set(ByVal value As Rails)
            _rails = value
        End Set
    End Property

    Private _sleeves As Sleeves
    Public Property Sleeves() As Sleeves
        Get
            Return _sleeves
        End Get
        Set(ByVal value As Sleeves)
            _sleeves = value
        End Set
    End Property

    Public Sub New()
        _rails = New Rails
        ' Rails gets a back-reference to this list; Sleeves does not.
        _rails.Parent = Me
        _sleeves = New Sleeves
    End Sub

    Friend Sub Import(ByVal sourceAttributes As XmlAttributeCollection, ByVal sourceNodes As XmlNodeList)
        For Each sourceAttribute As XmlAttribute In sourceAttributes
            With sourceAttribute
                Select Case .Name
                    Case "ParentId"
                        ' Writes the field directly rather than through the setter, so no member
                        ' lookup happens here and Parent need not be set yet.
                        _parentMemberId = .InnerText
                End Select
            End With
        Next
        _rails.Import(sourceNodes)
        _sleeves.Import(sourceNodes)
    End Sub

    Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)
        With xmlTextWriter
            .WriteStartElement("MemberRailList")
            .WriteAttributeString("ParentId", _parentMemberId)
            _rails.Export(xmlTextWriter)
            _sleeves.Export(xmlTextWriter)
            .WriteEndElement()
        End With
    End Sub

    Public ReadOnly Property MinimumXCoordinate_mm() As Double
        Get
            ' These extents delegate to Rails only, so sleeves do not affect the bounds.
            Return _rails.MinimumXCoordinate_mm()
        End Get
    End Property

    Public ReadOnly Property MinimumYCoordinate_mm() As Double
        Get
            Return _rails.MinimumYCoordinate_mm()
        End Get
    End Property

    Public ReadOnly Property MinimumZCoordinate_mm() As Double
        Get
            Return _rails.MinimumZCoordinate_mm()
        End Get
    End Property

    Public ReadOnly Property MaximumXCoordinate_mm() As Double
        Get
            Return _rails.MaximumXCoordinate_mm()
        End Get
    End Property

    Public ReadOnly Property MaximumYCoordinate_mm() As Double
        Get
            Return _rails.MaximumYCoordinate_mm()
        End Get
    End Property

    Public ReadOnly Property MaximumZCoordinate_mm() As Double
        Get
            Return _rails.MaximumZCoordinate_mm()
        End Get
    End Property

End Class
