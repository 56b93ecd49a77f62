Imports BreComponents
Imports TallaTra.Solrorel.Toolkit5.Projects

Public Class BreComponentsTests

  ''' <summary>
  ''' Runs in a domain of its own, which starts as the program does: nothing registered and no
  ''' BreApps yet, whatever the other tests registered or cached.
  ''' </summary>
  <Fact>
  Public Sub UnregisteredStandInsLeaveBreAppsRefusing()
    Dim domain As AppDomain = AppDomain.CreateDomain("unregistered", Nothing, AppDomain.CurrentDomain.SetupInformation)
    Try
      domain.DoCallBack(AddressOf TouchBreApps)
      Assert.Equal("FileNotFoundException", domain.GetData("refusal"))
    Finally
      AppDomain.Unload(domain)
    End Try
  End Sub

  Private Shared Sub TouchBreApps()
    Try
      Dim apps As BreApps = BreApps.SharedInstance
      AppDomain.CurrentDomain.SetData("refusal", "none")
    Catch ex As Exception
      AppDomain.CurrentDomain.SetData("refusal", ex.GetType().Name)
    End Try
  End Sub

  ''' <summary>
  ''' Behind the check: a new project runs the wind chain in its order (geometry, site, dynamic
  ''' pressures, external, internal and overall coefficients).
  ''' </summary>
  <Fact>
  Public Sub WindChainGivesPressuresAndZonesFromTheInputs()
    StandInLicence.Register()
    Catalogue.EnsureImported()
    Dim p As New Project()
    With p.BuildingDimensions
      .RoofType = BuildingDimensions.RoofTypes.DuoPitched
      .LengthOfFaces1And3_mm = 30000
      .LengthOfFaces2And4_mm = 20000
      .ApexHeight_mm = 8000
      .Face1RoofPitch_degrees = 10
      .Face3RoofPitch_degrees = 10
      .RoofDiagonalDimension_a_mm = 36000
      .UpdateFrames()
    End With
    p.Site.SiteAltitude_m = 100
    p.Site.BasicWindSpeed_Vb_ms = 22
    p.DynamicPressures.Calculate()
    p.ExternalPressureCoefficients.Calculate()
    p.InternalPressureCoefficients.Calculate()
    p.OverallAppliedWindLoads.Calculate()

    Dim directions As DynamicPressureWindDirections = p.DynamicPressures.RoofDynamicPressureWindDirections
    Assert.Equal(12, directions.Count)
    Dim q22(11), worst As Double
    For i As Integer = 0 To 11
      q22(i) = directions(i).DynamicPressure_q
      worst = Math.Max(worst, q22(i))
    Next
    Dim names As New List(Of String)
    For Each zone As ExternalPressureCoefficientZone In p.ExternalPressureCoefficients.RoofExternalPressureCoefficientFrames(0).ExternalPressureCoefficientFaces(Project.Faces.Face1).ExternalPressureCoefficientZones
      names.Add(zone.ZoneString)
      Assert.Equal(worst, zone.WorstCase_DynamicPressure_q)
    Next
    Assert.Equal(New String() {"A+ve", "B+ve", "C+ve", "E+ve", "F+ve", "G+ve"}, names)

    p.Site.BasicWindSpeed_Vb_ms = 25
    p.DynamicPressures.Calculate()
    For i As Integer = 0 To 11
      Assert.Equal(q22(i) * (25 / 22) ^ 2, directions(i).DynamicPressure_q, 4)
    Next
  End Sub

End Class
