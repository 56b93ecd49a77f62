' Defines an abstract base for drawable shapes that carry a position, size, rotation and flags,
' plus a typed collection that holds them, draws them under a scale and finds them by point or by
' tag. Each shape supplies its own Path and Draw, and the base HitTest methods rotate that path
' about the shape's position before testing it. The collection sets a shape's Container to itself
' whenever the shape is added, inserted or assigned by index. Searches run from the last item to
' the first, so the shape drawn last, and therefore on top, is found first.
Imports System.Drawing
Imports System.Windows.Forms

Partial Public MustInherit Class GraphicObject

    ''' <summary>
    ''' Serves as the pivot for rotation in both HitTest methods as well as the shape's location.
    ''' </summary>
    Protected m_position As Point
    Protected m_size As Size
    ''' <summary>
    ''' Angle in degrees, as Matrix.RotateAt takes it; a value of 0 skips the rotation step in
    ''' HitTest.
    ''' </summary>
    Protected m_rotation As Single
    ''' <summary>
    ''' Set by GraphicObjects when the shape is added, inserted or assigned by index.
    ''' </summary>
    Protected m_container As GraphicObjects
    Protected _tag As Object
    Protected _visible As Boolean
    Protected _selected As Boolean
    Protected _highlighted As Boolean
    ''' <summary>
    ''' Of these Allow flags, only AllowSelection is read here, by FindObjectAtPoint when
    ''' non-selectable shapes are excluded.
    ''' </summary>
    Protected _allowRotation As Boolean
    Protected _allowMove As Boolean
    Protected _allowSelection As Boolean
    Protected _allowHighlight As Boolean
    Protected _allowDelete As Boolean

    ''' <summary>
    ''' Called by DrawObjects inside a scaled graphics container and by PrintObjects without any
    ''' scaling.
    ''' </summary>
    Public MustOverride Sub Draw(ByVal g As Graphics)
    ''' <summary>
    ''' Each call must return a new path, because both HitTest methods dispose the path they
    ''' receive.
    ''' </summary>
    Public MustOverride Function Path() As Drawing2D.GraphicsPath
    ''' <summary>
    ''' The base test ignores zoom and checks pt against the rotated path in the path's own
    ''' coordinates.
    ''' </summary>
    Public Overridable Function HitTest(ByVal zoom As Single, ByVal pt As Point) As Boolean
        'get object path
        Dim objectPath As Drawing2D.GraphicsPath
        Dim matrix As New Drawing2D.Matrix
        objectPath = Me.Path
        'rotate object path at given angle
        If (Not m_rotation = 0) Then _
            matrix.RotateAt(m_rotation, New PointF(m_position.X, m_position.Y), Drawing2D.MatrixOrder.Append)
        objectPath.Transform(matrix)
        'return true or false
        Dim hit As Boolean = objectPath.IsVisible(pt)
        objectPath.Dispose()
        matrix.Dispose()
        Return hit
    End Function
    ''' <summary>
    ''' Returns true only when the axis-aligned bounds of the rotated path fit wholly inside rect,
    ''' so a partial overlap gives false. A square rotated 45 degrees has wider bounds than the
    ''' square itself.
    ''' </summary>
    Public Overridable Function HitTest(ByVal rect As Rectangle) As Boolean
        'get object path
        Dim objectPath As Drawing2D.GraphicsPath
        Dim bounds As Rectangle
        Dim matrix As New Drawing2D.Matrix
        objectPath = Me.Path
        'rotate object path at given angle
        If (Not m_rotation = 0) Then _
            matrix.RotateAt(m_rotation, New PointF(m_position.X, m_position.Y), Drawing2D.MatrixOrder.Append)
        objectPath.Transform(matrix)
        'return true or false
        bounds = Rectangle.Round(objectPath.GetBounds)
        objectPath.Dispose()
        matrix.Dispose()
        Return rect.Contains(bounds)
    End Function
    Public Overridable Property Position() As Point
        Get
            Return m_position
        End Get
        Set(ByVal Value As Point)
            m_position = Value
        End Set
    End Property
    ''' <summary>
    ''' Assigning to the X member changes the stored point in place, because m_position is a field
    ''' rather than a property that returns a copy.
    ''' </summary>
    Public Overridable Property X() As Integer
        Get
            Return m_position.X
        End Get
        Set(ByVal Value As Integer)
            m_position.X = Value
        End Set
    End Property
    Public Overridable Property Y() As Integer
        Get
            Return m_position.Y
        End Get
        Set(ByVal Value As Integer)
            m_position.Y = Value
        End Set
    End Property
    Public Overridable Property Size() As Size
        Get
            Return m_size
        End Get
        Set(ByVal Value As Size)
            m_size = Value
        End Set
    End Property
    Public Overridable Property Height() As Integer
        Get
            Return m_size.Height
        End Get
        Set(ByVal Value As Integer)
            m_size.Height = Value
        End Set
    End Property
    Public Overridable Property Width() As Integer
        Get
            Return m_size.Width
        End Get
        Set(ByVal Value As Integer)
            m_size.Width = Value
        End Set
    End Property
    Public Overridable Property Rotation() As Single
        Get
            Return m_rotation
        End Get
        Set(ByVal Value As Single)
            m_rotation = Value
        End Set
    End Property
    Public Property Container() As GraphicObjects
        Get
            Return m_container
        End Get
        Set(ByVal Value As GraphicObjects)
            m_container = Value
        End Set
    End Property
    Public Property Tag() As Object
        Get
            Return _tag
        End Get
        Set(ByVal Value As Object)
            _tag = Value
        End Set
    End Property
    ''' <summary>
    ''' DrawObjects, FindObjectAtPoint and the FindVisible methods skip shapes that are not visible;
    ''' PrintObjects and the FindAny methods include them.
    ''' </summary>
    Public Property Visible() As Boolean
        Get
            Return _visible
        End Get
        Set(ByVal Value As Boolean)
            _visible = Value
        End Set
    End Property
    Public Property Selected() As Boolean
        Get
            Return _selected
        End Get
        Set(ByVal Value As Boolean)
            _selected = Value
        End Set
    End Property
    Public Property Highlighted() As Boolean
        Get
            Return _highlighted
        End Get
        Set(ByVal Value As Boolean)
            _highlighted = Value
        End Set
    End Property
    Public Property AllowRotation() As Boolean
        Get
            Return _allowRotation
        End Get
        Set(ByVal Value As Boolean)
            _allowRotation = Value
        End Set
    End Property
    Public Property [AllowMove]() As Boolean
        Get
            Return _allowMove
        End Get
        Set(ByVal Value As Boolean)
            _allowMove = Value
        End Set
    End Property
    Public Property AllowSelection() As Boolean
        Get
            Return _allowSelection
        End Get
        Set(ByVal Value As Boolean)
            _allowSelection = Value
        End Set
    End Property
    Public Property AllowHighlight() As Boolean
        Get
            Return _allowHighlight
        End Get
        Set(ByVal Value As Boolean)
            _allowHighlight = Value
        End Set
    End Property
    Public Property AllowDelete() As Boolean
        Get
            Return _allowDelete
        End Get
        Set(ByVal Value As Boolean)
            _allowDelete = Value
        End Set
    End Property
    Protected Sub New(ByVal graphicPosition As Point)
        MyClass.New()
        m_position = graphicPosition
    End Sub
    Protected Sub New(ByVal graphicPosition As Point, ByVal graphicSize As Size)
        MyClass.New(graphicPosition)
        m_size = graphicSize
    End Sub
    ''' <summary>
    ''' The rotation goes through the overridable Rotation property, so a derived override runs
    ''' during construction, before the derived constructor's own body.
    ''' </summary>
    Protected Sub New(ByVal graphicPosition As Point, ByVal rotation As Single)
        MyClass.New()
        m_position = graphicPosition
        Me.Rotation = rotation
    End Sub
    ''' <summary>
    ''' Chains through the position-and-rotation constructor, then stores the size.
    ''' </summary>
    Protected Sub New(ByVal graphicPosition As Point, ByVal graphicSize As Size, ByVal Rotation As Single)
        MyClass.New(graphicPosition, Rotation)
        m_size = graphicSize
    End Sub
