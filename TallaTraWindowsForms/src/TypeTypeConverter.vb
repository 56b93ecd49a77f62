' Converts between System.Type values and their names for the property grid and designer
' serialization. Strings become types through the designer's type resolution service when the
' context offers one, and through Type.GetType otherwise. Types become their ToString text, or an
' InstanceDescriptor that serializes as a call to Type.GetType with that name.
Imports System.ComponentModel.Design.Serialization
Imports System.Reflection
Imports System.ComponentModel
Imports System.Globalization
Imports System.ComponentModel.Design

Public Class TypeTypeConverter
    Inherits TypeConverter

    Public Sub New()
    End Sub

    Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
        If (sourceType Is GetType(System.String)) Then
            Return True
        End If
        Return MyBase.CanConvertFrom(context, sourceType)
    End Function

    Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
        If (destinationType Is GetType(String) OrElse destinationType Is GetType(InstanceDescriptor)) Then
            Return True
        End If
        Return MyBase.CanConvertTo(context, destinationType)
    End Function

    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
        If TypeOf value Is String Then
            ' The resolution service can find types in project references that Type.GetType
            ' cannot, since without an assembly-qualified name Type.GetType searches only the
            ' calling assembly and mscorlib. Either lookup returns Nothing for an unknown name.
            Dim r As ITypeResolutionService = CType(context.GetService(GetType(ITypeResolutionService)), ITypeResolutionService)

            Dim t As Type = Nothing
            Dim s As String = CStr(value)
            If Not r Is Nothing Then
                t = r.GetType(s)
            Else
                t = System.Type.GetType(s)
            End If
            Return t
        End If
        Return MyBase.ConvertFrom(context, culture, value)


    End Function

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
        If (destinationType Is GetType(String)) Then
            ' A null value converts to an empty string.
            Return If(value Is Nothing, String.Empty, value.ToString())
        End If
        If (destinationType Is GetType(InstanceDescriptor)) Then
            ' Points at the static Type.GetType(String) overload; ToString supplies the full type
            ' name without the assembly.
            Dim ci As MemberInfo = GetType(Type).GetMethod("GetType", New Type() {GetType(String)})
            Return New InstanceDescriptor(ci, New Object() {value.ToString()})
        End If
        ' Any other destination yields Nothing instead of deferring to the base converter.
        Return Nothing
    End Function


End Class
