''' <summary>
''' Holds two property-grid converters. The first sums up a BayPurlin.SectionConditions flag set as
''' one result label. The second shows a span count as "N Bay" or "N Bays" and parses it back. The
''' section converter reports only the first group that is set, checking capacity failures first,
''' then deflection, then the not-practical-span flag, and otherwise calls the result passed.
''' Parsing a label gives every flag that label stands for, so a round trip can set more flags than
''' the original value held.
''' </summary>
Public Class SectionConditionsTypeConverter : Inherits System.ComponentModel.TypeConverter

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

      Select Case value

        ' Combined labels return the bitwise Or of their flags, matching the groups that ConvertTo
        ' tests. For example, "Upward deflection exceeded" sets both the wind pressure and wind
        ' suction flags, even if only one of them was set when the label was produced.
        Case "Both capacities exceeded" : Return BayPurlin.SectionConditions.DownwardCapacityFailure Or BayPurlin.SectionConditions.UpwardCapacityFailure
        Case "Downward capacity exceeded" : Return BayPurlin.SectionConditions.DownwardCapacityFailure
        Case "Upward capacity exceeded" : Return BayPurlin.SectionConditions.UpwardCapacityFailure
        Case "All deflection exceeded" : Return BayPurlin.SectionConditions.DownwardDeflectionExceeded Or BayPurlin.SectionConditions.UpwardWindPressureDeflectionExceeded Or BayPurlin.SectionConditions.UpwardWindSuctionDeflectionExceeded
        Case "Downward deflection exceeded" : Return BayPurlin.SectionConditions.DownwardDeflectionExceeded
        Case "Upward deflection exceeded" : Return BayPurlin.SectionConditions.UpwardWindPressureDeflectionExceeded Or BayPurlin.SectionConditions.UpwardWindSuctionDeflectionExceeded
        Case "Not practical span" : Return BayPurlin.SectionConditions.NotPracticalSpan
        Case "Passed everything" : Return BayPurlin.SectionConditions.Passed

      End Select

    End If

    Return MyBase.ConvertFrom(context, culture, value)

  End Function

  Public Overloads Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object

    If destinationType Is GetType(String) Then

      ' Each flag below is tested by masking: a nonzero And result means that flag is set.
      Dim ruleSet As BayPurlin.SectionConditions = DirectCast(value, BayPurlin.SectionConditions)
      Dim downwardCapacityFailure As Boolean = Not (ruleSet And BayPurlin.SectionConditions.DownwardCapacityFailure) = 0
      Dim upwardCapacityFailure As Boolean = Not (ruleSet And BayPurlin.SectionConditions.UpwardCapacityFailure) = 0

      ' Capacity is checked before deflection. So a value holding both DownwardCapacityFailure and
      ' DownwardDeflectionExceeded shows "Downward capacity exceeded", and the deflection is not
      ' reported.
      If downwardCapacityFailure And upwardCapacityFailure Then

        Return "Both capacities exceeded"

      ElseIf downwardCapacityFailure Then

        Return "Downward capacity exceeded"

      ElseIf upwardCapacityFailure Then

        Return "Upward capacity exceeded"

      End If

      Dim downwardDeflectionExceeded As Boolean = Not (ruleSet And BayPurlin.SectionConditions.DownwardDeflectionExceeded) = 0
      Dim upwardWindPressureDeflectionExceeded As Boolean = Not (ruleSet And BayPurlin.SectionConditions.UpwardWindPressureDeflectionExceeded) = 0
      Dim upwardWindSuctionDeflectionExceeded As Boolean = Not (ruleSet And BayPurlin.SectionConditions.UpwardWindSuctionDeflectionExceeded) = 0

      ' Either upward flag counts for the upward side, so downward deflection plus wind suction
      ' alone still gives "All deflection exceeded".
      If downwardDeflectionExceeded And (upwardWindPressureDeflectionExceeded Or upwardWindSuctionDeflectionExceeded) Then

        Return "All deflection exceeded"

      ElseIf downwardDeflectionExceeded Then

        Return "Downward deflection exceeded"

      ElseIf upwardWindPressureDeflectionExceeded Or upwardWindSuctionDeflectionExceeded Then

        Return "Upward deflection exceeded"

      ElseIf Not (ruleSet And BayPurlin.SectionConditions.NotPracticalSpan) = 0 Then

        Return "Not practical span"

      End If

      ' Reached when none of the six tested flags is set.
      Return "Passed everything"

    End If

    Return MyBase.ConvertTo(context, culture, value, destinationType)

  End Function

#End Region

#End Region

End Class

''' <summary>
''' Formats a bay count as "1 Bay" or "N Bays", and parses such text back to the integer that comes
''' before the word.
''' </summary>
Public Class NumberOfBaySpansConverter : Inherits System.ComponentModel.TypeConverter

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

      ' The search starts at index 1, so text beginning with "Bay" gives -1 and falls to the base
      ' converter, and an empty string throws because the start index is past its end. For "3
      ' Bays", n is 2 and the leading "3 " is trimmed and converted to 3.
      Dim n As Integer = CType(value, String).IndexOf("Bay", 1)

      ' CInt throws if the text before "Bay" is not a number, for example "Two Bays".
      If n > -1 Then Return CInt(Trim(CType(value, String).Substring(0, n)))

    End If

    Return MyBase.ConvertFrom(context, culture, value)

  End Function

  Public Overloads Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object

    If destinationType Is GetType(String) Then

      ' Only exactly 1 takes the singular label. Zero and negative counts also get the plural, for
      ' example "0 Bays".
      If CInt(value) = 1 Then

        Return String.Format("{0} Bay", value)

      End If

      Return String.Format("{0} Bays", value)

    End If

    Return MyBase.ConvertTo(context, culture, value, destinationType)

  End Function

#End Region

#End Region

End Class
