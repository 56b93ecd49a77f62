' Converts snow-drift enum values and a drift origin point to and from display text, and keeps an
' editable, data-bindable list of load factors. DriftTypeConverter, DriftScenarioConverter and
' AssociatedLoadConverter map enum values to fixed phrases and back, and DriftOriginConverter
' reads and writes "x:…, y:…" text. LoadFactors raises ListChanged after each insert, remove, set
' and clear, and wires each inserted LoadFactor's RemoveMe event to its own removal. LoadFactor
' snapshots its fields on BeginEdit so CancelEdit can restore them, and a cancelled item created
' by AddNew removes itself from the list. SetDefaults appends fourteen preset factors.
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports System.ComponentModel.Design
Imports Microsoft.Win32
Imports System.Reflection
Imports System.Drawing.Imaging
Imports System.ComponentModel.Design.Serialization
Imports System.CodeDom
Imports TallaTra.Drawing
Imports TallaTra.Drawing.Dimensioning
Imports TallaTra.Drawing.Elements
Imports TallaTra.Drawing.Rendering

''' <summary>
''' Enum converter for SnowLoadCase.DriftTypes that shows two fixed phrases instead of member names;
''' the phrases in ConvertFrom and ConvertTo must stay identical for a value to round-trip.
''' </summary>
Public Class DriftTypeConverter : Inherits EnumConverter

	Public Sub New(ByVal type As Type)
		MyBase.new(type)
	End Sub
	Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
		If sourceType Is GetType(String) Then Return True
		Return MyBase.CanConvertFrom(context, sourceType)
	End Function
	Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object) As Object
		If TypeOf value Is String Then
			' Text other than the two phrases goes to CType rather than to the base EnumConverter,
			' so it is not parsed by member name here.
			Select Case value
			Case "Drift Along Building"
				Return SnowLoadCase.DriftTypes.DriftAlongBuilding
			Case "Drift Across Building"
				Return SnowLoadCase.DriftTypes.DriftAcrossBuilding
			Case Else
				Return CType(value, SnowLoadCase.DriftTypes)
			End Select
		End If
		Return MyBase.ConvertFrom(context, culture, value)
	End Function
	Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
		' With a String destination, a value that is neither a DriftTypes nor a String, or an
		' unmatched DriftTypes number, returns Nothing rather than reaching the base converter.
		If destinationType Is GetType(String) Then
			If TypeOf value Is SnowLoadCase.DriftTypes Then
				Select Case CType(value, SnowLoadCase.DriftTypes)
				Case SnowLoadCase.DriftTypes.DriftAcrossBuilding
					Return "Drift Across Building"
				Case SnowLoadCase.DriftTypes.DriftAlongBuilding
					Return "Drift Along Building"
				End Select
			ElseIf TypeOf value Is String Then
				Return value
			End If
		Else
			Return MyBase.ConvertTo(context, culture, value, destinationType)
		End If
	End Function

