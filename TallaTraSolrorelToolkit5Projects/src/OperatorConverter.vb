' Shows LoadCombinationFactor.Operators as the symbols + and - and reads them back, for property
' grids and grid columns that honour the TypeConverter attribute on that enum. Any other input is
' passed to EnumConverter, so enum names still convert in both directions.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Globalization


Public Class OperatorConverter
    Inherits EnumConverter

    ''' <summary>
    ''' Receives the enum type from the TypeConverter attribute and passes it on to EnumConverter.
    ''' </summary>
    Public Sub New(ByVal type As Type)
        MyBase.New(type)
    End Sub
    Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
        If sourceType Is GetType(String) Then
            Return True
        End If

        Return MyBase.CanConvertFrom(context, sourceType)
    End Function

    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
        ' "+" and "-" map straight to the enum; other text such as "Subtraction" is parsed by
        ' EnumConverter, which fails on text that is no enum name.
        If TypeOf value Is String Then
            Select Case value
                Case "+" : Return LoadCombinationFactor.Operators.Addition
                Case "-" : Return LoadCombinationFactor.Operators.Subtraction
                Case Else : Return MyBase.ConvertFrom(context, culture, value)
            End Select
        Else
            Return MyBase.ConvertFrom(context, culture, value)
        End If
    End Function

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
        If destinationType Is GetType(String) Then
            If TypeOf value Is LoadCombinationFactor.Operators Then
                ' A value outside the two members falls through to EnumConverter, while text
                ' passes back unchanged.
                Select Case CType(value, LoadCombinationFactor.Operators)
                    Case LoadCombinationFactor.Operators.Addition : Return "+"
                    Case LoadCombinationFactor.Operators.Subtraction : Return "-"
                End Select
            ElseIf TypeOf value Is String Then
                Return CType(value, String)
            End If
        End If

        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function
    Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As TypeConverter.StandardValuesCollection
        ' Offers the symbols rather than enum values as the drop-down list; a picked entry comes
        ' back through ConvertFrom.
        Dim items As String() = New String() {"+", "-"}

        Return New TypeConverter.StandardValuesCollection(items)

    End Function
    Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function


    Public Property Values() As System.ComponentModel.TypeConverter.StandardValuesCollection
        Get

        End Get
        Set(ByVal Value As System.ComponentModel.TypeConverter.StandardValuesCollection)

        End Set
    End Property
End Class
