' Read-only property-grid view of a SiteDetails object: each property reads the matching value
' from the wrapped object, the DisplayName labels replace the property names, and
' SiteDetailsUISort lists the five in a fixed order.
Imports System.ComponentModel

<TypeConverter(GetType(SiteDetailsUISort))> _
Public Class SiteDetailsUIAdaptor
    Inherits Fastrak.DisplayNameObject

    Private _siteDetails As SiteDetails

    Public Sub New(ByVal siteDetails As SiteDetails)
        ' Kept by reference, so later changes to the SiteDetails appear in the grid when it next
        ' reads.
        _siteDetails = siteDetails
    End Sub

    <Fastrak.DisplayName("Location")> _
    Public ReadOnly Property Location() As String
        Get
            Return _siteDetails.Location
        End Get
    End Property

    <Fastrak.DisplayName("Ordnance Survey Reference")> _
    Public ReadOnly Property OrdnanceSurveyReference() As String
        Get
            Return _siteDetails.OrdnanceSurveyReference
        End Get
    End Property

    <Fastrak.DisplayName("Post Code")> _
    Public ReadOnly Property PostCode() As String
        Get
            Return _siteDetails.PostCode
        End Get
    End Property

    <Fastrak.DisplayName("Site Orientation (Degrees)")> _
    Public ReadOnly Property SiteOrientation_Degree() As Int16
        Get
            Return _siteDetails.SiteOrientation_Degree
        End Get
    End Property

    <Fastrak.DisplayName("Altitude (m)")> _
    Public ReadOnly Property Altitude_m() As Double
        Get
            Return _siteDetails.Altitude_m
        End Get
    End Property

End Class 'SiteDetailsUIAdaptor

Friend Class SiteDetailsUISort
    Inherits BaseSorter

    Public Sub New()
        ' These strings are matched against property names, so renaming a property without
        ' changing its entry here moves it after the listed ones, sorted by name.
        MyBase.SortOrder = New String() {"Location", "OrdnanceSurveyReference", "PostCode", "SiteOrientation_Degree", "Altitude_m"}
    End Sub

End Class 'SiteDetailsUISort
