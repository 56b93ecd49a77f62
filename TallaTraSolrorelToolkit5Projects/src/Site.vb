' Holds a project's site data and keeps it in step with the site exposure control reached through
' BreApps. Setting GridReference, or calling SelectSite, EnterSite or UpdateSite, passes or picks
' a site in the control and runs the exposure analysis. RefreshSiteProperties then copies
' altitude, basic wind speed and, when the parent is a Project, per-direction roof dynamic
' pressure data back from the control. The probability and seasonal factor properties load their
' inputs into the same control and calculate on every read. Several setters raise a matching event
' only when the value actually changes, and each event carries the new value in one of the small
' argument classes declared alongside.
Imports TallaTra.Solrorel.Sections
Imports System.Windows.Forms

''' <summary>
''' Carries the new SiteSelected value; like the other argument classes here, its value is fixed at
''' construction and exposed read-only.
''' </summary>
Public Class SiteSelectedChangedEventArgs
    Inherits EventArgs
    Private _siteSelected As Boolean

    Public Sub New(ByVal siteSelected As Boolean)
        Me._siteSelected = siteSelected
    End Sub

    ReadOnly Property SiteSelected() As Boolean
        Get
            Return Me._siteSelected
        End Get
    End Property
End Class

Public Class GridReferenceChangedEventArgs
    Inherits EventArgs
    Private _gridReference As String

    Public Sub New(ByVal GridReference As String)
        Me._gridReference = GridReference
    End Sub

    ReadOnly Property GridReference() As String
        Get
            Return Me._gridReference
        End Get
    End Property
End Class

Public Class BuildingOrientationUnknownChangedEventArgs
    Inherits EventArgs
    Private _buildingOrientationUnknown As Boolean

    Public Sub New(ByVal buildingOrientationUnknown As Boolean)
        Me._buildingOrientationUnknown = buildingOrientationUnknown
    End Sub

    ReadOnly Property BuildingOrientationUnknown() As Boolean
        Get
            Return Me._buildingOrientationUnknown
        End Get
    End Property
End Class

Public Class PostCodeChangedEventArgs
    Inherits EventArgs
    Private _PostCode As String

    Public Sub New(ByVal postcode As String)
        Me._PostCode = postcode
    End Sub

    ReadOnly Property PostCode() As String
        Get
            Return Me._PostCode
        End Get
    End Property
End Class

Public Class AnnualRiskChangedEventArgs
    Private _annualRisk As Single

    Public Sub New(ByVal annualRisk As Single)
        Me._annualRisk = annualRisk
    End Sub

    ReadOnly Property AnnualRisk() As Single
        Get
            Return Me._annualRisk
        End Get
    End Property
End Class

Public Class BuildingLifetimeChangedEventArgs
    Inherits EventArgs
    Private _buildingLifetime As Site.BuildingLifeTimeTypes

    Public Sub New(ByVal buildingLifetime As Site.BuildingLifeTimeTypes)
        Me._buildingLifetime = buildingLifetime
    End Sub

    ReadOnly Property BuildingLifetime() As Site.BuildingLifeTimeTypes
        Get
            Return Me._buildingLifetime
        End Get
    End Property
End Class

Public Class DurationChangedEventArgs
    Inherits EventArgs
    Private _Duration As Site.Durations

    Public Sub New(ByVal duration As Site.Durations)
        Me._Duration = duration
    End Sub

    ReadOnly Property Duration() As Site.Durations
        Get
            Return Me._Duration
        End Get
    End Property
End Class

Public Class StartMonthChangedEventArgs
    Inherits EventArgs
    Private _startMonth As Site.StartMonths

    Public Sub New(ByVal startMonth As Site.StartMonths)
        Me._startMonth = startMonth
    End Sub

    ReadOnly Property StartMonth() As Site.StartMonths
        Get
            Return Me._startMonth
        End Get
    End Property
End Class

