' Ties a set of purlins and sleeves to one supporting member found in the frame geometry, and
' derives slopes from that member. Setting ParentMemberId looks the id up among rafters, hip
' rakers and jack rafters through the owner chain, so the owner must be set first; Import does
' this before reading attributes. The extents delegate to the purlins, and the slope functions
' branch on the member's runtime type name. A separate adaptor shows the parent id read-only in a
' property grid, with its order given by a small sorter class.
Imports System.ComponentModel
Imports System.Xml
Imports TallaTra.Solrorel.Toolkit5.Library

Public Class MemberPurlinList
#Region " Privates "
	Private _parent As PurlinList
	''' <summary>
	''' Resolved member, typed as Object because it may be a Rafter, HipRaker or JackRafter. It is
	''' Nothing when the id matched none of them.
	''' </summary>
	Private _parentMember As Object
	Private _parentMemberId As String
	Private _purlins As New Purlins
	Private _sleeves As New Sleeves
#End Region

#Region " Properties "
	Public Sub New()
		' Only the collection created here is linked back to this instance; one assigned later
		' through Purlins is not.
		_purlins.Parent = Me
	End Sub

	Public Property Parent() As PurlinList
		Get
			Return _parent
		End Get
		Set (ByVal Value As PurlinList)
			_parent = Value
		End Set
	End Property

	Public ReadOnly Property ParentMember() As Object
		Get
			Return _parentMember
		End Get
	End Property

	Public Property ParentMemberId() As String
		Get
			Return _parentMemberId
		End Get
		Set(ByVal Value As String)
			' An unchanged id skips the search. VB string comparison also treats Nothing and an
			' empty string as equal here.
			If Value = _parentMemberId Then Exit Property
			_parentMemberId = Value
			' Navigates Parent.Parent.FrameGeometry, so _parent must already be set or this line
			' throws.
			Dim rafterList As RafterList = Me._parent.Parent.FrameGeometry.RafterList
			Dim hipRakerList As HipRakerList = Me._parent.Parent.FrameGeometry.HipRakerList
			Dim jackRafterList As JackRafterList = Me._parent.Parent.FrameGeometry.JackRafterList
			' The search order is rafters, then hip rakers, then jack rafters. The first member
			' with a matching id wins, and an id found nowhere leaves Nothing.
			_parentMember = Nothing
			For Each rafter As Rafter In rafterList
				If rafter.MemberId = _parentMemberId Then
					_parentMember = rafter
					Exit For
				End If
			Next
			If _parentMember Is Nothing Then
				For Each hipRaker As HipRaker In hipRakerList
					If hipRaker.MemberId = _parentMemberId Then
						_parentMember = hipRaker
						Exit For
					End If
				Next
			End If
			If _parentMember Is Nothing Then
				For Each jackRafter As JackRafter In jackRafterList
					If jackRafter.MemberId = _parentMemberId Then
						_parentMember = jackRafter
						Exit For
					End If
				Next
			End If
		End Set
	End Property

	Public Property Purlins() As Purlins
		Get
			Return _purlins
		End Get
		Set(ByVal Value As Purlins)
			_purlins = Value
		End Set
	End Property

	Public Property Sleeves() As Sleeves
		Get
			Return _sleeves
		End Get
		Set (ByVal Value As Sleeves)
			_sleeves = Value
		End Set
	End Property

#End Region

#Region " Friends "

	Friend Overloads Sub [Import] (ByVal parent As PurlinList, ByVal sourceAttributes As XmlAttributeCollection, ByVal sourceNodes As XmlNodeList)
		' The owner is stored before the attribute loop because assigning ParentMemberId below
		' runs the member lookup through it.
		_parent = parent
		For Each sourceAttribute As XmlAttribute In sourceAttributes
			With sourceAttribute
				Select Case .Name
					' Assigned through the property, not the field, so that the member lookup
					' runs.
					Case "ParentId" : ParentMemberId = .InnerText
				End Select
			End With
		Next
		' Purlins and sleeves both receive the same child node list.
		_purlins.Import(Me, sourceNodes)
		_sleeves.Import(sourceNodes)
	End Sub

	Public Overloads Sub [Export] (ByVal xmlTextWriter As XmlTextWriter)
		With xmlTextWriter
			.WriteStartElement("MemberPurlinList")
			.WriteAttributeString("ParentId", _parentMemberId)
			_purlins.Export(xmlTextWriter)
			_sleeves.Export(xmlTextWriter)
			.WriteEndElement()
		End With
	End Sub

#End Region

