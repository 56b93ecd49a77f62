' Keeps a member's anti-sag components in a typed list and moves them to and from XML. Each Import
' call handles one source element: it builds a new AntiSagComponent, lets the component read that
' element's attributes, then appends it, so the list grows by one per call. Export passes the
' writer to each component in list order. Each component writes its own element, and the
' collection writes no wrapper element of its own.
Imports System.Xml

''' <summary>
''' AntiSagComponents collection
''' </summary>
Public Class AntiSagComponents
    Inherits CollectionBase

    '----------------------------------------------------------------------------------
    'Public Properties
    '----------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------
    'Default property for indexing into collection
    Default Public ReadOnly Property Item(ByVal index As Integer) As AntiSagComponent
        Get
            ' CollectionBase stores items untyped, so this cast is what makes the indexer typed;
            ' an index outside 0 to Count - 1 throws ArgumentOutOfRangeException.
            Return CType(List.Item(index), AntiSagComponent)
        End Get
    End Property

    '----------------------------------------------------------------------------------
    'Public Methods
    '----------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------
    'Add
    Public Overloads Function Add(ByVal value As AntiSagComponent) As Integer
        ' Returns the position of the new item, for example 0 for the first item added.
        Return (List.Add(value))
    End Function

    '-----------------------------------------------------------------------
    'Import
    Friend Sub Import(ByVal sourceAttributes As XmlAttributeCollection)
        Dim s As New AntiSagComponent
        s.Import(sourceAttributes)
        ' The component is added only after its Import returns, so a component whose attributes
        ' fail to convert throws before it reaches the list.
        Add(s)
    End Sub

    '-----------------------------------------------------------------------
    'Export
    Public Sub Export(ByVal xmlTextWriter As Xml.XmlTextWriter)
        With xmlTextWriter
            For Each antiSagComponent As AntiSagComponent In Me
                antiSagComponent.Export(xmlTextWriter)
            Next
        End With
    End Sub

End Class

''' <summary>
''' AntiSagComponent
''' </summary>
Public Class AntiSagComponent
    Private _componentNumber As Short       'ComponentNumber
    Private _componentType As String        'ComponentType
    '----------------------------------------------------------------------------------
    'Public Properties
    '----------------------------------------------------------------------------------

    Public Property ComponentNumber() As Short
        Get
            Return _componentNumber
        End Get
        Set(ByVal Value As Short)
            _componentNumber = Value
        End Set
    End Property
    Public Property ComponentType() As String
        Get
            Return _componentType
        End Get
        Set(ByVal Value As String)
            _componentType = Value
        End Set
    End Property


    '----------------------------------------------------------------------------------
    'Friend Methods
    '----------------------------------------------------------------------------------
    'Import-------------------------------------------------------------------------
    '----------------------------------------------------------------------------------
    Friend Sub Import(ByVal sourceAttributes As XmlAttributeCollection)
        For Each XmlAttributes As XmlAttribute In sourceAttributes
            With XmlAttributes
                ' Attributes are matched by exact, case-sensitive name and any other attribute is
                ' ignored; a field with no matching attribute keeps its earlier value, 0 or
                ' Nothing on a new component.
                Select Case .Name
                    Case "ComponentNumber"
                        ' CShort throws on text that is not a number or that falls outside -32768
                        ' to 32767, and fields read before that point keep their new values.
                        _componentNumber = CShort(.InnerText)
                    Case "ComponentType"
                        _componentType = .InnerText
                End Select
            End With
        Next
    End Sub

    '-----------------------------------------------------------------------
    'Export
    Public Sub Export(ByVal xmlTextWriter As Xml.XmlTextWriter)
        With xmlTextWriter
            ' Each component writes an element with the plural name, which is the name
            ' EavesBeam.Import looks for when it builds one component per element.
            .WriteStartElement("AntiSagComponents")
            .WriteAttributeString("ComponentNumber", _componentNumber.ToString)
            .WriteAttributeString("ComponentType", _componentType)
            .WriteEndElement()
        End With
    End Sub

End Class
