''' <summary>
''' Contracts for filling Word reports: each IWordReports callback receives the report name and can
''' set the ByRef cancel flag to stop the step that called it. IReport offers the same per report,
''' with no name because each implementation stands for one report.
''' </summary>
Public Interface IWordReports
    Function GetPicture(ByVal pictureName As String, ByRef cancel As Boolean) As Image
    Function GetTemplateLocation(ByVal reportName As String, ByRef cancel As Boolean) As String
    Function GetDestinationLocation(ByVal reportName As String, ByRef cancel As Boolean) As String
    Function GetTemplateData(ByVal reportName As String, ByRef cancel As Boolean) As Byte()
    Sub ReportHeader(ByVal designFileName As String, ByVal designFileCreated As String, ByVal designFileModified As String)
    Sub ExecuteReport(ByVal reportName As String, ByRef cancel As Boolean)

End Interface

Public Interface IReport
    Function GetWordTemplatePath(ByRef cancel As Boolean) As String
    Function GetWordTemplateData(ByRef cancel As Boolean) As Byte()
    Function GetWordDestinationLocation(ByRef cancel As Boolean) As String
    Sub PopulateWordTemplate(ByVal sender As Object)
    ReadOnly Property ShowReport() As Boolean

End Interface