#Region " Functions "

	Public ReadOnly Property MinimumXCoordinate_mm() As Double
		Get
			Return _purlins.MinimumXCoordinate_mm
		End Get
	End Property

	Public ReadOnly Property MinimumYCoordinate_mm() As Double
		Get
			Return _purlins.MinimumYCoordinate_mm
		End Get
	End Property

	Public ReadOnly Property MinimumZCoordinate_mm() As Double
		Get
			Return _purlins.MinimumZCoordinate_mm
		End Get
	End Property

	Public ReadOnly Property MaximumXCoordinate_mm() As Double
		Get
			Return _purlins.MaximumXCoordinate_mm
		End Get
	End Property

	Public ReadOnly Property MaximumYCoordinate_mm() As Double
		Get
			Return _purlins.MaximumYCoordinate_mm
		End Get
	End Property

	Public ReadOnly Property MaximumZCoordinate_mm() As Double
		Get
			Return _purlins.MaximumZCoordinate_mm
		End Get
	End Property

	''' <summary>
	''' Slope of the supporting member in degrees. Rise is the end-minus-start z; run is along y for
	''' rafters and hip rakers, or along x for jack rafters. For example, rise 500 and run 5000 give
	''' atan(0.1) ≈ 5.71. A zero run makes rise/run infinite and yields ±90, or NaN when rise is
	''' also zero. An unmatched type name leaves both at 0 and also yields NaN. Throws if no member
	''' was resolved.
	''' </summary>
	Public Function SupportSlope_degrees() As Double
		Dim rise As Double, run As Double
		' Matching is on the full runtime type name, so a subclass of these types matches no case.
		Select Case _parentMember.GetType.ToString
			Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.Rafter"
				With CType(ParentMember, Rafter)
					rise = .EndCoordinates_mm.z - .StartCoordinates_mm.z
					run = .EndCoordinates_mm.y - .StartCoordinates_mm.y
				End With
			Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.HipRaker"
				With CType(ParentMember, HipRaker)
					rise = .EndCoordinates_mm.z - .StartCoordinates_mm.z
					run = .EndCoordinates_mm.y - .StartCoordinates_mm.y
				End With
			Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.JackRafter"
				With CType(ParentMember, JackRafter)
					rise = .EndCoordinates_mm.z - .StartCoordinates_mm.z
					run = .EndCoordinates_mm.x - .StartCoordinates_mm.x
				End With
		End Select
		Return Math.Atan(rise / run) * (180 / Math.PI)
	End Function

	''' <summary>
	''' Returns the member's own value. With no matching type name the function ends without Return
	''' and gives 0; the same holds for AcrossSlope_degrees.
	''' </summary>
	Public Function AlongSlope_degrees() As Double
		Select Case _parentMember.GetType.ToString
			Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.Rafter"
				Return CType(ParentMember, Rafter).AlongSlope_degrees
			Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.HipRaker"
				Return CType(ParentMember, HipRaker).AlongSlope_degrees
			Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.JackRafter"
				Return CType(ParentMember, JackRafter).AlongSlope_degrees
		End Select
	End Function

	Public Function AcrossSlope_degrees() As Double
		Select Case _parentMember.GetType.ToString
			Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.Rafter"
				Return CType(ParentMember, Rafter).AcrossSlope_degrees
			Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.HipRaker"
				Return CType(ParentMember, HipRaker).AcrossSlope_degrees
			Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.JackRafter"
				Return CType(ParentMember, JackRafter).AcrossSlope_degrees
		End Select
	End Function

#End Region

End Class

''' <summary>
''' Read-only view for a property grid. It exposes only the parent member id, labelled through
''' DisplayName, with the sorter below as its type converter.
''' </summary>
<TypeConverter(GetType(MemberPurlinListUISort))> _
Public Class MemberPurlinListUIAdaptor
	Inherits DisplayNameObject

#Region " Privates "

	Private _memberPurlinList As MemberPurlinList

#End Region

#Region " Constructors "

	Public Sub New(ByVal memberPurlinList As MemberPurlinList)
		_memberPurlinList = memberPurlinList
	End Sub

#End Region

#Region " Properties "

	<DisplayName("Parent Member ID")> _
	Public ReadOnly Property ParentMemberId() As String
		Get
			Return _memberPurlinList.ParentMemberId
		End Get
	End Property

#End Region

End Class

Friend Class MemberPurlinListUISort
	Inherits BaseSorter

	Public Sub New()
		' Sets the sort order to the adaptor's single exposed property.
		SortOrder = New String() {"ParentMemberId"}
	End Sub
End Class
