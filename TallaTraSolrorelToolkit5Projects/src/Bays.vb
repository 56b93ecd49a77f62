' Holds the ordered bays of a building along one direction and exposes them to data binding,
' numbering each bay from its position when it is added. Bays are added, removed or resized
' through the protected CollectionBase list, so every change passes through the On...Complete
' hooks at the bottom, which raise ListChanged for bound controls. The two purlin-run builders
' start from the purlin collection of one bay. They create a start purlin there and then walk
' forward through later bays of this same collection, adding one linked purlin per single or
' double span. Each purlin after the first records the start purlin's ID, bay index and start span
' type, so the run can be traced back to its first bay.
Imports TallaTra.Solrorel.Sections
Public Class Bays
    Inherits System.Collections.CollectionBase
    Implements System.ComponentModel.IBindingList, System.ComponentModel.ITypedList

    Public Event ListChanged As System.ComponentModel.ListChangedEventHandler Implements System.ComponentModel.IBindingList.ListChanged

    ''' <summary>
    ''' Owner of this collection, typed as Object; the IsAlong/IsAcross properties require it to be
    ''' a BuildingBays.
    ''' </summary>
    Private _parent As Object = Nothing
    ''' <summary>
    ''' Kept out of XML serialization, so the back-reference is never written out with the bays.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Parent() As Object
        Get
            Return Me._parent
        End Get
        Set(ByVal Value As Object)
            Me._parent = Value
        End Set
    End Property

    Sub New()

    End Sub

    Sub New(ByVal parent As Object)
        Me._parent = parent
    End Sub

    ''' <summary>
    ''' Casts the stored entry back to Bay; Add and AddNew insert only Bay objects, so the cast
    ''' holds for entries added through this class.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As Bay
        Get
            Return CType(List(index), Bay)
        End Get
    End Property

    ''' <summary>
    ''' Parent is set before insertion, so ListChanged listeners already see the owner on the new
    ''' bay; BayNumber is one-based from the list position, e.g. the third bay added gets index 2
    ''' and BayNumber 3.
    ''' </summary>
    Public Function Add(ByVal value As Bay) As Integer
        value.Parent = Me
        Dim index As Integer = list.Add(value)
        value.BayNumber = index + 1
        Return index
    End Function

    Public Sub Remove(ByVal obj As Bay)
        Me.List.Remove(obj)
    End Sub

    Public Function IndexOf(ByVal value As Bay) As Integer
        Return Me.List.IndexOf(value)
    End Function

    ''' <summary>
    ''' Grows or shrinks to exactly newCount bays, keeping the leading bays and their settings;
    ''' equal counts do nothing and raise no event.
    ''' </summary>
    Public Sub Resize(ByVal newCount As Integer)
        If newCount <> Count Then
            Dim n As Integer
            If newCount < Count Then
                ' Shrinking to zero goes through Clear, which raises a single Reset notification
                ' instead of one ItemDeleted per bay.
                If newCount = 0 Then
                    Me.Clear()
                Else
                    ' Removes from the end backwards, e.g. Count 5 and newCount 3 removes indexes
                    ' 4 then 3; a negative newCount reaches RemoveAt(-1), which CollectionBase
                    ' rejects with an exception.
                    For n = Count To newCount + 1 Step -1
                        Me.RemoveAt(n - 1)
                    Next
                End If
            Else
                Dim B As Bay
                ' New bays go through Add, so each gets this collection as Parent and a BayNumber
                ' one past the previous last bay.
                For n = Count + 1 To newCount
                    B = New Bay
                    Add(B)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Total of all bay sizes in millimetres; the function name serves as the accumulator, so an
    ''' empty collection returns 0.
    ''' </summary>
    Public Function SumOfBaySize_mm() As Single
        SumOfBaySize_mm = 0
        For Each currentBay As Bay In Me
            SumOfBaySize_mm += currentBay.BaySize_mm
        Next
    End Function


    ''' <summary>
    ''' True only when this instance is the parent's along-the-building collection, otherwise the
    ''' getter falls through and returns False; a parent that is Nothing makes the member access
    ''' throw.
    ''' </summary>
    Public ReadOnly Property IsAlongTheBuildingBays() As Boolean
        Get
            Dim parentBuildingBays As BuildingBays = CType(Me._parent, BuildingBays)
            If Me Is parentBuildingBays.AlongTheBuildingBays Then Return True
        End Get
    End Property

    ''' <summary>
    ''' Same test against the parent's across-the-building collection, with the same False
    ''' fallthrough and the same need for a BuildingBays parent.
    ''' </summary>
    Public ReadOnly Property IsAcrossTheBuildingBays() As Boolean
        Get
            Dim parentBuildingBays As BuildingBays = CType(Me._parent, BuildingBays)
            If Me Is parentBuildingBays.AcrossTheBuildingBays Then Return True
        End Get
    End Property


    ''' <summary>
    ''' Builds a purlin run from distance_mm. startBayPurlins must belong to a Bay in this
    ''' collection. Returns the start purlin, or Nothing when that purlin's distance is invalid, in
    ''' which case no later bay is touched.
    ''' </summary>
    Public Function AddPurlinRun(ByVal startBayPurlins As BayPurlins, ByVal systemType As BayPurlin.SystemTypes, ByVal numberOfBaySpans As Integer, ByVal startBaySpanType As BayPurlin.SpanTypes, ByVal bayPosition As BayPurlin.BayPositions, ByVal distanceFromType As BayPurlin.DistanceFromTypes, ByVal distance_mm As Double, ByVal restrictSectionSelection As Boolean, ByVal restrictToSectionDepth As Integer, ByVal deflectionLimit_Downward As Integer, ByVal deflectionLimit_Upward As Integer, ByVal rafterStays As Boolean) As BayPurlin
        Dim baySpan As Integer = 1
        Dim startBayPurlin As New BayPurlin
        With startBayPurlin
            .MemberID = startBayPurlins.NextUniquePurlinID
            .SystemType = systemType
            .NumberOfBaySpans = numberOfBaySpans
            .BaySpan = baySpan
            baySpan += 1
            .StartBaySpanType = startBaySpanType
            .StartBayIndex = CType(startBayPurlins.Parent, Bay).Index
            .SpanType = startBaySpanType
            .InitialSpanType = startBaySpanType
            .BayPosition = bayPosition
            .DistanceFromType = distanceFromType
            .RestrictSectionSelection = restrictSectionSelection
            .RestrictToSectionDepth = restrictToSectionDepth
            .DeflectionLimit_Downward = deflectionLimit_Downward
            .DeflectionLimit_Upward = deflectionLimit_Upward
            .RafterStay = rafterStays
            .DefaultSection()
        End With
        ' The purlin is added to its bay's collection before DistanceFrom_mm is set, so the
        ' distance is applied and validated while the purlin already sits in that collection;
        ' StartPurlinID can only be copied after Add has run.
        startBayPurlins.Add(startBayPurlin)
        startBayPurlin.StartPurlinID = startBayPurlin.MemberID
        With startBayPurlin
            .DistanceFrom_mm = distance_mm
            ' If SpanType no longer matches StartBaySpanType once the distance is applied,
            ' StartBaySpanType follows it; the startBaySpanType parameter used later in the loop
            ' is not updated.
            If .SpanType <> .StartBaySpanType Then .StartBaySpanType = .SpanType
        End With
        If Not startBayPurlin.DistanceFromValid Then
            startBayPurlins.Remove(startBayPurlin)
            Return Nothing
        End If


        Dim spanType As BayPurlin.SpanTypes
        Dim increment As Integer
        ' Double-span systems cover two bays per purlin, so the loop steps by 2; single-span
        ' systems step by 1.
        Select Case systemType
            Case BayPurlin.SystemTypes.DoubleSpanSleeved, BayPurlin.SystemTypes.HeavyEndBayDoubleSpanLengths
                spanType = BayPurlin.SpanTypes.DoubleSpan
                increment = 2
            Case BayPurlin.SystemTypes.SingleSpanLengths, BayPurlin.SystemTypes.SingleSpanSleeved, BayPurlin.SystemTypes.HeavyEndBaySingleSpanLengths
                spanType = BayPurlin.SpanTypes.SingleSpan
                increment = 1
        End Select

        Dim currentBay As Bay = CType(startBayPurlins.Parent, Bay)
        Dim firstBaySpansIndex As Integer
        ' A single-span start purlin covers only its own bay, so the next purlin begins one bay
        ' on; a double-span start covers two bays, so the next begins two bays on.
        If startBaySpanType = BayPurlin.SpanTypes.SingleSpan Then
            firstBaySpansIndex = currentBay.Index + 1
        Else
            firstBaySpansIndex = currentBay.Index + 2
        End If
        ' Index of the last bay the run covers, e.g. a start at index 2 with 4 spans ends at index
        ' 5; an index past the end of the collection makes Item throw.
        Dim lastBaySpansIndex As Integer = currentBay.Index + (numberOfBaySpans - 1)
        For baySpansIndex As Integer = firstBaySpansIndex To lastBaySpansIndex Step increment
            currentBay = Me.Item(baySpansIndex)
            Dim baySpansPurlin As New BayPurlin
            With baySpansPurlin
                .MemberID = currentBay.BayPurlins.NextUniquePurlinID
                .SystemType = systemType
                .NumberOfBaySpans = numberOfBaySpans
                .BaySpan = baySpan
                baySpan += 1
                .StartBaySpanType = startBaySpanType
                .StartBayIndex = startBayPurlin.BayIndex
                .StartPurlinID = startBayPurlin.MemberID
                ' On a double-span run, the last purlin is cut to single span when the remaining
                ' bay count is odd. Example: start index 2, single start, 4 spans gives purlins at
                ' 2 (single), 3 (double over 3-4) and 5 (single). Example: start index 0, double
                ' start, 5 spans gives 0, 2 and then 4 as single.
                If baySpansIndex = lastBaySpansIndex AndAlso increment = 2 Then
                    If (numberOfBaySpans Mod 2) <> 0 AndAlso startBaySpanType = BayPurlin.SpanTypes.DoubleSpan OrElse (numberOfBaySpans Mod 2) = 0 AndAlso startBaySpanType = BayPurlin.SpanTypes.SingleSpan Then
                        .SpanType = BayPurlin.SpanTypes.SingleSpan
                    Else
                        .SpanType = spanType
                    End If
                Else
                    .SpanType = spanType
                End If
                .InitialSpanType = .SpanType
                .BayPosition = bayPosition
                .DistanceFromType = distanceFromType
                .RestrictSectionSelection = restrictSectionSelection
                .RestrictToSectionDepth = restrictToSectionDepth
                .DeflectionLimit_Downward = deflectionLimit_Downward
                .DeflectionLimit_Upward = deflectionLimit_Upward
                .RafterStay = rafterStays
                .DefaultSection()
            End With
            currentBay.BayPurlins.Add(baySpansPurlin)
            With baySpansPurlin
                .DistanceFrom_mm = distance_mm
            End With
            ' An invalid later purlin is dropped and baySpan is stepped back, so the next purlin
            ' reuses that span number; the loop still continues and the start purlin is still
            ' returned.
            If Not baySpansPurlin.DistanceFromValid Then
                baySpan -= 1
                currentBay.BayPurlins.Remove(baySpansPurlin)
            End If
        Next
        Return startBayPurlin
    End Function

    ''' <summary>
    ''' Same run-building as AddPurlinRun, but each purlin is positioned from a y coordinate via
    ''' PositionFromY, whose result is stored as DistanceFromValid, and DefaultSection is not called
    ''' on any purlin.
    ''' </summary>
    Public Function AddPurlinRunFromY(ByVal startBayPurlins As BayPurlins, ByVal systemType As BayPurlin.SystemTypes, ByVal numberOfBaySpans As Integer, ByVal startBaySpanType As BayPurlin.SpanTypes, ByVal bayPosition As BayPurlin.BayPositions, ByVal distanceFromType As BayPurlin.DistanceFromTypes, ByVal y_mm As Double, ByVal restrictSectionSelection As Boolean, ByVal restrictToSectionDepth As Integer, ByVal deflectionLimit_Downward As Integer, ByVal deflectionLimit_Upward As Integer, ByVal rafterStays As Boolean) As BayPurlin
        Dim baySpan As Integer = 1
        Dim startBayPurlin As New BayPurlin
        With startBayPurlin
            .MemberID = startBayPurlins.NextUniquePurlinID
            .SystemType = systemType
            .NumberOfBaySpans = numberOfBaySpans
            .BaySpan = baySpan
            baySpan += 1
            .StartBaySpanType = startBaySpanType
            .StartBayIndex = CType(startBayPurlins.Parent, Bay).Index
            .SpanType = startBaySpanType
            .InitialSpanType = startBaySpanType
            .BayPosition = bayPosition
            .DistanceFromType = distanceFromType
            .RestrictSectionSelection = restrictSectionSelection
            .RestrictToSectionDepth = restrictToSectionDepth
            .DeflectionLimit_Downward = deflectionLimit_Downward
            .DeflectionLimit_Upward = deflectionLimit_Upward
            .RafterStay = rafterStays
        End With
        startBayPurlins.Add(startBayPurlin)
        startBayPurlin.StartPurlinID = startBayPurlin.MemberID
        With startBayPurlin
            ' The span-type sync happens before positioning here, whereas AddPurlinRun applies it
            ' after setting the distance.
            If .SpanType <> .StartBaySpanType Then .StartBaySpanType = .SpanType
            ' Positioning runs only after the purlin is in its bay's collection, matching the
            ' order in AddPurlinRun.
            .DistanceFromValid = .PositionFromY(y_mm)
        End With
        If Not startBayPurlin.DistanceFromValid Then
            startBayPurlins.Remove(startBayPurlin)
            Return Nothing
        End If


        Dim spanType As BayPurlin.SpanTypes
        Dim increment As Integer
        Select Case systemType
            Case BayPurlin.SystemTypes.DoubleSpanSleeved, BayPurlin.SystemTypes.HeavyEndBayDoubleSpanLengths
                spanType = BayPurlin.SpanTypes.DoubleSpan
                increment = 2
            Case BayPurlin.SystemTypes.SingleSpanLengths, BayPurlin.SystemTypes.SingleSpanSleeved, BayPurlin.SystemTypes.HeavyEndBaySingleSpanLengths
                spanType = BayPurlin.SpanTypes.SingleSpan
                increment = 1
        End Select

        Dim currentBay As Bay = CType(startBayPurlins.Parent, Bay)
        Dim firstBaySpansIndex As Integer
        If startBaySpanType = BayPurlin.SpanTypes.SingleSpan Then
            firstBaySpansIndex = currentBay.Index + 1
        Else
            firstBaySpansIndex = currentBay.Index + 2
        End If
        Dim lastBaySpansIndex As Integer = currentBay.Index + (numberOfBaySpans - 1)
        ' Bay indexes, the stepping rule and the final single-span cut follow AddPurlinRun
        ' exactly; the worked examples there apply here too.
        For baySpansIndex As Integer = firstBaySpansIndex To lastBaySpansIndex Step increment
            currentBay = Me.Item(baySpansIndex)
            Dim baySpansPurlin As New BayPurlin
            With baySpansPurlin
                .MemberID = currentBay.BayPurlins.NextUniquePurlinID
                .SystemType = systemType
                .NumberOfBaySpans = numberOfBaySpans
                .BaySpan = baySpan
                baySpan += 1
                .StartBaySpanType = startBaySpanType
                .StartBayIndex = startBayPurlin.BayIndex
                .StartPurlinID = startBayPurlin.MemberID
                If baySpansIndex = lastBaySpansIndex AndAlso increment = 2 Then
                    If (numberOfBaySpans Mod 2) <> 0 AndAlso startBaySpanType = BayPurlin.SpanTypes.DoubleSpan OrElse (numberOfBaySpans Mod 2) = 0 AndAlso startBaySpanType = BayPurlin.SpanTypes.SingleSpan Then
                        .SpanType = BayPurlin.SpanTypes.SingleSpan
                    Else
                        .SpanType = spanType
                    End If
                Else
                    .SpanType = spanType
                End If
                .InitialSpanType = .SpanType
                .BayPosition = bayPosition
                .DistanceFromType = distanceFromType
                .RestrictSectionSelection = restrictSectionSelection
                .RestrictToSectionDepth = restrictToSectionDepth
                .DeflectionLimit_Downward = deflectionLimit_Downward
                .DeflectionLimit_Upward = deflectionLimit_Upward
                .RafterStay = rafterStays
            End With
            currentBay.BayPurlins.Add(baySpansPurlin)
            With baySpansPurlin
                ' Each later purlin is positioned from the same y_mm as the start purlin; if that
                ' fails, the purlin is removed and its span number is reused.
                .DistanceFromValid = .PositionFromY(y_mm)
            End With
            If Not baySpansPurlin.DistanceFromValid Then
                baySpan -= 1
                currentBay.BayPurlins.Remove(baySpansPurlin)
            End If
        Next
        Return startBayPurlin
    End Function


#Region " IBindingList "

    ''' <summary>
    ''' Left empty, so binding code that requests an index gets no error and nothing changes.
    ''' </summary>
    Public Sub AddIndex(ByVal [property] As System.ComponentModel.PropertyDescriptor) Implements System.ComponentModel.IBindingList.AddIndex

    End Sub

    ''' <summary>
    ''' Builds the bay through the Bay(Me) constructor rather than setting Parent, then numbers it
    ''' from its position like Add; the insert goes through List, so ItemAdded is still raised.
    ''' </summary>
    Public Function AddNew() As Object Implements System.ComponentModel.IBindingList.AddNew
        Dim newBay As New Bay(Me)
        Dim index As Integer = list.Add(newBay)
        newBay.BayNumber = index + 1
        Return newBay
    End Function

    Private ReadOnly Property IBindingList_AllowEdit() As Boolean Implements System.ComponentModel.IBindingList.AllowEdit
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Reports False, so bound controls offer no new-row or delete UI, even though AddNew and
    ''' Remove still work when called from code.
    ''' </summary>
    Private ReadOnly Property IBindingList_AllowNew() As Boolean Implements System.ComponentModel.IBindingList.AllowNew
        Get
            Return False
        End Get
    End Property

    Private ReadOnly Property IBindingList_AllowRemove() As Boolean Implements System.ComponentModel.IBindingList.AllowRemove
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Sorting and searching throw, which matches SupportsSorting and SupportsSearching reporting
    ''' False.
    ''' </summary>
    Public Sub ApplySort(ByVal [property] As System.ComponentModel.PropertyDescriptor, ByVal direction As System.ComponentModel.ListSortDirection) Implements System.ComponentModel.IBindingList.ApplySort
        Throw New NotSupportedException
    End Sub

    Public Function Find(ByVal [property] As System.ComponentModel.PropertyDescriptor, ByVal key As Object) As Integer Implements System.ComponentModel.IBindingList.Find
        Throw New NotSupportedException
    End Function

    ''' <summary>
    ''' The empty getter returns the Boolean default, False, consistent with sorting being
    ''' unsupported.
    ''' </summary>
    Private ReadOnly Property IBindingList_IsSorted() As Boolean Implements System.ComponentModel.IBindingList.IsSorted
        Get

        End Get
    End Property

    Public Sub RemoveIndex(ByVal [property] As System.ComponentModel.PropertyDescriptor) Implements System.ComponentModel.IBindingList.RemoveIndex
        Throw New NotSupportedException
    End Sub

    Public Sub RemoveSort() Implements System.ComponentModel.IBindingList.RemoveSort
        Throw New NotSupportedException
    End Sub

    ''' <summary>
    ''' The empty getter returns the enum default, Ascending; it has meaning only when a sort
    ''' exists, and none can be applied.
    ''' </summary>
    Private ReadOnly Property IBindingList_SortDirection() As System.ComponentModel.ListSortDirection Implements System.ComponentModel.IBindingList.SortDirection
        Get

        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing because no sort property is ever set.
    ''' </summary>
    Private ReadOnly Property IBindingList_SortProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.IBindingList.SortProperty
        Get

        End Get
    End Property

    ''' <summary>
    ''' True, because every insert, remove and clear made through List raises ListChanged from the
    ''' overrides below.
    ''' </summary>
    Private ReadOnly Property IBindingList_SupportsChangeNotification() As Boolean Implements System.ComponentModel.IBindingList.SupportsChangeNotification
        Get
            Return True
        End Get
    End Property

    Private ReadOnly Property IBindingList_SupportsSearching() As Boolean Implements System.ComponentModel.IBindingList.SupportsSearching
        Get
            Return False
        End Get
    End Property

    Private ReadOnly Property IBindingList_SupportsSorting() As Boolean Implements System.ComponentModel.IBindingList.SupportsSorting
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Describes the columns of a bound view from Bay's properties, leaving out Parent so that the
    ''' back-reference does not show up as a column; listAccessors is ignored.
    ''' </summary>
    Public Function GetItemProperties(ByVal listAccessors As System.ComponentModel.PropertyDescriptor()) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ITypedList.GetItemProperties
        Dim newPropCollection As New System.ComponentModel.PropertyDescriptorCollection(Nothing)
        Dim propCollection As System.ComponentModel.PropertyDescriptorCollection = System.ComponentModel.TypeDescriptor.GetProperties(GetType(Bay))
        For Each propDesc As System.ComponentModel.PropertyDescriptor In propCollection
            If propDesc.Name <> "Parent" Then newPropCollection.Add(propDesc)
        Next
        Return newPropCollection
    End Function

    ''' <summary>
    ''' Fixed list name, whatever the accessors passed in.
    ''' </summary>
    Public Function GetListName(ByVal listAccessors As System.ComponentModel.PropertyDescriptor()) As String Implements System.ComponentModel.ITypedList.GetListName
        Return "Bays"
    End Function


    ''' <summary>
    ''' Clear can remove many rows at once, so listeners get one Reset with index 0 and must reread
    ''' the whole list.
    ''' </summary>
    Protected Overrides Sub OnClearComplete()
        MyBase.OnClearComplete()
        RaiseEvent ListChanged(Me, New System.ComponentModel.ListChangedEventArgs(System.ComponentModel.ListChangedType.Reset, 0))
    End Sub

    Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)
        ' The base hook runs first, so listeners handling ItemAdded already find the bay in the
        ' list at that index.
        MyBase.OnInsertComplete(index, value)
        RaiseEvent ListChanged(Me, New System.ComponentModel.ListChangedEventArgs(System.ComponentModel.ListChangedType.ItemAdded, index))
    End Sub

    ''' <summary>
    ''' ItemDeleted carries the removed bay's index so a bound grid can drop just that row.
    ''' </summary>
    Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)
        MyBase.OnRemoveComplete(index, value)
        RaiseEvent ListChanged(Me, New System.ComponentModel.ListChangedEventArgs(System.ComponentModel.ListChangedType.ItemDeleted, index))
    End Sub

#End Region


End Class
