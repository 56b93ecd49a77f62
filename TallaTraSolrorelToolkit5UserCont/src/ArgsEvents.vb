''' <summary>
''' Event argument classes that carry a design surface's notifications to handlers: highlight,
''' selection mode, selection changes, object moves, status updates and zoom. Each class captures
''' its values in the constructor and exposes them through properties. Every class except
''' ObjectMovingEventArgs is read-only after construction, so a handler sees exactly what the raiser
''' passed in.
''' </summary>
Public Class HighlightChangedEventArgs
	Inherits EventArgs

	Private _highlightedObject As GraphicObject

	Public Sub New(ByVal highlightedObject As GraphicObject)
		_highlightedObject = highlightedObject
	End Sub

	Public ReadOnly Property HighlightedObject() As GraphicObject
		Get
			Return _highlightedObject
		End Get
	End Property

End Class

''' <summary>
''' Carries a DesignSurface.SelectionMode value that is fixed at construction.
''' </summary>
Public Class ModeChangedEventArgs
	Inherits EventArgs

	Private _mode As DesignSurface.SelectionMode

	Public Sub New(ByVal mode As DesignSurface.SelectionMode)
		_mode = mode
	End Sub

	Public ReadOnly Property Mode() As DesignSurface.SelectionMode
		Get
			Return _mode
		End Get
	End Property
End Class

Public Class MoveCompleteEventArgs
	Inherits EventArgs

	Private _selectedObjects As GraphicObjects

	Public Sub New(ByVal selectedObjects As GraphicObjects)
		_selectedObjects = selectedObjects
	End Sub

	Public ReadOnly Property SelectedObjects() As GraphicObjects
		Get
			Return _selectedObjects
		End Get
	End Property
End Class

''' <summary>
''' Unlike the other argument classes, this one lets a handler rewrite the drag point. The raiser
''' can therefore read DragPoint back after raising the event to pick up an adjusted position.
''' </summary>
Public Class ObjectMovingEventArgs
	Inherits EventArgs

	Private _selectedObject As GraphicObject
	Private _dragPoint As System.Drawing.Point

	Public Sub New(ByVal selectedObject As GraphicObject, ByVal dragPoint As System.Drawing.Point)
		_selectedObject = selectedObject
		_dragPoint = dragPoint
	End Sub

	Public ReadOnly Property SelectedObject() As GraphicObject
		Get
			Return _selectedObject
		End Get
	End Property

	Public Property DragPoint() As System.Drawing.Point
		Get
			Return _dragPoint
		End Get
		Set(ByVal Value As System.Drawing.Point)
			_dragPoint = Value
		End Set
	End Property

	''' <summary>
	''' DragX and DragY write straight into the X or Y of the stored Point. Because _dragPoint is a
	''' field rather than a property, the assignment changes the kept value and not a temporary
	''' copy. For example, setting DragX to 40 on the point (10,20) gives (40,20).
	''' </summary>
	Public Property DragX() As Integer
		Get
			Return _dragPoint.X
		End Get
		Set(ByVal Value As Integer)
			_dragPoint.X = Value
		End Set
	End Property

	Public Property DragY() As Integer
		Get
			Return _dragPoint.Y
		End Get
		Set(ByVal Value As Integer)
			_dragPoint.Y = Value
		End Set
	End Property

End Class

''' <summary>
''' Has the same shape as MoveCompleteEventArgs, so the two are told apart only by their type.
''' </summary>
Public Class ObjectsMovedEventArgs
	Inherits EventArgs

	Private _selectedObjects As GraphicObjects

	Public Sub New(ByVal selectedObjects As GraphicObjects)
		_selectedObjects = selectedObjects
	End Sub

	Public ReadOnly Property SelectedObjects() As GraphicObjects
		Get
			Return _selectedObjects
		End Get
	End Property
End Class

Public Class SelectionChangingEventArgs
	Inherits EventArgs

	Private m_selectedObject As GraphicObject

	Public Sub New(ByVal selectedObject As GraphicObject)
		m_selectedObject = selectedObject
	End Sub

	Public ReadOnly Property SelectedObject() As GraphicObject
		Get
			Return m_selectedObject
		End Get
	End Property

End Class

Public Class SelectionsChangedEventArgs
	Inherits EventArgs

	Private m_selectedObjects As GraphicObjects

	Public Sub New(ByVal selectedObjects As GraphicObjects)
		m_selectedObjects = selectedObjects
	End Sub

	Public ReadOnly Property SelectedObjects() As GraphicObjects
		Get
			Return m_selectedObjects
		End Get
	End Property

End Class

''' <summary>
''' Bundles every value a status message might need into one object. Which of the values matter
''' depends on Type, and the constructor does not check that the others are set.
''' </summary>
Public Class StatusUpdateEventArgs
	Inherits EventArgs

	Private m_updateType As StatusUpdateType
	Private m_selectedObject As GraphicObject
	Private m_message As String
	Private m_coord As System.Drawing.Point
	Private m_amount As Single


	Public Sub New(ByVal UpdateType As StatusUpdateType, ByVal Selection As GraphicObject, ByVal StatusMessage As String, ByVal Coord As System.Drawing.Point, ByVal Amt As Single)
		m_updateType = UpdateType
		m_selectedObject = Selection
		m_message = StatusMessage
		m_coord = Coord
		m_amount = Amt
	End Sub

	Public ReadOnly Property Type() As StatusUpdateType
		Get
			Return m_updateType
		End Get
	End Property

	Public ReadOnly Property SelectedObject() As GraphicObject
		Get
			Return m_selectedObject
		End Get
	End Property

	Public ReadOnly Property Message() As String
		Get
			Return m_message
		End Get
	End Property

	Public ReadOnly Property Coordinates() As System.Drawing.Point
		Get
			Return m_coord
		End Get
	End Property

	Public ReadOnly Property Amount() As Single
		Get
			Return m_amount
		End Get
	End Property

End Class

''' <summary>
''' ZoomLevel is kept as the Single passed in, with no range check, so a zero or negative level
''' reaches handlers unchanged.
''' </summary>
Public Class ZoomingEventArgs
	Inherits EventArgs

	Private _zoomType As ZoomType
	Private _zoomLevel As Single

	Public Sub New(ByVal zoomType As ZoomType, ByVal zoomLevel As Single)
		_zoomType = zoomType
		_zoomLevel = zoomLevel
	End Sub

	Public ReadOnly Property ZoomType() As ZoomType
		Get
			Return _zoomType
		End Get
	End Property

	Public ReadOnly Property ZoomLevel() As Single
		Get
			Return _zoomLevel
		End Get
	End Property
End Class
