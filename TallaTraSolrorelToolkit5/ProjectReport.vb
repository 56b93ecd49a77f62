Imports System.Collections.Generic
Imports System.Drawing.Printing
Imports System.IO
Imports System.Xml
Imports TallaTra.Reporting
Imports TallaTra.Solrorel.Toolkit5.Projects

''' <summary>
''' The report of a project: its header, building, site and wind results and a table of the purlin
''' runs with their sections and checks. The shipped template Data\Report.dot (the Word stand-in's
''' form) holds the labels and a bookmark for each value; Word fills the bookmarks, and a printed
''' page draws the template's paragraphs and table rows with the same values.
''' </summary>
Public Class ProjectReport
  Inherits PrintDocument
  Implements IReport, IWordReports

  Private Const DateFormat As String = "dd MMMM yyyy HH:mm:ss"
  Private Shared ReadOnly TemplatePath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Report.dot")
  ''' <summary>The bookmarks of the purlin-run table's row, in column order.</summary>
  Private Shared ReadOnly RunBookmarks As String() = {"RunFrame", "RunNumber", "RunBay", "RunSection", "RunDownward", "RunUpward", _
    "RunDeflectionDownward", "RunDeflectionUpward", "RunCheck"}

  Private _destination As String
  Private _word As WordOutput
  Private _lines As List(Of String())
  Private _line As Integer

  Public Property Project As Project

  ''' <summary>
  ''' Fills the template in Word and saves the document as fileName.
  ''' </summary>
  Public Sub ToWordDocument(ByVal fileName As String)
    _destination = fileName
    _word = New WordOutput With {.Reports = Me, .Report = "Report"}
    _word.OutputToWordDocument(False, False)
  End Sub

  ''' <summary>
  ''' Each header, building, site and wind bookmark with its value.
  ''' </summary>
  Private Function Values() As Dictionary(Of String, String)
    Dim windSpeed, pressure As Double
    For Each direction As DynamicPressureWindDirection In Project.DynamicPressures.RoofDynamicPressureWindDirections
      windSpeed = Math.Max(windSpeed, direction.EffectiveWindSpeed_Ve)
      pressure = Math.Max(pressure, direction.DynamicPressure_q)
    Next
    Dim bookmarks As New Dictionary(Of String, String)
    With Project
      bookmarks("JobNumber") = .JobNumber
      bookmarks("JobTitle") = .Title
      bookmarks("Engineer") = .Engineer
      bookmarks("ClientName") = .Client
      bookmarks("DesignFileName") = .ProjectPath
      bookmarks("DesignFileCreated") = If(.ProjectPath = "", "", Format(File.GetCreationTime(.ProjectPath), DateFormat))
      bookmarks("DesignFileModified") = If(.ProjectPath = "", "", Format(File.GetLastWriteTime(.ProjectPath), DateFormat))
      bookmarks("OutputDateAndTime") = Format(Now, DateFormat)
      bookmarks("RoofType") = .BuildingDimensions.RoofType.ToString
      bookmarks("Length") = .BuildingDimensions.LengthOfFaces1And3_mm.ToString
      bookmarks("Width") = .BuildingDimensions.LengthOfFaces2And4_mm.ToString
      bookmarks("WallHeight") = .BuildingDimensions.WallHeight_mm.ToString
      bookmarks("ApexHeight") = .BuildingDimensions.ApexHeight_mm.ToString
      bookmarks("RoofPitch") = .BuildingDimensions.Face1RoofPitch_degrees.ToString
      bookmarks("Bays") = .BuildingDimensions.BuildingBays.NumberOfBaysAlongTheBuilding.ToString
      bookmarks("Location") = .Site.Location
      bookmarks("SiteAltitude") = .Site.SiteAltitude_m.ToString
      bookmarks("BasicWindSpeed") = .Site.BasicWindSpeed_Vb_ms.ToString
      bookmarks("EffectiveWindSpeed") = Format(windSpeed, "0.00")
      bookmarks("DynamicPressure") = Format(pressure, "0.000")
    End With
    Return bookmarks
  End Function

  ''' <summary>
  ''' A row for each bay purlin of each frame, in the columns of RunBookmarks.
  ''' </summary>
  Private Function Runs() As List(Of String())
    Dim rows As New List(Of String())
    For Each frame As BuildingDimensionsFrame In Project.BuildingDimensions.BuildingDimensionsFrames
      For Each bay As Bay In frame.BuildingBays.AlongTheBuildingBays
        For Each purlin As BayPurlin In bay.BayPurlins
          rows.Add(New String() {frame.FrameNumber.ToString, purlin.PurlinRunNumber.ToString, bay.BayNumber.ToString, purlin.SelectedSectionName, _
            Format(purlin.AppliedCapacity_Downward_Ratio, "0.000"), Format(purlin.AppliedCapacity_Upward_Ratio, "0.000"), _
            Format(purlin.Deflection_Downward_Ratio, "0"), Format(purlin.Deflection_Upward_Ratio, "0"), If(purlin.SectionFailed, "Failed", "Passed")})
        Next
      Next
    Next
    Return rows
  End Function

  ''' <summary>
  ''' Fills the active Word document through the PopulateBookMark and PopulateBookMarksInTable that
  ''' WordOutput and ReportOutput both have.
  ''' </summary>
  Private Sub Fill(ByVal output As Object)
    For Each value As KeyValuePair(Of String, String) In Values()
      output.PopulateBookMark(value.Key, value.Value, False)
    Next
    Dim rows As List(Of String()) = Runs()
    Dim table(rows.Count - 1, RunBookmarks.Length - 1) As String
    For row As Integer = 0 To rows.Count - 1
      For column As Integer = 0 To RunBookmarks.Length - 1
        table(row, column) = rows(row)(column)
      Next
    Next
    output.PopulateBookMarksInTable(RunBookmarks, table)
  End Sub

