' Type converter base that makes an object expandable and lists its properties, as the object
' itself describes them, in an order set by a derived class.
Imports System.ComponentModel

Public MustInherit Class BaseSorter
    Inherits ExpandableObjectConverter
    ''' <remarks>This must be populated with the declare order when called via inheritance</remarks>
    Protected SortOrder() As String

    Public Sub New()
    End Sub

    Public Overrides Function GetPropertiesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetProperties(ByVal context As System.ComponentModel.ITypeDescriptorContext, _
            ByVal value As Object, _
            ByVal attributes() As System.Attribute) _
            As System.ComponentModel.PropertyDescriptorCollection
        Dim pdc As PropertyDescriptorCollection = TypeDescriptor.GetProperties(value, attributes)
        ' Listed names come first in that order and the rest follow alphabetically; entries must
        ' be property names, not display names.
        Return pdc.Sort(SortOrder)
    End Function
End Class
