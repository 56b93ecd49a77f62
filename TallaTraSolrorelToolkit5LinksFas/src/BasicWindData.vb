' Holds a wind method code, a basic wind speed and a collection of per-direction data, and moves
' them to and from XML. Import reads the child nodes of a Wind element and hands each
' DirectionalData child to the collection. Export writes the Wind element with the collection's
' entries nested inside, so the two use the same element names.
Imports System.Xml
Imports System.ComponentModel

Public Class BasicWindData
    Private _methodCode As String
    Private _basicWindSpeedVb_ms As Double
    ''' <summary>
    ''' Created in the constructor; Import and Export call into it without checking for Nothing.
    ''' </summary>
    Private _directionalData As DirectionalData

    Public Property MethodCode() As String
        Get
            Return _methodCode
        End Get
        Set(ByVal value As String)
            _methodCode = value
        End Set
    End Property

    Public Property BasicWindSpeedVb_ms() As Double
        Get
            Return _basicWindSpeedVb_ms
        End Get
        Set(ByVal value As Double)
            _basicWindSpeedVb_ms = value
        End Set
    End Property

    <DefaultValue(False), Browsable(False)> _
        Public Property DirectionalData() As DirectionalData
        Get
            Return _directionalData
        End Get
        Set(ByVal value As DirectionalData)
            _directionalData = value
        End Set
    End Property

    Friend Sub Import(ByVal sourceNodes As XmlNodeList)
        For Each node As XmlNode In sourceNodes
            With node
                Select Case .Name
                    Case "Code"
                        _methodCode = .InnerText
                    Case "Vb"
                        _basicWindSpeedVb_ms = CType(.InnerText, Double)
                    Case "DirectionalData"
                        ' Each DirectionalData element appends one Direction, so several siblings
                        ' give several directions, and importing twice into one instance keeps the
                        ' earlier ones.
                        _directionalData.Import(.ChildNodes)
                End Select
            End With
        Next
    End Sub

    Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)
        With xmlTextWriter
            .WriteStartElement("Wind")
            .WriteElementString("Code", _methodCode)
            .WriteElementString("Vb", _basicWindSpeedVb_ms.ToString)
            _directionalData.Export(xmlTextWriter)
            .WriteEndElement()
        End With
    End Sub

    Public Sub New()
        _directionalData = New DirectionalData
    End Sub

End Class 'BasicWindData
