Option Explicit On

Imports System.Drawing

''' <summary>
''' Integer-valued 3D point. It is a value type, so assigning it copies X, Y and Z, and edits to a
''' copy leave the original alone.
''' </summary>
Public Structure Point3D

    Private _x As Integer
    Private _y As Integer
    Private _z As Integer

    ''' <summary>
    ''' This is assumed to be described on the view plan
    ''' </summary>
    ''' <remarks></remarks>
    Public Property X() As Integer
        Get
            Return _x
        End Get
        Set(ByVal value As Integer)
            _x = value
        End Set
    End Property
    ''' <summary>
    ''' This is assumed to be described on the view plan
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Y() As Integer
        Get
            Return _y
        End Get
        Set(ByVal value As Integer)
            _y = value
        End Set
    End Property
    ''' <summary>
    ''' This is assumed to be described on the view plan
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Z() As Integer
        Get
            Return _z
        End Get
        Set(ByVal value As Integer)
            _z = value
        End Set
    End Property

    Public Sub New(ByVal x As Integer, ByVal y As Integer, ByVal z As Integer)
        _x = x
        _y = y
        _z = z
    End Sub

    ''' <summary>
    ''' Drops Z, so only the plan coordinates reach the 2D point.
    ''' </summary>
    Public Overloads Function ToPointF() As PointF
        Dim retVal As New PointF(Me.X, Me.Y)
        Return retVal
    End Function

    Public Overloads Function ToPoint3DR() As Point3DR
        Dim retVal As New Point3DR(Me.X, Me.Y, Me.Z)
        Return retVal
    End Function

    ''' <summary>
    ''' Plan to screen. Screen y grows downward, so Y is flipped against the drawable height:
    ''' viewHeight 500, bottomBorder 20 and Y 100 give screen y 380. Z passes through unchanged.
    ''' </summary>
    Public Overloads Function ToPoint3DR_OnScreenPlan(ByVal viewHeight As Double, ByVal leftBorder As Double, ByVal bottomBorder As Double) As Point3DR
        Dim retVal As New Point3DR(Me.X + leftBorder, viewHeight - bottomBorder - Me.Y, Me.Z)
        Return retVal
    End Function

    Public Overrides Function ToString() As String

        Return String.Format("x = {0}, y = {1}, z = {2}", X, Y, Z)

    End Function
End Structure
