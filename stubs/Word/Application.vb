' Stands in for Microsoft Word's application object model (Microsoft.Office.Interop.Word): the
' application that CreateObject("Word.Application") starts, its documents, options, print dialog,
' windows, panes and views. The documents themselves are in Document.vb and Range.vb.
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Public Enum WdWordDialog
    wdDialogFilePrint = 88
End Enum

Public Enum WdSpecialPane
    wdPaneNone = 0
End Enum

Public Enum WdViewType
    wdPrintView = 3
End Enum

Public Enum WdSeekView
    wdSeekMainDocument = 0
End Enum

''' <summary>
''' The stand-in's Word: it holds the open documents, the active one and the clipboard that its
''' copy and paste share. It has no window of its own, so Visible and Activate change nothing on
''' screen.
''' </summary>
Public Class Application

    Friend Active As Document
    Friend Clipboard As List(Of XmlNode)

    Public ReadOnly Property Documents As New Documents(Me)
    Public ReadOnly Property Options As New Options
    Public ReadOnly Property Dialogs As New Dialogs(Me)
    Public Property Visible As Boolean

    Public ReadOnly Property Application As Application
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' The version of Word's object model whose members this stand-in offers (named arguments and
    ''' PrintOut with Background came with version 10).
    ''' </summary>
    Public ReadOnly Property Version As String
        Get
            Return "15.0"
        End Get
    End Property

    Public ReadOnly Property ActiveDocument As Document
        Get
            Return Active
        End Get
    End Property

    Public ReadOnly Property ActiveWindow As Window
        Get
            Return Active.Window
        End Get
    End Property

    Public ReadOnly Property Selection As Selection
        Get
            Return Active.Selection
        End Get
    End Property

    Public Sub Activate()
    End Sub

    ''' <summary>
    ''' Closes every document; nothing is saved.
    ''' </summary>
    Public Sub Quit(Optional SaveChanges As Object = Nothing)
        For Each doc In Documents.List.ToList()
            doc.Close()
        Next
    End Sub

End Class

<ProgId("Word.Application")>
Public Class ApplicationClass
    Inherits Application
End Class

Public Class Documents

    Private ReadOnly _app As Application
    Friend ReadOnly List As New List(Of Document)

    Friend Sub New(app As Application)
        _app = app
    End Sub

    ''' <summary>
    ''' A new document holding the content of the template file (in the form Document.vb tells),
    ''' which becomes the active document.
    ''' </summary>
    Public Function Add(Template As Object) As Document
        Dim doc As New Document(_app, CStr(Template))
        List.Add(doc)
        doc.Activate()
        Return doc
    End Function

End Class

''' <summary>
''' The stand-in always prints in the foreground, so PrintBackground is only kept.
''' </summary>
Public Class Options
    Public Property PrintBackground As Boolean
End Class

Public Class Dialogs

    Private ReadOnly _app As Application

    Friend Sub New(app As Application)
        _app = app
    End Sub

    Default Public ReadOnly Property Item(Index As WdWordDialog) As Dialog
        Get
            Return New Dialog(_app)
        End Get
    End Property

End Class

''' <summary>
''' The print dialog (the only one WdWordDialog names).
''' </summary>
Public Class Dialog

    Private ReadOnly _app As Application

    Friend Sub New(app As Application)
        _app = app
    End Sub

    ''' <summary>
    ''' Prints the active document on the printer chosen; -1 when printed, 0 when cancelled.
    ''' </summary>
    Public Function Show() As Integer
        Using pd As New PrintDialog
            pd.PrinterSettings = New PrinterSettings
            If pd.ShowDialog() <> DialogResult.OK Then Return 0
            _app.ActiveDocument.Print(pd.PrinterSettings)
            Return -1
        End Using
    End Function

End Class

''' <summary>
''' A document's window. The stand-in never splits a window, so it has one pane.
''' </summary>
Public Class Window

    Public ReadOnly Property Panes As New Panes

    Public ReadOnly Property ActivePane As Pane
        Get
            Return Panes.Active
        End Get
    End Property

    Public ReadOnly Property View As View
        Get
            Return ActivePane.View
        End Get
    End Property

End Class

Public Class Panes

    Private ReadOnly _panes As New List(Of Pane)
    Friend Active As Pane

    Friend Sub New()
        _panes.Add(New Pane(Me))
        Active = _panes(0)
    End Sub

    Public Function Item(Index As Integer) As Pane
        Return _panes(Index - 1)
    End Function

End Class

Public Class Pane

    Private ReadOnly _panes As Panes

    Friend Sub New(panes As Panes)
        _panes = panes
    End Sub

    Public ReadOnly Property View As New View

    Public Sub Activate()
        _panes.Active = Me
    End Sub

End Class

''' <summary>
''' How a pane shows its document. The stand-in shows nothing, keeps no headers or footers and never
''' splits a window, so these are only kept.
''' </summary>
Public Class View
    Public ReadOnly Property SplitSpecial As WdSpecialPane = WdSpecialPane.wdPaneNone
    Public Property [Type] As WdViewType
    Public Property SeekView As WdSeekView
End Class
