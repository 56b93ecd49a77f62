' Sends a report to a printer, a print preview or Microsoft Word. The print paths cast the IReport
' to a PrintDocument and share its PrinterSettings across the page setup, print and preview
' dialogs. The Word path starts in DoWordOutput. It writes the report's template bytes to disk,
' attaches to or starts Word, and creates a new document from the template. It then hands this
' object to the report's PopulateWordTemplate, which fills the document through the public
' bookmark, section, clipboard and image helpers. ToWord then shows the result, while
' ToWordDocument saves and closes it; the helpers all rely on _objword holding a Word instance
' with an active document.
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.IO
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Public NotInheritable Class ReportOutput

    ''' <summary>
    ''' One page setup dialog is shared by Setup and ToPrinter, so printer settings assigned in
    ''' either are seen by the other.
    ''' </summary>
    Private WithEvents _psd As New Windows.Forms.PageSetupDialog
    ''' <summary>
    ''' Late-bound Word view values used by ToWord to switch the active window to print layout and
    ''' leave any header or footer view.
    ''' </summary>
    Private Const wdPaneNone = 0
    Private Const wdPrintView = 3
    Private Const wdSeekMainDocument = 0
    Private Shared _printerSettings As PrinterSettings
    ''' <summary>
    ''' Late-bound Word application. It is filled by DoWordOutput or WordObject and set back to
    ''' Nothing by ToWord and ToWordDocument, so each output attaches to Word afresh.
    ''' </summary>
    Private _objword As Object
    ''' <summary>
    ''' True only when DoWordOutput had to create Word itself; ToWordDocument then quits it instead
    ''' of leaving a user's instance running.
    ''' </summary>
    Private _startedWord As Boolean
    ''' <summary>
    ''' Visibility of an already running Word before DoWordOutput hid it, restored by
    ''' ToWordDocument.
    ''' </summary>
    Private _wordWasVisible As Boolean
    Private _previewDialogWindowState As Windows.Forms.FormWindowState = Windows.Forms.FormWindowState.Maximized
    Private _report As IReport

    ''' <summary>
    ''' Set this property if you need the output library to work with an open instance of word
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property WordObject() As Object
        Get
            Return _objword
        End Get
        Set(ByVal value As Object)
            _objword = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the window state of the print preview dialog
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PreviewDialogWindowState() As Windows.Forms.FormWindowState
        Get
            Return _previewDialogWindowState
        End Get
        Set(ByVal value As Windows.Forms.FormWindowState)
            _previewDialogWindowState = value
        End Set
    End Property

    ''' <summary>
    ''' Print, preview, setup and printer-name code casts this to PrintDocument, so a report that is
    ''' not one throws InvalidCastException there; the Word path uses only IReport members.
    ''' </summary>
    Public Property Report() As IReport
        Get
            Return _report
        End Get
        Set(ByVal value As IReport)
            _report = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the name of the currently selected printer.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SelectedPrinterName() As String
        Get
            ' With no report this returns an empty string rather than throwing.
            If Not Report Is Nothing Then Return CType(_report, PrintDocument).PrinterSettings.PrinterName
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Returns True if Word is available on the system else returns False
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsWordAvailable() As Boolean
        Get
            ' Availability is tested by actually starting a Word instance and quitting it, so this
            ' is slow; any failure to create or quit counts as unavailable.
            Try
                Dim wd As Object = New Microsoft.Office.Interop.Word.ApplicationClass
                wd.Quit()
                wd = Nothing
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The dialog edits the report's own default page settings. Only the paper size is then copied
    ''' back explicitly, and that copy happens whatever button the user pressed.
    ''' </summary>
    Public Sub Setup()
        _psd.Document = CType(_report, PrintDocument)
        _psd.PageSettings = CType(_report, PrintDocument).PrinterSettings.DefaultPageSettings
        _psd.PrinterSettings = CType(_report, PrintDocument).PrinterSettings
        _psd.ShowDialog()
        CType(_report, PrintDocument).PrinterSettings.DefaultPageSettings.PaperSize = _psd.PageSettings.PaperSize
    End Sub

    Sub ToPrinter()

        Dim pd As New PrintDialog
        pd.Document = CType(_report, PrintDocument)
        pd.Document.PrinterSettings = CType(_report, PrintDocument).PrinterSettings
        pd.Document.DefaultPageSettings = CType(_report, PrintDocument).PrinterSettings.DefaultPageSettings

        ' Keeps the shared page setup dialog pointed at the same settings object the print dialog
        ' edits.
        _psd.PrinterSettings = CType(_report, PrintDocument).PrinterSettings

        ' Printing happens only when the user confirms; Cancel leaves the report untouched.
        If pd.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' Print errors are passed on to the caller.
            CType(_report, PrintDocument).Print()
        End If

    End Sub

    ''' <summary>
    ''' Any non-null argument must be a PrintPreviewDialog or the casts below throw
    ''' InvalidCastException.
    ''' </summary>
    Sub ToPrintPreview(<Description("If this is set to nothing the default PrintPreviewDialog will be used")> ByVal printPreviewDialog As Object)

        If printPreviewDialog Is Nothing Then printPreviewDialog = New PrintPreviewDialog

        ' A report that is not a PrintDocument is silently not previewed, and ShowReport can
        ' suppress showing a prepared dialog.
        If TypeOf _report Is PrintDocument Then
            CType(printPreviewDialog, PrintPreviewDialog).Document = CType(_report, PrintDocument)
            CType(printPreviewDialog, PrintPreviewDialog).Document.PrinterSettings = CType(_report, PrintDocument).PrinterSettings
            CType(printPreviewDialog, PrintPreviewDialog).Document.DefaultPageSettings = CType(_report, PrintDocument).PrinterSettings.DefaultPageSettings
            CType(printPreviewDialog, PrintPreviewDialog).WindowState = _previewDialogWindowState
            If _report.ShowReport Then CType(printPreviewDialog, PrintPreviewDialog).ShowDialog()
        End If

    End Sub

    ''' <summary>
    ''' If the template or Word is unavailable, DoWordOutput leaves _objword as Nothing and nothing
    ''' is shown.
    ''' </summary>
    Public Sub ToWord()
        DoWordOutput()
        If _objword Is Nothing Then Exit Sub

        Dim activeWindow As Object = _objword.ActiveWindow
        ' A split window needs its view type set on the window view; otherwise it is set on the
        ' active pane. The check runs again after SeekView because leaving a header or footer can
        ' change the view.
        If activeWindow.View.SplitSpecial = wdPaneNone Then
            activeWindow.ActivePane.View.Type = wdPrintView
        Else
            activeWindow.View.Type = wdPrintView
        End If
        activeWindow.ActivePane.View.SeekView = wdSeekMainDocument
        If activeWindow.View.SplitSpecial = wdPaneNone Then
            activeWindow.ActivePane.View.Type = wdPrintView
        Else
            activeWindow.View.Type = wdPrintView
        End If
        ' Word is left open and visible for the user; clearing the reference only drops this
        ' object's hold on it.
        _objword.Visible = True

        _objword = Nothing
    End Sub

    ''' <summary>
    ''' Builds the document like ToWord but saves it to a file the user picks, then closes it
    ''' instead of showing it.
    ''' </summary>
    Public Sub ToWordDocument()
        Dim sfd As New SaveFileDialog

        DoWordOutput()

        If _objword Is Nothing Then Exit Sub

        With sfd
            .DefaultExt = "doc"
            .Title = "Save Word Document As"
            .Filter = "Word Document (*." & .DefaultExt & ")|*." & .DefaultExt & "|All Files (*.*)|*.*"
            ' GetTemplatePath is called again here; it rewrites the template only if the file is
            ' missing, so it returns the same path DoWordOutput used.
            .FileName = Path.GetFileNameWithoutExtension(GetTemplatePath)
            .AddExtension = True
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                ' Repaginate runs before saving so page layout is current in the saved file.
                ' _objword is cleared whether or not the user confirms the dialog.
                _objword.ActiveDocument.Repaginate()
                _objword.Visible = False
                _objword.ActiveDocument.SaveAs(.FileName)
            End If
            ' Closing without saving is safe for a confirmed save because SaveAs already wrote the
            ' file; on Cancel the generated document is discarded.
            _objword.ActiveDocument.Close(SaveChanges:=False)
            ' Only a Word instance created by DoWordOutput is quit; an existing one just gets its
            ' earlier visibility back.
            If _startedWord Then
                _objword.Quit(SaveChanges:=False)
            Else
                _objword.Visible = _wordWasVisible
            End If
            _objword = Nothing
        End With


    End Sub

    ''' <summary>
    ''' Meant to be called from the report during PopulateWordTemplate. A missing bookmark returns
    ''' True with no change, while a failure to write the text returns False and keeps the bookmark.
    ''' </summary>
    Public Function PopulateBookMark(ByVal BookMarkName As String, ByVal BookMarkValue As String, Optional ByVal RemoveBlankBookMarkLines As Boolean = False) As Boolean
        Dim bmks, bmk As Object


        bmks = _objword.ActiveDocument.Bookmarks
        If bmks.Exists(BookMarkName) Then
            bmk = bmks.Item(BookMarkName)
            Try
                bmk.Select()
                bmk.Range.Text = BookMarkValue
            Catch ex As Exception
                Return False
            End Try
            bmk = Nothing
            ' The bookmark is looked up again by name and deleted so a later call with the same
            ' name finds nothing to fill.
            bmks.Item(BookMarkName).Delete()
        End If
        Return True

    End Function

    ''' <summary>
    ''' Section numbers are Word's 1-based indexes. The section's content goes to the clipboard for
    ''' one of the PasteClipboard methods.
    ''' </summary>
    Public Function CopySection(ByVal Number As Integer) As Boolean
        _objword.ActiveDocument.Sections.Item(Number).Range.Select()
        _objword.ActiveDocument.Sections.Item(Number).Range.Copy()
        CopySection = True
    End Function

    Public Function RemoveTextFromSection(ByVal Number As Integer) As Boolean
        _objword.ActiveDocument.Sections.Item(Number).Range.Delete()
    End Function

    Public Function GetSectionCount() As Integer
        Return _objword.ActiveDocument.Sections.Count
    End Function

    ''' <summary>
    ''' Moves the insertion point to section Number and echoes Number back unchanged.
    ''' </summary>
    Public Function GoToSection(ByVal Number As Integer) As Integer
        _objword.Selection.GoTo(What:=0, Which:=1, Count:=Number, Name:="")
        Return Number
    End Function

    Public Function DeleteTableInSection(ByVal SectionNumber As Integer, ByVal TableNumber As Integer) As Boolean

        ' Failures such as a bad section or table index are logged and swallowed, so the caller
        ' always gets True.
        Try
            Log("DeleteTableInSection A - SectionNumber [" & SectionNumber.ToString & "]")
            Log("DeleteTableInSection C - TableNumber [" & TableNumber.ToString & "]")
            _objword.ActiveDocument.Sections.Item(SectionNumber).Range.Tables.Item(TableNumber).Delete()
            Log("DeleteTableInSection C")
        Catch ex As Exception
            Log("DeleteTableInSection D")
        End Try

        Return True

    End Function

    Public Function GetSectionFromBookmark() As Integer

    End Function

    Public Function PasteClipboardToSection(ByVal Number As Integer, ByVal PasteToLastSection As Boolean) As Boolean
        Dim Section As Integer
        Log("PasteClipboardToSection A")
        ' Pasting over a section's range replaces that section's content with the clipboard.
        If PasteToLastSection Then
            Log("PasteClipboardToSection B")
            Section = _objword.ActiveDocument.Sections.Count
            Log("PasteClipboardToSection C")
            _objword.ActiveDocument.Sections.Item(Section).Range.Paste()
            Log("PasteClipboardToSection D")
        Else
            Log("PasteClipboardToSection E")
            Try
                _objword.ActiveDocument.Sections.Item(Number).Range.Paste()
                Log("PasteClipboardToSection F")
            Catch
                Log("PasteClipboardToSection G")
                _objword.ActiveDocument.Sections.Add()
                Log("PasteClipboardToSection H")
                _objword.ActiveDocument.Sections.Item(Number).Range.Paste()
                Log("PasteClipboardToSection I")
            End Try
        End If
        Log("PasteClipboardToSection J")
        Return True
    End Function

    Private Function TemplateAvailable(ByVal TemplateLocation As String) As Boolean

    End Function

    Public Function PopulateBookMarksInTableRow(ByVal Row As Integer, ByVal BookMarkNames() As String, ByVal BookMarkValues() As String) As Boolean

    End Function

    ''' <summary>
    ''' Merges the document at the report's template path into the active document and repaginates
    ''' so page layout reflects the merged content.
    ''' </summary>
    Public Function AddDocument() As Boolean
        Dim wdApp As Object
        Dim cancel As Boolean
        Dim FileName As String = _report.GetWordTemplatePath(cancel)

        wdApp = _objword
        wdApp.ActiveDocument.Merge(FileName:=FileName, MergeTarget:=1, DetectFormatChanges:=True, UseFormattingFrom:=0, AddToRecentFiles:=False)
        wdApp.ActiveDocument.Repaginate()

        wdApp = Nothing
    End Function

    Public Function PasteClipboardToNewSection() As Boolean
        Log("PasteClipboardToNewSection A")
        With _objword
            Log("PasteClipboardToNewSection B")
            ' Moves the selection forward by one unit of the given Word unit code before pasting
            ' at the new position.
            .Selection.Move(8, 1)
            Log("PasteClipboardToNewSection C")
            .Selection.Paste()
            Log("PasteClipboardToNewSection D")
        End With
    End Function

    Public Function InsertPageBreakAfterSection() As Boolean
        With _objword
            .Selection.Move(8, 1)
            .Selection.InsertBreak(Type:=2)
        End With
    End Function

    Public Function PasteClipboardBeforeSection() As Boolean
        With _objword
            ' Same move as in PasteClipboardToNewSection, but one unit backwards, so the paste
            ' lands before the current position.
            .Selection.Move(8, -1)
            _objword.Selection.Paste()
        End With
    End Function

    ''' <summary>
    ''' Each step sits in its own Try so a failure is logged and the later steps still run. Moving
    ''' to the end is retried once before giving up, and the break is inserted before pasting so the
    ''' clipboard lands after it.
    ''' </summary>
    Public Function PasteToNewPage() As Boolean
        With _objword
            Try
                Log("PasteToNewPage [A]")
                Log("PasteToNewPage [A] - Selection.Text [" + .Selection.Text + "]")
                .Selection.EndKey(Unit:=6)
                Log("PasteToNewPage [A-OK]")
            Catch ex As Exception
                Log("PasteToNewPage [A-ERR=" & ex.Message & "]")
                Try
                    Log("PasteToNewPage [A2]")
                    .Selection.EndKey(Unit:=6)
                    Log("PasteToNewPage [A2-OK]")
                Catch ex2 As Exception
                    Log("PasteToNewPage [A2-ERR=" & ex2.Message & "]")
                End Try
            End Try
            Try
                Log("PasteToNewPage [B]")
                .Selection.InsertBreak(Type:=7)
                Log("PasteToNewPage [B-OK]")
            Catch ex As Exception
                Log("PasteToNewPage [B-ERR=" & ex.Message & "]")
            End Try
            Try
                Log("PasteToNewPage [C]")
                .Selection.Paste()
                Log("PasteToNewPage [C-OK]")
            Catch ex As Exception
                Log("PasteToNewPage [C-ERR=" & ex.Message & "]")
            End Try
        End With
    End Function


    Public Function CopyDocumentBody() As Boolean
        Dim objSelection

        Log("CopyDocumentBody [A]")
        ' Activating the first pane keeps the copy on the main text even if a header or footer
        ' pane was active.
        _objword.ActiveWindow.Panes.Item(1).Activate()
        Log("CopyDocumentBody [B]")
        objSelection = _objword.Selection
        Log("CopyDocumentBody [C]")
        ' WholeStory extends the selection over the whole story, so the full body goes to the
        ' clipboard.
        objSelection.WholeStory()
        Log("CopyDocumentBody [D]")
        objSelection.Copy()
        Log("CopyDocumentBody [E]")
        objSelection = Nothing

    End Function

    ''' <summary>
    ''' BookMarkNames(i) marks the first data cell of column i in a table, and BookMarkValues(j, i)
    ''' is the value for data row j of that column.
    ''' </summary>
    Public Function PopulateBookMarksInTable(ByVal BookMarkNames() As String, ByVal BookMarkValues(,) As String) As Boolean
        Dim bmks As Object
        Dim i, j As Integer
        Dim selection, rows, tab As Object
        Dim rowNumber, colNumber As Integer
        For j = LBound(BookMarkValues, 1) To UBound(BookMarkValues, 1)
            bmks = _objword.ActiveDocument.Bookmarks
            For i = LBound(BookMarkNames) To UBound(BookMarkNames)
                If bmks.Exists(BookMarkNames(i)) Then
                    bmks.Item(BookMarkNames(i)).Select()
                    selection = _objword.Selection
                    colNumber = selection.Columns.Item(1).Index
                    ' Rows are placed relative to the bookmark's row. With the bookmark in row 2
                    ' and the first index 0, j=0 writes row 2 and j=1 writes row 3.
                    rowNumber = j + selection.Rows.Item(1).Index
                    tab = selection.Tables.Item(1)
                    rows = tab.Rows
                    'Make sure there are enough rows
                    If rowNumber > rows.Count Then
                        ' Rows are added one at a time until the table reaches rowNumber; for row
                        ' 3 in a 2-row table, one row is added.
                        Do
                            rows.Add()
                        Loop Until rowNumber = rows.Count
                    End If
                    rows = Nothing
                    tab.Cell(rowNumber, colNumber).Range.Text = BookMarkValues(j, i)
                    tab = Nothing
                    selection = Nothing
                End If
            Next i
            bmks = Nothing
        Next j

        ' Bookmarks are deleted only after every row is written, because each row locates its
        ' table and column by selecting the bookmark again.
        For i = LBound(BookMarkNames) To UBound(BookMarkNames)
            bmks = _objword.ActiveDocument.Bookmarks
            If bmks.Exists(BookMarkNames(i)) Then
                bmks.Item(BookMarkNames(i)).Delete()
            End If
            bmks = Nothing

        Next i

        Return True

    End Function

    ''' <summary>
    ''' Inserts the picture inline at the bookmark and sizes it. A negative LockAspect skips the
    ''' height so only the width is set. The value is also passed straight to LockAspectRatio, after
    ''' the sizes are applied.
    ''' </summary>
    Public Function PopulateBookMarkWithImage(ByVal BookMarkName As String, ByVal ImagePath As String, ByVal LockAspect As Integer, ByVal Size As System.Drawing.SizeF, Optional ByVal RemoveBlankBookMarkLines As Boolean = False) As Boolean
        Dim bmks, bmk, img As Object
        Log("PopulateBookMarkWithImage [First]")
        Log("PopulateBookMarkWithImage A - BookMarkName [" & BookMarkName & "]")
        Log("PopulateBookMarkWithImage B - ImagePath [" & ImagePath & "]")
        Log("PopulateBookMarkWithImage C - LockAspect [" & LockAspect.ToString & "]")
        Log("PopulateBookMarkWithImage D - Size [" & Size.ToString & "]")
        Log("PopulateBookMarkWithImage E - RemoveBlankBookMarkLines [" & RemoveBlankBookMarkLines.ToString & "]")
        bmks = _objword.ActiveDocument.Bookmarks
        Log("PopulateBookMarkWithImage F")
        If bmks.Exists(BookMarkName) Then
            Log("PopulateBookMarkWithImage G")
            bmk = bmks.Item(BookMarkName)
            Log("PopulateBookMarkWithImage H")
            Try
                Log("PopulateBookMarkWithImage I")
                bmk.Select()
                Log("PopulateBookMarkWithImage J")
                img = bmk.Range.InlineShapes.AddPicture(FileName:=ImagePath, LinkToFile:=False, SaveWithDocument:=True)
                Log("PopulateBookMarkWithImage K")
                If LockAspect >= 0 Then
                    Log("PopulateBookMarkWithImage L")
                    img.Height = Size.Height
                    Log("PopulateBookMarkWithImage M")
                End If
                Log("PopulateBookMarkWithImage N")
                img.Width = Size.Width
                Log("PopulateBookMarkWithImage O")
                img.LockAspectRatio = LockAspect
                Log("PopulateBookMarkWithImage P")
            Catch ex As Exception
                Log("PopulateBookMarkWithImage Q")
                ' Any failure from inserting or sizing returns False and keeps the bookmark in
                ' place.
                Return False
            End Try
            bmk = Nothing
            Log("PopulateBookMarkWithImage R")
            bmks.Item(BookMarkName).Delete()
            Log("PopulateBookMarkWithImage S")
        End If
        Log("PopulateBookMarkWithImage T")
        Return True

    End Function

    Public Function PopulateBookMarkWithImage(ByVal BookMarkName As String, ByVal ImagePath As String, ByVal Size As System.Drawing.SizeF, Optional ByVal RemoveBlankBookMarkLines As Boolean = False) As Boolean
        Log("PopulateBookMarkWithImage [Second]")
        Log("PopulateBookMarkWithImage 1 - BookMarkName [" & BookMarkName & "]")
        Log("PopulateBookMarkWithImage 2 - ImagePath [" & ImagePath & "]")
        Log("PopulateBookMarkWithImage 3 - Size [" & Size.ToString & "]")
        Log("PopulateBookMarkWithImage 4 - RemoveBlankBookMarkLines [" & RemoveBlankBookMarkLines.ToString & "]")
        ' Passes 0 for LockAspect, so both height and width are set.
        Return PopulateBookMarkWithImage(BookMarkName, ImagePath, 0, Size)
    End Function

    ''' <summary>
    ''' Inserts the picture at its own size with no scaling; the bookmark is removed only if the
    ''' insert succeeds.
    ''' </summary>
    Public Function PopulateBookMarkWithImage(ByVal BookMarkName As String, ByVal ImagePath As String, Optional ByVal RemoveBlankBookMarkLines As Boolean = False) As Boolean
        Dim bmks, bmk, img As Object
        Log("PopulateBookMarkWithImage [Third]")


        bmks = _objword.ActiveDocument.Bookmarks
        If bmks.Exists(BookMarkName) Then
            bmk = bmks.Item(BookMarkName)
            Try
                bmk.Select()
                img = bmk.Range.InlineShapes.AddPicture(FileName:=ImagePath, LinkToFile:=False, SaveWithDocument:=True)
            Catch ex As Exception
                Return False
            End Try
            bmk = Nothing
            bmks.Item(BookMarkName).Delete()
        End If
        Return True

    End Function

    Public Function DeletePagesByBookMarks(ByVal BookMarkNames() As String) As Boolean

    End Function

    Private Sub CreateImage(ByVal ImageName As String)

        Exit Sub

    End Sub

    ''' <summary>
    ''' Returns Nothing when the report supplies no template data; DoWordOutput then stops and the
    ''' Word outputs do nothing.
    ''' </summary>
    Private Function GetTemplatePath() As String
        Dim cancel As Boolean
        Dim WordBuffer() As Byte = _report.GetWordTemplateData(cancel)
        Dim strPath As String

        If WordBuffer Is Nothing Then Return Nothing

        strPath = _report.GetWordTemplatePath(cancel)

        ' The directory is created first because FileStream does not create missing folders.
        If Not Directory.Exists(Path.GetDirectoryName(strPath)) Then
            Directory.CreateDirectory(Path.GetDirectoryName(strPath))
        End If

        ' An existing file at the path is reused as it stands and not overwritten with the
        ' report's current bytes.
        If Not File.Exists(strPath) Then
            Dim fs As FileStream = New FileStream(strPath, FileMode.Create)
            Dim w As BinaryWriter = New BinaryWriter(fs)
            w.Write(WordBuffer)
            w.Close()
            fs.Close()
        End If

        Return strPath
    End Function

    Private Sub DoWordOutput()
        Dim strPath As String = GetTemplatePath()

        If strPath Is Nothing Then Exit Sub

        Log("DoWordOutput A")

        Try
            Log("DoWordOutput B")
            ' With no path, GetObject attaches to a running Word and throws if there is none. If a
            ' WordObject was set beforehand, it is used and no running Word is looked up.
            _startedWord = False
            If _objword Is Nothing Then _objword = CType(GetObject(, "Word.Application"), Microsoft.Office.Interop.Word.Application)
            Log("DoWordOutput C")
        Catch ex As Exception
            Log("DoWordOutput D")
            ' Only when no running Word was found is a new instance created; if that also fails,
            ' _objword stays Nothing and the method returns below.
            If _objword Is Nothing Then
                Log("DoWordOutput E")
                Try
                    _objword = CreateObject("Word.Application")
                    _startedWord = True
                Catch
                    _objword = Nothing
                End Try
                Log("DoWordOutput F")
            End If
            Log("DoWordOutput G")
        End Try
        Log("DoWordOutput H")
        If _objword Is Nothing Then
            Log("DoWordOutput I")
            Exit Sub
        End If

        Log("DoWordOutput J")

        Dim wordApp = _objword
        Log("DoWordOutput K")
        ' Word is hidden while the document is built; the earlier visibility is kept for
        ' ToWordDocument to restore.
        _wordWasVisible = wordApp.Visible
        wordApp.Visible = False
        Log("DoWordOutput L")
        Dim obj As Object
        Log("DoWordOutput M - strPath [" & strPath & "]")
        obj = strPath
        Log("DoWordOutput N - obj [" + obj + "]")
        ' Adding a document with the template path creates a new document based on that template,
        ' which becomes the active document the helpers work on.
        wordApp.Documents.Add(obj)
        Log("DoWordOutput O")
        wordApp.ActiveDocument.Repaginate()
        Log("DoWordOutput P")
        wordApp.ActiveWindow.View.Type = wdPrintView
        Log("DoWordOutput Q")
        wordApp = Nothing
        Log("DoWordOutput R")
        ' The generated document is captured before the report's callback, so it can be made
        ' active again in case the callback activated another document.
        Dim objDoc As Object = _objword.ActiveDocument
        ' The report fills the document by calling this object's helpers, which all act on
        ' _objword's active document.
        _report.PopulateWordTemplate(Me)
        objDoc.Activate()
        Log("DoWordOutput S")
    End Sub

    ''' <summary>
    ''' Each call appends one line to a log file in the application folder named by the day's date.
    ''' Opening and closing the file every time writes each line immediately.
    ''' </summary>
    Private Sub Log(ByVal logText As String)
        Dim strLogFileName As String
        Dim objLogStreamWriter As StreamWriter
        Const strDateTimeFormat As String = "dd-MM-yyyy"

        strLogFileName = String.Concat(System.Windows.Forms.Application.StartupPath(), "\", Now.ToString(strDateTimeFormat), ".log")

        objLogStreamWriter = New StreamWriter(strLogFileName, True)
        objLogStreamWriter.WriteLine(String.Concat(Now.ToString(), " : ", logText))
        objLogStreamWriter.Close()

    End Sub

End Class
