''' <summary>
''' Maps a restraint count to and from display text for a property grid. Each of the integers -1, 0,
''' 1 and 2 pairs with one fixed label, so ConvertFrom and ConvertTo undo each other for exactly
''' those four values. Any other input goes to the base TypeConverter.
''' </summary>
Public Class SelectedNumberOfRestraintsConverter : Inherits System.ComponentModel.TypeConverter

#Region " Methods "

#Region " Convert To "

  Public Overloads Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As Type) As Boolean

    If sourceType Is GetType(String) Then Return True

    Return MyBase.CanConvertFrom(context, sourceType)

  End Function

  Public Overloads Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As Type) As Boolean

    If TypeOf CObj(destinationType) Is String Then Return True

    Return MyBase.CanConvertTo(context, destinationType)

  End Function

  Public Overloads Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object

    If TypeOf value Is String Then

      ' A label must match one of the four texts exactly as written here, or it drops out of the
      ' Select and reaches the base converter at the end.
      Select Case CType(value, String)

        Case "Contact Solrorel" : Return -1
        Case "No ties required" : Return 0
        Case "Mid span" : Return 1
        Case "Third points" : Return 2

      End Select

    End If

    Return MyBase.ConvertFrom(context, culture, value)

  End Function

  Public Overloads Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object

    If destinationType Is GetType(String) Then

      ' CInt runs before any label is matched, so non-numeric input throws here and Nothing
      ' becomes 0, which shows the label for 0. Integers outside -1 to 2 fall through to the base
      ' converter.
      Select Case CInt(value)

        Case -1 : Return "Contact Solrorel"
        Case 0 : Return "No ties required"
        Case 1 : Return "Mid span"
        Case 2 : Return "Third points"

      End Select

    End If

    Return MyBase.ConvertTo(context, culture, value, destinationType)

  End Function

#End Region

#End Region

End Class
