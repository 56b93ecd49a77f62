' Holds a 2D point in Double precision and converts it to the System.Drawing point types or to
' text.
Option Explicit On

Imports System.Drawing

Public Structure Point2DR

    Private _x As Double
    Private _y As Double

    Public Property X() As Double
        Get
            Return _x
        End Get
        Set(ByVal value As Double)
            _x = value
        End Set
    End Property

    Public Property Y() As Double
        Get
            Return _y
        End Get
        Set(ByVal value As Double)
            _y = value
        End Set
    End Property

    Public Sub New(ByVal x As Double, ByVal y As Double)
        _x = x
        _y = y
    End Sub

    Public Overloads Function ToPointF() As PointF
        ' Narrowing each Double to Single may lose digits.
        Dim retVal As New PointF(Me.X, Me.Y)
        Return retVal
    End Function

    Public Overloads Function ToPoint() As Point
        ' Each Double is narrowed to Integer by Visual Basic's conversion, which rounds halves to
        ' even, so (2.5, 3.5) becomes (2, 4).
        Dim retVal As New Point(Me.X, Me.Y)
        Return retVal
    End Function

    Public Overrides Function ToString() As String

        Return String.Format("{0}, {1}", X, Y)

    End Function

End Structure