#Region " Printing "

  ''' <summary>
  ''' The template's paragraphs and table rows as lines of cells, with the values in place of the
  ''' bookmarks and the run row repeated for each run.
  ''' </summary>
  Protected Overrides Sub OnBeginPrint(ByVal e As PrintEventArgs)
    Dim values As Dictionary(Of String, String) = Me.Values()
    Dim template As New XmlDocument
    template.Load(TemplatePath)
    _lines = New List(Of String())
    _line = 0
    For Each node As XmlNode In template.SelectNodes("//p | //tr")
      If node.SelectSingleNode("td/a[@name='" & RunBookmarks(0) & "']") Is Nothing Then
        For Each bookmark As XmlElement In node.SelectNodes(".//a[@name]")
          bookmark.InnerText = values(bookmark.GetAttribute("name"))
        Next
        Dim cells As New List(Of String)
        For Each cell As XmlNode In node.SelectNodes("td")
          cells.Add(cell.InnerText)
        Next
        _lines.Add(If(node.Name = "p", New String() {node.InnerText}, cells.ToArray))
      Else
        _lines.AddRange(Runs())
      End If
    Next
    MyBase.OnBeginPrint(e)
  End Sub

  ''' <summary>
  ''' As many lines as fit the page, each cell in an equal share of the width, wrapped.
  ''' </summary>
  Protected Overrides Sub OnPrintPage(ByVal e As PrintPageEventArgs)
    MyBase.OnPrintPage(e)
    ' A printer's page is drawn in points, the margins turned from hundredths of an inch, since
    ' Mono's printer graphics place text in points whatever the page unit; a preview keeps its own.
    Dim scale As Single = If(PrintController.IsPreview, 1, 0.72F)
    If Not PrintController.IsPreview Then e.Graphics.PageUnit = GraphicsUnit.Point
    Dim bounds As New RectangleF(e.MarginBounds.X * scale, e.MarginBounds.Y * scale, e.MarginBounds.Width * scale, e.MarginBounds.Height * scale)
    Dim y As Single = bounds.Top
    Using font As New Font(FontFamily.GenericSansSerif, 7)
      Do While _line < _lines.Count
        Dim cells As String() = _lines(_line)
        Dim width As Single = bounds.Width / cells.Length
        Dim height As Single = 0
        For Each cell As String In cells
          height = Math.Max(height, e.Graphics.MeasureString(cell, font, CInt(width)).Height)
        Next
        If y + height > bounds.Bottom AndAlso y > bounds.Top Then Exit Do
        For column As Integer = 0 To cells.Length - 1
          e.Graphics.DrawString(cells(column), font, Brushes.Black, New RectangleF(bounds.Left + column * width, y, width, height), _
            New StringFormat(StringFormatFlags.NoClip))
        Next
        y += height
        _line += 1
      Loop
    End Using
    e.HasMorePages = _line < _lines.Count
  End Sub

#End Region

#Region " IReport and IWordReports "

  Private Function GetWordTemplatePath(ByRef cancel As Boolean) As String Implements IReport.GetWordTemplatePath
    Return TemplatePath
  End Function

  Private Function GetWordTemplateData(ByRef cancel As Boolean) As Byte() Implements IReport.GetWordTemplateData
    Return File.ReadAllBytes(TemplatePath)
  End Function

  Private Function GetWordDestinationLocation(ByRef cancel As Boolean) As String Implements IReport.GetWordDestinationLocation
    Return _destination
  End Function

  Private Sub PopulateWordTemplate(ByVal sender As Object) Implements IReport.PopulateWordTemplate
    Fill(sender)
  End Sub

  Private ReadOnly Property ShowReport() As Boolean Implements IReport.ShowReport
    Get
      Return True
    End Get
  End Property

  Private Function GetTemplateLocation(ByVal reportName As String, ByRef cancel As Boolean) As String Implements IWordReports.GetTemplateLocation
    Return TemplatePath
  End Function

  Private Function GetTemplateData(ByVal reportName As String, ByRef cancel As Boolean) As Byte() Implements IWordReports.GetTemplateData
    Return File.ReadAllBytes(TemplatePath)
  End Function

  Private Function GetDestinationLocation(ByVal reportName As String, ByRef cancel As Boolean) As String Implements IWordReports.GetDestinationLocation
    Return _destination
  End Function

  Private Sub ExecuteReport(ByVal reportName As String, ByRef cancel As Boolean) Implements IWordReports.ExecuteReport
    Fill(_word)
  End Sub

  Private Function GetPicture(ByVal pictureName As String, ByRef cancel As Boolean) As Image Implements IWordReports.GetPicture
    Return Nothing
  End Function

  Private Sub ReportHeader(ByVal designFileName As String, ByVal designFileCreated As String, ByVal designFileModified As String) Implements IWordReports.ReportHeader
  End Sub

#End Region

End Class
