' Holds one frame's structural model as separate member collections plus change control, moves it
' between XML and objects, and reports the model's overall extents. Import routes each child node
' by element name to the matching collection. Export writes the collections back inside a
' FrameGeometry element in a fixed order. The six extent properties fold the per-collection
' extents into a single minimum or maximum. Import and the extents both work on whichever
' collection objects the setters last installed.
Imports System.Xml

Public Class FrameGeometry
#Region " Privates "

	''' <summary>
	''' Back-reference to the owning transfer object. Only Import or the Parent property sets it, so
	''' it stays Nothing on a freshly constructed instance.
	''' </summary>
	Private _parent As PortalTransfer
	''' <summary>
	''' Every part is created up front, so Import and the extent properties find a non-Nothing field
	''' unless a setter assigns one.
	''' </summary>
	Private _changeControl As New ChangeControl
	Private _gridLineList As New GridLineList
	Private _columnList As New ColumnList
	Private _rafterList As New RafterList
	Private _gablePostList As New GablePostList
	Private _parapetList As New ParapetList
	Private _canopyList As New CanopyList
	Private _hipRakerList As New HipRakerList
	Private _jackRafterList As New JackRafterList

#End Region

#Region " Properties "


	Public Property Parent() As PortalTransfer
		Get
			Return _parent
		End Get
		Set (ByVal Value As PortalTransfer)
			_parent = Value
		End Set
	End Property

	Public Property ChangeControl() As ChangeControl
		Get
			Return _changeControl
		End Get
		Set (ByVal Value As ChangeControl)
			_changeControl = Value
		End Set
	End Property

	''' <summary>
	''' Setters swap the collection object without touching its contents or parent. A later Import
	''' writes into whichever object is installed at that time.
	''' </summary>
	Public Property GridLineList() As GridLineList
		Get
			Return _gridLineList
		End Get
		Set (ByVal s As GridLineList)
			_gridLineList = s
		End Set
	End Property

	Public Property ColumnList() As ColumnList
		Get
			Return _columnList
		End Get
		Set (ByVal s As ColumnList)
			_columnList = s
		End Set
	End Property

	Public Property RafterList() As RafterList
		Get
			Return _rafterList
		End Get
		Set (ByVal s As RafterList)
			_rafterList = s
		End Set
	End Property

	Public Property GablePostList() As GablePostList
		Get
			Return _gablePostList
		End Get
		Set (ByVal s As GablePostList)
			_gablePostList = s
		End Set
	End Property

	Public Property ParapetList() As ParapetList
		Get
			Return _parapetList
		End Get
		Set (ByVal s As ParapetList)
			_parapetList = s
		End Set
	End Property

	Public Property CanopyList() As CanopyList
		Get
			Return _canopyList
		End Get
		Set (ByVal s As CanopyList)
			_canopyList = s
		End Set
	End Property

	Public Property HipRakerList() As HipRakerList
		Get
			Return _hipRakerList
		End Get
		Set (ByVal s As HipRakerList)
			_hipRakerList = s
		End Set
	End Property

	Public Property JackRafterList() As JackRafterList
		Get
			Return _jackRafterList
		End Get
		Set (ByVal s As JackRafterList)
			_jackRafterList = s
		End Set
	End Property


#End Region

