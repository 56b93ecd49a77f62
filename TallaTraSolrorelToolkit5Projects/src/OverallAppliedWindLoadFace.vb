' Holds one roof face's wind-load zones within a frame and passes the calculation down to them.
' The owning faces collection sets Face from the entry's list position, and Calculate hands that
' value, the project and the frame number to the zones collection, which rebuilds its contents
' from them.
Option Explicit On
Option Strict On

#Region "Imports statements"

#End Region

Public Class OverallAppliedWindLoadFace

#Region " Properties "

    Private _parent As Object = Nothing
    Private _face As Project.Faces
    Private _overallAppliedWindLoadZones As OverallAppliedWindLoadZones

    <Xml.Serialization.XmlIgnore()> Public Property Parent() As Object
        Get
            Parent = Me._parent
        End Get
        Set(ByVal Value As Object)
            Me._parent = Value
        End Set
    End Property

    Public Property Face() As Project.Faces
        Get
            Return _face
        End Get
        Set(ByVal Value As Project.Faces)
            _face = Value
        End Set
    End Property

    Public Property OverallAppliedWindLoadZones() As OverallAppliedWindLoadZones
        Get
            Return _overallAppliedWindLoadZones
        End Get
        Set(ByVal Value As OverallAppliedWindLoadZones)
            _overallAppliedWindLoadZones = Value
        End Set
    End Property

#End Region

#Region " Constructors "

    Public Sub New()
        ' The zones collection is created here with this face as its parent, so Calculate finds it
        ' present unless the property setter replaces it with Nothing.
        _overallAppliedWindLoadZones = New OverallAppliedWindLoadZones(Me)
    End Sub

    Public Sub New(ByVal parent As Object)
        MyClass.New()
        Me._parent = parent
    End Sub

#End Region

#Region " Methods "

    Public Sub Calculate(ByVal parentProject As Project, ByVal frameNumber As Integer)
        _overallAppliedWindLoadZones.Calculate(parentProject, frameNumber, _face)
    End Sub

#End Region


End Class
