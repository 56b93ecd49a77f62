''' <summary>
''' Keeps one coefficient frame per building frame of the project. Calculate rebuilds the whole list
''' whenever the two counts differ and otherwise recalculates the existing frames in place. The
''' parent has to be the ExternalPressureCoefficients object, because OverrideCalculatedResults
''' reads and writes that object's flag instead of storing one of its own.
''' </summary>
Public Class ExternalPressureCoefficientFrames
	Inherits CollectionBase

	Private _parent As Object = Nothing


#Region "Properties"
	<Xml.Serialization.XmlIgnore()> _
	Public Property Parent() As Object
		Get
			Return Me._parent
		End Get
		Set(ByVal Value As Object)
			Me._parent = Value
		End Set
	End Property

	Public Property OverrideCalculatedResults() As Boolean
		Get
			Return CType(Me._parent, ExternalPressureCoefficients).OverrideCalculatedResults
		End Get

		Set(ByVal Value As Boolean)
			CType(Me._parent, ExternalPressureCoefficients).OverrideCalculatedResults = Value
		End Set
	End Property
#End Region


#Region "Constructor Methods"
	Public Sub New()
		MyBase.New()
		Me._parent = Nothing
       End Sub

	Public Sub New(ByVal parent As Object)
		Me.New()
		Me._parent = parent
	End Sub
#End Region

#Region "Collection Members"
	Default Public ReadOnly Property Item(ByVal index As Integer) As ExternalPressureCoefficientFrame
		Get
			Return CType(List(index), ExternalPressureCoefficientFrame)
		End Get
	End Property

       Public Function Add(ByVal value As ExternalPressureCoefficientFrame) As Integer
           Dim returnValue As Integer

           value.Parent = Me
           returnValue = List.Add(value)
           ' Index 0 becomes frame number 1.
           value.FrameNumber = returnValue + 1

           Return returnValue
       End Function
#End Region

#Region "Calculate Functions"
       Public Sub Calculate(ByVal parentProject As Project)
           Dim newPressureCoefficientFrame As ExternalPressureCoefficientFrame
           Dim buildingFrame As BuildingDimensionsFrame

           ' Example: 2 stored frames against 3 building frames clears the list and builds frames
           ' 1 to 3 afresh, dropping whatever the old frames and their zones held.
           If Me.Count <> parentProject.BuildingDimensions.BuildingDimensionsFrames.Count Then
               'Rebuild externalPressureCoefficientFrames
               Me.Clear()

               For Each buildingFrame In parentProject.BuildingDimensions.BuildingDimensionsFrames
                   ' The frame is added before Calculate so that it already has its number.
                   newPressureCoefficientFrame = New ExternalPressureCoefficientFrame(Me)
                   Me.Add(newPressureCoefficientFrame)
                   newPressureCoefficientFrame.Calculate(parentProject)
               Next
           Else
               For Each buildingFrame In parentProject.BuildingDimensions.BuildingDimensionsFrames
                   ' Each building frame's Index is used directly as a zero-based position in this
                   ' list.
                   Me.Item(buildingFrame.Index).Calculate(parentProject)
               Next
           End If
	End Sub
#End Region

End Class
