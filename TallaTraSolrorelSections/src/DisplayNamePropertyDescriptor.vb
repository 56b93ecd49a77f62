' Wraps another property descriptor and passes every value, type, reset and serialization call
' straight through to it. The only thing it changes is the name shown to users, which comes from
' the property's DisplayNameAttribute when one is present.
Imports System.ComponentModel

'''<remarks>
''' This class is used by DisplayNameObject
''' in order to extract the name as it appears in the PropertyGrid.
'''</remarks>
Public Class DisplayNamePropertyDescriptor
    Inherits PropertyDescriptor
    Private basePropertyDescriptor As PropertyDescriptor

    Public Sub New(ByVal basePropertyDescriptor As PropertyDescriptor)
        ' The base constructor copies the wrapped descriptor's name and attributes, so Name still
        ' returns the code name that the sorters match on.
        MyBase.New(basePropertyDescriptor)
        Me.basePropertyDescriptor = basePropertyDescriptor
    End Sub

    Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
        Return basePropertyDescriptor.CanResetValue(component)
    End Function

    Public Overrides ReadOnly Property ComponentType() As Type
        Get
            Return basePropertyDescriptor.ComponentType
        End Get
    End Property

    Public Overrides Function GetValue(ByVal component As Object) As Object
        Return basePropertyDescriptor.GetValue(component)
    End Function

    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            Return basePropertyDescriptor.IsReadOnly
        End Get
    End Property

    Public Overrides ReadOnly Property PropertyType() As Type
        Get
            Return basePropertyDescriptor.PropertyType
        End Get
    End Property

    Public Overrides Sub ResetValue(ByVal component As Object)
        basePropertyDescriptor.ResetValue(component)
    End Sub

    Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
        basePropertyDescriptor.SetValue(component, value)
    End Sub

    Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
        Return basePropertyDescriptor.ShouldSerializeValue(component)
    End Function

    Public Overrides ReadOnly Property DisplayName() As String
        Get
            ' Falls back to the wrapped descriptor's own display name when no matching attribute
            ' is found; for example SectionDepth_mm is shown as "Section Depth (mm)", and a
            ' property without the attribute keeps its usual name.
            Dim displayNameText As String = basePropertyDescriptor.DisplayName
            For Each propertyAttribute As Attribute In basePropertyDescriptor.Attributes
                ' The type must match exactly, so an attribute class derived from
                ' DisplayNameAttribute is not recognised; Exit For stops at the first match.
                If propertyAttribute.GetType().Equals(GetType(DisplayNameAttribute)) Then
                    displayNameText = CType(propertyAttribute, DisplayNameAttribute).DisplayName
                    Exit For
                End If
            Next
            Return displayNameText
        End Get
    End Property
End Class
