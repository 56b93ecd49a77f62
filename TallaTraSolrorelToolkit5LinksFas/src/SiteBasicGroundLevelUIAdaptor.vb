' Read-only property-grid view of one SiteGroundLevel, showing its level under the label Ground
' Level (mm), with SiteGroundLevelUISort fixing the property's position.
Imports System.ComponentModel

<TypeConverter(GetType(Fastrak.SiteGroundLevelUISort))> _
Public Class SiteGroundLevelUIAdaptor
    Inherits Fastrak.DisplayNameObject

    Private _siteGroundLevel As SiteGroundLevel

    Public Sub New(ByVal siteGroundLevel As SiteGroundLevel)
        _siteGroundLevel = siteGroundLevel
    End Sub

    <Fastrak.DisplayName("Ground Level (mm)")> _
    Public ReadOnly Property GroundLevel_mm() As Integer
        Get
            ' Reads through on each call, so the grid shows the current value of the wrapped
            ' object.
            Return _siteGroundLevel.GroundLevel_mm
        End Get
    End Property

End Class 'SiteGroundLevelUIAdaptor

Friend Class SiteGroundLevelUISort
    Inherits BaseSorter

    Public Sub New()
        MyBase.SortOrder = New String() {"GroundLevel_mm"}
    End Sub

End Class 'SiteGroundLevelUISort
