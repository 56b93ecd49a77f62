' Maps RoofTypes values to and from fixed display strings, and keeps a typed, resizable list of
' BuildingDimensionsFrame objects. The converter's ConvertFrom and ConvertTo use matching string
' tables, so a value turned into text and back yields the same RoofTypes member. The collection
' sets each added frame's Parent to itself, grows or shrinks to an exact count through Resize, and
' totals frame widths in millimetres. The collection itself can hold an owner reference through
' Parent, given to the one-argument constructor.
Imports System.ComponentModel
Imports TallaTra.Solrorel.Toolkit5.Projects.BuildingDimensions

Public Class RoofTypeConverter
    Inherits TypeConverter
    Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
        ' Only string input is handled here; any other source type is left to the base converter.
        If sourceType Is GetType(String) Then
            Return True
        End If
        Return MyBase.CanConvertFrom(context, sourceType)
    End Function 'CanConvertFrom
    Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
        If TypeOf CObj(destinationType) Is String Then
            Return True
        End If
        Return MyBase.CanConvertTo(context, destinationType)
    End Function 'CanConvertTo
    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
        If TypeOf value Is String Then
            ' Matching is exact and case-sensitive, so "hipped roof" or a string with extra spaces
            ' matches no case.
            Select Case value
                Case "Flat Roof Curved Eaves"
                    Return RoofTypes.FlatWithCurvedEaves
                Case "Duo Pitched Roof"
                    Return RoofTypes.DuoPitched
                Case "Hipped Roof"
                    Return RoofTypes.Hipped
                Case "Flat Roof Mansard Eaves"
                    Return RoofTypes.FlatWithMansardEaves
                Case "Mono Pitched Roof"
                    Return RoofTypes.MonoPitched
                Case "Flat Roof Parapets"
                    Return RoofTypes.FlatWithParapets
                Case "Flat Roof Sharp Eaves"
                    Return RoofTypes.FlatWithSharpEaves
            End Select
        Else
            ' Non-string values are passed to the base converter instead of returning Nothing.
            Return MyBase.ConvertFrom(context, culture, value)
        End If
        ' Reached only for a string that matches none of the cases, so an unknown roof name
        ' converts to Nothing.
        Return Nothing
    End Function 'ConvertFrom
    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
        If destinationType Is GetType(String) Then
            ' Each string here must match its ConvertFrom counterpart exactly, or converting to
            ' text and back would fail.
            Select Case value
                Case RoofTypes.FlatWithCurvedEaves
                    Return "Flat Roof Curved Eaves"
                Case RoofTypes.DuoPitched
                    Return "Duo Pitched Roof"
                Case RoofTypes.Hipped
                    Return "Hipped Roof"
                Case RoofTypes.FlatWithMansardEaves
                    Return "Flat Roof Mansard Eaves"
                Case RoofTypes.MonoPitched
                    Return "Mono Pitched Roof"
                Case RoofTypes.FlatWithParapets
                    Return "Flat Roof Parapets"
                Case RoofTypes.FlatWithSharpEaves
                    Return "Flat Roof Sharp Eaves"
            End Select
        End If
        ' A non-string destination type, or a value outside the listed members, gives Nothing.
        Return Nothing
    End Function
End Class

Public Class BuildingDimensionsFrames
    Inherits System.Collections.CollectionBase

    '--------------------------------------------------------------------
    'Local Properties
    '--------------------------------------------------------------------
    Private _parent As Object = Nothing
    ''' <summary>
    ''' Kept out of XML serialization, so the owner reference is not written out with the frames.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Parent() As Object
        Get
            Return _parent
        End Get
        Set(ByVal Value As Object)
            _parent = Value
        End Set
    End Property

    '--------------------------------------------------------------------
    Public Sub New()
        MyBase.New()
    End Sub
    '--------------------------------------------------------------------
    Public Sub New(ByVal parent As Object)
        Me.New()
        ' Chains to the parameterless constructor first, then stores the owner.
        _parent = parent
    End Sub
    '--------------------------------------------------------------------
    Default Public ReadOnly Property Item(ByVal index As Integer) As BuildingDimensionsFrame
        Get
            ' An index outside 0 to Count - 1 makes the underlying list throw before the cast
            ' runs.
            Return CType(List.Item(index), BuildingDimensionsFrame)
        End Get
    End Property
    '--------------------------------------------------------------------
    Public Function Add(ByVal value As BuildingDimensionsFrame) As Integer
        ' Setting the back-reference before adding means every frame added through this method
        ' points to this collection; a Nothing value fails here, so nothing is added.
        value.Parent = Me
        Return List.Add(value)
    End Function
    '--------------------------------------------------------------------
    Public Function IndexOf(ByVal value As BuildingDimensionsFrame) As Integer
        Return List.IndexOf(value)
    End Function
    '--------------------------------------------------------------------
    Public Sub Resize(ByVal newCount As Integer)
        ' An equal count leaves the list untouched, so existing frames and their data stay as they
        ' are.
        If newCount <> Me.Count Then
            If newCount < Me.Count Then
                If newCount = 0 Then
                    Me.Clear()
                Else
                    ' Frames are removed from the end backwards, so the first newCount frames are
                    ' kept; for Count 5 and newCount 3, i = 5 removes index 4 and i = 4 removes
                    ' index 3.
                    For i As Integer = Me.Count To newCount + 1 Step -1
                        Me.RemoveAt(i - 1)
                    Next
                End If
            Else
                Dim frame As BuildingDimensionsFrame
                ' For Count 2 and newCount 4 this runs twice and appends two blank frames, each
                ' parented through Add.
                For i As Integer = Me.Count + 1 To newCount
                    frame = New BuildingDimensionsFrame()
                    Me.Add(frame)
                Next
            End If
        End If
    End Sub
    '--------------------------------------------------------------------
    Public Function SumOfFrameWidth_mm() As Single
        ' An empty collection gives 0.
        Dim totalWidth As Single = 0
        For Each frame As BuildingDimensionsFrame In Me
            totalWidth += frame.Width_mm
        Next
        Return totalWidth
    End Function

End Class
