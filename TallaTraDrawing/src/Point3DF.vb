' Holds a 3D point in Single precision and turns it into a PointF, a Point3DR, or a Point3DR
' placed on a plan view on screen.
Imports System.Drawing

''' <summary>
''' Same as Point3D, except uses single for storage
''' </summary>
''' <remarks></remarks>
Public Structure Point3DF

    Private _x As Single
    Private _y As Single
    Private _z As Single

    Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single)
        _x = x
        _y = y
        _z = z
    End Sub

    Public Property X() As Single
        Get
            Return _x
        End Get
        Set(ByVal value As Single)
            _x = value
        End Set
    End Property

    Public Property Y() As Single
        Get
            Return _y
        End Get
        Set(ByVal value As Single)
            _y = value
        End Set
    End Property

    Public Property Z() As Single
        Get
            Return _z
        End Get
        Set(ByVal value As Single)
            _z = value
        End Set
    End Property

    Public Overloads Function ToPointF() As PointF

        ' Only X and Y are kept, and Z is dropped.
        Dim retVal As New PointF(Me.X, Me.Y)
        Return retVal

    End Function


    Public Overloads Function ToPoint3DR() As Point3DR
        Dim retVal As New Point3DR(Me.X, Me.Y, Me.Z)
        Return retVal
    End Function

    Public Overloads Function ToPoint3DR_OnScreenPlan(ByVal viewHeight As Double, ByVal leftBorder As Double, ByVal bottomBorder As Double) As Point3DR
        ' X shifts right by leftBorder, and Y is flipped against viewHeight - bottomBorder so that
        ' larger Y sits higher on screen; Z passes through. With viewHeight 500, leftBorder 20 and
        ' bottomBorder 30, (10, 40, 5) becomes (30, 430, 5).
        Dim retVal As New Point3DR(Me.X + leftBorder, viewHeight - bottomBorder - Me.Y, Me.Z)
        Return retVal
    End Function

End Structure
