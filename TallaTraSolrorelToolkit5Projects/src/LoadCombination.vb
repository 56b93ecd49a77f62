''' <summary>
''' Holds one load combination: a selection flag, whether it is checked against downward or upward
''' capacity, and its own list of factors. The owning LoadCombinations list sets Parent, which Index
''' and LoadCombinationNumber depend on, and the factor list is built with this combination as its
''' parent so each factor can reach back to it.
''' </summary>
Public Class LoadCombination
    Friend Event RemoveMe(ByVal obj As LoadCombination)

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
    ''' Position in the parent list, found by searching it; fails when Parent is unset or is not a
    ''' LoadCombinations, and gives -1 when this combination is not in that list.
    ''' </summary>
    Public ReadOnly Property Index() As Integer
        Get
            Return CType(_parent, LoadCombinations).IndexOf(Me)
        End Get
    End Property

    ''' <summary>
    ''' One-based: the third entry (Index 2) is combination 3, and a combination missing from its
    ''' list gets 0.
    ''' </summary>
    Public ReadOnly Property LoadCombinationNumber() As Integer
        Get
            Return Index + 1
        End Get
    End Property

    Private _selected As Boolean = True
    Public Property Selected() As Boolean
        Get
            Return _selected
        End Get
        Set(ByVal value As Boolean)
            _selected = value
        End Set
    End Property

    Public Enum AssociatedCapacities
        Downward
        Upward
    End Enum

    Private _associatedCapacity As AssociatedCapacities = AssociatedCapacities.Downward
    Public Property AssociatedCapacity() As AssociatedCapacities
        Get
            Return _associatedCapacity

        End Get
        Set(ByVal Value As AssociatedCapacities)
            _associatedCapacity = Value
        End Set
    End Property


    ''' <summary>
    ''' Created for each instance with Me as parent; LoadCombinationFactor.AssociatedCapacity reads
    ''' and writes the capacity above through this link.
    ''' </summary>
    Private _loadCombinationFactors As New LoadCombinationFactors(Me)
    Public Property LoadCombinationFactors() As LoadCombinationFactors
        Get
            Return _loadCombinationFactors
        End Get
        Set(ByVal Value As LoadCombinationFactors)
            _loadCombinationFactors = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal parent As Object)
        MyClass.New()
        _parent = parent

    End Sub
End Class
