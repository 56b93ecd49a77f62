''' <summary>
''' Lets a property grid show five BayPurlin.SystemTypes members as readable labels and offer them
''' in a drop-down list. GetStandardValues supplies the enum values, and ConvertTo turns each one
''' into its label for display. ConvertFrom maps a chosen or typed label back to its member. Because
''' the list is not exclusive, typed text is also sent through ConvertFrom. Text that matches none
''' of the five labels reaches the base converter.
''' </summary>
Public Class SystemTypeConverter : Inherits System.ComponentModel.TypeConverter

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

      ' The Object value is compared with each label as text, so only the exact label strings
      ' below are recognized.
      Select Case value

        Case "Double Span Sleeved" : Return BayPurlin.SystemTypes.DoubleSpanSleeved
        Case "Heavy End Bay Double Span Lengths" : Return BayPurlin.SystemTypes.HeavyEndBayDoubleSpanLengths
        Case "Heavy End Bay Single Span Lengths" : Return BayPurlin.SystemTypes.HeavyEndBaySingleSpanLengths
        Case "Single Span Lengths" : Return BayPurlin.SystemTypes.SingleSpanLengths
        Case "Single Span Sleeved" : Return BayPurlin.SystemTypes.SingleSpanSleeved
        ' Unknown text is passed to MyBase.ConvertFrom, which rejects it as not convertible.
        Case Else : Return MyBase.ConvertFrom(context, culture, value)

      End Select

    End If

    ' Reached only for input that is not a string.
    Return MyBase.ConvertFrom(context, culture, value)

  End Function

  Public Overloads Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object

    If destinationType Is GetType(String) Then

      ' The boxed value is compared late-bound with each listed member. A member not listed here,
      ' or a value of an unrelated type, matches no case and is formatted by the base converter
      ' below.
      Select Case value

        Case BayPurlin.SystemTypes.DoubleSpanSleeved : Return "Double Span Sleeved"
        Case BayPurlin.SystemTypes.HeavyEndBayDoubleSpanLengths : Return "Heavy End Bay Double Span Lengths"
        Case BayPurlin.SystemTypes.HeavyEndBaySingleSpanLengths : Return "Heavy End Bay Single Span Lengths"
        Case BayPurlin.SystemTypes.SingleSpanLengths : Return "Single Span Lengths"
        Case BayPurlin.SystemTypes.SingleSpanSleeved : Return "Single Span Sleeved"

      End Select

    End If

    Return MyBase.ConvertTo(context, culture, value, destinationType)

  End Function

  Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean

    Return True

  End Function

  ''' <summary>
  ''' False lets the user type text as well as pick from the list, and that text still has to pass
  ''' through ConvertFrom.
  ''' </summary>
  Public Overloads Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean

    Return False

  End Function

  Public Overloads Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection

    ' Entries are enum values; the grid shows each through ConvertTo, and choosing one maps its
    ' label back through ConvertFrom.
    Dim list As BayPurlin.SystemTypes() = {BayPurlin.SystemTypes.DoubleSpanSleeved, BayPurlin.SystemTypes.HeavyEndBayDoubleSpanLengths, BayPurlin.SystemTypes.HeavyEndBaySingleSpanLengths, BayPurlin.SystemTypes.SingleSpanLengths, BayPurlin.SystemTypes.SingleSpanSleeved}

    Return New System.ComponentModel.TypeConverter.StandardValuesCollection(list)

  End Function

#End Region

#End Region

End Class
