' Carries the label a property grid should show for a property; DisplayNamePropertyDescriptor
' looks it up on each property and uses it instead of the property name.
Imports System.ComponentModel

<System.AttributeUsage(System.AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)> _
Public Class DisplayNameAttribute
    Inherits Attribute

    Private _displayName As String = ""

    Public Sub New(ByVal displayName As String)
        _displayName = displayName
    End Sub

    Public ReadOnly Property DisplayName() As String
        Get
            Return _displayName
        End Get
    End Property

End Class 'DisplayNameAttribute 
