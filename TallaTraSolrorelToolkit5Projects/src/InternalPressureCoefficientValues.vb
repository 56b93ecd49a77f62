' Holds wind values for internal pressure and presents them to a data-bound grid.
' InternalPressureCoefficientValues is a typed collection of InternalPressureCoefficientValue
' items. Its ITypedList implementation tells the grid to show exactly six item properties, in a
' fixed order, and hides the rest. Each item stores a dynamic pressure, a size effect factor and
' two internal coefficients, and derives its pressure and suction loads as products of them;
' InternalAppliedLoads turns those loads into one display string. Both classes keep an untyped
' Parent back-reference that XML serialization skips.
Imports System.ComponentModel
Imports System.Xml.Serialization

Public Class InternalPressureCoefficientValues
    Inherits CollectionBase
    Implements IBindingList, ITypedList

    ''' <summary>
    ''' Nothing in this class raises this event, which matches SupportsChangeNotification returning
    ''' False.
    ''' </summary>
    Public Event ListChanged As System.ComponentModel.ListChangedEventHandler Implements System.ComponentModel.IBindingList.ListChanged

    Private _parent As Object = Nothing
    ''' <summary>
    ''' XmlIgnore keeps XmlSerializer from writing the owner as part of this list.
    ''' </summary>
    <XmlIgnore()> _
    Public Property Parent()
        Get
            Return _parent
        End Get
        Set(value)
            _parent = value
        End Set
    End Property

    ''' <summary>
    ''' The parameterless constructor lets XmlSerializer create the collection when reading XML.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(ByVal parent As Object)
        Me.New()
        Me._parent = parent
    End Sub

    ''' <summary>
    ''' Casts the stored entry; an index outside 0 to Count-1 throws from the underlying list.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As InternalPressureCoefficientValue
        Get
            Item = CType(MyBase.List(index), InternalPressureCoefficientValue)
        End Get
    End Property

    ''' <summary>
    ''' Appends as-is and returns the new zero-based index; unlike the frames collection, it does
    ''' not set the item's Parent.
    ''' </summary>
    Public Function Add(ByVal value As InternalPressureCoefficientValue) As Integer
        Return MyBase.List.Add(value)
    End Function

    Public Sub AddIndex(ByVal [property] As System.ComponentModel.PropertyDescriptor) Implements System.ComponentModel.IBindingList.AddIndex

    End Sub

    Public Function AddNew() As Object Implements System.ComponentModel.IBindingList.AddNew

    End Function

    ''' <summary>
    ''' Existing cells can be edited, but AllowNew and AllowRemove are False, so a bound grid cannot
    ''' add or delete rows; rows come only from code calling Add.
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

    ''' <summary>
    ''' Binders are told not to expect ListChanged, so a bound grid shows changes only when it is
    ''' refreshed.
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

    ''' <summary>
    ''' Ignores listAccessors and returns the same six descriptors every time, so the grid shows
    ''' only these columns; InternalAppliedLoad_Pressure, InternalAppliedLoad_Suction and Parent are
    ''' left out.
    ''' </summary>
    Public Function GetItemProperties(ByVal listAccessors() As System.ComponentModel.PropertyDescriptor) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ITypedList.GetItemProperties
        Dim filteredProperties As New PropertyDescriptorCollection(Nothing)
        Dim allProperties As PropertyDescriptorCollection = _
            TypeDescriptor.GetProperties(GetType(InternalPressureCoefficientValue))
        Dim propertyName As String
        Dim internalCoefficientFactor_Cpi_PressureProp As PropertyDescriptor
        Dim internalCoefficientFactor_Cpi_SuctionProp As PropertyDescriptor
        Dim calculatedDiagonalDimension_a_mProp As PropertyDescriptor
        Dim worstCase_DynamicPressure_qProp As PropertyDescriptor
        Dim worstCase_SizeEffectFactor_CaProp As PropertyDescriptor
        Dim internalAppliedLoadsProp As PropertyDescriptor

        ' Each wanted descriptor is picked by its exact name, so renaming an item property without
        ' changing the matching string here means it is no longer found.
        For Each p As PropertyDescriptor In allProperties

            propertyName = p.Name
            If propertyName = "WorstCase_DynamicPressure_q" Then
                worstCase_DynamicPressure_qProp = p
            ElseIf propertyName = "CalculatedDiagonalDimension_a_m" Then
                calculatedDiagonalDimension_a_mProp = p
            ElseIf propertyName = "WorstCase_SizeEffectFactor_Ca" Then
                worstCase_SizeEffectFactor_CaProp = p
            ElseIf propertyName = "InternalCoefficientFactor_Cpi_Pressure" Then
                internalCoefficientFactor_Cpi_PressureProp = p
            ElseIf propertyName = "InternalCoefficientFactor_Cpi_Suction" Then
                internalCoefficientFactor_Cpi_SuctionProp = p
            ElseIf propertyName = "InternalAppliedLoads" Then
                internalAppliedLoadsProp = p
            End If

        Next

        ' Add the properties we actually want displayed in the grid!

        filteredProperties.Add(worstCase_DynamicPressure_qProp)
        ' The order of these Add calls sets the column order: q, a, Ca, Cpi pressure, Cpi suction,
        ' then the combined load text.
        filteredProperties.Add(calculatedDiagonalDimension_a_mProp)
        filteredProperties.Add(worstCase_SizeEffectFactor_CaProp)
        filteredProperties.Add(internalCoefficientFactor_Cpi_PressureProp)
        filteredProperties.Add(internalCoefficientFactor_Cpi_SuctionProp)
        filteredProperties.Add(internalAppliedLoadsProp)

        ' Return the filled collection.
        Return filteredProperties

    End Function

    ''' <summary>
    ''' The same name is returned whatever accessors are passed.
    ''' </summary>
    Public Function GetListName(ByVal listAccessors() As System.ComponentModel.PropertyDescriptor) As String Implements System.ComponentModel.ITypedList.GetListName
        Return "InternalPressureCoefficientValues"
    End Function

End Class

''' <summary>
''' One row of values: callers set the inputs, and the loads are derived on every read, so they
''' always reflect the current inputs.
''' </summary>
Public Class InternalPressureCoefficientValue

#Region " Private variables "
    Private _parent As Object = Nothing
    ''' <summary>
    ''' All inputs start at zero, so a new item has zero loads and an empty InternalAppliedLoads
    ''' string.
    ''' </summary>
    Private _worstCase_DynamicPressure_q As Double = 0.0
    ''' <summary>
    ''' Held as Single, unlike the other values; it is only stored and displayed and takes no part
    ''' in the loads.
    ''' </summary>
    Private _calculatedDiagonalDimension_a_m As Single = 0.0
    Private _worstCase_SizeEffectFactor_Ca As Double = 0.0
    Private _internalCoefficientFactor_Cpi_Pressure As Double = 0.0
    Private _internalCoefficientFactor_Cpi_Suction As Double = 0.0

#End Region

#Region " Public properties "
    <XmlIgnore()> _
    Public Property Parent()
        Get
            Return _parent
        End Get
        Set(value)
            _parent = value
        End Set
    End Property

    Public Property WorstCase_DynamicPressure_q() As Double
        Get
            Return _worstCase_DynamicPressure_q
        End Get
        Set(value As Double)
            _worstCase_DynamicPressure_q = value
        End Set
    End Property
    Public Property CalculatedDiagonalDimension_a_m() As Single
        Get
            Return _calculatedDiagonalDimension_a_m
        End Get
        Set(value As Single)
            _calculatedDiagonalDimension_a_m = value
        End Set
    End Property
    Public Property WorstCase_SizeEffectFactor_Ca() As Double
        Get
            Return _worstCase_SizeEffectFactor_Ca
        End Get
        Set(value As Double)
            _worstCase_SizeEffectFactor_Ca = value
        End Set
    End Property

    ''' <summary>
    ''' A coefficient that rounds to 0.000 drops its side from InternalAppliedLoads.
    ''' </summary>
    Public Property InternalCoefficientFactor_Cpi_Pressure() As Double
        Get
            Return _internalCoefficientFactor_Cpi_Pressure
        End Get
        Set(value As Double)
            _internalCoefficientFactor_Cpi_Pressure = value
        End Set
    End Property
    Public Property InternalCoefficientFactor_Cpi_Suction() As Double
        Get
            Return _internalCoefficientFactor_Cpi_Suction
        End Get
        Set(value As Double)
            _internalCoefficientFactor_Cpi_Suction = value
        End Set
    End Property

    Public ReadOnly Property InternalAppliedLoad_Pressure() As Double
        Get
            ' For example, q 1.0, Ca 0.9 and Cpi 0.2 give 0.18.
            Return (_worstCase_DynamicPressure_q * _worstCase_SizeEffectFactor_Ca * _internalCoefficientFactor_Cpi_Pressure)
        End Get
    End Property

    Public ReadOnly Property InternalAppliedLoad_Suction() As Double
        Get
            ' A positive suction coefficient gives a positive value here; its sign is flipped only
            ' in the display string.
            Return (_worstCase_DynamicPressure_q * _worstCase_SizeEffectFactor_Ca * _internalCoefficientFactor_Cpi_Suction)
        End Get
    End Property

    ''' <summary>
    ''' Joins the two loads into text with a kN/m² suffix. For example, q 1.0, Ca 0.9 and Cpi 0.2
    ''' and 0.3 give "+0.180, -0.270 kN/m²". Cpi 0 and 0.3 give "-0.270 kN/m²", and both zero give
    ''' an empty string with no units.
    ''' </summary>
    Public ReadOnly Property InternalAppliedLoads() As String
        Get
            Dim returnString As String = ""
            Dim tempString As String

            ' Examine the Pressure side

            tempString = Format(_internalCoefficientFactor_Cpi_Pressure, "+0.000;-0.000;#")
            ' The third format section "#" renders zero, including values that round to 0.000, as
            ' empty text, so a non-blank result means the coefficient is nonzero at three
            ' decimals.
            If tempString.Trim <> "" Then
                returnString = Format(InternalAppliedLoad_Pressure, "+0.000;-0.000")
            End If

            ' Examine the Suction side

            tempString = Format(_internalCoefficientFactor_Cpi_Suction, "+0.000;-0.000;#")
            If tempString.Trim <> "" Then
                ' The separator is added only after an existing pressure part, so suction-only
                ' text has no leading comma.
                If returnString.Trim <> "" Then returnString &= ", "
                ' Suction is shown negated, so a positive suction coefficient reads as a negative
                ' load.
                returnString &= Format(ReverseSign(InternalAppliedLoad_Suction), "+0.000;-0.000")
            End If

            ' Amend the return string with the units.

            If returnString.Trim <> "" Then returnString &= " kN/m²"

            ' Assign the return value.

            Return returnString

        End Get
    End Property

#End Region

    ''' <summary>
    ''' XmlSerializer needs this parameterless constructor to create items.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Stores the owner only; it does not add the item to any collection.
    ''' </summary>
    Public Sub New(ByVal parent As Object)
        Me.New()
        Me._parent = parent
    End Sub

    Public Sub Calculate()


    End Sub

#Region " Private methods "

    Private Function ReverseSign(ByVal value As Double) As Double
        ' Subtracting from zero negates the value, for example 0.27 becomes -0.27.
        Return (0.0 - value)
    End Function

#End Region

End Class
