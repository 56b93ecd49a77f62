' Holds the result row for one wind-load zone of a roof face. It keeps the zone's identity and
' dimensions copied from the external pressure data, the external and internal load texts, and the
' resultant pressure and suction loads. The owning zones collection fills every field when it
' calculates. OverallAppliedLoads turns the two numeric results into one display string and leaves
' out whichever is zero.
Option Explicit On
Option Strict On

#Region "Imports statements"

#End Region

Public Class OverallAppliedWindLoadZone
#Region " Properties "

    Private _parent As Object = Nothing
    ''' <summary>
    ''' Position of the zone, as given by the external pressure coefficient zone it was copied from.
    ''' </summary>
    Private _zoneIndex As Integer
    ' e.g. "D"
    Private _zoneString As String = ""
    ' Values of variables denoting the dimensions of the zone
    Private _zoneDimensions As ZoneDimensions = Nothing
    ' The 'normal' incidence angle applied to this zone of roofing (in degrees)
    Private _theta_degrees As Single = 0
    ' Building length, L, of enclosed part of the building
    Private _dim_L As Single = 0
    ' Building width, W, of enclosed part of the building
    Private _dim_W As Single = 0
    ' Dimension, h, of the enclosed part of the building
    Private _dim_H As Single = 0
    ''' <summary>
    ''' Gap dimension copied unchanged from the matching external pressure coefficient zone.
    ''' </summary>
    Private _dim_gap As Single = 0
    ' Applied external pressure/suction pressure coefficients on this zone
    Private _externalAppliedLoads As String = ""
    ' Applied internal pressure/suction pressure coefficients on this zone
    Private _internalAppliedLoads As String = ""
    ' Resultant Overall Applied Pressure Load
    Private _overallAppliedLoad_Pressure As Double = 0
    ' Resultant Overall Applied Suction Load
    Private _overallAppliedLoad_Suction As Double = 0

    <Xml.Serialization.XmlIgnore()> _
    Public Property Parent() As Object
        Get
            Parent = _parent
        End Get
        Set(ByVal Value As Object)
            _parent = Value
        End Set
    End Property

    Public Property ZoneIndex() As Integer
        Get
            ZoneIndex = _zoneIndex
        End Get
        Set(ByVal Value As Integer)
            _zoneIndex = Value
        End Set
    End Property

    Public Property ZoneString() As String
        Get
            ZoneString = _zoneString
        End Get
        Set(ByVal Value As String)
            _zoneString = Value
        End Set
    End Property

    Public Property ZoneDimensions() As ZoneDimensions
        Get
            ZoneDimensions = _zoneDimensions
        End Get
        Set(ByVal Value As ZoneDimensions)
            _zoneDimensions = Value
        End Set
    End Property

    Public ReadOnly Property ZoneDimensionsString() As String
        Get
            ' Reads through the dimensions object, so ZoneDimensions must not be Nothing when this
            ' is read; both constructors create one.
            ZoneDimensionsString = (Me._zoneDimensions.DimensionString)
        End Get
    End Property

    Public Property Theta_degrees() As Single
        Get
            Theta_degrees = _theta_degrees
        End Get
        Set(ByVal Value As Single)
            _theta_degrees = Value
        End Set
    End Property

    Public Property Dim_L() As Single
        Get
            Dim_L = _dim_L
        End Get
        Set(ByVal Value As Single)
            _dim_L = Value
        End Set
    End Property

    Public Property Dim_W() As Single
        Get
            Dim_W = _dim_W
        End Get
        Set(ByVal Value As Single)
            _dim_W = Value
        End Set
    End Property

    Public Property Dim_H() As Single
        Get
            Dim_H = _dim_H
        End Get
        Set(ByVal Value As Single)
            _dim_H = Value
        End Set
    End Property

    Public Property Dim_gap() As Single
        Get
            Dim_gap = _dim_gap
        End Get
        Set(ByVal Value As Single)
            _dim_gap = Value
        End Set
    End Property

    Public Property ExternalAppliedLoads() As String
        Get
            ExternalAppliedLoads = _externalAppliedLoads
        End Get
        Set(ByVal Value As String)
            _externalAppliedLoads = Value
        End Set
    End Property

    Public Property InternalAppliedLoads() As String
        Get
            InternalAppliedLoads = _internalAppliedLoads
        End Get
        Set(ByVal Value As String)
            _internalAppliedLoads = Value
        End Set
    End Property

    ''' <summary>
    ''' Set by the zones collection to the largest external-minus-internal combination, which is
    ''' never below zero.
    ''' </summary>
    Public Property OverallAppliedLoad_Pressure() As Double
        Get
            OverallAppliedLoad_Pressure = _overallAppliedLoad_Pressure
        End Get
        Set(ByVal Value As Double)
            _overallAppliedLoad_Pressure = Value
        End Set
    End Property

    Public Property OverallAppliedLoad_Suction() As Double
        Get
            OverallAppliedLoad_Suction = _overallAppliedLoad_Suction
        End Get
        Set(ByVal Value As Double)
            _overallAppliedLoad_Suction = Value
        End Set
    End Property

    ''' <summary>
    ''' Display text combining the two resultant loads, used as a bound column by the zones
    ''' collection.
    ''' </summary>
    Public ReadOnly Property OverallAppliedLoads() As String
        Get
            Dim value As String
            Dim returnValue As String = ""
            ' The third format section, "#", renders zero as an empty string, and a value that
            ' rounds to 0.000 falls into that section too, so a zero result drops out of the text.
            value = Format(_overallAppliedLoad_Pressure, "+0.000;-0.000;#")
            If value.Trim <> "" Then returnValue = value
            value = Format(_overallAppliedLoad_Suction, "+0.000;-0.000;#")
            If value.Trim <> "" Then
                ' The separator is added only when a pressure part already exists.
                If returnValue.Trim <> "" Then returnValue = returnValue & ", "
                returnValue = returnValue & value
            End If
            ' Example: pressure 0.45 and suction -1.2 give "+0.450, -1.200 kN/m²", pressure 0 and
            ' suction -1.2 give "-1.200 kN/m²", and both zero give an empty string with no unit.
            If returnValue.Trim <> "" Then returnValue = returnValue & " kN/m²"
            Return returnValue
        End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New()
        ' Every zone starts with its own dimensions object, which the zones collection later
        ' replaces with the one from the external pressure zone.
        _zoneDimensions = New ZoneDimensions()
    End Sub

    Public Sub New(ByVal parent As Object)
        MyClass.New()
        _parent = parent
    End Sub

#End Region

#Region " Methods "

    Public Sub Calculate()
    End Sub

#End Region

#Region " Private methods "

    Private Function ReverseSign(ByVal value As Double) As Double
        Return (0 - value)
    End Function

#End Region

End Class
