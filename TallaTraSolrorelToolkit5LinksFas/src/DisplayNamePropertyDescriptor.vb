' Wraps another property descriptor and forwards every member to it, changing only DisplayName so
' that a DisplayNameAttribute on the property supplies the label a property grid shows.
Imports System.ComponentModel

Public Class DisplayNamePropertyDescriptor
    Inherits PropertyDescriptor

    Private basePropertyDescriptor As PropertyDescriptor

    Public Sub New(ByVal basePropertyDescriptor As PropertyDescriptor)
        ' The base constructor copies the wrapped descriptor's name and attributes, so Name still
        ' matches the strings in the sorter arrays.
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

    ''' <summary>
    ''' Forwards with the component the grid passes, which DisplayNameObject.GetPropertyOwner sets
    ''' to the adaptor itself.
    ''' </summary>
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
            Dim displayNameText As String = basePropertyDescriptor.DisplayName
            With basePropertyDescriptor
                For Each att As Attribute In .Attributes
                    ' Compares exact types, so a subclass of DisplayNameAttribute would not match,
                    ' and the first match wins; a property without the attribute keeps whatever
                    ' label the wrapped descriptor reports.
                    If att.GetType.Equals(GetType(DisplayNameAttribute)) Then
                        displayNameText = CType(att, DisplayNameAttribute).DisplayName
                        Exit For
                    End If
                Next
            End With
            Return displayNameText
        End Get
    End Property

End Class 'DisplayNamePropertyDescriptor 
