' Holds the structural members of a bay as a list of BaySupport records, each a typed line in
' millimetres with an ID, a section name and view-exclusion flags. When BaySupports adds a record
' it gives it a back-link to the list, and it issues the next column or rafter number by scanning
' the records it holds. GlobalMemberID joins the type name and the number, so a column and a
' rafter with the same number stay distinct. Slopes are worked out on demand from the start and
' end coordinates, never stored.
Option Strict On
Option Explicit On

Imports TallaTra.Drawing

Public Class BaySupports
    Inherits CollectionBase

    Private _parent As Object = Nothing

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Parent() As Object
        Get
            Return _parent
        End Get
        Set(ByVal Value As Object)
            _parent = Value
        End Set
    End Property

    ''' <summary>
    ''' One more than the highest column member ID in this list, or "1" when there are no
    ''' columns. Gaps are not refilled: IDs "1" and "4" give "5". Columns with an empty MemberID
    ''' (copies left to the next frame) are skipped; every other column MemberID must convert to
    ''' Integer or this throws. IDs below 1 never raise the result, and rafters are numbered
    ''' separately.
    ''' </summary>
    Public ReadOnly Property NextUniqueColumnID() As String
        Get
            Dim maxFrom As Integer = 0

            Dim baySupport As BaySupport
            For Each baySupport In Me
                With baySupport
                    If (.SupportType = BaySupport.SupportTypes.Column) AndAlso .MemberID <> "" Then
                        If (CType(.MemberID, Integer) > maxFrom) Then
                            maxFrom = CType(.MemberID, Integer)
                        End If
                    End If
                End With
            Next

            Return CType(maxFrom + 1, String)
        End Get
    End Property

    ''' <summary>
    ''' Works like NextUniqueColumnID but for rafters, and it does not skip empty IDs, so every
    ''' rafter MemberID must convert to Integer or this throws. Rafters "2" and "7" give "8", and a
    ''' list with no rafters gives "1".
    ''' </summary>
    Public ReadOnly Property NextUniqueRafterID() As String
        Get
            Dim maxFrom As Integer = 0

            Dim baySupport As BaySupport
            For Each baySupport In Me
                With baySupport
                    If (.SupportType = BaySupport.SupportTypes.Rafter) Then
                        If (CType(.MemberID, Integer) > maxFrom) Then
                            maxFrom = CType(.MemberID, Integer)
                        End If
                    End If
                End With
            Next

            Return CType(maxFrom + 1, String)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As BaySupport
        Get
            ' An index outside 0 to Count - 1 throws ArgumentOutOfRangeException from the
            ' underlying list.
            Item = CType(Me.List.Item(index), BaySupport)
        End Get
    End Property

    Public Overloads Function Add(ByVal value As BaySupport) As Integer
        ' The back-link is set before insertion, so every record added here points to this list.
        value.Parent = Me
        Return MyBase.List.Add(value)
    End Function

    Public Overloads Sub Remove(ByVal obj As BaySupport)
        ' CollectionBase throws ArgumentException when obj is not in the list.
        MyBase.List.Remove(obj)
    End Sub

    Public Sub New()
        Parent = Nothing
    End Sub

    Public Sub New(ByVal parent As Object)
        Me.New()
        _parent = parent
    End Sub
End Class

