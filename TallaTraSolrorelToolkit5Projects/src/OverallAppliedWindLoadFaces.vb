' Keeps the face entries of one frame and rebuilds them on every calculation. Calculate clears the
' list, then creates four entries. It adds each one first, so that Add can set its Face from its
' list position, and only after that has it calculate its zones.
Option Explicit On
Option Strict On

#Region "Imports statements"

#End Region

Public Class OverallAppliedWindLoadFaces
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

    Public Default ReadOnly Property Item(ByVal index As Integer) As OverallAppliedWindLoadFace
        Get
            Item = CType(List.Item(index), OverallAppliedWindLoadFace)
        End Get
    End Property

    Public Function Add(ByVal value As OverallAppliedWindLoadFace) As Integer
        value.Parent = Me
        Add = List.Add(value)
        ' The face identity is the list index cast to the enum, so entries added after a Clear get
        ' 0, 1, 2 and 3 in order, and the zone lookups later use that number as an index.
        value.Face = CType(Add, Project.Faces)
    End Function

    Public Sub Calculate(ByVal parentProject As Project, ByVal frameNumber As Integer)
        Clear()
        For face As Project.Faces = Project.Faces.Face1 To Project.Faces.Face4
            Dim overallAppliedWindLoadFace As New OverallAppliedWindLoadFace(Me)
            Add(overallAppliedWindLoadFace)
            overallAppliedWindLoadFace.Calculate(parentProject, frameNumber)
        Next
    End Sub

#End Region

End Class
