' Groups the project-level inputs (references, site, loads, wind and snow data, plus change
' control) under one owner and moves them between XML and objects. Import dispatches each child
' node by element name to the matching part. Export writes the parts inside a General element in a
' fixed order.
Imports System.Xml

Public Class General
#Region " Privates "

	''' <summary>
	''' Set only by Import or the Parent property; Nothing on a new instance.
	''' </summary>
	Private _parent As PortalTransfer
	Private _changeControl As New ChangeControl
	Private _projectReferences As New ProjectReferences
	Private _siteDetails As New SiteDetails
	Private _buildingLoads As New BuildingLoads
	Private _basicWindData As New BasicWindData
	Private _basicSnowData As New BasicSnowData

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

	Public Property ProjectReferences() As ProjectReferences
		Get
			Return _projectReferences
		End Get
		Set (ByVal Value As ProjectReferences)
			_projectReferences = Value
		End Set
	End Property

	Public Property SiteDetails() As SiteDetails
		Get
			Return _siteDetails
		End Get
		Set (ByVal Value As SiteDetails)
			_siteDetails = Value
		End Set
	End Property

	Public Property BuildingLoads() As BuildingLoads
		Get
			Return _buildingLoads
		End Get
		Set (ByVal Value As BuildingLoads)
			_buildingLoads = Value
		End Set
	End Property

	Public Property BasicWindData() As BasicWindData
		Get
			Return _basicWindData
		End Get
		Set (ByVal Value As BasicWindData)
			_basicWindData = Value
		End Set
	End Property

	Public Property BasicSnowData() As BasicSnowData
		Get
			Return _basicSnowData
		End Get
		Set (ByVal Value As BasicSnowData)
			_basicSnowData = Value
		End Set
	End Property

#End Region

#Region " Friends "

	''' <summary>
	''' Dispatch is by element name alone, so source order is free and unrecognised names are
	''' ignored. The names matched here (References, Site, Loads, Wind, Snow) are not written by
	''' this class, because each part's own Export chooses the element it writes.
	''' </summary>
	Friend Sub [Import] (ByVal parent As PortalTransfer, ByVal sourceNodes As XmlNodeList)
		_parent = parent
		For Each sourceNode As XmlNode In sourceNodes
			With sourceNode
				Select Case .Name
					Case "ChangeControl" : _changeControl.Import(.Attributes)
					' Apart from change control, each part receives only child nodes, so
					' attributes on these elements are not passed on.
					Case "References" : _projectReferences.Import(.ChildNodes)
					Case "Site" : _siteDetails.Import(.ChildNodes)
					Case "Loads" : _buildingLoads.Import(.ChildNodes)
					Case "Wind" : _basicWindData.Import(.ChildNodes)
					Case "Snow" : _basicSnowData.Import(.ChildNodes)
				End Select
			End With

		Next
	End Sub

	''' <summary>
	''' Unlike Import, this is Public. Parts are written in the order change control, references,
	''' site, loads, wind, snow.
	''' </summary>
	Public Sub [Export] (ByVal xmlTextWriter As XmlTextWriter)
		With xmlTextWriter
			.WriteStartElement("General")
			_changeControl.Export(xmlTextWriter)
			_projectReferences.Export(xmlTextWriter)
			_siteDetails.Export(xmlTextWriter)
			_buildingLoads.Export(xmlTextWriter)
			_basicWindData.Export(xmlTextWriter)
			_basicSnowData.Export(xmlTextWriter)
			.WriteEndElement()
		End With
	End Sub

#End Region

End Class
