''' <summary>
''' Stands in for the BRE wind component (ProgId "BVe2_2XControl1.BVe2_2X"), which BreApps creates
''' by ProgId and calls late-bound. It has only the members the program calls. Every value is
''' worked out from the inputs the program set, in the plainest form of the BS 6399-2 method the
''' names follow: Vs = Vb Sa Sd Ss Sp, Ve = Vs Sb, q = 0.613 Ve² (N/m²) and the size effect Ca.
''' Where the code's tables are not to hand, the fetch and turbulence factors come from the
''' logarithmic wind profile over sea, country or town roughness, and the topographic location
''' factor from the published orography curves.
''' It answers unlicensed unless a test called StandInLicence.Register. A site can't be looked up
''' here and its dialogs can't be shown: they answer OK at once, keeping the site data as set.
''' </summary>
<ProgId("BVe2_2XControl1.BVe2_2X")>
Public Class BVe2_2X

    ' Direction factor Sd of the sectors 0, 30, ..., 330 degrees (BS 6399-2 Table 3).
    Private Shared ReadOnly DirectionFactors As Single() = {0.78, 0.73, 0.73, 0.74, 0.73, 0.8, 0.85, 0.93, 1.0, 0.99, 0.91, 0.82}
    ' Seasonal factors of one-month periods, January to December (BS 6399-2 Annex D).
    Private Shared ReadOnly MonthFactors As Single() = {0.98, 0.83, 0.82, 0.75, 0.69, 0.66, 0.62, 0.71, 0.82, 0.82, 0.88, 0.94}
    ' Gust peak factor gt of the standard 5 m diagonal.
    Private Const PeakFactor5m As Double = 3.44
    ' Roughness lengths (m) of sea, country and town terrain.
    Private Const SeaZ0 As Double = 0.003, CountryZ0 As Double = 0.03, TownZ0 As Double = 0.3

    ' Terrain of each sector: crest height Z, site from crest X, upwind and downwind lengths LU
    ' and LD, base altitude, obstruction height Ho and spacing Xo (m), distance to sea and in
    ' town (km).
    Private _crestHt(11), _crestX(11), _upwLen(11), _dnwLen(11), _baseAlt(11), _obsHt(11), _obsSep(11), _toSea(11), _inTown(11) As Single

    Public Property SiteID As String = ""
    Public Property SiteAltitude As Single
    Public Property BaseV As Single
    Public Property Risk As Single = 0.02F
    Public Property Season As Integer
    Public Property StartMonth As Integer
    Public Property TopogMode As Integer
    Public Property H As Single
    Public Property A As Single
    Public Property Units As Integer
    Public Property AutoWizard As Boolean
    Public Property AutoSite As Boolean
    Public Property Tick As Integer
    Public Property SiteAltWarn As Boolean

#Region "Licence"
    Public ReadOnly Property AccessMode() As Integer
        Get
            Return 0
        End Get
    End Property

    Public Sub setapplication(ByVal applicationId As String, ByVal name As String)
    End Sub

    ''' <summary>
    ''' 255 means licensed, which only StandInLicence.Register gives.
    ''' </summary>
    Public Function authorize() As Integer
        Return If(StandInLicence.Registered, 255, 0)
    End Function

    Public Function derestrict(ByVal key As Integer) As Boolean
        Return StandInLicence.Registered
    End Function
#End Region

