' Keeps the purlins of one bay and the loads applied to a purlin as XML-serializable,
' parent-linked collections. Adding to either collection points the item's Parent back at the
' collection. Adding a purlin also copies the dead, service and superimposed defaults from the
' shared project's general loads. BayPurlinAppliedLoad holds one load factor's value, its
' associated load kind and its unfactored and factored loads for the worst case and for four
' faces.
Imports System.Xml.Serialization
Imports TallaTra.Drawing

Public Class BayPurlins
  Inherits CollectionBase
  Implements System.ComponentModel.IBindingList

  Public Event ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Implements System.ComponentModel.IBindingList.ListChanged

  ''' <summary>
  ''' Typed as Object, but RemainingNumberOfBaySpans treats it as a Bay whose own Parent is the
  ''' owning Bays collection.
  ''' </summary>
  Private _parent As Object = Nothing
  ''' <summary>
  ''' Excluded from XML serialization, which keeps the child-to-owner back-reference out of the
  ''' output.
  ''' </summary>
  <XmlIgnore()> Public Property Parent() As Object
    Get
      Return _parent
    End Get
    Set(ByVal Value As Object)
      _parent = Value
    End Set
  End Property

  ''' <summary>
  ''' Each read builds a new GUID in "N" format (32 hex digits, no hyphens), so two reads never
  ''' return the same ID; read it once and store the result.
  ''' </summary>
  Public ReadOnly Property NextUniquePurlinID() As String
    Get
      Return System.Guid.NewGuid().ToString("N")
    End Get
  End Property

  ''' <summary>
  ''' Counts the bays from this bay to the last one inclusive, taking BayNumber as one-based. With 5
  ''' bays and BayNumber 2 the result is 5 - (2 - 1) = 4; for the last bay it is 1. Requires Parent
  ''' to be a Bay that is attached to its Bays collection; otherwise the conversion or member access
  ''' throws.
  ''' </summary>
  Public ReadOnly Property RemainingNumberOfBaySpans() As Integer
    Get
      Dim parentBay As Bay = _parent
      Dim parentBays As Bays = parentBay.Parent

      Return (parentBays.Count - (parentBay.BayNumber - 1))
    End Get
  End Property

  Public Sub New()
    _parent = Nothing
  End Sub

  ''' <summary>
  ''' Chains to the parameterless constructor first, so any setup added there also runs before the
  ''' parent is stored.
  ''' </summary>
  Public Sub New(ByVal parent As Object)
    Me.New()
    _parent = parent
  End Sub

  ''' <summary>
  ''' Position-based access through CollectionBase, which throws ArgumentOutOfRangeException outside
  ''' 0 to Count - 1.
  ''' </summary>
  Default Public ReadOnly Property Item(ByVal index As Int32) As BayPurlin
    Get
      Return (List(index))
    End Get
  End Property

  ''' <summary>
  ''' Linear scan that returns the first purlin whose MemberID matches, or Nothing when none does;
  ''' duplicate IDs are not prevented, so later duplicates are unreachable here.
  ''' </summary>
  Default Public ReadOnly Property Item(ByVal memberId As String) As BayPurlin
    Get
      Dim obj As BayPurlin
      For Each obj In Me
        If obj.MemberID = memberId Then Return obj
      Next
      Return Nothing
    End Get
  End Property

  ''' <summary>
  ''' Links the purlin to this collection before storing it. Whenever a shared project exists, its
  ''' three general load defaults overwrite whatever loads the purlin already carried, including
  ''' purlins that are added again after being loaded from a file.
  ''' </summary>
  Public Function Add(ByVal value As BayPurlin) As Int32
    Dim onePurlin As BayPurlin = DirectCast(value, BayPurlin)
    onePurlin.Parent = Me

    'Apply default loads
    If Not (Project.SharedInstance Is Nothing) Then
      With Project.SharedInstance.GeneralLoads
        onePurlin.UnfactoredDeadLoad_kNm2 = .UnfactoredDeadLoad_kNm2
        onePurlin.UnfactoredServiceLoad_kNm2 = .UnfactoredServiceLoad_kNm2
        onePurlin.UnfactoredSuperimposedLoad_kNm2 = .UnfactoredSuperimposedLoad_kNm2
      End With
    End If

    ' Returns the zero-based position at which the purlin was stored.
    Return (List.Add(onePurlin))
  End Function

  ''' <summary>
  ''' Removes by reference through CollectionBase, which raises ArgumentException if the purlin is
  ''' not in the list; the removed purlin's Parent is left as it was.
  ''' </summary>
  Public Sub Remove(ByVal obj As BayPurlin)
    List.Remove(obj)
  End Sub

  ''' <summary>
  ''' Returns -1 when the purlin is not in the collection.
  ''' </summary>
  Public Function IndexOf(ByVal value As BayPurlin) As Int32
    Return (List.IndexOf(value))
  End Function

