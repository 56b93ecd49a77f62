Imports TallaTra.Drawing
#Region "Complex Public Classes"
''' <summary>
''' Section description exchanged as one XML element. Import and Export use the same attribute
''' names, so a section written here reads back into the same four fields.
''' </summary>
Public Class SectionSize
	Private _sectionName As String
	Public Property SectionName() As String
		Get
			Return _sectionName
		End Get
		Set(ByVal Value As String)
			_sectionName = Value
		End Set
	End Property

	Private _manufacturer As String
	Public Property Manufacturer() As String
		Get
			Return _manufacturer
		End Get
		Set(ByVal Value As String)
			_manufacturer = Value
		End Set
	End Property

	Private _rangeName As String
	Public Property RangeName() As String
		Get
			Return _rangeName
		End Get
		Set(ByVal Value As String)
			_rangeName = Value
		End Set
	End Property

	Private _slope As Short
	Public Property Slope() As Short
		Get
			Return _slope
		End Get
		Set(ByVal Value As Short)
			_slope = Value
		End Set
	End Property

	''' <summary>
	''' Attributes are matched by exact, case-sensitive name. Unknown ones are ignored and
	''' missing ones leave the field as it was. Slope is converted from text implicitly, so
	''' non-numeric text or a value outside the Short range throws rather than being skipped.
	''' </summary>
	Friend Sub Import(ByVal sourceAttributes As System.Xml.XmlAttributeCollection)
		For Each a As System.Xml.XmlAttribute In sourceAttributes
			With a
				Select Case .Name
					Case "SectionName"
						_sectionName = .InnerText
					Case "Manufacturer"
						_manufacturer = .InnerText
					Case "RangeName"
						_rangeName = .InnerText
					Case "Slope"
						_slope = .InnerText
				End Select
			End With
		Next
	End Sub

	''' <summary>
	''' Unlike Coordinates.Export, this opens and closes its own SectionSize element, so the
	''' caller must not wrap it in one.
	''' </summary>
	Public Sub Export(ByVal xmlTextWriter As System.Xml.XmlTextWriter)

		With xmlTextWriter
			.WriteStartElement("SectionSize")
			.WriteAttributeString("SectionName", _sectionName)
			.WriteAttributeString("Manufacturer", _manufacturer)
			.WriteAttributeString("RangeName", _rangeName)
			.WriteAttributeString("Slope", _slope.ToString)
			.WriteEndElement()
		End With

	End Sub
End Class

   Public Class PortalTransferHeader
       Public Property TransferPath As String = ""
       Private _jobNumber As String = ""
       Public Property JobNumber() As String
           Get
               Return _jobNumber
           End Get
           Set(ByVal Value As String)
               If Value <> _jobNumber Then
                   _jobNumber = Value
               End If
           End Set
       End Property

       Public Property Title As String = ""
       Public Property [Structure] As String = ""
       Public Property Engineer As String = ""
       Public Property Client As String = ""
       Public Property Notes As String = ""

       Public Property Created As Date = Nothing
       Public Property LastModified As Date = Nothing

       ''' <summary>
       ''' Properties are paired by their position in the two descriptor lists, not looked up by
       ''' name. Each destination property is first cleared to Nothing and only refilled when the
       ''' name at the same position matches. A mismatch therefore leaves it cleared rather than
       ''' keeping its old value. With the properties declared here, all String or Date, the copy
       ''' shares nothing that can change.
       ''' </summary>
       Public Sub CopyTo(ByVal destinationObject As PortalTransferHeader)
           'Exactly the same as the PropertyDef Copy method.

           Dim sourceObjectDescriptor As System.ComponentModel.PropertyDescriptorCollection
           Dim destinationObjectDescriptor As System.ComponentModel.PropertyDescriptorCollection
           Dim index As Integer

           sourceObjectDescriptor = System.ComponentModel.TypeDescriptor.GetProperties(Me)
           destinationObjectDescriptor = System.ComponentModel.TypeDescriptor.GetProperties(destinationObject)

           For index = 0 To sourceObjectDescriptor.Count - 1
               destinationObjectDescriptor(index).SetValue(destinationObject, Nothing)
               If destinationObjectDescriptor(index).Name = sourceObjectDescriptor(index).Name Then
                   destinationObjectDescriptor(index).SetValue(destinationObject, sourceObjectDescriptor(index).GetValue(Me))
               End If
           Next
       End Sub
   End Class

   Public Class Coordinates
       'We need x, y and z coordinates at various points in our public classes.
       'Some use metres, some use millimetres.
       'So we need just one public Class to store these coordinates, so that we can then
       'apply metres and millimetres constructors as necessary, as well as producing the
       'three different coordinates systems that we already use.

       Private _x As Double
       Public Property x() As Double
           Get
               Return _x
           End Get
           Set(ByVal Value As Double)
               _x = Value
           End Set
       End Property

       Private _y As Double
       Public Property y() As Double
           Get
               Return _y
           End Get
           Set(ByVal Value As Double)
               _y = Value
           End Set
       End Property

       Private _z As Double
       Public Property z() As Double
           Get
               Return _z
           End Get
           Set(ByVal Value As Double)
               _z = Value
           End Set
       End Property

       Public Sub New()
           MyBase.New()
       End Sub

       Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
           'Creates a new coordinate.
           'Coordinates shoud be in metres at this point.
           'QUESTION
           'Should we store them as Metres or mm?

           Me.New() 'this seems to be required if sub new() is defined explicitly
           _x = x
           _y = y
           _z = z
       End Sub

       Public Sub New(ByVal point As Point3DR)
           'The 3D metre coordinate system used internally by the application.

           Me.New(point.X, point.Y, point.Z)
       End Sub

       ''' <summary>
       ''' Screen Y grows downwards, so y is measured up from the bottom border. Example:
       ''' viewHeight 500, leftBorder 30, bottomBorder 20 and point (130, 80) give x = 100, y =
       ''' 400, z = 0.
       ''' </summary>
       Public Sub New(ByVal point As System.Drawing.Point, ByVal viewHeight As Double, ByVal leftBorder As Double, ByVal bottomBorder As Double)
           'The two dimensional mm coordinate systems used for drawing the element.
           'We might want to Add in the code to convert to mm.
           'QUESTION:
           'What are we using for the z coordinate in 2D space?
           'We shall use zero.
           Me.New(point.X - leftBorder, (viewHeight - bottomBorder) - point.Y, 0)
       End Sub

       Public Function ToPoint2DR() As Point2DR
           'Needs to return the model coordinates in Metres.
           Return New Point2DR(_x, _y)
       End Function

       Public Function ToPoint3DR() As Point3DR
           'Needs to return the model coordinates in Metres.
           Return New Point3DR(_x, _y, _z)
       End Function

       ''' <summary>
       ''' Reverses the screen-point constructor for x and y. With the same borders, (100, 400)
       ''' maps back to (130, 80).
       ''' </summary>
       Public Function ToPoint3DR_OnScreenPlan(ByVal viewHeight As Double, ByVal leftBorder As Double, ByVal bottomBorder As Double) As Point3DR
           'Due to temporary inconsistancy in toolkit5, we need to return the z axis Height in y and the y axis depth in z.
           Return New Point3DR((_x + leftBorder), (viewHeight - bottomBorder) - _y, _z)
       End Function

       ''' <summary>
       ''' Across view: model x runs across the screen, model z (height) runs up it, and model y
       ''' goes in the third slot.
       ''' </summary>
       Public Function ToPoint3DR_OnScreenAcross(ByVal viewHeight As Double, ByVal leftBorder As Double, ByVal bottomBorder As Double) As Point3DR
           'Due to temporary inconsistancy in toolkit5, we need to return the z axis Height in y and the y axis depth in z.
           Return New Point3DR((_x + leftBorder), (viewHeight - bottomBorder) - _z, _y)
       End Function

       ''' <summary>
       ''' Along view: model y runs across the screen, model z runs up it, and model x goes in the
       ''' third slot.
       ''' </summary>
       Public Function ToPoint3DR_OnScreenAlong(ByVal viewHeight As Double, ByVal leftBorder As Double, ByVal bottomBorder As Double) As Point3DR
           'Due to temporary inconsistancy in toolkit5, we need to return the z axis Height in y and the y axis depth in z.
           Return New Point3DR((_y + leftBorder), (viewHeight - bottomBorder) - _z, _x)
       End Function

       Public Overrides Function ToString() As String
           Return String.Format("x = {0}, y = {1}, z = {2}", _x, _y, _z)
       End Function

       ''' <summary>
       ''' Text is converted to Double using the current culture, the same way Export writes it, so
       ''' both directions follow that culture's decimal separator. Non-numeric text throws. Absent
       ''' attributes leave the coordinate unchanged.
       ''' </summary>
       Friend Sub Import(ByVal sourceAttributes As System.Xml.XmlAttributeCollection)
           For Each a As System.Xml.XmlAttribute In sourceAttributes
               With a
                   Select Case .Name
                       Case "XCoord"
                           _x = .InnerText
                       Case "YCoord"
                           _y = .InnerText
                       Case "ZCoord"
                           _z = .InnerText
                   End Select
               End With
           Next
       End Sub

       ''' <summary>
       ''' Writes attributes only. The caller must already have opened an element, as Sleeve.Export
       ''' does for CentreCoords, or the writer throws.
       ''' </summary>
       Public Sub Export(ByVal xmlTextWriter As System.Xml.XmlTextWriter)
           With xmlTextWriter
               .WriteAttributeString("XCoord", _x.ToString)
               .WriteAttributeString("YCoord", _y.ToString)
               .WriteAttributeString("ZCoord", _z.ToString)
           End With
       End Sub

   End Class
