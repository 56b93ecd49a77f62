' A list of ground levels in millimetres, stored in XML as one space-separated text element:
' Import parses that text into SiteGroundLevel items, and Export writes them back as the
' SiteGroundLevels element.
Imports System.Xml

Public Class SiteGroundLevels
    Inherits CollectionBase

    Public Sub New()
    End Sub

    Public Overloads Default ReadOnly Property Item(ByVal index As Integer) As SiteGroundLevel
        Get
            Return CType(MyBase.List.Item(index), SiteGroundLevel)
        End Get
    End Property

    Public Overloads Function Add(ByVal value As SiteGroundLevel) As Integer
        Return MyBase.List.Add(value)
    End Function

    Friend Sub Import(ByVal innerText As String)
        ' Splitting on single spaces leaves empty pieces where spaces repeat; those are skipped,
        ' so "100  250" gives two levels.
        Dim groundLevels As String() = Split(innerText.Trim, " ")
        For Each groundLevel As String In groundLevels
            If groundLevel.Length <> 0 Then
                Dim newGroundLevel As New SiteGroundLevel
                ' Implicit string-to-Integer conversion: non-numeric text throws
                ' InvalidCastException, and 100.0 as written by Export reads back as 100.
                newGroundLevel.GroundLevel_mm = groundLevel
                Add(newGroundLevel)
            End If
        Next
    End Sub

    Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)
        Dim result As String = ""
        Dim currentGroundLevel As SiteGroundLevel
        For Each currentGroundLevel In Me
            ' The 0.0 format adds one decimal, so 100 is written as 100.0; TrimEnd drops the last
            ' space, and an empty list writes empty text.
            result &= currentGroundLevel.GroundLevel_mm.ToString("0.0") & " "
        Next
        xmlTextWriter.WriteElementString("SiteGroundLevels", result.TrimEnd())
    End Sub

End Class 'SiteGroundLevels

Public Class SiteGroundLevel

    Private _groundLevel_mm As Integer

    Public Sub New()
    End Sub

    Public Property GroundLevel_mm() As Integer
        Get
            Return _groundLevel_mm
        End Get
        Set(ByVal value As Integer)
            _groundLevel_mm = value
        End Set
    End Property

End Class 'SiteGroundLevel
