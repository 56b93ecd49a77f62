' Records which program last wrote a block of data and when, reads that record from XML
' attributes, writes it back, and offers a read-only view of it for display.
' ChangeControlUIAdaptor wraps a ChangeControl and forwards each read to it, while
' ChangeControlUISort gives the order of the adaptor's properties. While Import converts the time
' stamp, it appends several lines to a daily log file in the application's base folder, showing
' how the text was read on the running machine.
Imports System.Xml
Imports System.IO
Imports System.ComponentModel

''' <summary>
''' The type converter is attached to the adaptor type, so ChangeControlUISort applies wherever this
''' adaptor is described through its TypeConverter attribute.
''' </summary>
<TypeConverter(GetType(ChangeControlUISort))> _
Public Class ChangeControlUIAdaptor
    Inherits DisplayNameObject
    Private _changeControl As ChangeControl

    Public Sub New(ByVal changeControl As ChangeControl)
        _changeControl = changeControl
    End Sub

    <DisplayName("Program Name")> _
    Public ReadOnly Property ProgramName() As String
        Get
            Return _changeControl.ProgramName
        End Get
    End Property
    <DisplayName("Time Stamp")> _
    Public ReadOnly Property TimeStamp() As DateTime
        Get
            Return _changeControl.TimeStamp
        End Get
    End Property
End Class
Friend Class ChangeControlUISort
    Inherits BaseSorter

    Sub New()
        ' The names are the adaptor's property names as written in code, not their display names.
        SortOrder = New String() {
            "ProgramName", "TimeStamp"}
    End Sub

End Class

Public Class ChangeControl
    'Stored change control values
    Private _programName As String
    Private _timeStamp As DateTime

    '----------------------------------------------------------------------------------
    'Public Properties-----------------------------------------------------------------
    '----------------------------------------------------------------------------------
    Public Property ProgramName() As String
        Get
            Return _programName
        End Get
        Set(ByVal Value As String)
            _programName = Value
        End Set
    End Property
    Public Property TimeStamp() As DateTime
        Get
            Return _timeStamp
        End Get
        Set(ByVal Value As DateTime)
            _timeStamp = Value
        End Set
    End Property

    Friend Sub Import(ByVal sourceAttributes As XmlAttributeCollection)
        ' The attribute indexer returns Nothing for a name that is absent, so a missing
        ' ProgramName or TimeStamp throws NullReferenceException here or on the next line, both
        ' outside any Try.
        _programName = sourceAttributes("ProgramName").Value
        Log("TimeStamp [" & sourceAttributes("TimeStamp").Value & "]")
        Try
            Log("Now.ToString('s') [" & Now.ToString("s") & "]")
        Catch ex As Exception
            Log("ex.Message [" & ex.Message & "]")
        End Try
        Try
            ' CDate reads the text using the current culture; if it cannot, the message is logged
            ' and the following Try blocks still run.
            Log("CDate(TimeStamp) [" & CDate(sourceAttributes("TimeStamp").Value).ToString & "]")
        Catch ex As Exception
            Log("ex.Message [" & ex.Message & "]")
        End Try
        Try
            Log("CType(TimeStamp, DateTime) [" & CType(CDate(sourceAttributes("TimeStamp").Value), String) & "]")
        Catch ex As Exception
            Log("ex.Message [" & ex.Message & "]")
        End Try
        Try
            ' A time stamp that cannot be converted is only logged, and _timeStamp keeps its
            ' earlier value, which is DateTime.MinValue on a new object.
            _timeStamp = CDate(sourceAttributes("TimeStamp").Value)
        Catch ex As Exception
            Log("ex.Message [" & ex.Message & "]")
        End Try
    End Sub


    '----------------------------------------------------------------------------------
    'Export
    Public Sub Export(ByVal xmlTextWriter As Xml.XmlTextWriter)
        With xmlTextWriter
            .WriteStartElement("ChangeControl")
            .WriteAttributeString("ProgramName", _programName)
            ' The sortable "s" format gives a fixed year-month-day, "T", hour-minute-second
            ' pattern with no culture-specific or time-zone part.
            .WriteAttributeString("TimeStamp", _timeStamp.ToString("s"))
            .WriteEndElement()
        End With
    End Sub

    Private Sub Log(ByVal logText As String)
        ' Appends to a file named after the current day, placed in the application's folder. Each
        ' call opens and closes the file.
        Dim sw As New StreamWriter(ApplicationStartupPath() & "\" & Now.ToString("dd-MM-yyyy") & ".log", True)
        sw.WriteLine(Now.ToString & " : " & logText)
        sw.Close()
    End Sub
    Private Function ApplicationStartupPath() As String
        ' Not the entry assembly's folder: a domain that a host makes to run this code has none.
        Return AppDomain.CurrentDomain.BaseDirectory
    End Function
End Class