#Region " IBindingList Implementation "

  Public Sub AddIndex(ByVal [property] As System.ComponentModel.PropertyDescriptor) Implements System.ComponentModel.IBindingList.AddIndex

  End Sub

  Public Function AddNew() As Object Implements System.ComponentModel.IBindingList.AddNew

  End Function

  ''' <summary>
  ''' Bound controls may edit existing purlins, but AllowNew and AllowRemove are False, so they may
  ''' not add or delete rows through the binding; Add and Remove must be called in code.
  ''' </summary>
  Public ReadOnly Property AllowEdit() As Boolean Implements System.ComponentModel.IBindingList.AllowEdit
    Get
      Return True
    End Get
  End Property

  Public ReadOnly Property AllowNew() As Boolean Implements System.ComponentModel.IBindingList.AllowNew
    Get
      Return False
    End Get
  End Property

  Public ReadOnly Property AllowRemove() As Boolean Implements System.ComponentModel.IBindingList.AllowRemove
    Get
      Return False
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
      Return Nothing
    End Get
  End Property

  ''' <summary>
  ''' Declares that no ListChanged notifications are sent, so bound views must be refreshed by the
  ''' caller after the collection changes.
  ''' </summary>
  Public ReadOnly Property SupportsChangeNotification() As Boolean Implements System.ComponentModel.IBindingList.SupportsChangeNotification
    Get
      Return False
    End Get
  End Property

  Public ReadOnly Property SupportsSearching() As Boolean Implements System.ComponentModel.IBindingList.SupportsSearching
    Get
      Return False
    End Get
  End Property

  Public ReadOnly Property SupportsSorting() As Boolean Implements System.ComponentModel.IBindingList.SupportsSorting
    Get
      Return False
    End Get
  End Property

#End Region

End Class

