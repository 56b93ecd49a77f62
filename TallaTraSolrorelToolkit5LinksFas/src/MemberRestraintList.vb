''' <summary>
''' Holds the restraints along one parent member, together with that member's id and a cladding
''' dimension, and reads and writes them as one MemberRestraintList XML element. The constructor
''' creates the Restraints collection, so Import and Export can use it at once. Import fills the
''' collection from the child nodes, then points its Parent back here; Restraint relies on that link
''' to report its start support member id.
''' </summary>
Public Class MemberRestraintList

    Private _parentMemberId As String
    Public Property ParentMemberId() As String
        Get
            Return _parentMemberId
        End Get
        Set(ByVal Value As String)
            _parentMemberId = Value
        End Set
    End Property

    Private _claddingDimension As Integer
    Public Property CladdingDimension() As Integer
        Get
            Return _claddingDimension
        End Get
        Set(ByVal Value As Integer)
            _claddingDimension = Value
        End Set
    End Property

    Private _restraints As Restraints
    Public Property Restraints() As Restraints
        Get
            Return _restraints
        End Get
        Set(ByVal Value As Restraints)
            _restraints = Value
        End Set
    End Property

    Friend Sub Import(ByVal sourceAttributes As System.Xml.XmlAttributeCollection, ByVal sourceNodes As System.Xml.XmlNodeList)
        For Each a As System.Xml.XmlAttribute In sourceAttributes
            With a
                Select Case .Name
                    Case "ParentId"
                        _parentMemberId = .InnerText
                    Case "CladdingDim"
                        ' The attribute text is converted implicitly to Integer, so non-numeric
                        ' text throws here.
                        _claddingDimension = .InnerText
                End Select
            End With
        Next

        ' Parent is set only after the import, because Restraints.Import links each Restraint to
        ' the collection and not to this list.
        _restraints.Import(sourceNodes)
        _restraints.Parent = Me
    End Sub

    Public Sub Export(ByVal xmlTextWriter As System.Xml.XmlTextWriter)
        With xmlTextWriter
            .WriteStartElement("MemberRestraintList")
            .WriteAttributeString("ParentId", _parentMemberId)
            .WriteAttributeString("CladdingDim", _claddingDimension.ToString)
            _restraints.Export(xmlTextWriter)
            .WriteEndElement()
        End With
    End Sub

    Public Sub New()
        'Need to automatically make a new list.
        _restraints = New Restraints
    End Sub
End Class
