' Represents one building frame's wind-load results as a set of roof faces. FrameNumber is
' assigned by the owning frames collection as the list position plus one, and it is the only link
' to the project's per-frame data. Calculate hands it, with the project, to the faces collection.
Option Explicit On
Option Strict On

#Region "Imports statements"
Imports TallaTra.Solrorel.Sections
#End Region

Public Class OverallAppliedWindLoadFrame

#Region " Properties "

    Private _parent As Object = Nothing
    Private _frameNumber As Integer = 0
    Private _overallAppliedWindLoadFaces As OverallAppliedWindLoadFaces

    <Xml.Serialization.XmlIgnore()> Public Property Parent() As Object
        Get
            Parent = Me._parent
        End Get
        Set(ByVal Value As Object)
            _parent = Value
        End Set
    End Property

    Public Property FrameNumber() As Integer
        Get
            Return _frameNumber
        End Get
        Set(ByVal Value As Integer)
            _frameNumber = Value
        End Set
    End Property

    Public Property OverallAppliedWindLoadFaces() As OverallAppliedWindLoadFaces
        Get
            Return _overallAppliedWindLoadFaces
        End Get
        Set(ByVal Value As OverallAppliedWindLoadFaces)
            _overallAppliedWindLoadFaces = Value
        End Set
    End Property

#End Region

#Region " Constructors "

    Public Sub New()
        Me._overallAppliedWindLoadFaces = New OverallAppliedWindLoadFaces(Me)
    End Sub

    Public Sub New(ByVal parent As Object)
        MyClass.New()
        Me._parent = parent
    End Sub

#End Region

#Region " Methods "

    Public Sub Calculate(ByVal parentProject As Project)
        ' FrameNumber is one-based, and the zones code subtracts one to index the project's frame
        ' lists, so frame 1 reads element 0.
        _overallAppliedWindLoadFaces.Calculate(parentProject, Me._frameNumber)
    End Sub

#End Region

End Class