End Class
''' <summary>
''' Enum converter for SnowLoadCase.DriftScenarios; some phrases are shorter than the member names
''' (e.g. "Snow drift behind parapet" stands for the flat-roof member), so each phrase must map to
''' exactly one member in both directions.
''' </summary>
Public Class DriftScenarioConverter : Inherits EnumConverter

	Public Sub New(ByVal type As Type)
		MyBase.new(type)
	End Sub
	Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
		If sourceType Is GetType(String) Then Return True
		Return MyBase.CanConvertFrom(context, sourceType)
	End Function
	Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object) As Object
		If TypeOf value Is String Then
			Select Case value
			Case "Drift in valleys multispan roof"
				Return SnowLoadCase.DriftScenarios.DriftInValleysMultispanRoof
			Case "Significant obstruction on flat roof"
				Return SnowLoadCase.DriftScenarios.SignificantObstructionOnFlatRoof
			Case "Significant obstruction on pitched roof"
				Return SnowLoadCase.DriftScenarios.SignificantObstructionOnPitchedRoof
			Case "Snow behind parapet at eaves"
				Return SnowLoadCase.DriftScenarios.SnowBehindParapetAtEaves
			Case "Snow drift behind parapet"
				Return SnowLoadCase.DriftScenarios.SnowDriftBehindParapetFlatRoof
			Case "Snow in area of abrupt change of height"
				Return SnowLoadCase.DriftScenarios.SnowInAreaOfAbruptChangeOfHeightFlatOrMonopitchRoof
			Case "Snow in area of abrupt change of height, pitched roof"
				Return SnowLoadCase.DriftScenarios.SnowInAreaOfAbruptChangeOfHeightPitchedRoof
			Case "Snow on door canopy"
				Return SnowLoadCase.DriftScenarios.SnowOnDoorCanopy
			Case Else
				Return CType(value, SnowLoadCase.DriftScenarios)
			End Select
		Else
			Return MyBase.ConvertFrom(context, culture, value)
		End If
	End Function
	Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
		If destinationType Is GetType(String) Then
			If TypeOf value Is SnowLoadCase.DriftScenarios Then
				' Unlike DriftTypeConverter, an unmatched scenario value falls out of this Select
				' and reaches the base converter below.
				Select Case CType(value, SnowLoadCase.DriftScenarios)
				Case SnowLoadCase.DriftScenarios.DriftInValleysMultispanRoof
					Return "Drift in valleys multispan roof"
				Case SnowLoadCase.DriftScenarios.SignificantObstructionOnFlatRoof
					Return "Significant obstruction on flat roof"
				Case SnowLoadCase.DriftScenarios.SignificantObstructionOnPitchedRoof
					Return "Significant obstruction on pitched roof"
				Case SnowLoadCase.DriftScenarios.SnowBehindParapetAtEaves
					Return "Snow behind parapet at eaves"
				Case SnowLoadCase.DriftScenarios.SnowDriftBehindParapetFlatRoof
					Return "Snow drift behind parapet"
				Case SnowLoadCase.DriftScenarios.SnowInAreaOfAbruptChangeOfHeightFlatOrMonopitchRoof
					Return "Snow in area of abrupt change of height"
				Case SnowLoadCase.DriftScenarios.SnowInAreaOfAbruptChangeOfHeightPitchedRoof
					Return "Snow in area of abrupt change of height, pitched roof"
				Case SnowLoadCase.DriftScenarios.SnowOnDoorCanopy
					Return "Snow on door canopy"
				End Select
			ElseIf TypeOf value Is String Then
				Return value
			End If
		End If
		Return MyBase.ConvertTo(context, culture, value, destinationType)
	End Function

End Class
''' <summary>
''' Converts a Point3D to and from text in the form "x:{X}, y:{Y}"; only X and Y are carried, so Z
''' is lost on a round trip.
''' </summary>
Public Class DriftOriginConverter : Inherits TypeConverter
	Public Sub New()
	End Sub
	Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
		If sourceType Is GetType(String) Then Return True
		Return MyBase.CanConvertFrom(context, sourceType)
	End Function

	Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object) As Object
		If TypeOf value Is String Then
			Dim s As String = CType(value, String)
			Dim dxs, dxl, dys, dyl As Integer
			' Worked example for "x:12, y:-5": dxs = 0 + 2 = 2, the ", " is found at 4 so dxl = 2
			' and X text is "12"; dys = 6 + 2 = 8 and dyl = 10 - 8 = 2, so Y text is "-5".
			dxs = s.IndexOf("x:") + 2
			dxl = s.IndexOf(", ", dxs) - dxs
			dys = s.IndexOf("y:") + 2
			dyl = s.Length - dys

			' Z is always set to 0, and CInt throws if either slice is not a number, for example
			' when "x:" or ", " is missing.
			Return New Point3D(CInt(s.Substring(dxs, dxl)), CInt(s.Substring(dys, dyl)), 0)
		Else
			Return MyBase.ConvertFrom(context, culture, value)
		End If
	End Function
	Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
		If destinationType Is GetType(String) Then
			If TypeOf value Is Point3D Then
				Dim o As Point3D = CType(value, Point3D)
				Return String.Format("x:{0}, y:{1}", o.X, o.Y)
			ElseIf TypeOf value Is String Then
				Return value
			End If
		Else
			Return MyBase.ConvertTo(context, culture, value, destinationType)
		End If
	End Function

End Class
''' <summary>
''' Bindable collection of LoadFactor items for grids: ITypedList supplies the columns, and
''' IBindingList supplies add, edit and remove support plus change events, with no sorting or
''' searching.
''' </summary>
Public Class LoadFactors
	Inherits CollectionBase
	Implements ITypedList
	Implements IBindingList

	''' <summary>
	''' Owner reference passed in by the constructor; it is not serialized and this class does not
	''' use it.
	''' </summary>
	Private _parent As Object
	Private Sub RemoveChild(ByVal child As LoadFactor)
		Me.List.Remove(child)
	End Sub
	Public Event ListChanged As ListChangedEventHandler Implements IBindingList.ListChanged
	<XmlIgnore()> _
	Public Property Parent() As Object
		Get
			Return _parent
		End Get
		Set(ByVal Value As Object)
			_parent = Value
		End Set
	End Property

	'Typed Item property allows strongly typed access to collection items
	Default Public ReadOnly Property Item(ByVal index As Integer) As LoadFactor
		Get
			Return CType(Me.List(index), LoadFactor)
		End Get
	End Property
	''' <summary>
	''' Linear search that returns the first item whose Reference equals the key, or Nothing when
	''' none matches, so a duplicated reference hides its later copies.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal reference As String) As LoadFactor
		Get
			Dim result As LoadFactor = Nothing
			For Each l As LoadFactor In Me
				If l.Reference = reference Then
					result = l
					Exit For
				End If
			Next
			Return result
		End Get
	End Property

	'Default constructor.
	Sub New()
		MyBase.new()
		_parent = Nothing
	End Sub 'New
	Sub New(ByVal parent As Object)
		MyBase.new()
		_parent = parent
	End Sub 'New

	'Typed Add method allows strongly typed addition of
	'collection items.
	Overloads Function Add(ByVal value As LoadFactor) As Integer
		' Setting Parent lets the item notify this list when its AssociatedLoad changes; a Nothing
		' argument fails here before anything is added.
		value.Parent = Me
		Return (Me.List.Add(value))
	End Function
	Overloads Sub Remove(ByVal obj As LoadFactor)
		' Find the object and remove it
		Me.List.Remove(obj)
	End Sub

	''' <summary>
	''' Called by LoadFactor items so their edits surface as this list's ListChanged event.
	''' </summary>
	Friend Sub OnListChanged(ByVal e As ListChangedEventArgs)
		RaiseEvent ListChanged(Me, e)
	End Sub

	Protected Overrides Sub OnClear()
		Dim p As LoadFactor
		' Items are detached before the clear so that later AssociatedLoad changes on them no
		' longer cast and notify this list.
		For Each p In Me.List
			p.Parent = Nothing
		Next
	End Sub

	Protected Overrides Sub OnClearComplete()
		' A Reset with index 0 tells bound controls to reload every row.
		RaiseEvent ListChanged(Me, New ListChangedEventArgs(ListChangedType.Reset, 0))
	End Sub

	Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, _
											ByVal value As Object)
		RaiseEvent ListChanged(Me, New ListChangedEventArgs( _
			ListChangedType.ItemDeleted, index))
	End Sub

	Protected Overrides Sub OnSetComplete(ByVal index As Integer, _
										 ByVal oldValue As Object, ByVal newValue As Object)
		RaiseEvent ListChanged(Me, New ListChangedEventArgs( _
					ListChangedType.ItemChanged, index))
	End Sub
	Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)

		' Subscribing here covers both Add and AddNew, so a new item whose edit is cancelled can
		' remove itself through RemoveChild, which then raises ItemDeleted.
		AddHandler CType(value, LoadFactor).RemoveMe, New LoadFactor.RemoveMeEventHandler(AddressOf Me.RemoveChild)

		RaiseEvent ListChanged(Me, New ListChangedEventArgs(ListChangedType.ItemAdded, index))

	End Sub

	Public Function GetItemProperties(ByVal listAccessors() As System. _
		 ComponentModel.PropertyDescriptor) As System.ComponentModel. _
		 PropertyDescriptorCollection Implements System.ComponentModel.ITypedList. _
		 GetItemProperties
		'Return a collection of property descriptors for the 
		'item properties stored in the collection.
		Return TypeDescriptor.GetProperties(GetType(LoadFactor))
	End Function

	'Implement GetListName, which returns the name to display.
	Public Function GetListName(ByVal listAccessors() As System.ComponentModel. _
		   PropertyDescriptor) As String Implements _
		   System.ComponentModel.ITypedList.GetListName
		Return "LoadFactors"
	End Function

	Public Sub AddIndex(ByVal [property] As System.ComponentModel.PropertyDescriptor) Implements System.ComponentModel.IBindingList.AddIndex
		'we will not be concerned with indexing values, so no need for the sub to do anything
	End Sub


	Public Function AddNew() As Object Implements System.ComponentModel.IBindingList.AddNew
		' The parent constructor marks the item as new, so a CancelEdit before its first EndEdit
		' removes it again.
		Dim objNew As New LoadFactor(Me)

		Me.List.Add(objNew)
		Return objNew
	End Function

	''' <summary>
	''' Edit, add and remove are always allowed; sorting and searching are reported as unsupported
	''' below.
	''' </summary>
	Public ReadOnly Property AllowEdit() As Boolean Implements System.ComponentModel.IBindingList.AllowEdit
		Get
			Return True
		End Get
	End Property

	Public ReadOnly Property AllowNew() As Boolean Implements System.ComponentModel.IBindingList.AllowNew
		Get
			Return True
		End Get
	End Property

	Public ReadOnly Property AllowRemove() As Boolean Implements System.ComponentModel.IBindingList.AllowRemove
		Get
			Return True
		End Get
	End Property

	Public Sub ApplySort(ByVal [property] As System.ComponentModel.PropertyDescriptor, ByVal direction As System.ComponentModel.ListSortDirection) Implements System.ComponentModel.IBindingList.ApplySort
		'not used
	End Sub

	Public Function Find(ByVal [property] As System.ComponentModel.PropertyDescriptor, ByVal key As Object) As Integer Implements System.ComponentModel.IBindingList.Find
		'not used
	End Function

	Public ReadOnly Property IsSorted() As Boolean Implements System.ComponentModel.IBindingList.IsSorted
		Get
			'we don't sort
			Return False
		End Get
	End Property

	Public Sub RemoveIndex(ByVal [property] As System.ComponentModel.PropertyDescriptor) Implements System.ComponentModel.IBindingList.RemoveIndex
	End Sub

	Public Sub RemoveSort() Implements System.ComponentModel.IBindingList.RemoveSort
		'not used
	End Sub

	Public ReadOnly Property SortDirection() As System.ComponentModel.ListSortDirection Implements System.ComponentModel.IBindingList.SortDirection
		Get
			'not used, no sorting is available
		End Get
	End Property

	Public ReadOnly Property SortProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.IBindingList.SortProperty
		Get
			'not used, no sorting is available
		End Get
	End Property

	Public ReadOnly Property SupportsChangeNotification() As Boolean Implements System.ComponentModel.IBindingList.SupportsChangeNotification
		Get
			Return True
		End Get
	End Property

	Public ReadOnly Property SupportsSearching() As Boolean Implements System.ComponentModel.IBindingList.SupportsSearching
		Get
			Return False
		End Get
	End Property

	Public ReadOnly Property SupportsSorting() As Boolean Implements System.ComponentModel.IBindingList.SupportsSorting
		Get
			Return False
		End Get
	End Property

	''' <summary>
	''' Appends fourteen preset factors through Add, each raising ItemAdded, without clearing first,
	''' so a second call adds duplicates that Item(reference) will not return. Every preset value
	''' lies within the 0 to 6 range that LoadFactor.Value accepts.
	''' </summary>
	Public Sub SetDefaults()
		Dim lf2 As LoadFactor

		lf2 = New LoadFactor
		With lf2
			.Reference = "Download Condition 1 Dead"
			.Value = 1.4
			.AssociatedLoad = LoadFactor.AssociatedLoads.Dead
		End With
		Me.Add(lf2)

		lf2 = New LoadFactor
		With lf2
			.Reference = "Download Condition 1 Super"
			.Value = 1.6
			.AssociatedLoad = LoadFactor.AssociatedLoads.Superimposed
		End With
		Me.Add(lf2)

		lf2 = New LoadFactor
		With lf2
			.Reference = "Download Condition 1 Services"
			.Value = 1.4
			.AssociatedLoad = LoadFactor.AssociatedLoads.Service
		End With
		Me.Add(lf2)

		lf2 = New LoadFactor
		With lf2
			.Reference = "Download Condition 2 Dead"
			.Value = 1.2
			.AssociatedLoad = LoadFactor.AssociatedLoads.Dead
		End With
		Me.Add(lf2)

		lf2 = New LoadFactor
		With lf2
			.Reference = "Download Condition 2 Super"
			.Value = 1.2
			.AssociatedLoad = LoadFactor.AssociatedLoads.Superimposed
		End With
		Me.Add(lf2)

		lf2 = New LoadFactor
		With lf2
			.Reference = "Download Condition 2 Service"
			.Value = 1.2
			.AssociatedLoad = LoadFactor.AssociatedLoads.Service
		End With
		Me.Add(lf2)

		lf2 = New LoadFactor
		With lf2
			.Reference = "Download Condition 2 WindPressure"
			.Value = 1.2
			.AssociatedLoad = LoadFactor.AssociatedLoads.WindPressure
		End With
		Me.Add(lf2)

		lf2 = New LoadFactor
		With lf2
			.Reference = "Download Condition 3 Dead"
			.Value = 1.4
			.AssociatedLoad = LoadFactor.AssociatedLoads.Dead
		End With
		Me.Add(lf2)

		lf2 = New LoadFactor
		With lf2
			.Reference = "Download Condition 3 Service"
			.Value = 1.4
			.AssociatedLoad = LoadFactor.AssociatedLoads.Service
		End With
		Me.Add(lf2)

		lf2 = New LoadFactor
		With lf2
			.Reference = "Download Condition 3 WindPressure"
			.Value = 1.4
			.AssociatedLoad = LoadFactor.AssociatedLoads.WindPressure
		End With
		Me.Add(lf2)

		lf2 = New LoadFactor
		With lf2
			.Reference = "Uplift Load Condition WindUplift"
			.Value = 1.4
			.AssociatedLoad = LoadFactor.AssociatedLoads.WindUplift
		End With
		Me.Add(lf2)

		lf2 = New LoadFactor
		With lf2
			.Reference = "Uplift Load Condition Dead"
			.Value = 1.0
			.AssociatedLoad = LoadFactor.AssociatedLoads.Dead
		End With
		Me.Add(lf2)

		lf2 = New LoadFactor
		With lf2
			' Both snow presets use SnowDrift; only their Reference and Value tell them apart.
			.Reference = "Snow Load Condition Drifted Snow"
			.Value = 1.05
			.AssociatedLoad = LoadFactor.AssociatedLoads.SnowDrift
		End With
		Me.Add(lf2)

		lf2 = New LoadFactor
		With lf2
			.Reference = "Snow Load Condition Uniform Snow"
			.Value = 1.6
			.AssociatedLoad = LoadFactor.AssociatedLoads.SnowDrift
		End With
		Me.Add(lf2)
	End Sub
End Class 'LoadFactors
''' <summary>
''' One named factor: a Reference label, a numeric Value and the load kind it applies to, with
''' IEditableObject support for grid row editing.
''' </summary>
<TypeConverter(GetType(LoadFactorConverter))> _
 Public Class LoadFactor
	Implements IEditableObject

	' Local variable objects to hold property values while in Edit mode
	Private _editing As Boolean = False
	''' <summary>
	''' Only instances built with a parent, as AddNew does, start as new, so a CancelEdit
	''' before the first EndEdit removes such an item from its list.
	''' </summary>
	Private _isNew As Boolean = False
	''' <summary>
	''' Snapshot taken by BeginEdit and written back by CancelEdit.
	''' </summary>
	Private _oldReference As String
	Private _oldValue As Double
	Private _oldAssociatedLoad As AssociatedLoads

	<TypeConverter(GetType(AssociatedLoadConverter))> _
	Public Enum AssociatedLoads
		Dead
		Service
		Superimposed
		WindPressure
		WindUplift
		SnowDrift
	End Enum

	''' <summary>
	''' Set either by the parent constructor or by LoadFactors.Add; AssociatedLoad casts it to
	''' LoadFactors, so it must be that type or Nothing.
	''' </summary>
	Private _parent As Object = Nothing
	Private _reference As String = ""
	Private _value As Double = 0
	Private _associatedLoad As AssociatedLoads = AssociatedLoads.Dead
	<XmlIgnore()> _
	Public Property Parent() As Object
		Get
			Return _parent
		End Get
		Set(ByVal Value As Object)
			_parent = Value
		End Set
	End Property
	''' <summary>
	''' Handled by LoadFactors.RemoveChild once the item is in a list; raised only by CancelEdit on
	''' a new item.
	''' </summary>
	Friend Event RemoveMe(ByVal obj As LoadFactor)
	Friend Event PropertyChanged As EventHandler
	''' <summary>
	''' Reference changes raise no notification, unlike AssociatedLoad.
	''' </summary>
	Public Property Reference() As String
		Get
			Return _reference
		End Get
		Set(ByVal Value As String)
			_reference = Value
		End Set
	End Property
	Public Property Value() As Double
		Get
			Return _value
		End Get
		Set(ByVal Value As Double)
			' Values outside 0 (inclusive) to 6 (exclusive) are silently ignored: setting 6.0 or
			' -1 leaves the previous value in place.
			If Value >= 0.0 And Value < 6.0 Then _value = Value
		End Set
	End Property
	Public Property AssociatedLoad() As AssociatedLoads
		Get
			Return _associatedLoad
		End Get
		Set(ByVal Value As AssociatedLoads)
			' Only a real change notifies, and it sends a Reset for the whole list rather than
			' ItemChanged for one row.
			If Value <> _associatedLoad Then
				_associatedLoad = Value
				If Not _parent Is Nothing Then CType(_parent, LoadFactors).OnListChanged(New ListChangedEventArgs(ListChangedType.Reset, 0))
			End If
		End Set

	End Property


	Sub New()
	End Sub 'New
	''' <summary>
	''' Used by AddNew; the parameterless constructor leaves the item not new and without a parent
	''' until Add sets one.
	''' </summary>
	Sub New(ByVal parent As Object)
		MyBase.new()
		_parent = parent
		_isNew = True
	End Sub 'New


	Public Sub BeginEdit() Implements System.ComponentModel.IEditableObject.BeginEdit
		' The guard keeps the first snapshot when BeginEdit is called repeatedly during one edit.
		If Not _editing Then
			_editing = True
			_oldReference = _reference
			_oldValue = _value
			_oldAssociatedLoad = _associatedLoad
		End If
	End Sub

	Public Sub CancelEdit() Implements System.ComponentModel.IEditableObject.CancelEdit
		' Fields are restored directly, bypassing the setters, so restoring AssociatedLoad raises
		' no Reset.
		If _editing Then
			_editing = False
			_reference = _oldReference
			_value = _oldValue
			_associatedLoad = _oldAssociatedLoad
		End If

		' _isNew is cleared before raising, so the removal happens at most once even if CancelEdit
		' is called again.
		If _isNew Then
			' forces item to be removed if it was new
			_isNew = False
			RaiseEvent RemoveMe(Me)
		End If
	End Sub

	''' <summary>
	''' Committing only drops the snapshot; clearing _isNew means a later CancelEdit no longer
	''' removes the item.
	''' </summary>
	Public Sub EndEdit() Implements System.ComponentModel.IEditableObject.EndEdit
		_editing = False
		_isNew = False
	End Sub


End Class
''' <summary>
''' Shows a LoadFactor as its Reference text.
''' </summary>
Public Class LoadFactorConverter : Inherits TypeConverter
	Public Sub New()
	End Sub

	Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
		If sourceType Is GetType(String) Then Return True
		Return MyBase.CanConvertFrom(context, sourceType)
	End Function
	Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object) As Object
		If TypeOf value Is String Then
		End If
		' String input also goes to the base converter, since the If above does nothing.
		Return MyBase.ConvertFrom(context, culture, value)
	End Function
	Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
		If destinationType Is GetType(String) Then
			' The cast throws if the value is not a LoadFactor, and a factor with no Reference set
			' shows as an empty string.
			Return CType(value, LoadFactor).Reference
		End If
		Return MyBase.ConvertTo(context, culture, value, destinationType)
	End Function

