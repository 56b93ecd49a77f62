' Holds a project's gable posts and exposes them to a property display. GablePostUIAdaptor wraps
' one GablePost and republishes its seven values as read-only properties, in the order listed by
' the attached GablePostUISort converter. GablePostList is a typed CollectionBase. Its Import
' builds and appends one post per XML element, and its Export writes each post in list order. Its
' extent properties fold every post's minima and maxima into one bounding box.
Imports System.ComponentModel
Imports TallaTra.Solrorel.Sections
Imports TallaTra.Solrorel.Toolkit5.Projects
Imports System.Xml

<TypeConverter(GetType(GablePostUISort))> _
Public Class GablePostUIAdaptor
    Inherits DisplayNameObject

    ''' <summary>
    ''' The wrapped post, read live on each property access, so edits to it show at once. A Nothing
    ''' post makes each property throw.
    ''' </summary>
    Private _gablePost As GablePost

    Public Sub New(ByVal gablePost As GablePost)
        _gablePost = gablePost
    End Sub

    <DisplayName("Member ID")> _
    Public ReadOnly Property MemberId() As String
        Get
            Return (_gablePost.MemberId)
        End Get
    End Property

    <DisplayName("Section Name")> _
    Public ReadOnly Property SectionName() As String
        Get
            Return (_gablePost.SectionName)
        End Get
    End Property

    ''' <summary>
    ''' The display name says Post, while the property keeps the column-style name that the sorter
    ''' below refers to.
    ''' </summary>
    <DisplayName("Post Orientation (Degrees)")> _
    Public ReadOnly Property ColumnOrientation_Degrees() As Short
        Get
            Return (_gablePost.ColumnOrientation_Degrees)
        End Get
    End Property

    <DisplayName("Start Coordinates (mm)")> _
    Public ReadOnly Property StartCoordinates_mm() As Coordinates
        Get
            Return (_gablePost.StartCoordinates_mm)
        End Get
    End Property

    <DisplayName("End Coordinates (mm)")> _
    Public ReadOnly Property EndCoordinates_mm() As Coordinates
        Get
            Return (_gablePost.EndCoordinates_mm)
        End Get
    End Property

    <DisplayName("Split Level (mm)")> _
    Public ReadOnly Property SplitLevel_mm() As Double
        Get
            Return (_gablePost.SplitLevel_mm)
        End Get
    End Property

    <DisplayName("Split Side")> _
    Public ReadOnly Property SplitSide() As GablePost.SplitSideTypes
        Get
            Return (_gablePost.SplitSide)
        End Get
    End Property

End Class

Friend Class GablePostUISort
    Inherits BaseSorter
    Public Sub New()
        ' Spelled exactly as the adaptor's property names, so a renamed property needs the same
        ' change here.
        SortOrder = New String() { _
            "MemberId", _
            "SectionName", _
            "ColumnOrientation_Degrees", _
            "StartCoordinates_mm", _
            "EndCoordinates_mm", _
            "SplitLevel_mm", _
            "SplitSide" _
        }
    End Sub
End Class

Public Class GablePostList
    Inherits CollectionBase

    Public Sub New()
        MyBase.New()
    End Sub

    Public ReadOnly Property MinimumXCoordinate_mm() As Double
        Get
            ' An empty list returns Double.MaxValue rather than zero. With posts whose smallest X
            ' values are 1500 and 400, the result is 400.
            Dim minVal As Double = Double.MaxValue
            Dim gablePost As GablePost
            For Each gablePost In Me
                minVal = Math.Min(minVal, gablePost.MinimumXCoordinate_mm)
            Next
            Return (minVal)
        End Get
    End Property

    Public ReadOnly Property MinimumYCoordinate_mm() As Double
        Get
            Dim minVal As Double = Double.MaxValue
            Dim gablePost As GablePost
            For Each gablePost In Me
                minVal = Math.Min(minVal, gablePost.MinimumYCoordinate_mm)
            Next
            Return (minVal)
        End Get
    End Property

    Public ReadOnly Property MinimumZCoordinate_mm() As Double
        Get
            Dim minVal As Double = Double.MaxValue
            Dim gablePost As GablePost
            For Each gablePost In Me
                minVal = Math.Min(minVal, gablePost.MinimumZCoordinate_mm)
            Next
            Return (minVal)
        End Get
    End Property

    Public ReadOnly Property MaximumXCoordinate_mm() As Double
        Get
            ' Mirror of the minimum: starts at Double.MinValue, which an empty list returns
            ' unchanged.
            Dim maxVal As Double = Double.MinValue
            Dim gablePost As GablePost
            For Each gablePost In Me
                maxVal = Math.Max(maxVal, gablePost.MaximumXCoordinate_mm)
            Next
            Return (maxVal)
        End Get
    End Property

    Public ReadOnly Property MaximumYCoordinate_mm() As Double
        Get
            Dim maxVal As Double = Double.MinValue
            Dim gablePost As GablePost
            For Each gablePost In Me
                maxVal = Math.Max(maxVal, gablePost.MaximumYCoordinate_mm)
            Next
            Return (maxVal)
        End Get
    End Property

    Public ReadOnly Property MaximumZCoordinate_mm() As Double
        Get
            Dim maxVal As Double = Double.MinValue
            Dim gablePost As GablePost
            For Each gablePost In Me
                maxVal = Math.Max(maxVal, gablePost.MaximumZCoordinate_mm)
            Next
            Return (maxVal)
        End Get
    End Property

    Public Default ReadOnly Property Item(ByVal index As Integer) As GablePost
        Get
            ' An index outside 0 to Count - 1 throws ArgumentOutOfRangeException from the
            ' CollectionBase list.
            Return (CType(List(index), GablePost))
        End Get
    End Property

    Public Function Add(ByVal value As GablePost) As Integer

        Return List.Add(value)

    End Function

    Friend Sub Import(ByVal sourceAttributes As XmlAttributeCollection, ByVal sourceNodes As XmlNodeList)

        ' Each call appends exactly one new post, built from one element's attributes and child
        ' nodes.
        Dim gablePost As New GablePost

        gablePost.Import(sourceAttributes, sourceNodes)

        Add(gablePost)

    End Sub

    Public Sub Export(ByVal xmlTextWriter As XmlTextWriter)

        With xmlTextWriter
            Dim gablePost As GablePost
            ' No enclosing element is written here. Each post's element follows the previous one
            ' under whatever element the caller has open.
            For Each gablePost In Me
                gablePost.Export(xmlTextWriter)
            Next
        End With

    End Sub

End Class