End Class

''' <summary>
''' A typed CollectionBase of shapes. It keeps each member's Container pointing back to this
''' collection and tracks the DesignSurface the collection belongs to.
''' </summary>
Public Class GraphicObjects
    Inherits CollectionBase

    Private _container As DesignSurface
    Public Property Container() As DesignSurface
        Get
            Return _container
        End Get
        Set(ByVal Value As DesignSurface)
            _container = Value
        End Set
    End Property

    ''' <summary>
    ''' Scale multiplies shape coordinates on top of g's current transform, so at a Scale of 2 a
    ''' shape at (10,10) draws at (20,20). The scale and PageUnit change are made inside
    ''' BeginContainer and end with EndContainer, and the saved transform is then assigned back. The
    ''' cleared clip is not restored.
    ''' </summary>
    Sub DrawObjects(ByVal g As Graphics, ByVal Scale As Single)
        Dim matrix As System.Drawing.Drawing2D.Matrix
        matrix = g.Transform
        ' Under Mono, libgdiplus drops whatever a shape draws in its own container beneath this
        ' scaled one while a clip is set (as it is in a paint), so the clip is cleared first.
        g.ResetClip()
        Dim c As Drawing2D.GraphicsContainer
        c = g.BeginContainer
        g.PageUnit = System.Drawing.GraphicsUnit.Pixel
        Dim item As GraphicObject

        g.ScaleTransform(Scale, Scale)

        If Not Me.InnerList Is Nothing AndAlso Me.InnerList.Count > 0 Then
            Dim i As Integer
            ' Draws in index order, so later shapes paint over earlier ones, which is the order
            ' that FindObjectAtPoint searches in reverse.
            For i = 0 To Me.InnerList.Count - 1
                item = CType(Me.InnerList(i), GraphicObject)
                If item.Visible Then
                    item.Draw(g)
                End If
            Next
        End If
        g.EndContainer(c)
        g.Transform = matrix
    End Sub
    ''' <summary>
    ''' Draws every shape, visible or not, with no scaling or container. The change to PageUnit
    ''' stays on g after the call.
    ''' </summary>
    Sub PrintObjects(ByVal g As Graphics)
        Dim item As GraphicObject

        g.PageUnit = System.Drawing.GraphicsUnit.Pixel

        If Not Me.InnerList Is Nothing AndAlso Me.InnerList.Count > 0 Then
            Dim i As Integer
            For i = 0 To Me.InnerList.Count - 1
                item = CType(Me.InnerList(i), GraphicObject)
                item.Draw(g)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Passes True, so AllowSelection is ignored and any visible shape can match.
    ''' </summary>
    Function FindObjectAtPoint(ByVal zoom As Single, ByVal pt As Point) As GraphicObject
        Return FindObjectAtPoint(zoom, pt, True)
    End Function
    Function FindObjectAtPoint(ByVal zoom As Single, ByVal pt As Point, ByVal searchNonSelectableObjects As Boolean) As GraphicObject
        Dim obj As GraphicObject

        If Not Me.InnerList Is Nothing AndAlso Me.InnerList.Count > 0 Then
            Dim i As Integer
            For i = Me.InnerList.Count - 1 To 0 Step -1
                obj = CType(Me.InnerList(i), GraphicObject)
                If obj.Visible Then
                    ' When searchNonSelectableObjects is False, only shapes whose AllowSelection
                    ' is set are tested.
                    If searchNonSelectableObjects Or obj.AllowSelection Then
                        If obj.HitTest(zoom, pt) Then
                            Return obj
                        End If
                    End If
                End If
            Next
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Tags are compared with Is, which tests reference identity. Two separately boxed integers of
    ''' 5 therefore never match each other, and a tag of Nothing matches the last shape whose Tag is
    ''' Nothing.
    ''' </summary>
    Function FindAnyObjectWithTag(ByVal tag As Object) As GraphicObject
        Dim obj As GraphicObject
        If Not Me.InnerList Is Nothing AndAlso Me.InnerList.Count > 0 Then
            Dim i As Integer
            For i = Me.InnerList.Count - 1 To 0 Step -1
                obj = CType(Me.InnerList(i), GraphicObject)
                If obj.Tag Is tag Then Return obj
            Next
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Works like FindAnyObjectWithTag but passes over shapes that are not visible, returning the
    ''' last visible match.
    ''' </summary>
    Function FindVisibleObjectWithTag(ByVal tag As Object) As GraphicObject
        Dim obj As GraphicObject
        If Not Me.InnerList Is Nothing AndAlso Me.InnerList.Count > 0 Then
            Dim i As Integer
            For i = Me.InnerList.Count - 1 To 0 Step -1
                obj = CType(Me.InnerList(i), GraphicObject)
                If obj.Visible Then
                    If obj.Tag Is tag Then Return obj
                End If
            Next
        End If
        Return Nothing
    End Function
    Function FindAnyObjectsWithTags(ByVal tags() As Object) As GraphicObjects
        Dim obj As GraphicObject
        Dim newcol As New GraphicObjects
        Dim tag As Object
        For Each tag In tags
            obj = Me.FindAnyObjectWithTag(tag)
            If Not obj Is Nothing Then
                ' Added straight to the list, so each found shape keeps its Container. A tag
                ' repeated in tags, or two tags on one shape, adds that shape twice.
                newcol.List.Add(obj)
            End If
        Next
        Return newcol
    End Function
    ''' <summary>
    ''' Works like FindAnyObjectsWithTags but looks up each tag through FindVisibleObjectWithTag,
    ''' with the same direct list add and the same duplicates.
    ''' </summary>
    Function FindVisibleObjectsWithTags(ByVal tags() As Object) As GraphicObjects
        Dim obj As GraphicObject
        Dim newcol As New GraphicObjects
        Dim tag As Object
        For Each tag In tags
            obj = Me.FindVisibleObjectWithTag(tag)
            If Not obj Is Nothing Then
                newcol.List.Add(obj)
            End If
        Next
        Return newcol
    End Function
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' AddRange goes through Add, so every copied shape's Container is reassigned to the new
    ''' collection, unlike the direct list adds used by the tag searches.
    ''' </summary>
    Public Sub New(ByVal value As GraphicObjects)
        MyBase.New()
        Me.AddRange(value)
    End Sub
    Public Sub New(ByVal value As GraphicObject())
        Me.AddRange(value)
    End Sub
    Public Sub New(ByVal container As DesignSurface)
        MyClass.New()
        Me._container = container
    End Sub
    Public Sub New(ByVal container As DesignSurface, ByVal value As GraphicObjects)
        MyClass.New(container)
        Me.AddRange(value)
    End Sub
    Public Sub New(ByVal container As DesignSurface, ByVal value() As GraphicObject)
        MyClass.New(container)
        Me.AddRange(value)
    End Sub
    ''' <summary>
    ''' Wraps the CollectionBase enumerator to give a typed Current. Changing the collection during
    ''' enumeration makes the next MoveNext throw, as the underlying list enumerator does.
    ''' </summary>
    Public Class GraphicObjectEnumerator
        Implements System.Collections.IEnumerator

        Private baseEnumerator As IEnumerator
        Private temp As IEnumerable
        Public Sub New(ByVal mappings As GraphicObjects)
            Me.temp = mappings
            ' Calling through IEnumerable reaches CollectionBase's enumerator instead of the
            ' GetEnumerator declared on GraphicObjects, which would only build another wrapper.
            Me.baseEnumerator = temp.GetEnumerator()
        End Sub
        Public ReadOnly Property Current() As GraphicObject
            Get
                Return CType(Me.baseEnumerator.Current, GraphicObject)
            End Get
        End Property
        Public Function MoveNext() As Boolean
            Return Me.baseEnumerator.MoveNext()
        End Function
        Public Function IEnumerator_MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            Return Me.baseEnumerator.MoveNext()
        End Function
        Public Sub Reset()
            Me.baseEnumerator.Reset()
        End Sub
        Public Sub IEnumerator_Reset() Implements System.Collections.IEnumerator.Reset
            Me.baseEnumerator.Reset()
        End Sub
        Private ReadOnly Property IEnumerator_Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                Return Me.baseEnumerator.Current
            End Get
        End Property
    End Class
    Public Function Contains(ByVal value As GraphicObject) As Boolean
        Return Me.List.Contains(value)
    End Function
    ''' <summary>
    ''' Get returns Nothing only when the list is empty. An index outside the range of a non-empty
    ''' list still throws.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As GraphicObject
        Get
            ' The appropriate item is retrieved from the underlying List object.
            If Me.List.Count = 0 Then Return Nothing
            Return CType(Me.List(index), GraphicObject)
        End Get
        Set(ByVal value As GraphicObject)
            ' The appropriate item is set in the underlying List object.
            If Not value.Container Is Me Then value.Container = Me
            ' The shape that was previously at this index keeps its Container unchanged.
            Me.List(index) = value
        End Set
    End Property
    ''' <summary>
    ''' value must not be Nothing, since its Container is read before the add. The return value is
    ''' the index at which the shape was stored.
    ''' </summary>
    Public Function Add(ByVal value As GraphicObject) As Integer
        ' The Add method eventually calls the corresponding method of the
        ' underlying list to add the mapping.
        If Not value.Container Is Me Then value.Container = Me
        Return Me.List.Add(value)
    End Function

    Public Sub AddRange(ByVal value() As GraphicObject)
        Dim x As Integer = 0
        For x = 0 To value.Length - 1
            Me.Add(value(x))
        Next
    End Sub
    ''' <summary>
    ''' A For loop evaluates its upper bound once, so passing this same collection appends one copy
    ''' of each existing item and then stops.
    ''' </summary>
    Public Sub AddRange(ByVal value As GraphicObjects)
        Dim i As Integer = 0
        For i = 0 To value.Count - 1
            Me.Add(value(i))
        Next
    End Sub

    Public Sub CopyTo(ByVal array() As GraphicObject, ByVal index As Integer)
        ' The CopyTo method calls the corresponding method of the
        ' underlying list.
        Me.List.CopyTo(array, index)
    End Sub
    ''' <summary>
    ''' Returns -1 when the shape is not in the collection.
    ''' </summary>
    Public Function IndexOf(ByVal value As GraphicObject) As Integer
        ' The IndexOf method calls the corresponding method of the
        ' underlying list.
        Return Me.List.IndexOf(value)
    End Function
    ''' <summary>
    ''' index may equal Count, which appends the shape at the end.
    ''' </summary>
    Public Sub Insert(ByVal index As Integer, ByVal value As GraphicObject)
        ' The Insert method calls the corresponding method of the
        ' underlying list.
        If Not value.Container Is Me Then value.Container = Me
        Me.List.Insert(index, value)
    End Sub
    ''' <summary>
    ''' Hides CollectionBase's GetEnumerator so that callers get the typed wrapper.
    ''' </summary>
    Public Function GetEnumerator() As GraphicObjectEnumerator
        Return New GraphicObjectEnumerator(Me)
    End Function
    ''' <summary>
    ''' The removed shape's Container is left unchanged.
    ''' </summary>
    Public Sub Remove(ByVal value As GraphicObject)
        ' The Remove method calls the corresponding method of the
        ' underlying list.
        Me.List.Remove(value)
    End Sub
End Class
