''' <summary>
''' A view of a collection that enumerates its items ordered by one property. The order is taken
''' from the collection when enumerated, and equal values keep the collection's own order.
''' </summary>
Public Class SortedCollectionBase
  Implements IEnumerable

  Private ReadOnly _source As IEnumerable
  Private _propertyName As String
  Private _direction As System.ComponentModel.ListSortDirection

  Public Sub New(ByVal source As IEnumerable)
    _source = source
  End Sub

  Public Sub ApplySort(ByVal propertyName As String, ByVal direction As System.ComponentModel.ListSortDirection)
    _propertyName = propertyName
    _direction = direction
  End Sub

  Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
    Dim items As New System.Collections.Generic.List(Of Object)
    For Each item As Object In _source
      items.Add(item)
    Next
    If _propertyName Is Nothing Then Return items.GetEnumerator()
    Dim key As Func(Of Object, Object) = Function(item) System.ComponentModel.TypeDescriptor.GetProperties(item)(_propertyName).GetValue(item)
    If _direction = System.ComponentModel.ListSortDirection.Ascending Then
      Return System.Linq.Enumerable.OrderBy(items, key).GetEnumerator()
    End If
    Return System.Linq.Enumerable.OrderByDescending(items, key).GetEnumerator()
  End Function

End Class