#Region "Site"
    Public Function GBSite() As Integer
        Return 1
    End Function

    Public Function Wizard() As Integer
        Return 1
    End Function

    Public Function Browse() As Boolean
        Return True
    End Function

    Public Function SelectDlg() As Boolean
        Return True
    End Function

    Public Function Edit() As Integer
        Return 1
    End Function

    Public Function CrestHt(ByVal i As Integer) As Single
        Return _crestHt(i)
    End Function
    Public Sub setCrestHt(ByVal i As Integer, ByVal value As Single)
        _crestHt(i) = value
    End Sub
    Public Function CrestX(ByVal i As Integer) As Single
        Return _crestX(i)
    End Function
    Public Sub setCrestX(ByVal i As Integer, ByVal value As Single)
        _crestX(i) = value
    End Sub
    Public Function UpwLen(ByVal i As Integer) As Single
        Return _upwLen(i)
    End Function
    Public Sub setUpwLen(ByVal i As Integer, ByVal value As Single)
        _upwLen(i) = value
    End Sub
    Public Function DnwLen(ByVal i As Integer) As Single
        Return _dnwLen(i)
    End Function
    Public Sub setDnwLen(ByVal i As Integer, ByVal value As Single)
        _dnwLen(i) = value
    End Sub
    Public Function BaseAlt(ByVal i As Integer) As Single
        Return _baseAlt(i)
    End Function
    Public Sub setBaseAlt(ByVal i As Integer, ByVal value As Single)
        _baseAlt(i) = value
    End Sub
    Public Function ObsHt(ByVal i As Integer) As Single
        Return _obsHt(i)
    End Function
    Public Sub setObsHt(ByVal i As Integer, ByVal value As Single)
        _obsHt(i) = value
    End Sub
    Public Function ObsSep(ByVal i As Integer) As Single
        Return _obsSep(i)
    End Function
    Public Sub setObsSep(ByVal i As Integer, ByVal value As Single)
        _obsSep(i) = value
    End Sub
    Public Function ToSea(ByVal i As Integer) As Single
        Return _toSea(i)
    End Function
    Public Sub setToSea(ByVal i As Integer, ByVal value As Single)
        _toSea(i) = value
    End Sub
    Public Function InTown(ByVal i As Integer) As Single
        Return _inTown(i)
    End Function
    Public Sub setInTown(ByVal i As Integer, ByVal value As Single)
        _inTown(i) = value
    End Sub
#End Region

