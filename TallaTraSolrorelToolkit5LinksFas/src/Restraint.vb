''' <summary>
''' Describes one restraint on a member: its distance along the member in millimetres and whether it
''' is outside, torsional or inside. It is read from and written to a Restraints element. Import and
''' Export map the enum to and from the same three text values, so an exported restraint reads back
''' unchanged.
''' </summary>
Public Class Restraint
    Private _parent As Object = Nothing
    Public Property Parent() As Object
        'start support member has to be a property of the rail or purlin...
        'In reality this is actually the parent collection object of the restraint which has the parent object property.
        Get
            Return _parent
        End Get
        Set(ByVal Value As Object)
            _parent = Value
        End Set
    End Property

    ReadOnly Property StartSupportMemberId() As String
        Get
            ' Walks up two levels. Parent must be the owning Restraints collection, and that
            ' collection's Parent must be the MemberRestraintList, as Restraints.Import and
            ' MemberRestraintList.Import set them. A restraint added with Add alone has no parent,
            ' and this property then fails.
            Return CType(CType(_parent, Restraints).Parent, MemberRestraintList).ParentMemberId
        End Get
    End Property

    Private _distanceAlongMember_mm As Double
    Public Property DistanceAlongMember_mm() As Double
        Get
            Return _distanceAlongMember_mm
        End Get
        Set(ByVal Value As Double)
            _distanceAlongMember_mm = Value
        End Set
    End Property

    Private _restraintType As RestraintTypes
    Public Enum RestraintTypes
        Outside
        Torsional
        Inside
    End Enum

    Public Property RestraintType() As RestraintTypes
        Get
            Return _restraintType
        End Get
        Set(ByVal Value As RestraintTypes)
            _restraintType = Value
        End Set
    End Property

    Friend Sub Import(ByVal sourceAttributes As System.Xml.XmlAttributeCollection)
        Dim tempStringValue As String
        For Each a As System.Xml.XmlAttribute In sourceAttributes
            With a
                Select Case .Name
                    Case "DistAlongMember"
                        ' The attribute text is converted implicitly to Double, so non-numeric
                        ' text throws.
                        _distanceAlongMember_mm = .InnerText
                    Case "Type"
                        tempStringValue = .InnerText
                        ' Text other than the three names leaves the type unchanged, which is
                        ' Outside for a new Restraint because Outside is the enum's zero value.
                        Select Case tempStringValue
                            Case "Outside"
                                _restraintType = RestraintTypes.Outside
                            Case "Torsional"
                                _restraintType = RestraintTypes.Torsional
                            Case "Inside"
                                _restraintType = RestraintTypes.Inside
                        End Select
                End Select
            End With
        Next
    End Sub

    Public Sub Export(ByVal xmlTextWriter As System.Xml.XmlTextWriter)
        With xmlTextWriter
            .WriteStartElement("Restraints")
            .WriteAttributeString("DistAlongMember", _distanceAlongMember_mm.ToString)
            Select Case _restraintType
                Case RestraintTypes.Outside
                    .WriteAttributeString("Type", "Outside")
                Case RestraintTypes.Torsional
                    .WriteAttributeString("Type", "Torsional")
                Case RestraintTypes.Inside
                    .WriteAttributeString("Type", "Inside")
            End Select
            .WriteEndElement()
        End With
    End Sub

End Class