End Class
''' <summary>
''' Enum converter for LoadFactor.AssociatedLoads that shows spaced phrases such as "Wind Pressure"
''' and offers them as a drop-down list.
''' </summary>
Public Class AssociatedLoadConverter : Inherits EnumConverter
	Private _values As System.ComponentModel.TypeConverter.StandardValuesCollection

	Public Sub New(ByVal type As Type)
		MyBase.new(type)
	End Sub
	Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
		If sourceType Is GetType(String) Then Return True
		Return MyBase.CanConvertFrom(context, sourceType)
	End Function
	Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object) As Object
		If TypeOf value Is String Then
			' These phrases must match those in ConvertTo and GetStandardValues exactly, or a
			' value picked from the list cannot be converted back.
			Select Case value
			Case "Dead"
				Return LoadFactor.AssociatedLoads.Dead
			Case "Service"
				Return LoadFactor.AssociatedLoads.Service
			Case "Snow Drift"
				Return LoadFactor.AssociatedLoads.SnowDrift
			Case "Superimposed"
				Return LoadFactor.AssociatedLoads.Superimposed
			Case "Wind Pressure"
				Return LoadFactor.AssociatedLoads.WindPressure
			Case "Wind Uplift"
				Return LoadFactor.AssociatedLoads.WindUplift
			Case Else
				Return CType(value, LoadFactor.AssociatedLoads)
			End Select
		End If
		Return MyBase.ConvertFrom(context, culture, value)
	End Function
	Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
		If destinationType Is GetType(String) Then
			If TypeOf value Is LoadFactor.AssociatedLoads Then
				Select Case CType(value, LoadFactor.AssociatedLoads)
				Case LoadFactor.AssociatedLoads.Dead
					Return "Dead"
				Case LoadFactor.AssociatedLoads.Service
					Return "Service"
				Case LoadFactor.AssociatedLoads.SnowDrift
					Return "Snow Drift"
				Case LoadFactor.AssociatedLoads.Superimposed
					Return "Superimposed"
				Case LoadFactor.AssociatedLoads.WindPressure
					Return "Wind Pressure"
				Case LoadFactor.AssociatedLoads.WindUplift
					Return "Wind Uplift"
				End Select
			ElseIf TypeOf value Is String Then
				Return value
			End If
		End If
		Return MyBase.ConvertTo(context, culture, value, destinationType)
	End Function
	Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As TypeConverter.StandardValuesCollection
		' The standard values are display strings rather than enum values, so each choice passes
		' through ConvertFrom before it is stored.
		Dim members As String() = {"Dead", _
						  "Service", _
						  "Snow Drift", _
						  "Superimposed", _
						  "Wind Pressure", _
						  "Wind Uplift"}

		Return New TypeConverter.StandardValuesCollection(members)
	End Function
	Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
		' indicate that the list of standard values is an 
		' exclusive list. 
		Return True
	End Function

	''' <summary>
	''' Stored value that none of this converter's conversion methods read.
	''' </summary>
	Public Property Values() As System.ComponentModel.TypeConverter.StandardValuesCollection
		Get
			Return _values
		End Get
		Set(ByVal value As System.ComponentModel.TypeConverter.StandardValuesCollection)
			_values = value
		End Set
	End Property

End Class
