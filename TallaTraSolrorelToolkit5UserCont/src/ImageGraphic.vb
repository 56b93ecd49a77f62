' Wraps a System.Drawing.Image loaded from a file or a stream and paints it stretched to the
' graphic's Position and Size. Its hit path is the plain bounding rectangle.
Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D

Public Class ImageGraphic
    Inherits GraphicObject

#Region "private member variables"
    ''' <summary>
    ''' The file name is kept only from the two file constructors; the stream constructor leaves it
    ''' unset.
    ''' </summary>
    Private _filename As String
    Private _image As System.Drawing.Image
#End Region

#Region " Constructors"
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Loads the image from the file and draws it stretched to the given size.
    ''' </summary>
    Public Sub New(ByVal graphicPosition As Point, ByVal size As Size, ByVal filename As String)
        ' The given size wins over the image's own size, so the picture is stretched or squeezed
        ' to fit.
        Me.New()
        Position = graphicPosition
        Me.Size = size
        _filename = filename
        Me._image = System.Drawing.Image.FromFile(filename)
    End Sub

    ''' <summary>
    ''' Image.FromFile throws if the file is missing or unreadable. On success the graphic takes the
    ''' picture's natural pixel size at (0, 0).
    ''' </summary>
    Public Sub New(ByVal filename As String)
        Me.New()
        _filename = filename
        Me._image = System.Drawing.Image.FromFile(filename)
        If Not Me.Image Is Nothing Then
            MyBase.Size = _image.Size
            MyBase.Position = New Point(0, 0)
        End If
    End Sub

    Public Sub New(ByVal resource As IO.Stream)
        Me.New()
        ' A missing or zero-length stream gives a blank 100 × 100 bitmap in place of an image, so
        ' the graphic still has a size and can be drawn.
        If Not resource Is Nothing AndAlso resource.Length > 0 Then
            Me._image = System.Drawing.Image.FromStream(resource)
            If Not Me.Image Is Nothing Then
                MyBase.Size = _image.Size
                MyBase.Position = New Point(0, 0)
            End If
        Else
            Me._image = New Bitmap(100, 100)
            MyBase.Size = _image.Size
            MyBase.Position = New Point(0, 0)
        End If

    End Sub
#End Region

#Region " public properties"
    Public ReadOnly Property Image() As Image
        Get
            Return _image
        End Get
    End Property
#End Region

#Region " Public methods"
    ''' <summary>
    ''' Rotation is not applied here, and the image is scaled to Size whatever its own dimensions.
    ''' </summary>
    Public Overrides Sub Draw(ByVal g As Graphics)

        If _image Is Nothing Then Return
        g.DrawImage(_image, Position.X, Position.Y, Size.Width, Size.Height)

    End Sub

    Public Overrides Function Path() As GraphicsPath
        Dim pth As GraphicsPath = New GraphicsPath()
        ' Covers the same box the image is drawn into, from X and Y.
        Dim rect As Rectangle = New Rectangle(X, Y, Size.Width, Height)
        With pth
            .StartFigure()
            .AddRectangle(rect)
            .CloseFigure()
        End With
        Return pth
    End Function

#End Region

End Class
