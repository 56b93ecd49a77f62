''' <summary>
''' Stands in for the BRE pressure-coefficient component (ProgId "BreCp2_2XControl3.BreCp2_2X"),
''' which BreApps creates by ProgId and calls late-bound. It has only the members the program
''' calls. For the roof type (TypeIndex), wind angle (Theta) and pitch (Roof_Pitch) set, it names
''' the roof zones by the BS 6399-2 letters the program draws and gives each zone's external
''' pressure coefficient Cpe, for pressure or for suction, interpolated by pitch in the published
''' cpe,10 figures of EN 1991-1-4 (tables 7.2 to 7.4, whose zone layouts match). A hipped roof
''' takes the duo-pitch figures; a flat roof those of sharp eaves, whatever its eaves.
''' Breadth and depth follow the wind angle; the zone scaling length b is the smaller of the
''' breadth and twice the height.
''' It answers unlicensed unless a test called StandInLicence.Register.
''' </summary>
<ProgId("BreCp2_2XControl3.BreCp2_2X")>
Public Class BreCp2_2X

    ' Each row: pitch (degrees), then for each zone its suction and its pressure Cpe.
    ' Flat roof, any wind angle: zones A B C D.
    Private Shared ReadOnly FlatRoof As Double(,) = {{0, -1.8, -1.8, -1.2, -1.2, -0.7, -0.7, -0.2, 0.2}}
    ' Mono-pitch roof, wind on the low eaves (negative pitch: on the high eaves): zones A B C.
    Private Shared ReadOnly MonoAcross As Double(,) = {
        {-75, -0.5, -0.5, -0.5, -0.5, -0.5, -0.5},
        {-60, -0.5, -0.5, -0.5, -0.5, -0.5, -0.5},
        {-45, -0.6, -0.6, -0.5, -0.5, -0.7, -0.7},
        {-30, -1.1, -1.1, -0.8, -0.8, -0.8, -0.8},
        {-15, -2.5, -2.5, -1.3, -1.3, -0.9, -0.9},
        {-5, -2.3, -2.3, -1.3, -1.3, -0.8, -0.8},
        {5, -1.7, 0, -1.2, 0, -0.6, 0},
        {15, -0.9, 0.2, -0.8, 0.2, -0.3, 0.2},
        {30, -0.5, 0.7, -0.5, 0.7, -0.2, 0.4},
        {45, 0, 0.7, 0, 0.7, 0, 0.6},
        {60, 0.7, 0.7, 0.7, 0.7, 0.7, 0.7},
        {75, 0.8, 0.8, 0.8, 0.8, 0.8, 0.8}}
    ' Mono-pitch roof, wind along the eaves: zones AU AL B C D.
    Private Shared ReadOnly MonoAlong As Double(,) = {
        {5, -2.1, -2.1, -2.1, -2.1, -1.8, -1.8, -0.6, -0.6, -0.5, -0.5},
        {15, -2.4, -2.4, -1.6, -1.6, -1.9, -1.9, -0.8, -0.8, -0.7, -0.7},
        {30, -2.1, -2.1, -1.3, -1.3, -1.5, -1.5, -1.0, -1.0, -0.8, -0.8},
        {45, -1.5, -1.5, -1.3, -1.3, -1.4, -1.4, -1.0, -1.0, -0.9, -0.9},
        {60, -1.2, -1.2, -1.2, -1.2, -1.2, -1.2, -1.0, -1.0, -0.7, -0.7},
        {75, -1.2, -1.2, -1.2, -1.2, -1.2, -1.2, -1.0, -1.0, -0.5, -0.5}}
    ' Duo-pitch roof, wind across the ridge: windward A B C, leeward rest, then leeward ridge strip.
    Private Shared ReadOnly DuoAcross As Double(,) = {
        {-45, -0.6, -0.6, -0.6, -0.6, -0.8, -0.8, -0.7, -0.7, -1.0, -1.0},
        {-30, -1.1, -1.1, -0.8, -0.8, -0.8, -0.8, -0.6, -0.6, -0.8, -0.8},
        {-15, -2.5, -2.5, -1.3, -1.3, -0.9, -0.9, -0.5, -0.5, -0.7, -0.7},
        {-5, -2.3, -2.3, -1.2, -1.2, -0.8, -0.8, -0.6, 0.2, -0.6, 0.2},
        {5, -1.7, 0, -1.2, 0, -0.6, 0, -0.6, -0.6, -0.6, 0.2},
        {15, -0.9, 0.2, -0.8, 0.2, -0.3, 0.2, -0.4, 0, -1.0, 0},
        {30, -0.5, 0.7, -0.5, 0.7, -0.2, 0.4, -0.4, 0, -0.5, 0},
        {45, 0, 0.7, 0, 0.7, 0, 0.6, -0.2, 0, -0.3, 0},
        {60, 0.7, 0.7, 0.7, 0.7, 0.7, 0.7, -0.2, -0.2, -0.3, -0.3},
        {75, 0.8, 0.8, 0.8, 0.8, 0.8, 0.8, -0.2, -0.2, -0.3, -0.3}}
    ' Duo-pitch roof, wind along the ridge: zones A B C D.
    Private Shared ReadOnly DuoAlong As Double(,) = {
        {-45, -1.4, -1.4, -1.2, -1.2, -1.0, -1.0, -0.9, -0.9},
        {-30, -1.5, -1.5, -1.2, -1.2, -1.0, -1.0, -0.9, -0.9},
        {-15, -1.9, -1.9, -1.2, -1.2, -0.8, -0.8, -0.8, -0.8},
        {-5, -1.8, -1.8, -1.2, -1.2, -0.7, -0.7, -0.6, -0.6},
        {5, -1.6, -1.6, -1.3, -1.3, -0.7, -0.7, -0.6, -0.6},
        {15, -1.3, -1.3, -1.3, -1.3, -0.6, -0.6, -0.5, -0.5},
        {30, -1.1, -1.1, -1.4, -1.4, -0.8, -0.8, -0.5, -0.5},
        {45, -1.1, -1.1, -1.4, -1.4, -0.9, -0.9, -0.5, -0.5},
        {60, -1.1, -1.1, -1.2, -1.2, -0.8, -0.8, -0.5, -0.5},
        {75, -1.1, -1.1, -1.2, -1.2, -0.8, -0.8, -0.5, -0.5}}

    Public Property Method As Integer
    Public Property AutoBreadth As Boolean
    Public Property Reporting As Integer
    Public Property Solidity As Double
    Public Property Dim_gap As Double
    Public Property Barrel_r As Double
    Public Property Eaves_Pitch As Double
    Public Property Eaves_Radius As Double
    Public Property Parapet_H As Double
    Public Property TypeIndex As Integer
    Public Property Dim_L As Double
    Public Property Dim_W As Double
    Public Property Dim_H As Double
    Public Property Theta As Double
    Public Property ZoneIndex As Integer
    Public Property Roof_Pitch As Double
    Public Property Suction As Boolean

    Public ReadOnly Property licensed() As Boolean
        Get
            Return StandInLicence.Registered
        End Get
    End Property

    ''' <summary>
    ''' Licenses nothing, whatever the key: only StandInLicence.Register does.
    ''' </summary>
    Public Function Authorize(ByVal key As String) As Boolean
        Return licensed
    End Function

    Public ReadOnly Property Valid() As Boolean
        Get
            Dim names As String() = Nothing, columns As Integer() = Nothing, table As Double(,) = Nothing, pitch As Double
            Layout(names, columns, table, pitch)
            Return ZoneIndex >= 0 AndAlso ZoneIndex < names.Length AndAlso names(ZoneIndex) <> ""
        End Get
    End Property

    Public ReadOnly Property ZoneString() As String
        Get
            Dim names As String() = Nothing, columns As Integer() = Nothing, table As Double(,) = Nothing, pitch As Double
            Layout(names, columns, table, pitch)
            Return If(Valid, names(ZoneIndex), "")
        End Get
    End Property

    Public ReadOnly Property Cpe() As Double
        Get
            Dim names As String() = Nothing, columns As Integer() = Nothing, table As Double(,) = Nothing, pitch As Double
            Layout(names, columns, table, pitch)
            If Not Valid Then Return 0
            Dim column As Integer = 1 + 2 * columns(ZoneIndex) + If(Suction, 0, 1)
            Dim last As Integer = table.GetUpperBound(0)
            If pitch <= table(0, 0) Then Return table(0, column)
            For row As Integer = 1 To last
                If pitch <= table(row, 0) Then
                    Return table(row - 1, column) + (pitch - table(row - 1, 0)) / (table(row, 0) - table(row - 1, 0)) * (table(row, column) - table(row - 1, column))
                End If
            Next
            Return table(last, column)
        End Get
    End Property

    Public ReadOnly Property Breadth() As Double
        Get
            Return If(Along(), Dim_W, Dim_L)
        End Get
    End Property

    Public ReadOnly Property Depth() As Double
        Get
            Return If(Along(), Dim_L, Dim_W)
        End Get
    End Property

    Public ReadOnly Property Scale_b() As Double
        Get
            Return Math.Min(Breadth, 2 * Dim_H)
        End Get
    End Property

    ''' <summary>
    ''' True when the wind (Theta 90 or 270, give or take) blows along the ridge and eaves.
    ''' </summary>
    Private Function Along() As Boolean
        Return CInt(Math.Round(Theta / 90)) Mod 2 = 1
    End Function

    ''' <summary>
    ''' The zone letters by ZoneIndex ("" where there is none), each zone's column in the table of
    ''' its roof type and wind angle, and the pitch to look up.
    ''' </summary>
    Private Sub Layout(ByRef names As String(), ByRef columns As Integer(), ByRef table As Double(,), ByRef pitch As Double)
        pitch = Roof_Pitch
        names = New String() {}
        Select Case TypeIndex
            Case 2 ' flat
                names = {"A", "B", "C", "D"} : columns = {0, 1, 2, 3} : table = FlatRoof
            Case 3 ' mono-pitched
                If Along() Then
                    names = {"AU", "AL", "B", "C", "D"} : columns = {0, 1, 2, 3, 4} : table = MonoAlong
                    pitch = Math.Abs(Roof_Pitch)
                Else
                    names = {"A", "B", "C"} : columns = {0, 1, 2} : table = MonoAcross
                    ' At 180 the wind meets the other eaves.
                    If Math.Round(Theta / 90) = 2 Then pitch = -Roof_Pitch
                End If
            Case 4, 5 ' duo-pitched, hipped
                If Along() Then
                    names = {"A", "B", "C", "D"} : columns = {0, 1, 2, 3} : table = DuoAlong
                Else
                    ' E and F lie in the leeward strip by the ridge, G on the rest of the leeward slope.
                    names = {"A", "B", "C", "", "E", "F", "G"} : columns = {0, 1, 2, -1, 4, 4, 3} : table = DuoAcross
                End If
        End Select
    End Sub

End Class
