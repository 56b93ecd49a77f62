' Stands in for Microsoft Word's ranges and selection (Microsoft.Office.Interop.Word.Range and
' Selection) with the tables, rows, columns, cells and inline pictures they reach. A range is a run
' of the child nodes of one element of the document's XHTML (see Document.vb).
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO

Public Class Range

    Friend ReadOnly Doc As Document
    Friend Parent As XmlNode
    Friend Start As Integer
    Friend Length As Integer

    Friend Sub New(doc As Document, parent As XmlNode, start As Integer, length As Integer)
        Me.Doc = doc
        SetTo(parent, start, length)
    End Sub

    Friend Sub SetTo(parent As XmlNode, start As Integer, length As Integer)
        Me.Parent = parent
        Me.Start = start
        Me.Length = length
    End Sub

    Friend Shared Function IndexOf(node As XmlNode) As Integer
        Return node.ParentNode.ChildNodes.Cast(Of XmlNode)().ToList().IndexOf(node)
    End Function

    Friend Function Nodes() As List(Of XmlNode)
        Return Parent.ChildNodes.Cast(Of XmlNode)().Skip(Start).Take(Length).ToList()
    End Function

    ''' <summary>
    ''' Setting the text puts it in place of what the range held; bookmarks in the range stay,
    ''' empty, in front of it.
    ''' </summary>
    Public Property Text As String
        Get
            Return String.Concat(Nodes().Select(Function(n) n.InnerText))
        End Get
        Set(value As String)
            Replace(Doc.Xml.CreateTextNode(value))
        End Set
    End Property

    Friend Sub Replace(node As XmlNode)
        Dim kept = Nodes().SelectMany(Function(n) n.SelectNodes("descendant-or-self::a[@name]").Cast(Of XmlElement)()).ToList()
        Delete()
        Dim before = Parent.ChildNodes(Start)
        For Each bookmark In kept
            bookmark.IsEmpty = True
            Parent.InsertBefore(bookmark, before)
        Next
        Parent.InsertBefore(node, before)
        Length = kept.Count + 1
    End Sub

    Public ReadOnly Property InlineShapes As New InlineShapes(Me)

    Public ReadOnly Property Tables As Tables
        Get
            Dim found = Nodes().SelectMany(Function(n) n.SelectNodes("descendant-or-self::table").Cast(Of XmlNode)()).ToList()
            If found.Count = 0 Then found = Parent.SelectNodes("ancestor-or-self::table[1]").Cast(Of XmlNode)().ToList()
            Return New Tables(Doc, found)
        End Get
    End Property

    ''' <summary>
    ''' The table row the range starts in.
    ''' </summary>
    Public ReadOnly Property Rows As Rows
        Get
            Return New Rows(Parent.SelectNodes("ancestor-or-self::tr[1]").Cast(Of XmlNode)().ToList())
        End Get
    End Property

    ''' <summary>
    ''' The table cell the range starts in, as its column.
    ''' </summary>
    Public ReadOnly Property Columns As Columns
        Get
            Return New Columns(Parent.SelectNodes("ancestor-or-self::td[1]").Cast(Of XmlNode)().ToList())
        End Get
    End Property

    Public Sub [Select]()
        Doc.Selection.SetTo(Parent, Start, Length)
    End Sub

    Public Sub Delete()
        For Each node In Nodes()
            Parent.RemoveChild(node)
        Next
        Length = 0
    End Sub

    ''' <summary>
    ''' Puts the range on the application's clipboard as sections: a range inside one section goes
    ''' as one section of that kind.
    ''' </summary>
    Public Sub Copy()
        If Parent Is Doc.Body Then
            Doc.App.Clipboard = Nodes().Select(Function(n) n.CloneNode(True)).ToList()
        Else
            Dim sec = Doc.SectionOf(Parent).CloneNode(False)
            For Each node In Nodes()
                sec.AppendChild(node.CloneNode(True))
            Next
            Doc.App.Clipboard = New List(Of XmlNode) From {sec}
        End If
    End Sub

    ''' <summary>
    ''' Puts the clipboard in place of the range. A pasted bookmark whose name the document already
    ''' holds is left out (its text stays), as Word keeps bookmark names unique.
    ''' </summary>
    Public Sub Paste()
        Dim secs = Doc.App.Clipboard.Select(Function(s) Doc.Xml.ImportNode(s, True)).ToList()
        Delete()
        For Each bookmark In secs.SelectMany(Function(s) s.SelectNodes(".//a[@name]").Cast(Of XmlElement)()).ToList()
            If Doc.Bookmark(bookmark.GetAttribute("name")) IsNot Nothing Then Doc.Unwrap(bookmark)
        Next
        Insert(secs)
    End Sub

    ''' <summary>
    ''' Puts sections in at the range's start: the first one's content joins the section there, each
    ''' further one follows as a section of its own, and what stood after the range ends the last
    ''' one. The range is left empty after what was put in.
    ''' </summary>
    Friend Sub Insert(secs As List(Of XmlNode))
        Dim target = Parent
        Dim tail = target.ChildNodes.Cast(Of XmlNode)().Skip(Start).ToList()
        For Each node In tail
            target.RemoveChild(node)
        Next
        For Each node In secs(0).ChildNodes.Cast(Of XmlNode)().ToList()
            target.AppendChild(node)
        Next
        For Each sec In secs.Skip(1)
            target = target.ParentNode.InsertAfter(sec, target)
        Next
        SetTo(target, target.ChildNodes.Count, 0)
        For Each node In tail
            target.AppendChild(node)
        Next
    End Sub

End Class

''' <summary>
''' The document's selection: a range that also moves by sections and to the end of the document.
''' </summary>
Public Class Selection
    Inherits Range

    Friend Sub New(doc As Document, parent As XmlNode, start As Integer, length As Integer)
        MyBase.New(doc, parent, start, length)
    End Sub

    ''' <summary>
    ''' Goes to the start of section Count (What 0 is wdGoToSection, Which 1 counts from the first;
    ''' the stand-in goes to sections only).
    ''' </summary>
    Public Function [GoTo](What As Integer, Which As Integer, Count As Integer, Name As String) As Range
        SetTo(Doc.Body.ChildNodes(Count - 1), 0, 0)
        Return Me
    End Function

    ''' <summary>
    ''' By sections (Unit 8, wdSection, the only unit the stand-in moves by): forward to the start of
    ''' a later section, or to the end of the document past the last; back to the start of this
    ''' section, and a section further for each further step.
    ''' </summary>
    Public Function Move(Unit As Integer, Count As Integer) As Integer
        Dim sec = Doc.SectionOf(Parent)
        Dim at = IndexOf(sec) + Count
        If Count < 0 AndAlso Not (Parent Is sec AndAlso Start = 0) Then at += 1
        If at >= Doc.Body.ChildNodes.Count Then
            EndKey(6)
        Else
            SetTo(Doc.Body.ChildNodes(Math.Max(at, 0)), 0, 0)
        End If
        Return Count
    End Function

    ''' <summary>
    ''' To the end of the document (Unit 6, wdStory, the only unit the stand-in knows).
    ''' </summary>
    Public Function EndKey(Unit As Integer) As Integer
        SetTo(Doc.Body.LastChild, Doc.Body.LastChild.ChildNodes.Count, 0)
        Return 0
    End Function

    Public Sub WholeStory()
        SetTo(Doc.Body, 0, Doc.Body.ChildNodes.Count)
    End Sub

    ''' <summary>
    ''' Puts a break in place of the selection: the section breaks (Type 2 to 5) split the section
    ''' here; any other break goes in as a page break.
    ''' </summary>
    Public Sub InsertBreak(Type As Integer)
        Dim sec = Doc.SectionOf(Parent).CloneNode(False)
        Delete()
        If Type >= 2 AndAlso Type <= 5 Then
            Insert(New List(Of XmlNode) From {sec, sec.CloneNode(False)})
        Else
            Dim br = Doc.Xml.CreateElement("br")
            br.SetAttribute("style", "page-break-before:always")
            sec.AppendChild(br)
            Insert(New List(Of XmlNode) From {sec})
        End If
    End Sub

End Class

Public Class InlineShapes

    Private ReadOnly _range As Range

    Friend Sub New(range As Range)
        _range = range
    End Sub

    ''' <summary>
    ''' The picture in FileName, at its own size, in place of the range: embedded as data, or only
    ''' linked when it is linked and not saved with the document.
    ''' </summary>
    Public Function AddPicture(FileName As String, Optional LinkToFile As Boolean = False, Optional SaveWithDocument As Boolean = False) As InlineShape
        Dim img = _range.Doc.Xml.CreateElement("img")
        Dim shape As New InlineShape(img)
        Using picture = System.Drawing.Image.FromFile(FileName)
            Dim mime = ImageCodecInfo.GetImageDecoders().First(Function(c) c.FormatID = picture.RawFormat.Guid).MimeType
            img.SetAttribute("src", If(LinkToFile And Not SaveWithDocument, FileName,
                                       "data:" & mime & ";base64," & Convert.ToBase64String(File.ReadAllBytes(FileName))))
            shape.Width = picture.Width * 72 / picture.HorizontalResolution
            shape.Height = picture.Height * 72 / picture.VerticalResolution
        End Using
        _range.Replace(img)
        Return shape
    End Function

End Class

''' <summary>
''' A picture; its width and height, in points, are kept in its style.
''' </summary>
Public Class InlineShape

    Private ReadOnly _img As XmlElement
    Private _width, _height As Single

    Friend Sub New(img As XmlElement)
        _img = img
    End Sub

    Public Property Width As Single
        Get
            Return _width
        End Get
        Set(value As Single)
            _width = value
            _img.SetAttribute("style", String.Format(CultureInfo.InvariantCulture, "width:{0}pt;height:{1}pt", _width, _height))
        End Set
    End Property

    Public Property Height As Single
        Get
            Return _height
        End Get
        Set(value As Single)
            _height = value
            Width = _width
        End Set
    End Property

    ''' <summary>
    ''' Word's MsoTriState (0 off); only kept, as the stand-in has no dragging to keep it for.
    ''' </summary>
    Public Property LockAspectRatio As Integer

End Class

Public Class Tables

    Private ReadOnly _doc As Document
    Private ReadOnly _tables As List(Of XmlNode)

    Friend Sub New(doc As Document, tables As List(Of XmlNode))
        _doc = doc
        _tables = tables
    End Sub

    Public Function Item(Index As Integer) As Table
        Return New Table(_doc, _tables(Index - 1))
    End Function

End Class

Public Class Table

    Private ReadOnly _doc As Document
    Private ReadOnly _el As XmlNode

    Friend Sub New(doc As Document, el As XmlNode)
        _doc = doc
        _el = el
    End Sub

    Public ReadOnly Property Rows As Rows
        Get
            Return New Rows(_el.SelectNodes("tr").Cast(Of XmlNode)().ToList())
        End Get
    End Property

    Public Function Cell(Row As Integer, Column As Integer) As Cell
        Return New Cell(_doc, _el.SelectNodes("tr")(Row - 1).SelectNodes("td")(Column - 1))
    End Function

    Public Sub Delete()
        _el.ParentNode.RemoveChild(_el)
    End Sub

End Class

Public Class Rows

    Private ReadOnly _rows As List(Of XmlNode)

    Friend Sub New(rows As List(Of XmlNode))
        _rows = rows
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return _rows.Count
        End Get
    End Property

    Public Function Item(Index As Integer) As Row
        Return New Row(_rows(Index - 1))
    End Function

    ''' <summary>
    ''' A row with the last row's empty cells, after it.
    ''' </summary>
    Public Function Add() As Row
        Dim last = _rows(_rows.Count - 1)
        Dim row = last.CloneNode(False)
        For Each cell As XmlNode In last.ChildNodes
            row.AppendChild(cell.CloneNode(False))
        Next
        _rows.Add(last.ParentNode.InsertAfter(row, last))
        Return New Row(row)
    End Function

End Class

Public Class Row

    Private ReadOnly _el As XmlNode

    Friend Sub New(el As XmlNode)
        _el = el
    End Sub

    ''' <summary>
    ''' Counted from 1 in its table.
    ''' </summary>
    Public ReadOnly Property Index As Integer
        Get
            Return Range.IndexOf(_el) + 1
        End Get
    End Property

End Class

Public Class Columns

    Private ReadOnly _cells As List(Of XmlNode)

    Friend Sub New(cells As List(Of XmlNode))
        _cells = cells
    End Sub

    Public Function Item(Index As Integer) As Column
        Return New Column(_cells(Index - 1))
    End Function

End Class

Public Class Column

    Private ReadOnly _cell As XmlNode

    Friend Sub New(cell As XmlNode)
        _cell = cell
    End Sub

    ''' <summary>
    ''' Counted from 1 in the cell's row.
    ''' </summary>
    Public ReadOnly Property Index As Integer
        Get
            Return Range.IndexOf(_cell) + 1
        End Get
    End Property

End Class

Public Class Cell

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
