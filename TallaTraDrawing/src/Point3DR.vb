' Holds a 3D point in Double precision and maps it between screen Points and three views: plan (X
' across, Y up), along (Y across, Z up) and across (X across, Z up). Each FromPoint_ function
' subtracts leftBorder, flips screen y against viewHeight - bottomBorder, and zeroes the axis that
' view cannot show. The matching ToPoint3DR_OnScreen function adds leftBorder back, applies the
' same flip and puts the hidden axis in Z. Applying both in turn returns the screen point with Z
' 0.
Imports System.Drawing

Public Structure Point3DR

    Private _x As Double
    Private _y As Double
    Private _z As Double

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

    Public Property Z() As Double
        Get
            Return _z
        End Get
        Set(ByVal value As Double)
            _z = value
        End Set
    End Property

    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        _x = x
        _y = y
        _z = z
    End Sub

    Public Shared Function FromPoint_OnScreenPlan(ByVal point As Point, ByVal viewHeight As Double, ByVal leftBorder As Double, ByVal bottomBorder As Double) As Point3DR
        ' Example: with viewHeight 500, leftBorder 20 and bottomBorder 30, screen (50, 400) gives
        ' (30, 70, 0). The flip is its own inverse, which is why the To functions reuse the same
        ' expression.
        Dim retVal As New Point3DR(point.X - leftBorder, viewHeight - bottomBorder - point.Y, 0)
        Return retVal
    End Function

    Public Overloads Function ToPoint3DR_OnScreenPlan(ByVal viewHeight As Double, ByVal leftBorder As Double, ByVal bottomBorder As Double) As Point3DR
        Dim retVal As New Point3DR(Me.X + leftBorder, viewHeight - bottomBorder - Me.Y, Me.Z)
        Return retVal
    End Function

    Public Shared Function FromPoint_OnScreenAlong(ByVal point As Point, ByVal viewHeight As Double, ByVal leftBorder As Double, ByVal bottomBorder As Double) As Point3DR
        Dim retVal As New Point3DR(0, point.X - leftBorder, viewHeight - bottomBorder - point.Y)
        Return retVal
    End Function

    Public Overloads Function ToPoint3DR_OnScreenAlong(ByVal viewHeight As Double, ByVal leftBorder As Double, ByVal bottomBorder As Double) As Point3DR
        ' Screen x comes from Y, and the depth X is carried along in Z.
        Dim retVal As New Point3DR(Me.Y + leftBorder, viewHeight - bottomBorder - Me.Z, Me.X)
        Return retVal
    End Function

    Public Shared Function FromPoint_OnScreenAcross(ByVal point As Point, ByVal viewHeight As Double, ByVal leftBorder As Double, ByVal bottomBorder As Double) As Point3DR
        Dim retVal As New Point3DR(point.X - leftBorder, 0, viewHeight - bottomBorder - point.Y)
        Return retVal
    End Function

    Public Overloads Function ToPoint3DR_OnScreenAcross(ByVal viewHeight As Double, ByVal leftBorder As Double, ByVal bottomBorder As Double) As Point3DR
        Dim retVal As New Point3DR(Me.X + leftBorder, viewHeight - bottomBorder - Me.Z, Me.Y)
        Return retVal
    End Function

    Public Overloads Shared Function ToPoint3DR_Along(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Point3DR
        ' Applies the same axis rotation as ToPoint3DR_OnScreenAlong, but with no offset or flip,
        ' so (1, 2, 3) becomes (2, 3, 1).
        Dim retVal As New Point3DR(y, z, x)
        Return retVal
    End Function

    Public Overloads Function ToPoint3DR_Along() As Point3DR
        Return ToPoint3DR_Along(Me.X, Me.Y, Me.Z)
    End Function

    Public Overloads Shared Function ToPoint3DR_Across(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Point3DR
        ' Swaps Y and Z, so (1, 2, 3) becomes (1, 3, 2).
        Dim retVal As New Point3DR(x, z, y)
        Return retVal
    End Function

    Public Overloads Function ToPoint3DR_Across() As Point3DR
        Return ToPoint3DR_Across(Me.X, Me.Y, Me.Z)
    End Function

    Public Overloads Function ToPointF() As PointF

        ' Z is dropped, and X and Y are narrowed to Single.
        Dim retVal As New PointF(Me.X, Me.Y)
        Return retVal

    End Function

    Public Overloads Function ToPoint2DR() As Point2DR
        ' Z is dropped, keeping X and Y at full precision.
        Dim retVal As New Point2DR(Me.X, Me.Y)
        Return retVal
    End Function

    Public Overrides Function ToString() As String

        Return String.Format("{0}, {1}, {2}", X, Y, Z)

    End Function
End Structure
