' Holds a project's load combinations as a bindable list and can fill it with a default set.
' Parent must be the Project, since each factor reaches the project's load factors through this
' list. Add and AddNew set each combination's Parent to this list so its Index and number work.
' Resize, also reached through the NumberOfLoadCombinations setter, grows or shrinks the list from
' the end, SetDefaults appends five preset combinations, and every change raises ListChanged for
' bound grids.
Imports System.ComponentModel

Public Class LoadCombinations
    Inherits CollectionBase
    Implements IBindingList, ITypedList
    Public Event ListChanged As ListChangedEventHandler Implements IBindingList.ListChanged

    ''' <summary>
    ''' The owning project; LoadCombinationFactor converts it to Project when looking up load factor
    ''' values.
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

    ''' <summary>
    ''' Lets a bound count field resize the list: setting 3 on a list of 5 drops the last two,
    ''' setting 7 on it appends two empty combinations.
    ''' </summary>
    Public Property NumberOfLoadCombinations() As Integer
        Get
            Return Count
        End Get
        Set(ByVal Value As Integer)
            Resize(Value)
        End Set
    End Property

    Public Default ReadOnly Property Item(ByVal index As Integer) As LoadCombination

        Get

            Return CType(List.Item(index), LoadCombination)

        End Get

    End Property
    Public Sub New()

    End Sub
    Public Sub New(ByVal parent As Object)
        MyClass.New()
        _parent = parent
    End Sub
    ''' <summary>
    ''' Parent is set before insertion so Index works for the new item at once; returns its
    ''' position, e.g. 0 for the first.
    ''' </summary>
    Public Function Add(ByVal value As LoadCombination) As Integer

        value.Parent = Me
        Return List.Add(value)

    End Function

    Public Sub Remove(ByVal value As LoadCombination)

        List.Remove(value)

    End Sub

    ''' <summary>
    ''' Backs LoadCombination.Index; gives -1 for a combination not in this list.
    ''' </summary>
    Public Function IndexOf(ByVal value As LoadCombination) As Integer

        Return List.IndexOf(value)

    End Function
    Public Sub Resize(ByVal newCount As Integer)

        ' Equal counts leave the list untouched and raise no events.
        If newCount <> Count Then

            Dim i As Integer

            Dim lc As LoadCombination

            If newCount < Count Then

                ' Emptying goes through Clear so OnClear detaches every combination and bound
                ' views get one Reset instead of a delete per item.
                If newCount = 0 Then

                    Clear()

                Else

                    ' Removes from the end so the positions still to be removed do not shift: with
                    ' Count 5 and newCount 3, i runs 5 then 4, removing positions 4 and 3, each
                    ' raising ItemDeleted. A negative newCount removes every item and then fails
                    ' on RemoveAt(-1).
                    For i = Count To newCount + 1 Step -1

                        RemoveAt(i - 1)

                    Next

                End If

            Else

                ' With Count 2 and newCount 4, i runs 3 and 4, appending two combinations that
                ' start selected, downward and with no factors.
                For i = Count + 1 To newCount

                    lc = New LoadCombination()
                    Add(lc)


                Next

            End If

        End If

    End Sub
    ''' <summary>
    ''' Handler for a combination's RemoveMe, wired in OnInsertComplete.
    ''' </summary>
    Private Sub RemoveChild(ByVal child As LoadCombination)
        List.Remove(child)
    End Sub
    Protected Overrides Sub OnClear()
        ' Detaches each combination before the items go, after which its Index no longer resolves.
        For Each lc As LoadCombination In List
            lc.Parent = Nothing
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
        ' Every insertion path, including Resize and SetDefaults through Add, arrives here.
        AddHandler DirectCast(value, LoadCombination).RemoveMe, AddressOf RemoveChild
        RaiseEvent ListChanged(Me, New System.ComponentModel.ListChangedEventArgs(ListChangedType.ItemAdded, index))
    End Sub
#Region "IBindingList"
    Public Sub AddIndex(ByVal [property] As System.ComponentModel.PropertyDescriptor) Implements System.ComponentModel.IBindingList.AddIndex

    End Sub

    Public Function AddNew() As Object Implements System.ComponentModel.IBindingList.AddNew
        ' Passing Me sets the parent; unlike a factor, a combination added here is not marked new
        ' and has no edit rollback.
        Dim lc As New LoadCombination(Me)
        ' Notice that "Me" (the collection) is passed 
        ' in to the LoadCombination constructor. 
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
    ''' The sort, search and index members above do nothing, in line with these flags.
    ''' </summary>
    Public ReadOnly Property SupportsSorting() As Boolean Implements System.ComponentModel.IBindingList.SupportsSorting
        Get
            Return False
        End Get
    End Property
#End Region
#Region "ITypedList"
    ''' <summary>
    ''' listAccessors is ignored, so any binding path gets the combination's columns.
    ''' </summary>
    Public Function GetItemProperties(ByVal listAccessors() As System.ComponentModel.PropertyDescriptor) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ITypedList.GetItemProperties
        ' Specify that only properties from the source schema object 
        ' are returned, not public properties in this class. 
        Return TypeDescriptor.GetProperties(GetType(LoadCombination))
    End Function

    Public Function GetListName(ByVal listAccessors() As System.ComponentModel.PropertyDescriptor) As String Implements System.ComponentModel.ITypedList.GetListName
        Return "LoadCombinations"
    End Function
