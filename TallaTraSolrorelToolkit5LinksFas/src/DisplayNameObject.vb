' Base class for the UI adaptors that answers type-descriptor queries itself, so property grids
' see its properties under their DisplayName labels. Every ICustomTypeDescriptor member defers to
' the standard TypeDescriptor lookup with the flag that skips custom descriptors. The two
' GetProperties overloads also wrap each standard descriptor in a DisplayNamePropertyDescriptor.
' Because the lookup uses the runtime type, a subclass's own properties and its TypeConverter
' attribute are what come back.
Imports System.Reflection
Imports System.ComponentModel

Public Class DisplayNameObject
    Implements ICustomTypeDescriptor

    Private displayNameProperties As PropertyDescriptorCollection

    Public Sub New()
    End Sub

    Public Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
        ' The True argument makes TypeDescriptor ignore this object's ICustomTypeDescriptor
        ' implementation; without it each call would come back here and recurse without end.
        Return TypeDescriptor.GetAttributes(Me, True)
    End Function

    Public Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
        Return TypeDescriptor.GetClassName(Me, True)
    End Function

    Public Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
        Return TypeDescriptor.GetComponentName(Me, True)
    End Function

    Public Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
        ' Returns the converter named by the subclass's TypeConverter attribute, which is how the
        ' sorter classes get applied.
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
        Dim oProps As PropertyDescriptorCollection
        ' The wrapped collection is built on the first call of this overload and reused for
        ' every later call on this instance.
        If displayNameProperties Is Nothing Then
            oProps = TypeDescriptor.GetProperties(Me, True)
            displayNameProperties = New PropertyDescriptorCollection(Nothing)
            For Each oProp As PropertyDescriptor In oProps
                displayNameProperties.Add(New DisplayNamePropertyDescriptor(oProp))
            Next
        End If
        Return displayNameProperties
    End Function

    Public Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Dim oProps As PropertyDescriptorCollection
        ' Built anew on every call because the result depends on the attribute filter passed in.
        Dim filteredProperties As New PropertyDescriptorCollection(Nothing)
        oProps = TypeDescriptor.GetProperties(Me, attributes, True)
        For Each oProp As PropertyDescriptor In oProps
            filteredProperties.Add(New DisplayNamePropertyDescriptor(oProp))
        Next
        Return filteredProperties
    End Function

    Public Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
        ' Descriptors get this object as the component, so their GetValue reads the adaptor's own
        ' properties.
        Return Me
    End Function

End Class 'DisplayNameObject
