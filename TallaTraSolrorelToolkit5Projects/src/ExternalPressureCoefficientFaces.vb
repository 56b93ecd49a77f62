''' <summary>
''' Holds one entry per face from Face1 to Face4 for a single frame, creating the entries on the
''' first Calculate and reusing them on later calls. Add numbers each face by its list position, and
''' Calculate later fetches faces by the enum's numeric value, so the two agree only while faces are
''' added in enum order through Add.
''' </summary>
Public Class ExternalPressureCoefficientFaces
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
	Default Public ReadOnly Property Item(ByVal index As Integer) As ExternalPressureCoefficientFace
		Get
			Return CType(List(index), ExternalPressureCoefficientFace)
		End Get
	End Property

	Public Function Add(ByVal value As ExternalPressureCoefficientFace) As Integer
		Dim returnValue As Integer

		value.Parent = Me
		returnValue = List.Add(value)
		' The index is zero-based: the third face added has index 2 and gets the enum value 2.
		value.Face = CType(returnValue, Project.Faces)

		Return returnValue
	End Function
#End Region

#Region "Calculate Functions"
       Public Sub Calculate(ByVal parentProject As Project, ByVal frameNumber As Integer)
           Dim externalPressureCoefficientFace As ExternalPressureCoefficientFace
           Dim addingFaces As Boolean
           Dim face As Project.Faces

           ' Only an empty list is filled; a partly filled one is indexed as it stands, and a
           ' missing position throws.
           addingFaces = (Me.Count = 0)

           For face = Project.Faces.Face1 To Project.Faces.Face4
               If addingFaces = True Then
                   externalPressureCoefficientFace = New ExternalPressureCoefficientFace()
                   Me.Add(externalPressureCoefficientFace)
               Else
                   externalPressureCoefficientFace = Me.Item(face)
               End If

               externalPressureCoefficientFace.Calculate(parentProject, frameNumber)
           Next
	End Sub
#End Region

   End Class
