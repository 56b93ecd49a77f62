' Property-grid converter base that fixes the order in which an expandable object's properties are
' listed; subclasses fill SortOrder in their constructors.
Imports System.ComponentModel

Friend MustInherit Class BaseSorter
    Inherits ExpandableObjectConverter

    Protected SortOrder() As String

    Public Sub New()
    End Sub

    Public Overrides Function GetPropertiesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, ByVal value As Object, ByVal attributes As System.Attribute()) As System.ComponentModel.PropertyDescriptorCollection
        Dim baseProps As PropertyDescriptorCollection = TypeDescriptor.GetProperties(value, attributes)
        ' Listed names come first in array order; any property not listed follows, sorted by name.
        Return baseProps.Sort(SortOrder)
    End Function

End Class 'BaseSorter 