#End Region

#Region "Collection Public Classes"

''' <summary>
''' Parent must be set to the owning Purlin, Rail or EavesBeam before Import. Each member's
''' MemberId setter reads Parent.Parent to find the frame geometry.
''' </summary>
Public Class SupportMembers
	Inherits System.Collections.CollectionBase

	Private _parent As Object
	Public Property Parent() As Object
		Get
			Return _parent
		End Get
		Set(ByVal Value As Object)
			_parent = Value
		End Set
	End Property

	Friend Sub Import(ByVal innerText As String)
		'Split the string
		Dim itemArray As String()
		' The text is trimmed and then split on single spaces, so "R1 R2 " from Export gives
		' two ids. Doubled spaces give empty ids, and empty text gives one empty id. An empty
		' id does not trigger the member lookup.
		itemArray = Split(innerText.Trim, " ")

		Dim supportMemberId As String
		Dim newMember As TallaTra.Solrorel.Toolkit5.Links.Fastrak.SupportMember
		For Each supportMemberId In itemArray
			newMember = New TallaTra.Solrorel.Toolkit5.Links.Fastrak.SupportMember
			' Must come before MemberId, because the MemberId setter dereferences Parent.
			newMember.Parent = Me
			newMember.MemberId = supportMemberId
			Add(newMember)
		Next
	End Sub

	Public Sub Export(ByVal xmlTextWriter As System.Xml.XmlTextWriter)

		' An empty collection writes no element at all. Ids are joined with a trailing space,
		' which Import trims off.
		If Count > 0 Then
			Dim supportMemberIds As String
			supportMemberIds = ""
			Dim memberItem As SupportMember
			For Each memberItem In Me
				supportMemberIds = supportMemberIds & memberItem.MemberId & " "
			Next
			xmlTextWriter.WriteElementString("SupportMemberId", supportMemberIds)
		End If

	End Sub

	Default Public ReadOnly Property Item(ByVal index As Integer) As TallaTra.Solrorel.Toolkit5.Links.Fastrak.SupportMember
		Get
			Return CType(Me.List(index), TallaTra.Solrorel.Toolkit5.Links.Fastrak.SupportMember)
		End Get
	End Property

	Public Function Add(ByVal value As TallaTra.Solrorel.Toolkit5.Links.Fastrak.SupportMember) As Integer
		Return Me.List.Add(value)
	End Function