''' <summary>
''' Holds the loads applied to a purlin, one per load factor reference.
''' </summary>
Public Class BayPurlinAppliedLoads
  Inherits CollectionBase

  Private _parent As Object = Nothing
  <XmlIgnore()> Public Property Parent() As Object
    Get
      Return _parent
    End Get
    Set(ByVal Value As Object)
      _parent = Value
    End Set
  End Property

  Public Sub New()
    _parent = Nothing
  End Sub

  Public Sub New(ByVal parent As Object)
    Me.New()
    _parent = parent
  End Sub

  Default Public ReadOnly Property Item(ByVal index As Int32) As BayPurlinAppliedLoad
    Get
      Return (List(index))
    End Get
  End Property

  ''' <summary>
  ''' Returns the first load whose LoadFactorReference equals the given text, or Nothing if none
  ''' matches; adding a second load with the same reference does not replace the first.
  ''' </summary>
  Default Public ReadOnly Property Item(ByVal loadFactorReference As String) As BayPurlinAppliedLoad
    Get
      Dim obj As BayPurlinAppliedLoad
      For Each obj In Me
        If obj.LoadFactorReference = loadFactorReference Then Return obj
      Next
      Return Nothing
    End Get
  End Property

  ''' <summary>
  ''' Sets the load's Parent to this collection and appends it, returning its index; unlike
  ''' BayPurlins.Add, it applies no project defaults.
  ''' </summary>
  Public Function Add(ByVal value As BayPurlinAppliedLoad) As Int32
    DirectCast(value, BayPurlinAppliedLoad).Parent = Me
    Return (List.Add(DirectCast(value, BayPurlinAppliedLoad)))
  End Function

  Public Sub Remove(ByVal obj As BayPurlinAppliedLoad)
    List.Remove(obj)
  End Sub

  Public Function IndexOf(ByVal value As BayPurlinAppliedLoad) As Int32
    Return (List.IndexOf(value))
  End Function
End Class

''' <summary>
''' Stores results for a single load factor, all loads in kN/m2.
''' </summary>
Public Class BayPurlinAppliedLoad

  Private _parent As Object = Nothing
  <XmlIgnore()> Public Property Parent() As Object
    Get
      Return _parent
    End Get
    Set(ByVal Value As Object)
      _parent = Value
    End Set
  End Property

  ''' <summary>
  ''' An empty reference is the default until a caller assigns one, and the reference lookup in
  ''' BayPurlinAppliedLoads uses this value.
  ''' </summary>
  Private _loadFactorReference As String = ""
  Public Property LoadFactorReference() As String
    Get
      Return _loadFactorReference
    End Get
    Set(ByVal Value As String)
      _loadFactorReference = Value
    End Set
  End Property
  Private _loadFactorValue As Double = 0.0
  ''' <summary>
  ''' The lower-case property name also becomes the XML element name, so renaming it changes the
  ''' serialized format and breaks reading existing files.
  ''' </summary>
  Public Property loadFactorValue() As Double
    Get
      Return _loadFactorValue
    End Get
    Set(ByVal Value As Double)
      _loadFactorValue = Value
    End Set
  End Property
  ''' <summary>
  ''' New loads count as dead load until set otherwise.
  ''' </summary>
  Private _associatedLoad As LoadFactor.AssociatedLoads = LoadFactor.AssociatedLoads.Dead
  Public Property AssociatedLoad() As LoadFactor.AssociatedLoads
    Get
      Return _associatedLoad
    End Get
    Set(ByVal Value As LoadFactor.AssociatedLoads)
      _associatedLoad = Value
    End Set
  End Property

  ''' <summary>
  ''' Nothing in this class derives the worst case from the four face values; callers must keep the
  ''' two consistent.
  ''' </summary>
  Private _unfactoredLoad_WorstCase_kNm2 As Double = 0.0
  Public Property UnfactoredLoad_WorstCase_kNm2() As Double
    Get
      Return _unfactoredLoad_WorstCase_kNm2
    End Get
    Set(ByVal Value As Double)
      _unfactoredLoad_WorstCase_kNm2 = Value
    End Set
  End Property

  Private _factoredLoad_WorstCase_kNm2 As Double = 0.0
  Public Property FactoredLoad_WorstCase_kNm2() As Double
    Get
      Return _factoredLoad_WorstCase_kNm2
    End Get
    Set(ByVal Value As Double)
      _factoredLoad_WorstCase_kNm2 = Value
    End Set
  End Property

  ''' <summary>
  ''' Each face value is independent storage; faces are numbered 1 to 4 with no further meaning
  ''' given here.
  ''' </summary>
  Private _unfactoredLoad_Face1_kNm2 As Double = 0.0
  Public Property UnfactoredLoad_Face1_kNm2() As Double
    Get
      Return _unfactoredLoad_Face1_kNm2
    End Get
    Set(ByVal Value As Double)
      _unfactoredLoad_Face1_kNm2 = Value
    End Set
  End Property

  Private _unfactoredLoad_Face2_kNm2 As Double = 0.0
  Public Property UnfactoredLoad_Face2_kNm2() As Double
    Get
      Return _unfactoredLoad_Face2_kNm2
    End Get
    Set(ByVal Value As Double)
      _unfactoredLoad_Face2_kNm2 = Value
    End Set
  End Property

  Private _unfactoredLoad_Face3_kNm2 As Double = 0.0
  Public Property UnfactoredLoad_Face3_kNm2() As Double
    Get
      Return _unfactoredLoad_Face3_kNm2
    End Get
    Set(ByVal Value As Double)
      _unfactoredLoad_Face3_kNm2 = Value
    End Set
  End Property

  Private _unfactoredLoad_Face4_kNm2 As Double = 0.0
  Public Property UnfactoredLoad_Face4_kNm2() As Double
    Get
      Return _unfactoredLoad_Face4_kNm2
    End Get
    Set(ByVal Value As Double)
      _unfactoredLoad_Face4_kNm2 = Value
    End Set
  End Property

  Private _factoredLoad_Face1_kNm2 As Double = 0.0
  Public Property FactoredLoad_Face1_kNm2() As Double
    Get
      Return _factoredLoad_Face1_kNm2
    End Get
    Set(ByVal Value As Double)
      _factoredLoad_Face1_kNm2 = Value
    End Set
  End Property

  Private _factoredLoad_Face2_kNm2 As Double = 0.0
  Public Property FactoredLoad_Face2_kNm2() As Double
    Get
      Return _factoredLoad_Face2_kNm2
    End Get
    Set(ByVal Value As Double)
      _factoredLoad_Face2_kNm2 = Value
    End Set
  End Property

  Private _factoredLoad_Face3_kNm2 As Double = 0.0
  Public Property FactoredLoad_Face3_kNm2() As Double
    Get
      Return _factoredLoad_Face3_kNm2
    End Get
    Set(ByVal Value As Double)
      _factoredLoad_Face3_kNm2 = Value
    End Set
  End Property

  Private _factoredLoad_Face4_kNm2 As Double = 0.0
  Public Property FactoredLoad_Face4_kNm2() As Double
    Get
      Return _factoredLoad_Face4_kNm2
    End Get
    Set(ByVal Value As Double)
      _factoredLoad_Face4_kNm2 = Value
    End Set
  End Property
  Public Sub New()
    _parent = Nothing
  End Sub

  ''' <summary>
  ''' Runs the parameterless constructor first, then attaches the owner.
  ''' </summary>
  Public Sub New(ByVal parent As Object)
    Me.New()
    _parent = parent
  End Sub

End Class
