Imports System.IO
Imports System.Linq
Imports System.Xml
Imports TallaTra.Reporting

''' <summary>
''' Word reports through the Word stand-in (stubs/Word), started by the report code itself, on a
''' template in the stand-in's XHTML form with header bookmarks and a table.
''' </summary>
Public Class ReportingTests
  Implements IWordReports, IReport, IDisposable

  ''' <summary>
  ''' Bookmarks are written as named anchors. The paragraph carries the four header bookmarks, and
  ''' the second table row carries the Purlin and Span bookmarks that each data row fills.
  ''' </summary>
  Private Const Template As String = "<html><body><div class=""section"">" &
    "<p>Job <a name=""JobNumber""/> for <a name=""ClientName""/>, <a name=""ClientTel""/>, <a name=""ClientFax""/></p>" &
    "<table><tr><td>Purlin</td><td>Span</td></tr><tr><td><a name=""Purlin""/></td><td><a name=""Span""/></td></tr></table>" &
    "</div></body></html>"

  ''' <summary>
  ''' Each test gets its own random folder under the temp path, and Dispose deletes it after the
  ''' test.
  ''' </summary>
  Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
  ''' <summary>
  ''' WordOutput is given this class as its report source, so ExecuteReport, the template callbacks
  ''' and the destination callback all run here.
  ''' </summary>
  Private ReadOnly _wordOutput As New WordOutput With {.Reports = Me, .Report = "Purlins"}
  Private _word As Microsoft.Office.Interop.Word.Application
  ''' <summary>
  ''' GetDestinationLocation hands this back as its cancel flag.
  ''' </summary>
  Private _cancelDestination As Boolean

  <Fact>
  Public Sub WordDocumentHoldsHeaderAndTableRows()
    _wordOutput.OutputToWordDocument(False, False)
    Dim saved As New XmlDocument
    saved.Load(Path.Combine(_folder, "Purlins.doc"))
    ' The telephone is written with a "Telephone: " prefix. The empty fax still leaves its
    ' separator, so the text ends in ", ".
    Assert.Equal("Job J-42 for Acme Farms, Telephone: 01 234, ", saved.SelectSingleNode("//p").InnerText)
    ' The table keeps its header row and holds one filled row for each of the two data rows.
    Assert.Equal({"PurlinSpan", "Z1506000", "Z2007200"}, From row As XmlNode In saved.SelectNodes("//tr") Select row.InnerText)
    ' No anchor may remain once the document is filled.
    Assert.Null(saved.SelectSingleNode("//a"))
  End Sub

  <Fact>
  Public Sub CancelledDestinationSavesNoDocument()
    _cancelDestination = True
    _wordOutput.OutputToWordDocument(False, False)
    ' When the destination is cancelled, nothing may be saved to the folder.
    Assert.False(File.Exists(Path.Combine(_folder, "Purlins.doc")))
  End Sub

  <Fact>
  Public Sub ToWordFillsTemplateThroughReport()
    ' ReportOutput passes itself to PopulateWordTemplate as the sender, and that method stores the
    ' Word application in _word.
    Dim output As New ReportOutput With {.Report = Me}
    output.ToWord()
    Assert.True(_word.Visible)
    Dim doc = _word.ActiveDocument
    Assert.Equal(2, doc.Sections.Count)
    ' Each section holds only its own job number, and the client bookmarks stay empty because
    ' PopulateWordTemplate fills only JobNumber.
    Assert.Equal("Job J-42 for , , PurlinSpan", doc.Sections.Item(1).Range.Text)
    Assert.Equal("Job J-43 for , , PurlinSpan", doc.Sections.Item(2).Range.Text)
  End Sub

  Private Sub ExecuteReport(reportName As String, ByRef cancel As Boolean) Implements IWordReports.ExecuteReport
    ' The positional header values map onto the template's bookmarks as the expected paragraph in
    ' WordDocumentHoldsHeaderAndTableRows shows.
    _wordOutput.PopulateHeader("5", "J-42", "Purlins", "Acme Farms", "", "", "", "", "01 234", "", "")
    _wordOutput.PopulateBookMarksInTable({"Purlin", "Span"}, New String(,) {{"Z150", "6000"}, {"Z200", "7200"}})
  End Sub

  ' Section 1 is copied before it is filled; the copy, pasted after a page break, is filled next.
  Private Sub PopulateWordTemplate(sender As Object) Implements IReport.PopulateWordTemplate
    Dim output = CType(sender, ReportOutput)
    _word = CType(output.WordObject, Microsoft.Office.Interop.Word.Application)
    output.CopySection(1)
    output.PopulateBookMark("JobNumber", "J-42")
    output.InsertPageBreakAfterSection()
    output.PasteClipboardToSection(2, True)
    output.PopulateBookMark("JobNumber", "J-43")
  End Sub

  Private Function GetTemplateLocation(reportName As String, ByRef cancel As Boolean) As String Implements IWordReports.GetTemplateLocation
    ' Templates are looked up in the test's folder under the report name with a .dot extension.
    ' The IReport callbacks use the name "Report".
    Return Path.Combine(_folder, reportName & ".dot")
  End Function

  Private Function GetTemplateData(reportName As String, ByRef cancel As Boolean) As Byte() Implements IWordReports.GetTemplateData
    Return Text.Encoding.UTF8.GetBytes(Template)
  End Function

  Private Function GetDestinationLocation(reportName As String, ByRef cancel As Boolean) As String Implements IWordReports.GetDestinationLocation
    cancel = _cancelDestination
    Return Path.Combine(_folder, reportName & ".doc")
  End Function

  Private Function GetWordTemplatePath(ByRef cancel As Boolean) As String Implements IReport.GetWordTemplatePath
    Return GetTemplateLocation("Report", cancel)
  End Function

  Private Function GetWordTemplateData(ByRef cancel As Boolean) As Byte() Implements IReport.GetWordTemplateData
    Return GetTemplateData("Report", cancel)
  End Function

  Private Function GetWordDestinationLocation(ByRef cancel As Boolean) As String Implements IReport.GetWordDestinationLocation
    ' The IReport path gives no destination, so ToWord is checked through the open document held
    ' in _word rather than through a saved file.
    Return Nothing
  End Function

  Private ReadOnly Property ShowReport As Boolean Implements IReport.ShowReport
    Get
      Return False
    End Get
  End Property

  Private Function GetPicture(pictureName As String, ByRef cancel As Boolean) As Image Implements IWordReports.GetPicture
    Return Nothing
  End Function

  Private Sub ReportHeader(designFileName As String, designFileCreated As String, designFileModified As String) Implements IWordReports.ReportHeader
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    ' The folder exists only once output has been written, so Dispose checks for it before
    ' deleting it with its contents.
    If Directory.Exists(_folder) Then Directory.Delete(_folder, True)
  End Sub

End Class
