' One signed term of a load combination: an operator and the name of a project load factor. It
' stores no value of its own. LoadFactorValue and AssociatedLoad resolve the name by walking
' factor, factor list, combination, combination list and then project, and AssociatedCapacity
' reads and writes the owning combination's setting. IEditableObject lets a bound grid snapshot
' and roll back edits.
Imports System.ComponentModel

Public Class LoadCombinationFactor
	Implements IEditableObject
	Friend Event RemoveMe(ByVal obj As LoadCombinationFactor)


	Private _parent As Object = Nothing
	Private _operator As Operators = Operators.Addition
	Private _loadFactorReference As String

	Private _editing As Boolean = False
	''' <summary>
	''' Only factors built with a parent, as AddNew does, start as new, so a CancelEdit before the
	''' first EndEdit removes such a factor from its list.
	''' </summary>
	Private _isNew As Boolean = False

	Private _oldOperator As Operators
	Private _oldloadFactorReference As String
	Private _oldAssociatedCapacity As LoadCombination.AssociatedCapacities

	<System.Xml.Serialization.XmlIgnore()> _
	Public Property Parent() As Object
		Get
			Return _parent
		End Get
		Set(ByVal value As Object)
			_parent = value
		End Set
	End Property 

	<TypeConverter(GetType(OperatorConverter))> _
	Public Enum Operators
		Addition
		Subtraction
	End Enum

	Public Property [Operator]() As Operators
		Get
			Return _operator
		End Get
		Set(ByVal Value As Operators)
			_operator = Value
		End Set
	End Property

	Public Property LoadFactorReference() As String
		Get
			Return _loadFactorReference
		End Get
		Set(ByVal Value As String)
			_loadFactorReference = Value
		End Set
	End Property

	''' <summary>
	''' Shared by every factor of the same combination, so setting it on one factor changes it for
	''' all; the getter needs the full parent chain, while the setter does nothing when the factor
	''' has no parent.
	''' </summary>
	Public Property AssociatedCapacity() As LoadCombination.AssociatedCapacities
		Get
			Return DirectCast(CType(_parent, LoadCombinationFactors).Parent, LoadCombination).AssociatedCapacity

		End Get
		Set(ByVal Value As LoadCombination.AssociatedCapacities)
			If Not _parent Is Nothing Then DirectCast(CType(_parent,LoadCombinationFactors).Parent,LoadCombination).AssociatedCapacity = Value
		End Set
	End Property

	Public ReadOnly Property LoadFactorValue() As Double
		Get
			Dim prj As Project = DirectCast(DirectCast(DirectCast(Me._parent, LoadCombinationFactors).Parent, LoadCombination).Parent, LoadCombinations).Parent()

			' A name with no matching project load factor counts as 0, so the term adds nothing to
			' the combination.
			If prj.LoadFactors(_loadFactorReference) Is Nothing Then
				Return 0
			Else
				Return prj.LoadFactors(_loadFactorReference).Value
			End If
		End Get
	End Property

	Public ReadOnly Property AssociatedLoad() As LoadFactor.AssociatedLoads
		Get
			Dim prj As Project = DirectCast(DirectCast(DirectCast(Me._parent, LoadCombinationFactors).Parent, LoadCombination).Parent, LoadCombinations).Parent()
			If prj.LoadFactors(_loadFactorReference) Is Nothing Then
				' An unmatched name reports Dead.
				Return LoadFactor.AssociatedLoads.Dead
			Else
				Return prj.LoadFactors(_loadFactorReference).AssociatedLoad
			End If
		End Get

	End Property

	Public Sub New()
		MyBase.New()

	End Sub
	Public Sub New(ByVal parent As Object)
		MyClass.New()
		_parent = parent
		_isNew = True
	End Sub

	Public Sub BeginEdit() Implements System.ComponentModel.IEditableObject.BeginEdit

		' Only the first BeginEdit of an edit takes a snapshot, so repeated calls from a grid keep
		' the original values.
		If Not _editing Then
			_editing = True
			_oldOperator = _operator
			_oldloadFactorReference = _loadFactorReference
			_oldAssociatedCapacity = Me.AssociatedCapacity
		End If
	End Sub

	Public Sub CancelEdit() Implements System.ComponentModel.IEditableObject.CancelEdit
		If _editing Then
			_editing = False
			_operator = _oldOperator
			_loadFactorReference = _oldloadFactorReference
			Me.AssociatedCapacity = _oldAssociatedCapacity
		End If

		' Runs even when no edit was open; RemoveMe is handled by the owning
		' LoadCombinationFactors, which takes the factor out of its list.
		If _isNew = True Then
			_isNew = False
			RaiseEvent RemoveMe(Me)
		End If
	End Sub

	Public Sub EndEdit() Implements System.ComponentModel.IEditableObject.EndEdit
		' Committing clears the new flag, so a later cancel only restores values and keeps the
		' factor in its list.
		_editing = False
		_isNew = False
	End Sub
End Class
