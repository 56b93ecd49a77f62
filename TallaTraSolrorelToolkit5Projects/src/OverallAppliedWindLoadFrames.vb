' Holds one wind-load frame per building frame of the project and keeps the count in step with the
' project's building dimensions. Calculate either rebuilds the whole list or recalculates the
' existing frames in place, and Add numbers each frame from its position.
Option Explicit On
Option Strict On

#Region "Imports statements"
Imports TallaTra.Solrorel.Sections
#End Region

Public Class OverallAppliedWindLoadFrames
    Inherits CollectionBase

#Region " Properties "

    Private _parent As Object = Nothing

    <Xml.Serialization.XmlIgnore()> _
    Public Property Parent() As Object
        Get
            Parent = _parent
        End Get
        Set(ByVal Value As Object)
            _parent = Value
        End Set
    End Property

#End Region

#Region " Constructors "

    Public Sub New()
    End Sub

    Public Sub New(ByVal parent As Object)
        MyClass.New()
        _parent = parent
    End Sub

#End Region

#Region " Collection "

    Public Default ReadOnly Property Item(ByVal index As Integer) As OverallAppliedWindLoadFrame
        Get
            Item = CType(List.Item(index), OverallAppliedWindLoadFrame)
        End Get
    End Property

    Public Function Add(ByVal value As OverallAppliedWindLoadFrame) As Integer
        value.Parent = Me
        Add = List.Add(value)
        ' Frame numbers are one-based: the first frame added after a Clear sits at index 0 and
        ' gets FrameNumber 1.
        value.FrameNumber = Add + 1
    End Function

    Public Sub Calculate(ByVal parentProject As Project)
        Dim buildingDimensionsFrame As BuildingDimensionsFrame
        Dim overallAppliedWindLoadFrame As OverallAppliedWindLoadFrame

        ' Example: three building frames and an empty list give 0 ≠ 3, so the list is cleared and
        ' frames 1 to 3 are created and calculated. On the next call the counts match and each
        ' frame is recalculated in place.
        If Me.Count <> parentProject.BuildingDimensions.BuildingDimensionsFrames.Count Then
            Clear()
            For Each buildingDimensionsFrame In parentProject.BuildingDimensions.BuildingDimensionsFrames
                overallAppliedWindLoadFrame = New OverallAppliedWindLoadFrame(Me)
                Add(overallAppliedWindLoadFrame)
                overallAppliedWindLoadFrame.Calculate(parentProject)
            Next
        Else
            For Each buildingDimensionsFrame In parentProject.BuildingDimensions.BuildingDimensionsFrames
                ' Relies on each building frame's Index matching this list's zero-based position.
                Me.Item(buildingDimensionsFrame.Index).Calculate(parentProject)
            Next
        End If
    End Sub

#End Region

End Class
