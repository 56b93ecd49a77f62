' Keeps the factors of one load combination as a list a data grid can bind to. Every insertion
' goes through List.Add, so OnInsertComplete can subscribe to the factor's RemoveMe and raise
' ItemAdded; removals, replacements and clears raise matching ListChanged events. Parent is the
' owning LoadCombination and each factor's Parent is this list, forming the chain factors walk to
' reach their combination and project. Sorting, searching and indexing are not supported.
Imports System.ComponentModel

Public Class LoadCombinationFactors
    Inherits CollectionBase
    Implements IBindingList, ITypedList

    Public Event ListChanged As ListChangedEventHandler Implements IBindingList.ListChanged

    ''' <summary>
    ''' The LoadCombination that owns this list, set when the combination creates it.
    ''' </summary>
    Private _parent As Object = Nothing

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Parent() As Object
        Get
            Return _parent
        End Get
        Set(ByVal value As Object)
            _parent = value
        End Set
    End Property

    Public Sub New()

    End Sub
    Public Sub New(ByVal parent As Object)
        MyClass.New()
        _parent = parent
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As LoadCombinationFactor

        Get

            Return CType(List.Item(index), LoadCombinationFactor)

        End Get

    End Property

    ''' <summary>
    ''' The parent is set before insertion so the new factor can resolve its capacity and load
    ''' factor at once; returns the new position, e.g. 2 for the third factor. Factors added here
    ''' are not marked new, so cancelling an edit never removes them.
    ''' </summary>
    Public Function Add(ByVal value As LoadCombinationFactor) As Integer

        value.Parent = Me
        Return List.Add(value)

    End Function

    Public Sub Remove(ByVal value As LoadCombinationFactor)
        List.Remove(value)
    End Sub

    ''' <summary>
    ''' Handler for a factor's RemoveMe, wired in OnInsertComplete; the removal raises ItemDeleted
    ''' through OnRemoveComplete.
    ''' </summary>
    Private Sub RemoveChild(ByVal child As LoadCombinationFactor)
        List.Remove(child)
    End Sub

    Protected Overrides Sub OnClear()
        ' Runs before the items are dropped; afterwards a cleared factor can no longer reach a
        ' combination, so its AssociatedCapacity getter fails.
        For Each factor As LoadCombinationFactor In List
            factor.Parent = Nothing
        Next
    End Sub

    ' Raise a ListChanged event to indicate a complete change and to force the 
    ' collection to refresh itself in a bound DataGrid. 
    Protected Overrides Sub OnClearComplete()
        RaiseEvent ListChanged(Me, New System.ComponentModel.ListChangedEventArgs(ListChangedType.Reset, 0))
    End Sub

    ' Handles coordination after completion of a Remove() operation. 
    Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)
        ' Raise a ListChanged event to force the collection to refresh itself 
        ' in a bound DataGrid.
        RaiseEvent ListChanged(Me, New System.ComponentModel.ListChangedEventArgs(ListChangedType.ItemDeleted, index))
    End Sub

    ' Handle coordination after a value in the list has been changed.
    Protected Overrides Sub OnSetComplete(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        RaiseEvent ListChanged(Me, New System.ComponentModel.ListChangedEventArgs(ListChangedType.ItemChanged, index))
    End Sub

    ' Handle the completion of a new record and send a ListChanged event. 
    Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)
        ' Reached by both Add and AddNew, so every factor in the list, however it was inserted,
        ' can remove itself through RemoveMe.
        AddHandler DirectCast(value, LoadCombinationFactor).RemoveMe, AddressOf RemoveChild
        RaiseEvent ListChanged(Me, New System.ComponentModel.ListChangedEventArgs(ListChangedType.ItemAdded, index))
    End Sub
#Region "IBindingList"
    Public Sub AddIndex(ByVal [property] As System.ComponentModel.PropertyDescriptor) Implements System.ComponentModel.IBindingList.AddIndex

    End Sub

    Public Function AddNew() As Object Implements System.ComponentModel.IBindingList.AddNew
        ' Passing Me sets the parent and marks the factor new; the grid then calls BeginEdit and
        ' either EndEdit to keep the row or CancelEdit, which drops it through RemoveMe and
        ' RemoveChild.
        Dim lc As New LoadCombinationFactor(Me)
        ' Notice that "Me" (the collection) is passed 
        ' in to the LoadCombinationFactor constructor. 
        List.Add(lc)
        Return lc
    End Function

    Public ReadOnly Property AllowEdit() As Boolean Implements System.ComponentModel.IBindingList.AllowEdit
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property AllowNew() As Boolean Implements System.ComponentModel.IBindingList.AllowNew
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property AllowRemove() As Boolean Implements System.ComponentModel.IBindingList.AllowRemove
        Get
            Return True
        End Get
    End Property

    Public Sub ApplySort(ByVal [property] As System.ComponentModel.PropertyDescriptor, ByVal direction As System.ComponentModel.ListSortDirection) Implements System.ComponentModel.IBindingList.ApplySort

    End Sub

    Public Function Find(ByVal [property] As System.ComponentModel.PropertyDescriptor, ByVal key As Object) As Integer Implements System.ComponentModel.IBindingList.Find

    End Function

    Public ReadOnly Property IsSorted() As Boolean Implements System.ComponentModel.IBindingList.IsSorted
        Get
            Return False
        End Get
    End Property

    Public Sub RemoveIndex(ByVal [property] As System.ComponentModel.PropertyDescriptor) Implements System.ComponentModel.IBindingList.RemoveIndex

    End Sub

    Public Sub RemoveSort() Implements System.ComponentModel.IBindingList.RemoveSort

    End Sub

    Public ReadOnly Property SortDirection() As System.ComponentModel.ListSortDirection Implements System.ComponentModel.IBindingList.SortDirection
        Get

        End Get
    End Property

    Public ReadOnly Property SortProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.IBindingList.SortProperty
        Get

        End Get
    End Property
    Public ReadOnly Property SupportsChangeNotification() As Boolean Implements System.ComponentModel.IBindingList.SupportsChangeNotification
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsSearching() As Boolean Implements System.ComponentModel.IBindingList.SupportsSearching
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The sort members above do nothing and IsSorted stays False, in line with this flag.
    ''' </summary>
    Public ReadOnly Property SupportsSorting() As Boolean Implements System.ComponentModel.IBindingList.SupportsSorting
        Get
            Return False
        End Get
    End Property
#End Region
#Region "ITypedList"
    ''' <summary>
    ''' listAccessors is ignored, so any binding path gets the same factor columns, with Operator
    ''' shown through OperatorConverter.
    ''' </summary>
    Public Function GetItemProperties(ByVal listAccessors() As System.ComponentModel.PropertyDescriptor) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ITypedList.GetItemProperties
        ' Specify that only properties from the source schema object 
        ' are returned, not public properties in this class. 
        Return TypeDescriptor.GetProperties(GetType(LoadCombinationFactor))
    End Function

    Public Function GetListName(ByVal listAccessors() As System.ComponentModel.PropertyDescriptor) As String Implements System.ComponentModel.ITypedList.GetListName
        ' Fixed name reported to binding tools.
        Return "LoadCombinationFactors"
    End Function
#End Region
End Class