Public Class Site
    Public Enum AltitudeFactorBasedUponTypes
        Altitude
        Topography
    End Enum

    Public Enum BuildingLifeTimeTypes
        Permanent
        Temporary
    End Enum

    ''' <summary>
    ''' Passed unchanged to the control's Season by SeasonalFactor_Ss.
    ''' </summary>
    Public Enum Durations
        AllYear
        Winter
        Summer
        FourMonths
        TwoMonths
        OneMonth
    End Enum

    Public Enum StartMonths
        January
        February
        March
        April
        May
        June
        July
        August
        September
        October
        November
        December
    End Enum

#Region " Events "
    Public Event SiteSelectedChanged(ByVal sender As Object, ByVal e As SiteSelectedChangedEventArgs)
    Public Event BeforeGridReferenceChanged(ByVal sender As Object, ByVal e As GridReferenceChangedEventArgs)
    Public Event AfterGridReferenceChanged(ByVal sender As Object, ByVal e As GridReferenceChangedEventArgs)
    Public Event StartMonthChanged(ByVal sender As Object, ByVal e As StartMonthChangedEventArgs)
    Public Event BuildingOrientationUnknownChanged(ByVal sender As Object, ByVal e As BuildingOrientationUnknownChangedEventArgs)
    Public Event DurationChanged(ByVal sender As Object, ByVal e As DurationChangedEventArgs)
    Public Event PostCodeChanged(ByVal sender As Object, ByVal e As PostCodeChangedEventArgs)
    Public Event BuildingLifetimeChanged(ByVal sender As Object, ByVal e As BuildingLifetimeChangedEventArgs)
    Public Event AnnualRiskChanged(ByVal sender As Object, ByVal e As AnnualRiskChangedEventArgs)
#End Region



    ''' <summary>
    ''' Assigned from BreApps.SharedInstance in the constructor, and most control calls in this
    ''' class go through its BreVeControl, so reading a factor property changes that control's
    ''' inputs.
    ''' </summary>
    Private _breApps As BreApps

    Private _parent As Object
    Private _postcode As String
    Private _gridReference As String
    Private _altitudeFactorBasedUpon As AltitudeFactorBasedUponTypes
    Private _siteAltitude_m As Single
    Private _basicWindSpeed_Vb_ms As Single
    Private _annualRisk As Single
    Private _buildingLifeTime As BuildingLifeTimeTypes
    Private _duration As Durations
    Private _startMonth As StartMonths
    Private _buildingOrientationUnknown As Boolean
    Private _orientationAngle_degrees As Double
    Private _siteSelected As Boolean
    Private _siteEdited As Boolean
    ''' <summary>
    ''' True only while RefreshSiteProperties writes the control's SiteID back into GridReference,
    ''' so that the setter neither pushes the ID to the control again nor reruns UpdateSite.
    ''' </summary>
    Private _skipBreSiteUpdate As Boolean
    ''' <summary>
    ''' Read by the GridReference setter to decide whether UpdateSite also runs RefineSiteExposure.
    ''' </summary>
    Private _runSiteWizard As Boolean
    Private _location As String
    Private _basicSnowLoad_Sb_kNm2 As Double

    ''' <summary>
    ''' Defaults are an annual risk of 0.02, a permanent all-year building starting in January, an
    ''' unknown orientation and no selected site; only fields are written, so no events fire during
    ''' construction.
    ''' </summary>
    Sub New()
        Me._parent = Nothing
        Me._postcode = ""
        Me._gridReference = ""
        Me._altitudeFactorBasedUpon = AltitudeFactorBasedUponTypes.Altitude
        Me._siteAltitude_m = 0
        Me._basicWindSpeed_Vb_ms = 0
        Me._annualRisk = 0.02
        Me._buildingLifeTime = BuildingLifeTimeTypes.Permanent
        Me._duration = Durations.AllYear
        Me._startMonth = StartMonths.January
        Me._buildingOrientationUnknown = True
        Me._orientationAngle_degrees = 0
        Me._siteSelected = False
        Me._siteEdited = False
        Me._skipBreSiteUpdate = False
        Me._runSiteWizard = False
        Me._location = "Aberdeen"
        Me._basicSnowLoad_Sb_kNm2 = 0.8
        Me._breApps = BreApps.SharedInstance
    End Sub

    ''' <summary>
    ''' Chains to the parameterless constructor first, so every default is set before the parent is
    ''' stored; RefreshSiteProperties writes roof dynamic pressures only when this parent is a
    ''' Project.
    ''' </summary>
    Sub New(ByVal parent As Object)
        Me.New()
        Me._parent = parent
    End Sub

    ''' <summary>
    ''' Marked XmlIgnore, so the parent is left out of XML serialization.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> Public Property Parent() As Object
        Set(ByVal Value As Object)
            Me._parent = Value
        End Set
        Get
            Return Me._parent
        End Get
    End Property


    Public Property Postcode() As String
        Get
            Return _postcode
        End Get
        Set(ByVal Value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so assigning
            ' Nothing to an empty postcode raises no event.
            If Not Value = _postcode Then
                Me._postcode = Value
                RaiseEvent PostCodeChanged(Me, New PostCodeChangedEventArgs(Me._postcode))
            End If
        End Set
    End Property

    Public Property GridReference() As String
        Get
            Return Me._gridReference
        End Get
        Set(ByVal Value As String)
            If Not Value = _gridReference Then
                ' Raised before the field changes, so handlers get the new value from the
                ' arguments and can still read the old one through GridReference.
                RaiseEvent BeforeGridReferenceChanged(Me, New GridReferenceChangedEventArgs(Value))
                Me._gridReference = Value
                If Not _skipBreSiteUpdate Then
                    With Me._breApps
                        ' Captured here as UpdateSite's runSiteWizard argument; when True,
                        ' RefineSiteExposure(False) also runs.
                        Dim promptInput As Boolean = Me._runSiteWizard
                        ' A failure to set SiteID is swallowed. The exposure update then does not
                        ' run, and the site is marked as not selected.
                        Dim siteIdAccepted As Boolean = True
                        Try
                            .BreVeControl.SiteID = Me._gridReference
                        Catch ex As Exception
                            siteIdAccepted = False
                        End Try
                        If siteIdAccepted Then
                            UpdateSite(promptInput)
                        Else
                            Me.SiteSelected = False
                        End If
                    End With
                End If
                ' Carries the final field value, which is the control's SiteID whenever UpdateSite
                ' ran; if that ID differed, RefreshSiteProperties has already raised a nested
                ' Before and After pair.
                RaiseEvent AfterGridReferenceChanged(Me, New GridReferenceChangedEventArgs(Me._gridReference))
            End If
        End Set
    End Property

    Public Property AltitudeFactorBasedUpon() As AltitudeFactorBasedUponTypes
        Get
            Return Me._altitudeFactorBasedUpon
        End Get
        Set(ByVal Value As AltitudeFactorBasedUponTypes)
            Me._altitudeFactorBasedUpon = Value
        End Set
    End Property

    Public Property SiteAltitude_m() As Single
        Get
            Return Me._siteAltitude_m
        End Get
        Set(ByVal Value As Single)
            Me._siteAltitude_m = Value
        End Set
    End Property

    Public Property BasicWindSpeed_Vb_ms() As Single
        Get
            Return Me._basicWindSpeed_Vb_ms
        End Get
        Set(ByVal Value As Single)
            Me._basicWindSpeed_Vb_ms = Value
        End Set
    End Property

    Public Property AnnualRisk() As Single
        Get
            Return Me._annualRisk
        End Get
        Set(ByVal Value As Single)
            If Not Value = Me._annualRisk Then
                Me._annualRisk = Value
                RaiseEvent AnnualRiskChanged(Me, New AnnualRiskChangedEventArgs(Me._annualRisk))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets the control's Risk, recalculates and reads Sp; the control keeps this Risk after the
    ''' read.
    ''' </summary>
    Public ReadOnly Property ProbabilityFactor_Sp(ByVal annualRisk As Single) As Single
        Get
            With Me._breApps.BreVeControl
                .Risk = annualRisk
                .Calculate()
                Return .Sp
            End With
        End Get
    End Property

    Public ReadOnly Property ProbabilityFactor_Sp() As Single
        Get
            ' Uses the stored annual risk, which is 0.02 by default.
            Return Me.ProbabilityFactor_Sp(Me._annualRisk)
        End Get
    End Property

    Public Property BuildingLifeTime() As BuildingLifeTimeTypes
        Get
            Return Me._buildingLifeTime
        End Get
        Set(ByVal Value As BuildingLifeTimeTypes)
            If Not Value = Me._buildingLifeTime Then
                Me._buildingLifeTime = Value
                ' Switching to Permanent goes through the Duration and StartMonth setters, so
                ' their events fire before BuildingLifetimeChanged; switching to Temporary leaves
                ' both values as they are.
                If Me._buildingLifeTime = BuildingLifeTimeTypes.Permanent Then
                    Me.Duration = Durations.AllYear
                    Me.StartMonth = StartMonths.January
                End If
                RaiseEvent BuildingLifetimeChanged(Me, New BuildingLifetimeChangedEventArgs(Me._buildingLifeTime))
            End If
        End Set
    End Property

    Public Property Duration() As Durations
        Get
            Return Me._duration
        End Get
        Set(ByVal Value As Durations)
            If Not Value = Me._duration Then
                Me._duration = Value
                ' AllYear, Winter and Summer skip the start month check; for the shorter
                ' durations, a start month of -1, which matches no StartMonths member, is replaced
                ' by January through the setter, raising StartMonthChanged before DurationChanged.
                Select Case Me._duration
                    Case Durations.AllYear, Durations.Winter, Durations.Summer
                    Case Else
                        If Me._startMonth = CType(-1, StartMonths) Then Me.StartMonth = StartMonths.January
                End Select
                RaiseEvent DurationChanged(Me, New DurationChangedEventArgs(Me._duration))
            End If
        End Set
    End Property

    Public Property StartMonth() As StartMonths
        Get
            Return Me._startMonth
        End Get
        Set(ByVal Value As StartMonths)
            If Not Value = Me._startMonth Then
                Me._startMonth = Value
                RaiseEvent StartMonthChanged(Me, New StartMonthChangedEventArgs(Value))
            End If
        End Set
    End Property


    Public ReadOnly Property SeasonalFactor_Ss(ByVal duration As Durations, ByVal startMonth As StartMonths) As Single
        Get
            ' Writes the duration to the control's Season and writes the start month, then
            ' recalculates and returns Ss; both inputs stay set in the control afterwards.
            With Me._breApps.BreVeControl
                .Season = duration
                .StartMonth = startMonth
                .Calculate()
                Return .Ss
            End With
        End Get
    End Property

    Public ReadOnly Property SeasonalFactor_Ss() As Single
        Get
            Return Me.SeasonalFactor_Ss(Me._duration, Me._startMonth)
        End Get
    End Property

    Public Property BuildingOrientationUnknown() As Boolean
        Get
            Return Me._buildingOrientationUnknown
        End Get
        Set(ByVal Value As Boolean)
            If Not Value = Me._buildingOrientationUnknown Then
                Me._buildingOrientationUnknown = Value
                RaiseEvent BuildingOrientationUnknownChanged(Me, New BuildingOrientationUnknownChangedEventArgs(Value))
            End If
        End Set
    End Property


    Public Property OrientationAngle_degrees() As Double
        Get
            Return Me._orientationAngle_degrees
        End Get
        Set(ByVal Value As Double)
            Me._orientationAngle_degrees = Value
        End Set
    End Property
    ''' <summary>
    ''' Set True by RefreshSiteProperties, and False when the control rejects a SiteID in the
    ''' GridReference setter.
    ''' </summary>
    Public Property SiteSelected() As Boolean
        Get
            Return Me._siteSelected
        End Get
        Set(ByVal Value As Boolean)
            If Not Value = Me._siteSelected Then
                Me._siteSelected = Value
                RaiseEvent SiteSelectedChanged(Me, New SiteSelectedChangedEventArgs(Me._siteSelected))
            End If
        End Set
    End Property

    Public Property RunSiteWizard() As Boolean
        Get
            Return Me._runSiteWizard
        End Get
        Set(ByVal Value As Boolean)
            Me._runSiteWizard = Value
        End Set
    End Property

    Public Property Location() As String
        Get
            Return Me._location
        End Get
        Set(ByVal Value As String)
            Me._location = Value
        End Set
    End Property

    Public Property BasicSnowLoad_Sb_kNm2() As Double
        Get
            Return Me._basicSnowLoad_Sb_kNm2
        End Get
        Set(ByVal Value As Double)
            Me._basicSnowLoad_Sb_kNm2 = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns the Browse result unchanged; only on success does UpdateSite(True) analyse the
    ''' exposure, refine it and refresh the properties.
    ''' </summary>
    Public Function SelectSite() As Boolean
        With Me._breApps
            Dim result As Boolean = .BreVeControl.Browse
            If result Then UpdateSite(True)
            Return result
        End With
    End Function

    ''' <summary>
    ''' Same flow as SelectSite, but the site comes from the control's SelectDlg.
    ''' </summary>
    Public Function EnterSite() As Boolean
        With Me._breApps
            Dim result As Boolean = .BreVeControl.SelectDlg
            If result Then UpdateSite(True)
            Return result
        End With
    End Function

    ''' <summary>
    ''' Order matters: the control first analyses the exposure, optionally refines it with
    ''' RefineSiteExposure(False), and only then does RefreshSiteProperties copy its results back.
    ''' </summary>
    Public Sub UpdateSite(ByVal runSiteWizard As Boolean)
        With Me._breApps
            .AnalyseSiteExposure()
            If runSiteWizard Then .RefineSiteExposure(False)
        End With
        RefreshSiteProperties()
    End Sub


    Public Sub UpdateSite()
        UpdateSite(False)
    End Sub

    ''' <summary>
    ''' Success means Edit returned 1; only then are the properties refreshed, with no new exposure
    ''' analysis, and the control is reached through BreApps.SharedInstance directly rather than the
    ''' stored field.
    ''' </summary>
    Public Function EditSite() As Boolean
        Dim result As Boolean = BreApps.SharedInstance.BreVeControl.Edit = 1
        If result Then
            RefreshSiteProperties()
        End If
        Return result
    End Function


    ''' <summary>
    ''' Altitude and basic wind speed are written straight to the fields without events, while
    ''' GridReference and SiteSelected go through their setters so that their change events can
    ''' fire.
    ''' </summary>
    Private Sub RefreshSiteProperties()
        'the dynamic pressures on the roof will change with changes to the site exposure
        With Me._breApps.BreVeControl
            Me._siteAltitude_m = .SiteAltitude
            Me._basicWindSpeed_Vb_ms = .BaseV
            Dim currentProject As Project = TryCast(Me._parent, Project)
            If Not currentProject Is Nothing Then
                ' Direction data is copied only when the control's derestrict check with this
                ' argument returns True.
                If .derestrict(13240897) Then
                    Dim drdw As DynamicPressureWindDirections = currentProject.DynamicPressures.RoofDynamicPressureWindDirections
                    ' An empty collection gets 12 new directions appended in index order; a
                    ' non-empty one is overwritten in place at indices 0 to 11, so it must already
                    ' hold at least 12 entries.
                    Dim doesNotExist As Boolean = drdw.Count = 0
                    Dim direction As DynamicPressureWindDirection
                    For index As Integer = 0 To 11
                        If doesNotExist Then
                            direction = New DynamicPressureWindDirection
                            drdw.Add(direction)
                        Else
                            direction = drdw(index)
                        End If
                        direction.CrestHeight_Z = .CrestHt(index)
                        direction.SiteLocation_X = .CrestX(index)
                        direction.UpwindLength_LU = .UpwLen(index)
                        direction.DownwindLength_LD = .DnwLen(index)
                        direction.BaseAltitude = .BaseAlt(index)
                        direction.ObstructionHeight_Ho = .ObsHt(index)
                        direction.ObstructionSpacing_Xo = .ObsSep(index)
                        direction.FetchesToSea = .ToSea(index)
                        direction.FetchesInTown = .InTown(index)
                    Next
                End If
            End If

            ' The flag makes the setter skip writing SiteID to the control and skip UpdateSite,
            ' which would call this method again; the Before and After events still fire if the ID
            ' differs.
            Me._skipBreSiteUpdate = True
            Me.GridReference = .SiteID
            Me._skipBreSiteUpdate = False
            ' Raises SiteSelectedChanged only if the site was not already selected.
            Me.SiteSelected = True
        End With
    End Sub

End Class