Public Class BaySupport
    Private _parent As Object = Nothing

    ''' <summary>
    ''' Until set, this defaults to Column, the first SupportTypes member.
    ''' </summary>
    Private _supportType As BaySupport.SupportTypes
    ''' <summary>
    ''' Starts as None, so no exclusion applies until flags are added.
    ''' </summary>
    Private _ExcludeFrom As BaySupport.ExcludeFromTypes = BaySupport.ExcludeFromTypes.None
    ''' <summary>
    ''' Held as text, but the BaySupports numbering properties read it as an Integer.
    ''' </summary>
    Private _memberID As String
    Private _sectionName As String

    'Should not really deal with this but needed for construction view of fastrak transfer.
    Private _orientation_degrees As Short

    ''' <summary>
    ''' Until set, this defaults to LHRafter, the first RafterMemberTypes member.
    ''' </summary>
    Private _rafterMemberType As BaySupport.RafterMemberTypes

    Private _startCoordinates_mm As Point3DR
    Private _endCoordinates_mm As Point3DR

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Parent() As Object
        Get
            Return _parent
        End Get
        Set(ByVal Value As Object)
            _parent = Value
        End Set
    End Property

    Public Property SupportType() As BaySupport.SupportTypes
        Get
            Return _supportType
        End Get
        Set(ByVal Value As BaySupport.SupportTypes)
            _supportType = Value
        End Set
    End Property

    Public Property ExcludeFrom() As BaySupport.ExcludeFromTypes
        Get
            Return _ExcludeFrom
        End Get
        Set(ByVal Value As BaySupport.ExcludeFromTypes)
            _ExcludeFrom = Value
        End Set
    End Property

    Public Property MemberID() As String
        Get
            Return _memberID
        End Get
        Set(ByVal Value As String)
            _memberID = Value
        End Set
    End Property

    Public Property SectionName() As String
        Get
            Return _sectionName
        End Get
        Set(ByVal Value As String)
            _sectionName = Value
        End Set
    End Property

    Public Property Orientation_Degrees() As Short
        Get
            Return _orientation_degrees
        End Get
        Set(ByVal Value As Short)
            _orientation_degrees = Value
        End Set
    End Property

    Public Property RafterMemberType() As BaySupport.RafterMemberTypes
        Get
            Return _rafterMemberType
        End Get
        Set(ByVal Value As BaySupport.RafterMemberTypes)
            _rafterMemberType = Value
        End Set
    End Property

    Public Property StartCoordinates_mm() As Point3DR
        Get
            Return _startCoordinates_mm
        End Get
        Set(ByVal Value As Point3DR)
            _startCoordinates_mm = Value
        End Set
    End Property

    Public Property EndCoordinates_mm() As Point3DR
        Get
            Return _endCoordinates_mm
        End Get
        Set(ByVal Value As Point3DR)
            _endCoordinates_mm = Value
        End Set
    End Property

    Public ReadOnly Property SlopeAlong_radians() As Double
        Get
            ' Takes the rise over the run along the first axis. Atan keeps the result between -90
            ' and 90 degrees and gives the same slope whichever end is the start. A line from
            ' (0,0,0) to (4000,0,1000) gives atan(0.25), about 14.04 degrees.
            Return Math.Atan((_endCoordinates_mm.Z - _startCoordinates_mm.Z) / (_endCoordinates_mm.X - _startCoordinates_mm.X))
        End Get
    End Property

    Public ReadOnly Property SlopeAlong_degrees() As Double
        Get
            Return (SlopeAlong_radians * (180 / Math.PI))
        End Get
    End Property

    Public ReadOnly Property SlopeAcross_radians() As Double
        Get
            ' Uses the same ratio as the along slope, taken against the change in Y instead of X.
            Return Math.Atan((_endCoordinates_mm.Z - _startCoordinates_mm.Z) / (_endCoordinates_mm.Y - _startCoordinates_mm.Y))
        End Get
    End Property

    Public ReadOnly Property SlopeAcross_degrees() As Double
        Get
            Return (SlopeAcross_radians * (180 / Math.PI))
        End Get
    End Property

    Public ReadOnly Property GlobalMemberID() As String
        Get
            ' Joins the enum name and the number, so column 3 and rafter 3 become "Column3" and
            ' "Rafter3".
            Return _supportType.ToString & _memberID
        End Get
    End Property

    Public Sub New()
        Parent = Nothing
    End Sub

    Public Sub New(ByVal parent As Object)

        Me.New()

        _parent = parent
    End Sub

    ''' <summary>
    ''' The values are powers of two so they can be combined: PlanView Or AcrossView is 10, and a
    ''' single flag is tested with And.
    ''' </summary>
    <Flags()> _
    Public Enum ExcludeFromTypes
        None = 0
        FastrakTransfer = 1
        PlanView = 2
        AlongView = 4
        AcrossView = 8
    End Enum

    Public Enum RafterMemberTypes
        LHRafter
        RHRafter
        MonopitchRafter
        FlatLHRafter
        FlatCentralRafter
        FlatRHRafter
        MansardLHRafter1
        MansardLHRafter2
        MansardRHRafter1
        MansardRHRafter2
    End Enum

    Public Enum SupportTypes
        Column
        Rafter
        GablePost
        HipRaker
        JackRafter
    End Enum
End Class
