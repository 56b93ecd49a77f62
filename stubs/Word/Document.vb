' Stands in for a Microsoft Word document (Microsoft.Office.Interop.Word.Document) with its
' bookmarks and sections.
'
' The stand-in's documents and templates are files in one plain text form, XHTML (XML, UTF-8), with
' the tags Word itself uses in a web page for sections (div), bookmarks (a name), tables and pictures:
'
'   <html><body>
'     <div class="section">                    one per section, in order
'       <p>Job <a name="JobNumber">1234</a></p>  a paragraph; <a name> is a bookmark and holds its text
'       <table><tr><td>text</td></tr></table>    a table; a cell holds text, bookmarks and pictures
'       <p><img src="data:image/png;base64,..." style="width:72pt;height:36pt"/></p>    a picture
'       <br style="page-break-before:always"/>   a page break
'     </div>
'   </body></html>
Imports System.Drawing
Imports System.Drawing.Printing

Public Class Document

    Friend ReadOnly App As Application
    Friend ReadOnly Xml As New XmlDocument
    Friend ReadOnly Window As New Window
    Friend ReadOnly Selection As Selection

    ''' <summary>
    ''' A document holding the template file's sections, with the selection at its start.
    ''' </summary>
    Friend Sub New(app As Application, template As String)
        Me.App = app
        Xml.Load(template)
        Selection = New Selection(Me, Body.FirstChild, 0, 0)
    End Sub

    Friend ReadOnly Property Body As XmlElement
        Get
            Return Xml.DocumentElement("body")
        End Get
    End Property

    Public ReadOnly Property Bookmarks As New Bookmarks(Me)

    Public ReadOnly Property Sections As New Sections(Me)

    Public Sub Activate()
        App.Active = Me
    End Sub

    ''' <summary>
    ''' The stand-in lays out no pages, so there is nothing to repaginate.
    ''' </summary>
    Public Sub Repaginate()
    End Sub

    Public Sub SaveAs(FileName As Object)
        Xml.Save(CStr(FileName))
    End Sub

    ''' <summary>
    ''' Prints on the default printer, always in the foreground.
    ''' </summary>
    Public Sub PrintOut(Optional Background As Object = Nothing)
        Print(New PrinterSettings)
    End Sub

    Public Sub PrintOut2000(Optional Background As Object = Nothing)
        Print(New PrinterSettings)
    End Sub

    ''' <summary>
    ''' Closes the document unsaved; the last one opened before it becomes the active document.
    ''' </summary>
    Public Sub Close(Optional SaveChanges As Object = Nothing)
        App.Documents.List.Remove(Me)
        If App.Active Is Me Then App.Active = App.Documents.List.LastOrDefault()
    End Sub

    ''' <summary>
    ''' Adds the sections of the document in FileName after this document's own. The stand-in keeps
    ''' no revisions, so there is nothing to compare: the other arguments are only taken.
    ''' </summary>
    Public Sub Merge(FileName As String, Optional MergeTarget As Object = Nothing, Optional DetectFormatChanges As Object = Nothing,
                     Optional UseFormattingFrom As Object = Nothing, Optional AddToRecentFiles As Object = Nothing)
        Dim other As New XmlDocument
        other.Load(FileName)
        For Each sec As XmlNode In other.DocumentElement("body").ChildNodes
            Body.AppendChild(Xml.ImportNode(sec, True))
        Next
    End Sub

    Friend Function Bookmark(name As String) As XmlElement
        Return Xml.GetElementsByTagName("a").Cast(Of XmlElement)().FirstOrDefault(
            Function(a) String.Equals(a.GetAttribute("name"), name, StringComparison.OrdinalIgnoreCase))
    End Function

    Friend Function SectionOf(node As XmlNode) As XmlNode
        Do Until node.ParentNode Is Body
            node = node.ParentNode
        Loop
        Return node
    End Function

    ''' <summary>
    ''' Takes a bookmark out and leaves its text in place; a selection inside it stays on that text.
    ''' </summary>
    Friend Sub Unwrap(bookmark As XmlNode)
        Dim parent = bookmark.ParentNode
        If Selection.Parent Is bookmark Then
            Selection.SetTo(parent, Range.IndexOf(bookmark) + Selection.Start, Selection.Length)
        End If
        Do While bookmark.HasChildNodes
            parent.InsertBefore(bookmark.FirstChild, bookmark)
        Loop
        parent.RemoveChild(bookmark)
    End Sub

    ''' <summary>
    ''' Prints the text, a paragraph or table row a line (cells split by tabs), each section and
    ''' page break on a new page.
    ''' </summary>
    Friend Sub Print(settings As PrinterSettings)
        Dim lines As New Queue(Of String)
        For Each sec As XmlNode In Body.ChildNodes
            If lines.Count > 0 Then lines.Enqueue(vbFormFeed)
            For Each node As XmlNode In sec.SelectNodes("p | table/tr | br")
                Select Case node.Name
                    Case "br" : lines.Enqueue(vbFormFeed)
                    Case "tr" : lines.Enqueue(String.Join(vbTab, node.ChildNodes.Cast(Of XmlNode)().Select(Function(c) c.InnerText)))
                    Case Else : lines.Enqueue(node.InnerText)
                End Select
            Next
        Next
        Using font As New Font("Times New Roman", 11), pd As New PrintDocument
            pd.PrinterSettings = settings
            AddHandler pd.PrintPage,
                Sub(sender, e)
                    Dim y As Single = e.MarginBounds.Top
                    Do While lines.Count > 0 AndAlso y + font.GetHeight(e.Graphics) <= e.MarginBounds.Bottom
                        Dim line = lines.Dequeue()
                        If line = vbFormFeed Then Exit Do
                        e.Graphics.DrawString(line, font, Brushes.Black, e.MarginBounds.Left, y)
                        y += font.GetHeight(e.Graphics)
                    Loop
                    e.HasMorePages = lines.Count > 0
                End Sub
            pd.Print()
        End Using
    End Sub

End Class

Public Class Bookmarks

    Private ReadOnly _doc As Document

    Friend Sub New(doc As Document)
        _doc = doc
    End Sub

    Public Function Exists(Name As String) As Boolean
        Return _doc.Bookmark(Name) IsNot Nothing
    End Function

    Public Function Item(Index As Object) As Bookmark
        Return New Bookmark(_doc, _doc.Bookmark(CStr(Index)))
    End Function

End Class

Public Class Bookmark

    Private ReadOnly _doc As Document
    Private ReadOnly _el As XmlElement

    Friend Sub New(doc As Document, el As XmlElement)
        _doc = doc
        _el = el
    End Sub

    Public ReadOnly Property Range As Range
        Get
            Return New Range(_doc, _el, 0, _el.ChildNodes.Count)
        End Get
    End Property

    Public Sub [Select]()
        Range.Select()
    End Sub

    ''' <summary>
    ''' Removes the bookmark; its text stays in the document.
    ''' </summary>
    Public Sub Delete()
        _doc.Unwrap(_el)
    End Sub

End Class

Public Class Sections

    Private ReadOnly _doc As Document

    Friend Sub New(doc As Document)
        _doc = doc
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return _doc.Body.ChildNodes.Count
        End Get
    End Property

    Public Function Item(Index As Integer) As Section
        Return New Section(_doc, _doc.Body.ChildNodes(Index - 1))
    End Function

    ''' <summary>
    ''' An empty section, like the last one, at the end of the document.
    ''' </summary>
    Public Function Add() As Section
        Return New Section(_doc, _doc.Body.AppendChild(_doc.Body.LastChild.CloneNode(False)))
    End Function

End Class

Public Class Section

    Private ReadOnly _doc As Document
    Private ReadOnly _el As XmlNode

    Friend Sub New(doc As Document, el As XmlNode)
        _doc = doc
        _el = el
    End Sub

    Public ReadOnly Property Range As Range
        Get
            Return New Range(_doc, _el, 0, _el.ChildNodes.Count)
        End Get
    End Property

End Class
