''' <summary>
''' Top of the coefficient tree: it holds the list of roof frames and the override flag that the
''' zones below consult when choosing between calculated and overridden coefficients. Calculate
''' casts its parent to Project and hands it down, so this object must be attached to a Project
''' first.
''' </summary>
Public Class ExternalPressureCoefficients
	Private _parent As Object = Nothing

	Private _overrideCalculatedResults As Boolean = False

	Private _roofExternalPressureCoefficientFrames As ExternalPressureCoefficientFrames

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
			Return Me._overrideCalculatedResults
		End Get

		Set(ByVal Value As Boolean)
			Me._overrideCalculatedResults = Value
		End Set
	End Property

	Public Property RoofExternalPressureCoefficientFrames() As ExternalPressureCoefficientFrames
		Get
			Return Me._roofExternalPressureCoefficientFrames
		End Get

		Set(ByVal Value As ExternalPressureCoefficientFrames)
			Me._roofExternalPressureCoefficientFrames = Value
		End Set
	End Property
#End Region


#Region "Constructor Methods"
       Public Sub New()
           Me._parent = Nothing

           Me._overrideCalculatedResults = False

           ' Created with this object as parent so that the frames can reach the override flag.
           Me._roofExternalPressureCoefficientFrames = New ExternalPressureCoefficientFrames(Me)
	End Sub

	Public Sub New(ByVal parent As Object)
		Me.New()
		Me._parent = parent
	End Sub
#End Region

#Region "Calculate Functions"
       Public Sub Calculate()
           Dim parentProject As Project

           ' A parent that is not a Project throws here; Nothing passes this cast and fails once
           ' the frames read the project's building dimensions.
           parentProject = CType(Me._parent, Project)
           Me._roofExternalPressureCoefficientFrames.Calculate(parentProject)
       End Sub
#End Region

   End Class
