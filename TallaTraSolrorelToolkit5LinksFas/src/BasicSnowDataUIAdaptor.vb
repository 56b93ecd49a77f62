' Read-only property-grid view of a BasicSnowData: each property reads through to the wrapped
' object, the inherited descriptor shows the DisplayName text, and BasicSnowDataUISort lists
' Method Code before the snow load.
Imports System.ComponentModel

<TypeConverter(GetType(Fastrak.BasicSnowDataUISort))> _
    Public Class BasicSnowDataUIAdaptor
    Inherits Fastrak.DisplayNameObject

    Private _basicSnowData As BasicSnowData

    Public Sub New(ByVal basicSnowData As BasicSnowData)
        _basicSnowData = basicSnowData
    End Sub

    <Fastrak.DisplayName("Method Code")> _
    Public ReadOnly Property MethodCode() As String
        Get
            Return _basicSnowData.MethodCode
        End Get
    End Property

    <Fastrak.DisplayName("Basic Snow Load (kN/m²)")> _
    Public ReadOnly Property BasicSnowLoad_kNm2() As Double
        Get
            Return _basicSnowData.BasicSnowLoad_kNm2
        End Get
    End Property

End Class 'BasicSnowDataUIAdaptor

Friend Class BasicSnowDataUISort
    Inherits BaseSorter

    Public Sub New()
        ' Names must match the adaptor's property names exactly, or the property drops to the
        ' unordered tail.
        MyBase.SortOrder = New String() {"MethodCode", "BasicSnowLoad_kNm2"}
    End Sub

End Class 'BasicSnowDataUISort
