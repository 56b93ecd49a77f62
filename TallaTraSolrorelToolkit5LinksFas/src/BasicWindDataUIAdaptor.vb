' Read-only property-grid view of a BasicWindData that shows its method code and basic wind speed
' under the DisplayName texts, ordered by BasicWindDataUISort; the directional data is not exposed
' here.
Imports System.ComponentModel

<TypeConverter(GetType(Fastrak.BasicWindDataUISort))> _
    Public Class BasicWindDataUIAdaptor
    Inherits Fastrak.DisplayNameObject

    Private _basicWindData As BasicWindData

    Public Sub New(ByVal basicWindData As BasicWindData)
        _basicWindData = basicWindData
    End Sub

    <Fastrak.DisplayName("Method Code")> _
    Public ReadOnly Property MethodCode() As String
        Get
            Return _basicWindData.MethodCode
        End Get
    End Property

    <Fastrak.DisplayName("Vb - Basic Wind Speed (m/s)")> _
    Public ReadOnly Property BasicWindSpeedVb_ms() As Double
        Get
            Return _basicWindData.BasicWindSpeedVb_ms
        End Get
    End Property

End Class 'BasicWindDataUIAdaptor

Friend Class BasicWindDataUISort
    Inherits BaseSorter

    Public Sub New()
        ' Listed names go first in this order; a renamed property would no longer match and would
        ' fall to the end.
        MyBase.SortOrder = New String() {"MethodCode", "BasicWindSpeedVb_ms"}
    End Sub

End Class 'BasicWindDataUISort