#End Region
#Region "SetDefaults 1.5.1.9"
    ''' <summary>
    ''' Appends, without clearing, five combinations in order: three downward download conditions,
    ''' one uplift and one snow condition; on an empty list they are numbered 1 to 5, on a list of 2
    ''' they become 3 to 7. Each factor is matched by exact name against the project's load factors
    ''' when evaluated, and a name with no match contributes 0.
    ''' </summary>
    Public Sub SetDefaults()
        'Sections 1.7.3.2 -> 1.7.3.4
        Dim tmpLoadCombination As LoadCombination
        'Download Condition 1 LC

        tmpLoadCombination = New LoadCombination
        Me.Add(tmpLoadCombination)
        ' Built without a parent, so the factor is not marked new and a cancelled grid edit will
        ' not remove it.
        Dim tmpLoadCombinationFactor As LoadCombinationFactor = New LoadCombinationFactor
        ' The factor must be in a list before the With block: AssociatedCapacity is stored on the
        ' combination reached through that list, and its setter does nothing while Parent is
        ' unset.
        tmpLoadCombination.LoadCombinationFactors.Add(tmpLoadCombinationFactor)
        With tmpLoadCombinationFactor
            .Operator = LoadCombinationFactor.Operators.Addition
            .LoadFactorReference = "Download Condition 1 Dead"
            ' Every factor writes this same setting onto the shared combination, so the last
            ' assignment decides; in this combination all are Downward.
            .AssociatedCapacity = LoadCombination.AssociatedCapacities.Downward
        End With

        tmpLoadCombinationFactor = New LoadCombinationFactor
        tmpLoadCombination.LoadCombinationFactors.Add(tmpLoadCombinationFactor)
        With tmpLoadCombinationFactor
            .Operator = LoadCombinationFactor.Operators.Addition
            .LoadFactorReference = "Download Condition 1 Super"
            .AssociatedCapacity = LoadCombination.AssociatedCapacities.Downward
        End With
        tmpLoadCombinationFactor = New LoadCombinationFactor
        tmpLoadCombination.LoadCombinationFactors.Add(tmpLoadCombinationFactor)
        With tmpLoadCombinationFactor
            .Operator = LoadCombinationFactor.Operators.Addition
            .LoadFactorReference = "Download Condition 1 Services"
            .AssociatedCapacity = LoadCombination.AssociatedCapacities.Downward
        End With

        'Download Condition 2 LC

        tmpLoadCombination = New LoadCombination
        Me.Add(tmpLoadCombination)
        tmpLoadCombinationFactor = New LoadCombinationFactor
        tmpLoadCombination.LoadCombinationFactors.Add(tmpLoadCombinationFactor)
        With tmpLoadCombinationFactor
            .Operator = LoadCombinationFactor.Operators.Addition
            .LoadFactorReference = "Download Condition 2 Dead"
            .AssociatedCapacity = LoadCombination.AssociatedCapacities.Downward
        End With

        tmpLoadCombinationFactor = New LoadCombinationFactor
        tmpLoadCombination.LoadCombinationFactors.Add(tmpLoadCombinationFactor)
        With tmpLoadCombinationFactor
            .Operator = LoadCombinationFactor.Operators.Addition
            .LoadFactorReference = "Download Condition 2 Super"
            .AssociatedCapacity = LoadCombination.AssociatedCapacities.Downward
        End With

        tmpLoadCombinationFactor = New LoadCombinationFactor
        tmpLoadCombination.LoadCombinationFactors.Add(tmpLoadCombinationFactor)
        With tmpLoadCombinationFactor
            .Operator = LoadCombinationFactor.Operators.Addition
            .LoadFactorReference = "Download Condition 2 Service"
            .AssociatedCapacity = LoadCombination.AssociatedCapacities.Downward
        End With

        tmpLoadCombinationFactor = New LoadCombinationFactor
        tmpLoadCombination.LoadCombinationFactors.Add(tmpLoadCombinationFactor)
        With tmpLoadCombinationFactor
            .Operator = LoadCombinationFactor.Operators.Addition
            .LoadFactorReference = "Download Condition 2 WindPressure"
            .AssociatedCapacity = LoadCombination.AssociatedCapacities.Downward
        End With
        'Download Condition 3 LC

        tmpLoadCombination = New LoadCombination
        Me.Add(tmpLoadCombination)
        tmpLoadCombinationFactor = New LoadCombinationFactor
        tmpLoadCombination.LoadCombinationFactors.Add(tmpLoadCombinationFactor)
        With tmpLoadCombinationFactor
            .Operator = LoadCombinationFactor.Operators.Addition
            .LoadFactorReference = "Download Condition 3 Dead"
            .AssociatedCapacity = LoadCombination.AssociatedCapacities.Downward
        End With

        tmpLoadCombinationFactor = New LoadCombinationFactor
        tmpLoadCombination.LoadCombinationFactors.Add(tmpLoadCombinationFactor)
        With tmpLoadCombinationFactor
            .Operator = LoadCombinationFactor.Operators.Addition
            .LoadFactorReference = "Download Condition 3 Service"
            .AssociatedCapacity = LoadCombination.AssociatedCapacities.Downward
        End With

        tmpLoadCombinationFactor = New LoadCombinationFactor
        tmpLoadCombination.LoadCombinationFactors.Add(tmpLoadCombinationFactor)
        With tmpLoadCombinationFactor
            .Operator = LoadCombinationFactor.Operators.Addition
            .LoadFactorReference = "Download Condition 3 WindPressure"
            .AssociatedCapacity = LoadCombination.AssociatedCapacities.Downward
        End With

        'Uplift Load Condition

        tmpLoadCombination = New LoadCombination
        ' This combination is checked against upward capacity; both of its factors set Upward on
        ' it.
        Me.Add(tmpLoadCombination)
        tmpLoadCombinationFactor = New LoadCombinationFactor
        tmpLoadCombination.LoadCombinationFactors.Add(tmpLoadCombinationFactor)

        With tmpLoadCombinationFactor
            .Operator = LoadCombinationFactor.Operators.Addition
            .LoadFactorReference = "Uplift Load Condition WindUplift"
            .AssociatedCapacity = LoadCombination.AssociatedCapacities.Upward
        End With

        tmpLoadCombinationFactor = New LoadCombinationFactor
        tmpLoadCombination.LoadCombinationFactors.Add(tmpLoadCombinationFactor)

        With tmpLoadCombinationFactor
            ' Subtraction makes this combination wind uplift minus dead load, the only subtracted
            ' term among the defaults.
            .Operator = LoadCombinationFactor.Operators.Subtraction
            .LoadFactorReference = "Uplift Load Condition Dead"
            .AssociatedCapacity = LoadCombination.AssociatedCapacities.Upward
        End With

        'Snow Load Condition LC

        tmpLoadCombination = New LoadCombination
        ' Reuses the condition 1 dead and services names, so these terms read the same project
        ' values as the first combination, with drifted snow added.
        Me.Add(tmpLoadCombination)
        tmpLoadCombinationFactor = New LoadCombinationFactor
        tmpLoadCombination.LoadCombinationFactors.Add(tmpLoadCombinationFactor)

        With tmpLoadCombinationFactor
            .Operator = LoadCombinationFactor.Operators.Addition
            .LoadFactorReference = "Download Condition 1 Dead"
            .AssociatedCapacity = LoadCombination.AssociatedCapacities.Downward
        End With

        tmpLoadCombinationFactor = New LoadCombinationFactor
        tmpLoadCombination.LoadCombinationFactors.Add(tmpLoadCombinationFactor)
        With tmpLoadCombinationFactor
            .Operator = LoadCombinationFactor.Operators.Addition
            .LoadFactorReference = "Download Condition 1 Services"
            .AssociatedCapacity = LoadCombination.AssociatedCapacities.Downward
        End With

        tmpLoadCombinationFactor = New LoadCombinationFactor
        tmpLoadCombination.LoadCombinationFactors.Add(tmpLoadCombinationFactor)
        With tmpLoadCombinationFactor
            .Operator = LoadCombinationFactor.Operators.Addition
            .LoadFactorReference = "Snow Load Condition Drifted Snow"
            .AssociatedCapacity = LoadCombination.AssociatedCapacities.Downward
        End With
    End Sub
#End Region


End Class
