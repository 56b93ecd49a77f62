''' <summary>
''' Represents one building frame's faces and carries the one-based frame number that its collection
''' assigns in Add. Calculate passes the project and that number down to the faces, so the number
''' has to be set first, which the collection does by adding each frame before calculating it.
''' </summary>
Public Class ExternalPressureCoefficientFrame
	Private _parent As Object = Nothing

	Private _frameNumber As Integer = 0

	Private _externalPressureCoefficientFaces As ExternalPressureCoefficientFaces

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

	Public Property FrameNumber() As Integer
		Get
			Return Me._frameNumber
		End Get

		Set(ByVal Value As Integer)
			Me._frameNumber = Value
		End Set
	End Property

	Public Property ExternalPressureCoefficientFaces() As ExternalPressureCoefficientFaces
		Get
			Return Me._externalPressureCoefficientFaces
		End Get
		Set(ByVal Value As ExternalPressureCoefficientFaces)
			Value.Parent = Me
			Me._externalPressureCoefficientFaces = Value
		End Set
	End Property
#End Region


#Region "Constructor Methods"
	Public Sub New()
		Me._parent = Nothing

           Me._frameNumber = 0

           ' Assigning through the property makes the new faces collection point back to this
           ' frame.
           Me.ExternalPressureCoefficientFaces = New ExternalPressureCoefficientFaces()
	End Sub

	Public Sub New(ByVal parent As Object)
		Me.New()
		Me._parent = parent
	End Sub
#End Region

#Region "Calculate Functions"
       Public Sub Calculate(ByVal parentProject As Project)
           Me._externalPressureCoefficientFaces.Calculate(parentProject, Me._frameNumber)
       End Sub
#End Region

End Class