End Class
#End Region

#Region "Complex Public Class"

Public Class SupportMember
	Private _parent As SupportMembers
	Public Property Parent() As SupportMembers
		Get
			Return _parent
		End Get
		Set(ByVal Value As SupportMembers)
			_parent = Value
		End Set
	End Property

	'readonly
	Private _member As Object
	''' <summary>
	''' Only the MemberId setter assigns this.
	''' </summary>
	Public ReadOnly Property Member() As Object
		Get
			Return _member
		End Get
	End Property

	Private _memberId As String
	Public Property MemberId() As String
		Get
			Return _memberId
		End Get
		Set(ByVal Value As String)
			' The lookup only runs when the id changes. Setting the same id again does not
			' refresh Member after the geometry changes.
			If Value <> _memberId Then
				_memberId = Value
				'find the member object from this value and set it to to the Member property
				'this will only ever be a purlin or a rail.
				Dim geometry As FrameGeometry
				' Matched on the exact full type name. A subclass of these types matches no
				' case, so geometry stays Nothing and the With block throws.
				Select Case _parent.Parent.GetType.ToString
					Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.Purlin"
						geometry = CType(_parent.Parent, Purlin).Parent.Parent.Parent.Parent.FrameGeometry
					Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.Rail"
						geometry = CType(_parent.Parent, Rail).Parent.Parent.Parent.Parent.FrameGeometry
					Case "TallaTra.Solrorel.Toolkit5.Links.Fastrak.EavesBeam"
						geometry = CType(_parent.Parent, EavesBeam).Parent.Parent.Parent.Parent.FrameGeometry
				End Select
				With geometry
					Dim rafterItem As Rafter
					_member = Nothing
					' Searched in this order: rafters, then hip rakers, then jack rafters. The
					' first member with a matching id wins, and no match leaves Member as
					' Nothing.
					For Each rafterItem In .RafterList
						If rafterItem.MemberId = _memberId Then
							_member = rafterItem
							Exit For
						End If
					Next
					If _member Is Nothing Then
						Dim hipRakerItem As HipRaker
						For Each hipRakerItem In .HipRakerList
							If hipRakerItem.MemberId = _memberId Then
								_member = hipRakerItem
								Exit For
							End If
						Next
					End If
					If _member Is Nothing Then
						Dim jackRafterItem As JackRafter
						For Each jackRafterItem In .JackRafterList
							If jackRafterItem.MemberId = _memberId Then
								_member = jackRafterItem
								Exit For
							End If
						Next
					End If
				End With
			End If
		End Set
	End Property
End Class
#End Region
