''' <summary>
''' Typed collection of Sleeve objects. Import builds a Sleeve from each child node named Sleeves,
''' passing the node's attributes and children, and Export writes the sleeves back in list order.
''' </summary>
Public Class Sleeves
    Inherits System.Collections.CollectionBase

    Default ReadOnly Property Item(ByVal index As Integer) As Sleeve
        Get
            Return CType(Me.List(index), TallaTra.Solrorel.Toolkit5.Links.Fastrak.Sleeve)
        End Get
    End Property

    Function Add(ByVal value As Sleeve) As Integer
        Return Me.List.Add(value)
    End Function

    Friend Sub Import(ByVal sourceNodes As System.Xml.XmlNodeList)
        Dim tempSleeve As Sleeve
        For Each a As System.Xml.XmlNode In sourceNodes
            With a
                ' Nodes with other names are ignored. Unlike restraints, sleeves get no parent
                ' link.
                Select Case .Name
                    Case "Sleeves"
                        tempSleeve = New Sleeve
                        tempSleeve.Import(.Attributes, .ChildNodes)
                        Add(tempSleeve)
                End Select
            End With
        Next
    End Sub

    Public Sub Export(ByVal xmlTextWriter As System.Xml.XmlTextWriter)
        With xmlTextWriter
            For Each sleeveItem As Sleeve In Me
                sleeveItem.Export(xmlTextWriter)
            Next
        End With
    End Sub
End Class
