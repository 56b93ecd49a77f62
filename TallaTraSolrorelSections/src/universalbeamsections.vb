' A typed list of UniversalBeamSection with lookup by index or by section reference, and with XML
' import and export. It mirrors MultichannelSections, while reading and writing each section's
' fields is left to the section's own Import and Export.
Imports System.Xml.Serialization
Imports System.Xml


'*** a collection of UniversalBeamSection ***

Public Class UniversalBeamSections
Inherits CollectionBase

Private _parent As Object = Nothing

    ''' <summary>
    ''' XmlIgnore keeps the untyped owner reference out of XmlSerializer output.
    ''' </summary>
    <XmlIgnore()> _
    Public Property Parent() As Object
        Get
            Return (_parent)
        End Get
        Set(ByVal Value As Object)
            _parent = Value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal parentObject As Object)
        Me.New()
        Me._parent = parentObject
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As UniversalBeamSection
        Get
            Return DirectCast(List(index), UniversalBeamSection)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal sectionReference As String) As UniversalBeamSection
        Get

            ' The first match wins; with no match the loop ends and Nothing is returned.
            For Each universalBeamSection As UniversalBeamSection In Me
                If universalBeamSection.SectionReference = sectionReference Then
                    Return universalBeamSection
                End If
            Next

        End Get
    End Property

    Public Function Add(ByVal value As UniversalBeamSection) As Integer
        Dim newIndex As Integer = List.Add(value)
        Return newIndex
    End Function

    Friend Sub Import(ByVal sourceNodes As XmlNodeList)
        Dim sourceNode As XmlNode
        ' Appends one new section per node in document order and keeps existing items, so a second
        ' import duplicates them.
        For Each sourceNode In sourceNodes
            With sourceNode
                Dim universalBeamSection As New UniversalBeamSection()
                universalBeamSection.Import(.ChildNodes)
                Me.Add(universalBeamSection)
            End With
        Next
    End Sub

    Public Sub Export(ByVal writer As XmlTextWriter)
        ' Nothing is written for an empty collection, not even the UniversalBeamSections wrapper,
        ' so readers must allow that element to be absent.
        If Count > 0 Then
            With writer
                .WriteStartElement("UniversalBeamSections")
                For Each universalBeamSection As UniversalBeamSection In Me
                    universalBeamSection.Export(writer)
                Next
                .WriteEndElement()
            End With
        End If
    End Sub
End Class
