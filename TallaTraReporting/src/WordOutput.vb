' Builds a report in Microsoft Word through COM interop: it opens a template, lets the caller's
' IWordReports fill it, then optionally saves and prints it. OutputToWordDocument calls
' OutputToWord, which attaches to a running Word or starts a hidden one. OutputToWord then calls
' ExecuteReport, which resolves the template path, writes the template bytes to disk when the file
' is missing, opens a new document from it and hands control to the callbacks. All members share
' the Word instance held in m_objword. The bookmark helpers act on that instance's active
' document, so they are meant to be called while ExecuteReport's callback runs.
Imports System.IO
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word

Partial Public Class WordOutput

    ''' <summary>
    ''' Callback provider; when it is Nothing, ExecuteReport returns at once and leaves Cancel
    ''' unchanged.
    ''' </summary>
    Private _objreports As IWordReports
    Private m_objword As Microsoft.Office.Interop.Word.Application
    Private m_strReport As String
    Private m_strPathToWordTemplates As String
    Private bStayOpen As Boolean = False
    ''' <summary>
    ''' True only when OutputToWord started Word itself, so Word is quit only then and a Word the
    ''' user already had open stays running.
    ''' </summary>
    Private blnCreated As Boolean = False

    Public Property Report() As String
        Get
            Report = m_strReport
        End Get
        Set(value As String)
            m_strReport = value
        End Set
    End Property

    Public Property Reports() As IWordReports
        Get
            Reports = _objreports
        End Get

        Set(value As IWordReports)
            _objreports = value
        End Set
    End Property

    ''' <summary>
    ''' Creates and fills the report, then saves it to the destination from the callbacks. It prints
    ''' when asked, then closes the document and releases Word.
    ''' </summary>
    Public Sub OutputToWordDocument(ByVal print As Boolean, ByVal showPrintDialog As Boolean)
        Dim blnCancel As Boolean
        bStayOpen = True
        ' On failure or cancel, quit only a Word instance this class started.
        If OutputToWord() = False Then
            If blnCreated = True AndAlso m_objword IsNot Nothing Then
                m_objword.Quit(0)
            End If
            m_objword = Nothing
            Exit Sub
        End If
        ' From here on, each COM error moves on to the next statement, so a failed save or print
        ' still reaches the close and release steps.
        On Error Resume Next
        With m_objword
            Dim strDestination As String = _objreports.GetDestinationLocation(m_strReport, blnCancel)
            ' Cancelling the destination skips only the save; printing below still runs.
            If blnCancel = False Then
                If .Application.Version >= 10 Then
                    .ActiveDocument.SaveAs(FileName:=strDestination)
                Else
                    .ActiveDocument.SaveAs(strDestination)
                End If
            End If

            If print = True Then
                If showPrintDialog = True Then
                    .Activate()
                    ' Background printing is turned off so the job is spooled before the document
                    ' is closed below.
                    .Options.PrintBackground = False
                    .Dialogs(WdWordDialog.wdDialogFilePrint).Show()
                Else
                    If .Application.Version >= 10 Then
                        .ActiveDocument.PrintOut(Background:=False)
                    Else
                        .ActiveDocument.PrintOut2000(Background:=False)
                    End If
                End If
            End If
        End With
        ' A started Word is quit; an attached Word keeps running with only this document closed.
        If blnCreated = True Then
            m_objword.ActiveDocument.Close()
            m_objword.Quit(0)
            m_objword = Nothing
        Else
            m_objword.ActiveDocument.Close()
            m_objword = Nothing
        End If
        m_objword = Nothing
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' GetObject with no path returns a running Word and throws when there is none; a new instance
    ''' is then created. Returns True only when Cancel is still False after ExecuteReport, otherwise
    ''' the default False.
    ''' </summary>
    Public Function OutputToWord() As Boolean
        Dim blnCancel As Boolean
        Try
            m_objword = CType(GetObject(, "Word.Application"), Microsoft.Office.Interop.Word.Application)
        Catch ex As Exception
            ' Keeps any instance already held rather than replacing it.
            If m_objword Is Nothing Then
                m_objword = New ApplicationClass
                blnCreated = True
            End If
        End Try
        If m_objword Is Nothing Then
            Return False
        End If
        ' Word that this class started stays hidden while the template is filled.
        If blnCreated = True Then
            m_objword.Visible = False
        End If
        'Perform On Single Report Group
        ExecuteReport(m_strReport, blnCancel)
        If blnCancel = False Then
            OutputToWord = True
        End If
    End Function

    ''' <summary>
    ''' Gets the template path from the callbacks, makes sure the file exists, adds a new document
    ''' from it and repaginates. It then lets the callbacks populate the document, and finally shows
    ''' it in print layout with the main text in focus.
    ''' </summary>
    Public Sub ExecuteReport(ByVal ReportName As String, ByRef Cancel As Boolean, Optional ByVal RemoveBlankBookMarkLines As Boolean = True)
        If _objreports Is Nothing Then Exit Sub
        Dim strTemplate As String = _objreports.GetTemplateLocation(ReportName, Cancel)
        ' A cancelled or missing template sets Cancel, which makes OutputToWord return False.
        If Cancel = True Then Exit Sub
        If TemplateAvailable(strTemplate, ReportName) = True Then
            m_objword.Documents.Add(strTemplate)
            m_objword.ActiveDocument.Repaginate()
            _objreports.ExecuteReport(ReportName, Cancel)
            With m_objword.ActiveWindow()
                ' Print layout is set on the active pane when no special pane is split, otherwise
                ' on the window view; the same choice is applied again after seeking back to the
                ' main document.
                If .View.SplitSpecial = WdSpecialPane.wdPaneNone Then
                    .ActivePane.View.Type = WdViewType.wdPrintView
                Else
                    .View.Type = WdViewType.wdPrintView
                End If
                .ActivePane.View.SeekView = WdSeekView.wdSeekMainDocument
                If .View.SplitSpecial = WdSpecialPane.wdPaneNone Then
                    .ActivePane.View.Type = WdViewType.wdPrintView
                Else
                    .View.Type = WdViewType.wdPrintView
                End If
            End With
        Else
            Cancel = True
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' True when the file exists or could be written from the callback's template data; otherwise
    ''' the function falls through to the default False.
    ''' </summary>
    Private Function TemplateAvailable(ByVal TemplateLocation As String, ByVal ReportName As String) As Boolean
        If File.Exists(TemplateLocation) = True Then
            Return True
        End If
        If TemplateCreated(TemplateLocation, ReportName) = True Then
            Return True
        End If
    End Function

    Private Function TemplateCreated(ByVal TemplateLocation As String, ByVal ReportName As String) As Boolean
        ' The folder is created first so that FileMode.Create can open the file inside it.
        If Directory.Exists(Path.GetDirectoryName(TemplateLocation)) = False Then
            Directory.CreateDirectory(Path.GetDirectoryName(TemplateLocation))
        End If

        Dim bytData As Byte()
        Dim intFile As Integer
        Dim objFileStream As FileStream

        Dim blnCancel As Boolean
        ' The data is requested for the name passed to ExecuteReport.
        bytData = _objreports.GetTemplateData(ReportName, blnCancel)
        If blnCancel = False Then

            intFile = FreeFile()
            ' FileMode.Create replaces any existing file, and the whole byte array is written in
            ' one call; when the callback cancels, nothing is written and the result is False.
            objFileStream = New FileStream(TemplateLocation, FileMode.Create)
            Dim binWriter As New BinaryWriter(objFileStream)
            binWriter.Write(bytData)
            binWriter.Close()
            objFileStream.Close()

            Return True
        End If
    End Function

    Public Function PopulateBookMarksInTable(ByVal BookMarkNames() As String, ByVal BookMarkValues(,) As String) As Boolean
        ' Nothing passed for the Boolean argument becomes False.
        Return PopulateBookMarksInTable(BookMarkNames, BookMarkValues, Nothing)
    End Function

    Public Function PopulateBookMarksInTable(ByVal BookMarkNames() As String, ByVal BookMarkValues(,) As String, ByVal RemoveBlankBookMarkLines As Boolean) As Boolean
        ' Each call wraps m_objword in a new ReportOutput, so the values go into whichever
        ' document is active in the held Word instance.
        Return (New ReportOutput With {.WordObject = m_objword}).PopulateBookMarksInTable(BookMarkNames, BookMarkValues)
    End Function

    Public Function PopulateBookMark(ByVal BookMarkName As String, ByVal BookMarkValue As String, ByVal RemoveBlankBookMarkLines As Boolean) As Boolean
        Return (New ReportOutput With {.WordObject = m_objword}).PopulateBookMark(BookMarkName, BookMarkValue, RemoveBlankBookMarkLines)
    End Function

    ''' <summary>
    ''' Fills a fixed set of bookmark names with job, design file, output time and client details.
    ''' Each value is passed with RemoveBlankBookMarkLines set to False.
    ''' </summary>
    Public Sub PopulateHeader(ByVal Version As String, ByVal JobNumber As String, _
                       ByVal JobTitle As String, ByVal ClientName As String, ByVal ClientAdd1 As String, _
                       ByVal ClientAdd2 As String, ByVal ClientAdd3 As String, _
                       ByVal ClientAdd4 As String, ByVal ClientTel As String, _
                       ByVal ClientFax As String, ByVal ClientEmail As String, _
                       Optional ByVal DesignFilePathName As String = "", Optional ByVal DesignFileName As String = _
                       "", Optional ByVal DesignFileCreated As String = "", Optional ByVal DesignFileModified As String = "", _
                       Optional ByVal OutputDateAndTime As String = "")
        PopulateBookMark("Version", Version, False)
        PopulateBookMark("JobNumber", JobNumber, False)
        PopulateBookMark("JobTitle", JobTitle, False)
        If DesignFileName = "" And DesignFileCreated = "" And DesignFileModified = "" Then
            If DesignFilePathName <> "" Then
            End If
        End If

        PopulateBookMark("DesignFileName", DesignFileName, False)
        PopulateBookMark("DesignFileCreated", DesignFileCreated, False)
        PopulateBookMark("DesignFileModified", DesignFileModified, False)
        ' When no time is given, the current time is used, formatted as day, full month name,
        ' four-digit year and 24-hour time with seconds.
        If OutputDateAndTime = "" Then
            OutputDateAndTime = Format(Now(), "dd MMMM yyyy HH:mm:ss")
        End If
        PopulateBookMark("OutputDateAndTime", OutputDateAndTime, False)

        PopulateBookMark("ClientName", ClientName, False)
        PopulateBookMark("ClientAdd1", ClientAdd1, False)
        PopulateBookMark("ClientAdd2", ClientAdd2, False)
        PopulateBookMark("ClientAdd3", ClientAdd3, False)
        PopulateBookMark("ClientAdd4", ClientAdd4, False)
        ' A label is added only when the value is not blank after trimming; for example "555"
        ' becomes "Telephone: 555", while "  " is written unchanged.
        If Trim(ClientTel) <> "" Then
            ClientTel = "Telephone: " & ClientTel
        End If
        PopulateBookMark("ClientTel", ClientTel, False)
        If Trim(ClientFax) <> "" Then
            ClientFax = "Fax: " & ClientFax
        End If
        PopulateBookMark("ClientFax", ClientFax, False)
        If Trim(ClientEmail) <> "" Then
            ClientEmail = "Email: " & ClientEmail
        End If
        PopulateBookMark("ClientEmail", ClientEmail, False)

    End Sub

End Class
