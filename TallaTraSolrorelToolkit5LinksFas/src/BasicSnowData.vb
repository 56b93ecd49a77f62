' Holds a snow method code and basic snow load and moves them to and from XML: Import reads the
' child nodes of a Snow element, and Export writes that element back with the same Code and Sb
' names.
Imports System.Xml

Public Class BasicSnowData
    Private _methodCode As String
    Private _basicSnowLoad_kNm2 As Double

    Public Sub New()
    End Sub

    Public Property MethodCode() As String
        Get
            Return _methodCode
        End Get
        Set(ByVal value As String)
            _methodCode = value
        End Set
    End Property

    Public Property BasicSnowLoad_kNm2() As Double
        Get
            Return _basicSnowLoad_kNm2
        End Get
        Set(ByVal value As Double)
            _basicSnowLoad_kNm2 = value
        End Set
    End Property

    Friend Sub Import(ByVal sourceNodes As XmlNodeList)
        For Each node As XmlNode In sourceNodes
            With node
                ' Names other than Code and Sb are skipped, and a missing element leaves its field
                ' unchanged.
                Select Case .Name
                    Case "Code"
                        _methodCode = .InnerText
                    Case "Sb"
                        ' Parsed with Visual Basic conversion, so text that is not a number throws
                        ' InvalidCastException.
                        _basicSnowLoad_kNm2 = CType(.InnerText, Double)
                End Select
            End With
        Next
    End Sub

    Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)
        With xmlTextWriter
            .WriteStartElement("Snow")
            .WriteElementString("Code", _methodCode)
            .WriteElementString("Sb", _basicSnowLoad_kNm2.ToString)
            .WriteEndElement()
        End With
    End Sub

End Class 'BasicSnowData
