' Per-direction wind parameters and the collection that holds them, with XML reading and writing.
' DirectionalData is a typed list of Direction objects. Its Import builds one Direction from the
' children of a single DirectionalData element and appends it, and its Export asks each Direction
' to write its own DirectionalData element, adding no wrapper of its own. Direction matches child
' elements by name to fill its fields and writes them back under the same names, so a written
' entry reads back into an equal one when both steps run under the same culture.
Imports System.Xml

Public Class DirectionalData
    Inherits CollectionBase

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Casts the stored item to Direction; an index outside 0 to Count-1 throws
    ''' ArgumentOutOfRangeException from the underlying list.
    ''' </summary>
    Public Overloads Default ReadOnly Property Item(ByVal index As Integer) As Direction
        Get
            Return CType(MyBase.List(index), Direction)
        End Get
    End Property

    ''' <summary>
    ''' Returns the new item's zero-based index.
    ''' </summary>
    Public Overloads Function Add(ByVal value As Direction) As Integer
        Return MyBase.List.Add(value)
    End Function

    Friend Sub Import(ByVal sourceNodes As XmlNodeList)
        ' A fresh Direction starts with zero values and Sea roughness, and any element missing
        ' from the source leaves those values as they are.
        Dim newDirection As New Direction
        newDirection.Import(sourceNodes)
        Add(newDirection)
    End Sub

    Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)
        With xmlTextWriter
            Dim currentDirection As Direction
            ' Each entry writes a whole DirectionalData element, so an empty collection writes
            ' nothing at all.
            For Each currentDirection In Me
                currentDirection.Export(xmlTextWriter)
            Next
        End With
    End Sub

End Class 'DirectionalData

Public Class Direction

    ''' <summary>
    ''' Sea has value 0, so a Direction whose GroundRoughness element is absent or unrecognised
    ''' stays Sea; Export writes the member name rather than the number.
    ''' </summary>
    Public Enum GroundRoughnessTypes
        Sea = 0
        Country = 1
        Town = 2
    End Enum

    ''' <summary>
    ''' Int16 caps the imported direction at 32767; larger text throws OverflowException on import.
    ''' </summary>
    Private _windDirection_Degree As Int16
    Private _groundRoughness As GroundRoughnessTypes
    ''' <summary>
    ''' The obstruction sizes and distances are whole numbers, so imported text with a fraction is
    ''' rounded to even: 2.5 becomes 2 and 3.5 becomes 4.
    ''' </summary>
    Private _obstructionHeight_Ho_m As Integer
    Private _obstructionSpacing_Xo_m As Integer
    Private _distanceToSea_km As Integer
    Private _distanceToTown_km As Integer
    Private _altitudeFactor_Sa As Double
    Private _seasonalFactor_Ss As Double
    Private _probabilityFactor_Sp As Double
    Private _topographicIncrement_Sh As Double

    Public Sub New()
    End Sub

    Public Property WindDirection_Degree() As Int16
        Get
            Return _windDirection_Degree
        End Get
        Set(ByVal value As Int16)
            _windDirection_Degree = value
        End Set
    End Property

    Public Property GroundRoughness() As GroundRoughnessTypes
        Get
            Return _groundRoughness
        End Get
        Set(ByVal value As GroundRoughnessTypes)
            _groundRoughness = value
        End Set
    End Property

    Public Property ObstructionHeight_Ho_m() As Integer
        Get
            Return _obstructionHeight_Ho_m
        End Get
        Set(ByVal value As Integer)
            _obstructionHeight_Ho_m = value
        End Set
    End Property

    Public Property ObstructionSpacing_Xo_m() As Integer
        Get
            Return _obstructionSpacing_Xo_m
        End Get
        Set(ByVal value As Integer)
            _obstructionSpacing_Xo_m = value
        End Set
    End Property

    Public Property DistanceToSea_km() As Integer
        Get
            Return _distanceToSea_km
        End Get
        Set(ByVal value As Integer)
            _distanceToSea_km = value
        End Set
    End Property

    Public Property DistanceToTown_km() As Integer
        Get
            Return _distanceToTown_km
        End Get
        Set(ByVal value As Integer)
            _distanceToTown_km = value
        End Set
    End Property

    Public Property AltitudeFactor_Sa() As Double
        Get
            Return _altitudeFactor_Sa
        End Get
        Set(ByVal value As Double)
            _altitudeFactor_Sa = value
        End Set
    End Property

    Public Property SeasonalFactor_Ss() As Double
        Get
            Return _seasonalFactor_Ss
        End Get
        Set(ByVal value As Double)
            _seasonalFactor_Ss = value
        End Set
    End Property

    Public Property ProbabilityFactor_Sp() As Double
        Get
            Return _probabilityFactor_Sp
        End Get
        Set(ByVal value As Double)
            _probabilityFactor_Sp = value
        End Set
    End Property

    Public Property TopographicIncrement_Sh() As Double
        Get
            Return _topographicIncrement_Sh
        End Get
        Set(ByVal value As Double)
            _topographicIncrement_Sh = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the children of one DirectionalData element; unknown names are ignored.
    ''' </summary>
    Friend Sub Import(ByVal sourceNodes As XmlNodeList)
        For Each node As XmlNode In sourceNodes
            With node
                Select Case .Name
                    Case "WindDirection"
                        _windDirection_Degree = CType(.InnerText, Int16)
                    Case "GroundRoughness"
                        ' Matching is exact and case-sensitive, so text such as sea leaves the
                        ' previous value; the accepted names are the ones the enum's ToString
                        ' produces in Export.
                        Select Case .InnerText
                            Case "Sea"
                                _groundRoughness = GroundRoughnessTypes.Sea
                            Case "Country"
                                _groundRoughness = GroundRoughnessTypes.Country
                            Case "Town"
                                _groundRoughness = GroundRoughnessTypes.Town
                        End Select
                    Case "Ho"
                        _obstructionHeight_Ho_m = CType(.InnerText, Int32)
                    Case "Xo"
                        _obstructionSpacing_Xo_m = CType(.InnerText, Int32)
                    Case "DistToSea"
                        _distanceToSea_km = CType(.InnerText, Int32)
                    Case "DistToTown"
                        _distanceToTown_km = CType(.InnerText, Int32)
                    Case "Sa"
                        _altitudeFactor_Sa = CType(.InnerText, Double)
                    Case "Ss"
                        _seasonalFactor_Ss = CType(.InnerText, Double)
                    Case "Sp"
                        _probabilityFactor_Sp = CType(.InnerText, Double)
                    Case "Sh"
                        _topographicIncrement_Sh = CType(.InnerText, Double)
                End Select
            End With
        Next
    End Sub

    ''' <summary>
    ''' Writes the element whose children Import reads, in a fixed order.
    ''' </summary>
    Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)
        With xmlTextWriter
            .WriteStartElement("DirectionalData")
            ' Numbers use the current culture here and in Import's CType, so decimal separators
            ' match only when both run under the same culture.
            .WriteElementString("WindDirection", _windDirection_Degree.ToString)
            .WriteElementString("GroundRoughness", _groundRoughness.ToString)
            .WriteElementString("Ho", _obstructionHeight_Ho_m.ToString)
            .WriteElementString("Xo", _obstructionSpacing_Xo_m.ToString)
            .WriteElementString("DistToSea", _distanceToSea_km.ToString)
            .WriteElementString("DistToTown", _distanceToTown_km.ToString)
            .WriteElementString("Sa", _altitudeFactor_Sa.ToString)
            .WriteElementString("Ss", _seasonalFactor_Ss.ToString)
            .WriteElementString("Sp", _probabilityFactor_Sp.ToString)
            .WriteElementString("Sh", _topographicIncrement_Sh.ToString)
            .WriteEndElement()
        End With
    End Sub

End Class 'Direction