#Region "Calculation"
    ''' <summary>
    ''' Every result below is worked out from the current inputs when it is read.
    ''' </summary>
    Public Sub Calculate()
    End Sub

    ''' <summary>
    ''' Probability factor for the annual risk Q (BS 6399-2 Annex D).
    ''' </summary>
    Public ReadOnly Property Sp() As Single
        Get
            Return CSng(Math.Sqrt((5 - Math.Log(-Math.Log(1 - Risk))) / (5 - Math.Log(-Math.Log(0.98)))))
        End Get
    End Property

    ''' <summary>
    ''' 1 all year; a shorter period takes the largest one-month factor in it (winter October to
    ''' March, summer April to September, otherwise from StartMonth).
    ''' </summary>
    Public ReadOnly Property Ss() As Single
        Get
            Dim first As Integer = StartMonth, months As Integer
            Select Case Season
                Case 0 : Return 1
                Case 1 : first = 9 : months = 6
                Case 2 : first = 3 : months = 6
                Case 3 : months = 4
                Case 4 : months = 2
                Case Else : months = 1
            End Select
            Dim factor As Single = 0
            For m As Integer = first To first + months - 1
                factor = Math.Max(factor, MonthFactors(m Mod 12))
            Next
            Return factor
        End Get
    End Property

    Public Function Sd(ByVal i As Integer) As Single
        Return DirectionFactors(i)
    End Function

    ''' <summary>
    ''' Altitude factor from the site altitude or, where topography is significant, from the altitude
    ''' of its base.
    ''' </summary>
    Public Function Sa(ByVal i As Integer) As Single
        Return 1 + 0.001F * If(Significant(i), _baseAlt(i), SiteAltitude)
    End Function

    ''' <summary>
    ''' Displacement height of the upwind obstructions, Hd = 1.2 Ho - 0.2 Xo, not below 0.
    ''' </summary>
    Public Function Zd(ByVal i As Integer) As Single
        Return Math.Max(0, 1.2F * _obsHt(i) - 0.2F * _obsSep(i))
    End Function

    ''' <summary>
    ''' Effective height He = H - Hd, not below 0.4 H.
    ''' </summary>
    Public Function He(ByVal i As Integer) As Single
        Return Math.Max(H - Zd(i), 0.4F * H)
    End Function

    ''' <summary>
    ''' Fetch factor: the mean wind speed at He over the open fetch against that at 10 m in country.
    ''' </summary>
    Public Function Sc(ByVal i As Integer) As Single
        Return CSng(MeanSpeedRatio(ProfileHeight(i), OpenZ0(i)))
    End Function

    ''' <summary>
    ''' Turbulence factor: the turbulence intensity 1 / ln(He / z0) of the open fetch.
    ''' </summary>
    Public Function St(ByVal i As Integer) As Single
        Return CSng(1 / Math.Log(ProfileHeight(i) / OpenZ0(i)))
    End Function

    ''' <summary>
    ''' Town adjustments of the mean speed and turbulence (1 outside town).
    ''' </summary>
    Public Function Tc(ByVal i As Integer) As Single
        If _inTown(i) <= 0 Then Return 1
        Return CSng(MeanSpeedRatio(ProfileHeight(i), TownZ0) / MeanSpeedRatio(ProfileHeight(i), OpenZ0(i)))
    End Function

    Public Function Tt(ByVal i As Integer) As Single
        If _inTown(i) <= 0 Then Return 1
        Return CSng(Math.Log(ProfileHeight(i) / OpenZ0(i)) / Math.Log(ProfileHeight(i) / TownZ0))
    End Function

    ''' <summary>
    ''' Topographic increment Sh = 1.2 psi_e s where topography is significant. s follows the
    ''' orography curves: upwind of the crest over LU, downwind the hill-and-ridge curve over LD
    ''' (over Le where no LD is given).
    ''' </summary>
    Public Function Sh(ByVal i As Integer) As Single
        If Not Significant(i) Then Return 0
        Dim psi As Double = Math.Min(_crestHt(i) / _upwLen(i), 0.3)
        Dim le As Double = _crestHt(i) / psi
        Dim zr As Double = H / le
        Dim x As Double = _crestX(i)
        Dim length As Double = If(x < 0, _upwLen(i), If(_dnwLen(i) > 0, _dnwLen(i), le))
        If zr > 2 OrElse x / length < -1.5 OrElse x / length > 2 Then Return 0
        Dim decay As Double = If(x < 0, (0.3542 * zr - 1.0577) * zr + 2.6456, (-0.3056 * zr + 1.0212) * zr - 1.7637)
        Dim s As Double = ((((0.1552 * zr - 0.8575) * zr + 1.8133) * zr - 1.9115) * zr + 1.0124) * Math.Exp(decay * x / length)
        Return CSng(1.2 * psi * s)
    End Function

    ''' <summary>
    ''' Terrain and building factor Sb = Sc Tc (1 + gt St Tt + Sh), gt that of the 5 m diagonal.
    ''' </summary>
    Public Function Sb(ByVal i As Integer) As Single
        Return CSng(Sc(i) * Tc(i) * (1 + PeakFactor5m * St(i) * Tt(i) + Sh(i)))
    End Function

    ''' <summary>
    ''' Size effect factor at the diagonal A: the gust over A against the 5 m gust, the peak
    ''' factor falling as 0.42 ln(3600 / t) with a gust duration t in proportion to A; 1 up to 5 m.
    ''' </summary>
    Public Function HybridCa(ByVal i As Integer) As Single
        Dim turbulence As Double = St(i) * Tt(i)
        Dim peak As Double = PeakFactor5m - 0.42 * Math.Log(A / 5)
        Return CSng(Math.Min(1, (1 + peak * turbulence) / (1 + PeakFactor5m * turbulence)))
    End Function

    ''' <summary>
    ''' Effective wind speed Ve = Vb Sa Sd Ss Sp Sb (m/s).
    ''' </summary>
    Public Function DirVal(ByVal i As Integer) As Single
        Return BaseV * Sa(i) * Sd(i) * Ss * Sp * Sb(i)
    End Function

    ''' <summary>
    ''' Dynamic pressure q = 0.613 Ve² (N/m²).
    ''' </summary>
    Public Function BSGust(ByVal i As Integer) As Single
        Return CSng(0.613 * DirVal(i) ^ 2)
    End Function

    ''' <summary>
    ''' Topography is used (TopogMode 0) and the upwind slope Z / LU is 0.05 or more.
    ''' </summary>
    Private Function Significant(ByVal i As Integer) As Boolean
        Return TopogMode = 0 AndAlso _upwLen(i) > 0 AndAlso _crestHt(i) / _upwLen(i) >= 0.05
    End Function

    ''' <summary>
    ''' The open fetch's roughness: sea at the coast, rising on a log scale to country 100 km inland.
    ''' </summary>
    Private Function OpenZ0(ByVal i As Integer) As Double
        Return SeaZ0 * 10 ^ Math.Min(1, Math.Log10(1 + _toSea(i)) / 2)
    End Function

    ''' <summary>
    ''' He, taken as at least 2 m in the wind profile.
    ''' </summary>
    Private Function ProfileHeight(ByVal i As Integer) As Double
        Return Math.Max(He(i), 2)
    End Function

    ''' <summary>
    ''' Mean wind speed at height z over roughness z0 against 10 m in country, by the log law with
    ''' the terrain factor kr = 0.19 (z0 / 0.05)^0.07.
    ''' </summary>
    Private Shared Function MeanSpeedRatio(ByVal z As Double, ByVal z0 As Double) As Double
        Return (z0 / CountryZ0) ^ 0.07 * Math.Log(z / z0) / Math.Log(10 / CountryZ0)
    End Function
#End Region

End Class
