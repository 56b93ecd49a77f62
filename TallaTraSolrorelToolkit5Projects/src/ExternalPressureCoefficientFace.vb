''' <summary>
''' Holds the zones for one building face, records which face that is, and passes a frame's
''' calculation to those zones together with the face. The constructor assigns the zones through the
''' property, so their Parent points back here, and the zones' members follow that link when
''' climbing toward the override flag. The owning collection's Add sets Face.
''' </summary>
Public Class ExternalPressureCoefficientFace
	Private _parent As Object = Nothing

	Private _face As Project.Faces

	Private _externalPressureCoefficientZones As ExternalPressureCoefficientZones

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

	Public Property Face() As Project.Faces
		Get
			Return Me._face
		End Get

		Set(ByVal Value As Project.Faces)
			Me._face = Value
		End Set
	End Property

	Public Property ExternalPressureCoefficientZones() As ExternalPressureCoefficientZones
		Get
			Return Me._externalPressureCoefficientZones
		End Get
		Set(ByVal Value As ExternalPressureCoefficientZones)
			' A Nothing value throws here, before the field changes.
			Value.Parent = Me
			Me._externalPressureCoefficientZones = Value
		End Set
	End Property
#End Region


#Region "Constructor Methods"
       Public Sub New()
           Me._parent = Nothing

           Me.ExternalPressureCoefficientZones = New ExternalPressureCoefficientZones
       End Sub

       Public Sub New(ByVal parent As Object)
           Me.New()
           Me._parent = parent
       End Sub
#End Region

#Region "Calculate Functions"
       Public Sub Calculate(ByVal parentProject As Project, ByVal frameNumber As Integer)
           Me._externalPressureCoefficientZones.Calculate(parentProject, frameNumber, Me._face)
       End Sub
#End Region

   End Class
