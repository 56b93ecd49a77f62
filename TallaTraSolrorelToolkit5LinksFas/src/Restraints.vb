''' <summary>
''' Typed collection of Restraint objects. Import reads each child node named Restraints into a new
''' Restraint, and Export writes them back in list order.
''' </summary>
Public Class Restraints
    Inherits System.Collections.CollectionBase
    ''' <summary>
    ''' MemberRestraintList.Import sets this to the owning list; Restraint.StartSupportMemberId
    ''' reads it through the restraint's own Parent.
    ''' </summary>
    Private _parent As Object = Nothing
    Public Property Parent() As Object
        Get
            Return _parent
        End Get
        Set(ByVal Value As Object)
            _parent = Value
        End Set
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As TallaTra.Solrorel.Toolkit5.Links.Fastrak.Restraint
        Get
            Return CType(Me.List(index), TallaTra.Solrorel.Toolkit5.Links.Fastrak.Restraint)
        End Get
    End Property

    Public Function Add(ByVal value As Restraint) As Integer
        Return Me.List.Add(value)
    End Function

    Friend Sub Import(ByVal sourceNodes As System.Xml.XmlNodeList)
        Dim tempRestraint As Restraint
        ' Nodes with any other name are skipped. Each imported restraint gets this collection as
        ' its Parent before it is added.
        For Each a As System.Xml.XmlNode In sourceNodes
            With a
                Select Case .Name
                    Case "Restraints"
                        tempRestraint = New Restraint
                        tempRestraint.Import(.Attributes)
                        tempRestraint.Parent = Me
                        Add(tempRestraint)
                End Select
            End With
        Next
    End Sub

    Public Sub Export(ByVal xmlTextWriter As System.Xml.XmlTextWriter)
        With xmlTextWriter
            For Each restraintItem As Restraint In Me
                restraintItem.Export(xmlTextWriter)
            Next
        End With
    End Sub
End Class