#Region " Friends "

	''' <summary>
	''' Expects the child nodes of a FrameGeometry element, not the element itself. Dispatch is by
	''' element name only, so source order is free and unknown names are skipped silently. A name
	''' that appears twice calls Import twice on the same collection object.
	''' </summary>
	Friend Sub [Import] (ByVal parent As PortalTransfer, ByVal sourceNodes As XmlNodeList)
		_parent = parent
		For Each sourceNode As XmlNode In sourceNodes
			With sourceNode
				Select Case .Name
					' Change control is read from its attributes alone; its child nodes are not
					' passed on.
					Case "ChangeControl" : _changeControl.Import(.Attributes)
					Case "GridLineList"   : _gridLineList.Import(.Attributes, .ChildNodes)
					Case "ColumnList"   : _columnList.Import(.Attributes, .ChildNodes)
					Case "RafterList"   : _rafterList.Import(.Attributes, .ChildNodes)
					Case "GablePostList"   : _gablePostList.Import(.Attributes, .ChildNodes)
					Case "ParapetList"   : _parapetList.Import(.Attributes, .ChildNodes)
					Case "CanopyList"   : _canopyList.Import(.Attributes, .ChildNodes)
					Case "HipRakerList"   : _hipRakerList.Import(.Attributes, .ChildNodes)
					Case "JackRafterList"   : _jackRafterList.Import(.Attributes, .ChildNodes)
				End Select
			End With

		Next
	End Sub

	''' <summary>
	''' Writes one FrameGeometry element whose children follow the fixed order below. Import does
	''' not depend on that order, but changing it changes the produced document.
	''' </summary>
	Friend Sub [Export] (ByVal xmlTextWriter As XmlTextWriter)
		With xmlTextWriter
			.WriteStartElement("FrameGeometry")
			_changeControl.Export(xmlTextWriter)
			_gridLineList.Export(xmlTextWriter)
			_columnList.Export(xmlTextWriter)
			_rafterList.Export(xmlTextWriter)
			_gablePostList.Export(xmlTextWriter)
			_parapetList.Export(xmlTextWriter)
			_canopyList.Export(xmlTextWriter)
			_hipRakerList.Export(xmlTextWriter)
			_jackRafterList.Export(xmlTextWriter)
			.WriteEndElement()
		End With
	End Sub

#End Region

#Region " Functions "

	''' <summary>
	''' Starts at Double.MaxValue and lowers it through each collection, giving the smallest X
	''' across all of them. Grid lines count toward X through their distance along the building. For
	''' example, grid lines from 0 and columns from -150 give -150. If no collection reports
	''' anything below Double.MaxValue, that value is returned unchanged.
	''' </summary>
	Public ReadOnly Property MinimumXCoordinate_mm() As Double
		Get
			Dim min As Double = Double.MaxValue
			min = Math.Min(min, _gridLineList.MinimumDistanceAlongBuilding_mm)
			min = Math.Min(min, _columnList.MinimumXCoordinate_mm)
			min = Math.Min(min, _rafterList.MinimumXCoordinate_mm)
			min = Math.Min(min, _gablePostList.MinimumXCoordinate_mm)
			min = Math.Min(min, _parapetList.MinimumXCoordinate_mm)
			min = Math.Min(min, _canopyList.MinimumXCoordinate_mm)
			min = Math.Min(min, _hipRakerList.MinimumXCoordinate_mm)
			min = Math.Min(min, _jackRafterList.MinimumXCoordinate_mm)
			Return min
		End Get
	End Property

	''' <summary>
	''' Grid lines take no part in Y or Z; only the member collections do.
	''' </summary>
	Public ReadOnly Property MinimumYCoordinate_mm() As Double
		Get
			Dim min As Double = Double.MaxValue
			min = Math.Min(min, _columnList.MinimumYCoordinate_mm)
			min = Math.Min(min, _rafterList.MinimumYCoordinate_mm)
			min = Math.Min(min, _gablePostList.MinimumYCoordinate_mm)
			min = Math.Min(min, _parapetList.MinimumYCoordinate_mm)
			min = Math.Min(min, _canopyList.MinimumYCoordinate_mm)
			min = Math.Min(min, _hipRakerList.MinimumYCoordinate_mm)
			min = Math.Min(min, _jackRafterList.MinimumYCoordinate_mm)
			Return min
		End Get
	End Property

	Public ReadOnly Property MinimumZCoordinate_mm() As Double
		Get
			Dim min As Double = Double.MaxValue
			min = Math.Min(min, _columnList.MinimumZCoordinate_mm)
			min = Math.Min(min, _rafterList.MinimumZCoordinate_mm)
			min = Math.Min(min, _gablePostList.MinimumZCoordinate_mm)
			min = Math.Min(min, _parapetList.MinimumZCoordinate_mm)
			min = Math.Min(min, _canopyList.MinimumZCoordinate_mm)
			min = Math.Min(min, _hipRakerList.MinimumZCoordinate_mm)
			min = Math.Min(min, _jackRafterList.MinimumZCoordinate_mm)
			Return min
		End Get
	End Property

	''' <summary>
	''' Mirror of the minimum. It starts at Double.MinValue, the most negative double, and raises it
	''' through each collection, again including grid lines for X only.
	''' </summary>
	Public ReadOnly Property MaximumXCoordinate_mm() As Double
		Get
			Dim max As Double = Double.MinValue
			max = Math.Max(max, _gridLineList.MaximumDistanceAlongBuilding_mm)
			max = Math.Max(max, _columnList.MaximumXCoordinate_mm)
			max = Math.Max(max, _rafterList.MaximumXCoordinate_mm)
			max = Math.Max(max, _gablePostList.MaximumXCoordinate_mm)
			max = Math.Max(max, _parapetList.MaximumXCoordinate_mm)
			max = Math.Max(max, _canopyList.MaximumXCoordinate_mm)
			max = Math.Max(max, _hipRakerList.MaximumXCoordinate_mm)
			max = Math.Max(max, _jackRafterList.MaximumXCoordinate_mm)
			Return max
		End Get
	End Property

	Public ReadOnly Property MaximumYCoordinate_mm() As Double
		Get
			Dim max As Double = Double.MinValue
			max = Math.Max(max, _columnList.MaximumYCoordinate_mm)
			max = Math.Max(max, _rafterList.MaximumYCoordinate_mm)
			max = Math.Max(max, _gablePostList.MaximumYCoordinate_mm)
			max = Math.Max(max, _parapetList.MaximumYCoordinate_mm)
			max = Math.Max(max, _canopyList.MaximumYCoordinate_mm)
			max = Math.Max(max, _hipRakerList.MaximumYCoordinate_mm)
			max = Math.Max(max, _jackRafterList.MaximumYCoordinate_mm)
			Return max
		End Get
	End Property

	Public ReadOnly Property MaximumZCoordinate_mm() As Double
		Get
			Dim max As Double = Double.MinValue
			max = Math.Max(max, _columnList.MaximumZCoordinate_mm)
			max = Math.Max(max, _rafterList.MaximumZCoordinate_mm)
			max = Math.Max(max, _gablePostList.MaximumZCoordinate_mm)
			max = Math.Max(max, _parapetList.MaximumZCoordinate_mm)
			max = Math.Max(max, _canopyList.MaximumZCoordinate_mm)
			max = Math.Max(max, _hipRakerList.MaximumZCoordinate_mm)
			max = Math.Max(max, _jackRafterList.MaximumZCoordinate_mm)
			Return max
		End Get
	End Property

#End Region

End Class
