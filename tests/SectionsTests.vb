Imports System.IO
Imports System.Xml
Imports TallaTra.Solrorel.Sections
Imports TallaTra.Solrorel.Toolkit5.Links.Fastrak

Public Class SectionsTests

  Private ReadOnly _catalogue As TallaTra.Solrorel.Sections.Sections

  Public Sub New()
    Catalogue.EnsureImported()
    _catalogue = TallaTra.Solrorel.Sections.Sections.SharedInstance
  End Sub

  <Fact>
  Public Sub ShippedFilesImportWithoutValidationMessage()
    Assert.Equal("", Catalogue.ImportMessages)
    Assert.True(_catalogue.MultibeamSections.Count > 20)
    Assert.True(_catalogue.WindUpliftModificationFactors.Count > 0)
    Assert.True(_catalogue.EavesBeamSections.Count > 0 AndAlso _catalogue.MultichannelSections.Count > 0)
  End Sub

  <Fact>
  Public Sub SectionsFileThatBreaksItsSchemaIsRefused()
    Dim invalid As String = Path.GetTempFileName()
    File.WriteAllText(invalid, "<Sections><Purlins /></Sections>")
    Try
      Assert.Throws(Of Schema.XmlSchemaException)(Sub() _catalogue.Import(invalid, Path.Combine(DataFolder, "Sections.xsd"), invalid, ""))
    Finally
      File.Delete(invalid)
    End Try
  End Sub

  <Fact>
  Public Sub SectionLooksUpByReference()
    ' The defaults of the building dimensions, and a Mark 3 name from a transfer.
    Assert.Equal(398.0F, _catalogue.UniversalSection("UB 406x140x39").SectionDepth_mm)
    Assert.Equal(528.3F, _catalogue.UniversalSection("UB 533x210x82").SectionDepth_mm)
    Dim name As String = _catalogue.MultibeamSections.Mark4Reference("P175/155", True)
    Assert.Equal(175, _catalogue.MultibeamSections(name).SectionDepth_mm)
  End Sub

  <Fact>
  Public Sub MultibeamViewIsLightestFirst()
    Dim weights As New List(Of Single)
    For Each section As MultibeamSection In _catalogue.MultibeamSectionsSortedByWeight
      weights.Add(section.SelfWeight_W_kgm)
    Next
    Assert.Equal(_catalogue.MultibeamSections.Count, weights.Count)
    For i As Integer = 1 To weights.Count - 1
      Assert.True(weights(i - 1) <= weights(i))
    Next
  End Sub

  <Fact>
  Public Sub MultibeamCapacityAndDeflectionComeFromItsData()
    ' M175065150: Zxx 29.2 cm3, Y 390, flange 65, gauge 1.5, 4.31 kg/m, Ixx 255.5 cm4, E 2.05.
    ' Mr = 11.388 x (1.4 - 0.01 x 65 / 1.46) = 10.873 kNm over a 6 m span at 1.5 m centres.
    Dim section As MultibeamSection = _catalogue.MultibeamSections("M175065150")
    Assert.Equal(1.571, section.SingleSpan_UltimateCapacity_Downward_kNm2(6000, 6, 1500, 1.5, 1.4), 3)
    Assert.Equal(1.188, section.SingleSpan_UltimateCapacity_Upward_kNm2(6000, 6, 1500, 1.5, False, 1, False), 3)
    ' 5wL^3/384EI with 9 kN of load and 0.254 kN of self weight: span / 121.
    Assert.Equal(49.69, section.SingleSpan_Deflection_mm(1.0, 6, 1.5, True), 2)
    ' With the uplift factor, the table row for 1 restraint (break point 8.2) cuts the
    ' downward capacity at 8 m by about a quarter.
    Dim downward As Double = section.SingleSpan_UltimateCapacity_Downward_kNm2(8000, 8, 1500, 1.5, 1.4)
    Dim factored As Double = section.SingleSpan_UltimateCapacity_Upward_kNm2(8000, 8, 1500, 1.5, True, 1, False)
    Assert.InRange(factored / downward, 0.6, 0.9)
  End Sub

  <Fact>
  Public Sub EveryUpliftRowTheRulesReachIsShipped()
    ' Restraints and break points follow span and pitch; a missing row would throw.
    For Each section As MultibeamSection In _catalogue.MultibeamSections
      If section.SectionDepth_mm < 300 Then
        For pitch As Double = 3 To 18 Step 1
          For span As Double = 3 To 9.1 Step 0.1
            Dim restraints As Integer = section.RecommendedNumberOfRestraints(span, pitch, False)
            If restraints >= 0 Then Assert.InRange(section.UpliftCapacityRatio(restraints, span, True), 0.01, 1.0)
          Next
        Next
      End If
    Next
  End Sub

  <Fact>
  Public Sub SectionsFileReadsTheSameUnderEitherDecimalSeparator()
    ' An eaves beam written under a decimal comma is read under a decimal point, and an uplift
    ' row in the shipped files' decimal points is read under a decimal comma.
    Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Dim written As String = Path.GetTempFileName()
    Dim uplift As String = Path.GetTempFileName()
    Try
      Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
      Dim eavesBeams As New EavesBeamSections
      Dim eavesBeam As New EavesBeamSection
      eavesBeam.SectionReference = "EB 212.5"
      eavesBeam.SectionDepth_mm = 212.5F
      eavesBeams.Add(eavesBeam)
      Using writer As New XmlTextWriter(written, Text.Encoding.UTF8)
        writer.WriteStartElement("Sections")
        eavesBeams.Export(writer)
        writer.WriteEndElement()
      End Using
      Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
      _catalogue.Import(written, "", written, "")
      Assert.Equal(212.5F, _catalogue.EavesBeamSections("EB 212.5").SectionDepth_mm)

      File.WriteAllText(uplift, "<WindUpliftLookUp><WindUpliftModificationFactor><NumberOfRestraints>1</NumberOfRestraints>" & _
        "<OuterFibre><SectionReference>M 8.2</SectionReference><Breakpoint><BreakpointSpan_m>8.2</BreakpointSpan_m>" & _
        "<SectionModification_factor>0.9</SectionModification_factor><SpecificCentresRequirement_m>2.0</SpecificCentresRequirement_m>" & _
        "</Breakpoint></OuterFibre></WindUpliftModificationFactor></WindUpliftLookUp>")
      Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
      _catalogue.Import(uplift, "", uplift, "")
      Assert.Equal(0.9, _catalogue.WindUpliftModificationFactors(1, "M 8.2", 8.2).SectionModification_factor)
    Finally
      Threading.Thread.CurrentThread.CurrentCulture = culture
      File.Delete(written)
      File.Delete(uplift)
    End Try
  End Sub

  <Fact>
  Public Sub ShippedTransferSchemaValidatesAnExportedTransfer()
    Dim transfer As New PortalTransfer
    Dim rafter As New Rafter
    rafter.MemberId = "1"
    rafter.SectionName = "UB 406x140x39"
    rafter.EndCoordinates_mm = New Coordinates(0, 10000, 1000)
    transfer.FrameGeometry.RafterList.Add(rafter)
    Dim restraints As New MemberRestraintList
    restraints.ParentMemberId = "1"
    restraints.Restraints.Add(New Restraint)
    transfer.RestraintList.Add(restraints)
    Dim exported As String = Path.GetTempFileName()
    transfer.Export(exported)

    Dim settings As New XmlReaderSettings
    settings.ValidationType = ValidationType.Schema
    settings.ValidationFlags = settings.ValidationFlags Or Schema.XmlSchemaValidationFlags.ReportValidationWarnings
    settings.Schemas.Add(Nothing, Path.Combine(DataFolder, "PortalTransfer.xsd"))
    Dim messages As New List(Of String)
    AddHandler settings.ValidationEventHandler, Sub(sender, e) messages.Add(e.Message)
    Using reader As XmlReader = XmlReader.Create(exported, settings)
      While reader.Read()
      End While
    End Using
    File.Delete(exported)
    Assert.Empty(messages)
  End Sub

  <Fact>
  Public Sub ExportedPurlinsOfABayWithoutItsRafterStayOffTheRafterBefore()
    ' The left-hand rafter on the second grid line (id 12) is gone from the transfer when the
    ' project's purlins go back into it: the first bay's left-hand purlins stay alone on rafter
    ' 10, with no support recorded where their end rafter was not found.
    BreComponents.StandInLicence.Register()
    Dim transferFile As String = MainWindowTests.TransferFile()
    Try
      Dim transfer As New PortalTransfer
      transfer.Import(transferFile, Path.Combine(DataFolder, "PortalTransfer.xsd"))
      AddHandler transfer.RequestingImportedPurlinSettings, Sub(sender, e) e.Handled = True
      Dim p As New TallaTra.Solrorel.Toolkit5.Projects.Project
      TallaTra.Solrorel.Toolkit5.Projects.Project.SharedInstance = p
      Assert.Equal("", transfer.CopyToProject(p))
      CType(transfer.FrameGeometry.RafterList, Collections.IList).Remove(transfer.FrameGeometry.RafterList("12"))
      transfer.CopyFromProject(p, "Test")
      Dim purlins As Purlins = transfer.PurlinList("10").Purlins
      Assert.Equal(3, purlins.Count)
      For Each purlin As Purlin In purlins
        Assert.Null(purlin.SupportMembers(0).MemberId)
      Next
    Finally
      File.Delete(transferFile)
    End Try
  End Sub

End Class
