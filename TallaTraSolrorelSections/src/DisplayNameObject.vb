' Lets a class show its properties under text taken from a DisplayNameAttribute instead of their
' code names. DisplayNameObject answers type description requests by asking TypeDescriptor with
' the flag that skips custom descriptors. It then wraps each property it gets back in a
' DisplayNamePropertyDescriptor, which supplies the shown text. DisplayNameAttribute is the marker
' those wrappers look for.
Imports System.ComponentModel

   ''' <remarks>
   ''' By inheriting this class, an object will inherit custom type description
   ''' functionality. Objects that inherit must set the typeof() attribute of
   ''' their objects to the custom class, and then reference the custom object
   ''' name in place of the original.
   ''' </remarks>
Public Class DisplayNameObject
	Implements ICustomTypeDescriptor
	'************** ICustomTypeDescriptor implementation ****************
	Private displayNameProperties As PropertyDescriptorCollection

	Public Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
		' Passing True makes TypeDescriptor skip this class's own ICustomTypeDescriptor and read
		' the reflected type, instead of calling back into these methods without end; every member
		' below does the same.
		Return TypeDescriptor.GetAttributes(Me, True)
	End Function

	Public Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
		Return TypeDescriptor.GetClassName(Me, True)
	End Function

	Public Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
		Return TypeDescriptor.GetComponentName(Me, True)
	End Function

	Public Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
		Return TypeDescriptor.GetConverter(Me, True)
	End Function

	Public Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
		Return TypeDescriptor.GetDefaultEvent(Me, True)
	End Function

	Public Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
		Return TypeDescriptor.GetDefaultProperty(Me, True)
	End Function

	Public Function GetEditor(ByVal editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
		Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
	End Function

	Public Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
		Return TypeDescriptor.GetEvents(Me, True)
	End Function

	Public Function GetEvents(ByVal attributes() As Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
		Return TypeDescriptor.GetEvents(Me, attributes, True)
	End Function

	Public Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
		' Built once on the first request and cached for the object's lifetime, so properties are
		' wrapped only once; the attribute-filtered overload below rebuilds its list on every
		' call.
		If displayNameProperties Is Nothing Then
			Dim originalProperties As PropertyDescriptorCollection
			originalProperties = TypeDescriptor.GetProperties(Me, True)
			' A Nothing array gives an empty collection that still accepts Add.
			displayNameProperties = New PropertyDescriptorCollection(Nothing)
			For Each pd As PropertyDescriptor In originalProperties
				' Create a shim.
				displayNameProperties.Add(New DisplayNamePropertyDescriptor(pd))
			Next
		End If
		Return displayNameProperties
	End Function

	Public Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
		Dim filteredProperties As PropertyDescriptorCollection
		Dim originalProperties As PropertyDescriptorCollection
		' TypeDescriptor applies the attribute filter before wrapping, so the wrappers only ever
		' cover properties that already match the requested attributes.
		originalProperties = TypeDescriptor.GetProperties(Me, attributes, True)
		filteredProperties = New PropertyDescriptorCollection(Nothing)
		For Each pd As PropertyDescriptor In originalProperties
			' Create a shim.
			filteredProperties.Add(New DisplayNamePropertyDescriptor(pd))
		Next
		Return filteredProperties
	End Function

	Public Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
		' Wrapped descriptors read and write through this same instance, so the object itself owns
		' each of its properties.
		Return Me
	End Function
End Class

<AttributeUsage(AttributeTargets.Property, _
AllowMultiple:=False, Inherited:=True)> _
Public Class DisplayNameAttribute
	Inherits Attribute
	''' <summary>
	''' Only the constructor sets the text, so it is fixed once the attribute is applied;
	''' AllowMultiple False lets a property carry at most one.
	''' </summary>
	Private _displayName As String = ""

	Public Sub New(ByVal displayNameText As String)
		_displayName = displayNameText
	End Sub

	Public ReadOnly Property DisplayName() As String
		Get
			Return _displayName
		End Get
	End Property

End Class
