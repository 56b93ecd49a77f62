Imports System.ComponentModel

'********* MultibeamSection ***********
<TypeConverter(GetType(MultibeamSectionUISort))> _
Public Class MultibeamSectionUIAdaptor
       Inherits DisplayNameObject

       ''' <summary>
       ''' Must not be Nothing; each property reads and writes straight through it.
       ''' </summary>
       Private _multibeamSection As MultibeamSection

	''' <summary>
	''' The description appears in the grid's help area under the caption.
	''' </summary>
	<Description("This section's reference")> _
	<DisplayName("Section Reference")> _
	Public Property SectionReference() As String
		Get
			Return _multibeamSection.SectionReference
		End Get
		Set(ByVal value As String)
			' The new text goes to the wrapped section unchanged, because this adaptor applies no
			' trimming, empty check or uniqueness rule to the reference.
			_multibeamSection.SectionReference = value
		End Set
	End Property

	''' <summary>
	''' Integer, unlike the other dimensions, so the grid accepts only whole numbers for the
	''' depth.
	''' </summary>
	<DisplayName("Section Depth (mm)")> _
	Public Property SectionDepth_mm() As Integer
		 Get
			 Return _multibeamSection.SectionDepth_mm
		 End Get
		Set(ByVal value As Integer)
			' The whole number from the grid is handed on as is, and this adaptor applies no range
			' limit to the depth.
			_multibeamSection.SectionDepth_mm = value
		End Set
	End Property

	''' <summary>
	''' The caption and its unit are only what the grid shows. The sort list in
	''' MultibeamSectionUISort matches on the property name, so renaming a property means editing
	''' that list, while changing a caption does not.
	''' </summary>
	<DisplayName("Flange Width (mm)")> _
	Public Property FlangeWidth_mm() As Single
		Get
			Return _multibeamSection.FlangeWidth_mm
		End Get
		Set(ByVal value As Single)
			_multibeamSection.FlangeWidth_mm = value
		End Set
	End Property

	<DisplayName("Middle Web Height (mm)")> _
	 Public Property MiddleWebHeight_mm() As Single
		Get
			Return _multibeamSection.MiddleWebHeight_mm
		End Get
		Set(ByVal value As Single)
			_multibeamSection.MiddleWebHeight_mm = value
		End Set
	End Property

	<DisplayName("Overall Gauge Thickness (mm)")> _
	 Public Property OverallGaugeThickness_mm() As Single
		Get
			Return _multibeamSection.OverallGaugeThickness_mm
		End Get
		Set(ByVal value As Single)
			_multibeamSection.OverallGaugeThickness_mm = value
		End Set
	End Property

	<DisplayName("Lip Width (mm)")> _
	Public Property LipWidth_mm() As Single
		Get
			Return _multibeamSection.LipWidth_mm
		End Get
		Set(ByVal value As Single)
			_multibeamSection.LipWidth_mm = value
		End Set
	End Property

	<DisplayName("Lip Height (mm)")> _
	Public Property LipHeight_mm() As Single
		Get
			Return _multibeamSection.LipHeight_mm
		End Get
		Set(ByVal value As Single)
			_multibeamSection.LipHeight_mm = value
		End Set
	End Property

	''' <summary>
	''' The outer and inner web radii are separate properties, so the grid can set either one
	''' without the other. Nothing here keeps the inner radius below the outer.
	''' </summary>
	<DisplayName("Web Arc Radius Outer (mm)")> _
	Public Property WebArcRadiusOuter_mm() As Single
		Get
			 Return _multibeamSection.WebArcRadiusOuter_mm
		End Get
		Set(ByVal value As Single)
			_multibeamSection.WebArcRadiusOuter_mm = value
		End Set
	End Property

	<DisplayName("Web Arc Radius Inner (mm)")> _
	Public Property WebArcRadiusInner_mm() As Single
		Get
			Return _multibeamSection.WebArcRadiusInner_mm
		End Get
		Set(ByVal value As Single)
			_multibeamSection.WebArcRadiusInner_mm = value
		End Set
	End Property

	<DisplayName("Flange Arc Radius Outer (mm)")> _
	 Public Property FlangeArcRadiusOuter_mm() As Single
		Get
			Return _multibeamSection.FlangeArcRadiusOuter_mm
		End Get
		Set(ByVal value As Single)
			_multibeamSection.FlangeArcRadiusOuter_mm = value
		End Set
	End Property

	''' <summary>
	''' This pairs with FlangeArcRadiusOuter_mm above, and as with the web radii, the two are edited
	''' independently.
	''' </summary>
	<DisplayName("Flange Arc Radius Inner (mm)")> _
	Public Property FlangeArcRadiusInner_mm() As Single
		Get
			Return _multibeamSection.FlangeArcRadiusInner_mm
		End Get
		Set(ByVal value As Single)
			_multibeamSection.FlangeArcRadiusInner_mm = value
		End Set
	End Property

	<DisplayName("Web Indent (mm)")> _
	Public Property WebIndent_mm() As Single
		Get
			Return _multibeamSection.WebIndent_mm
		End Get
		Set(ByVal value As Single)
			_multibeamSection.WebIndent_mm = value
		End Set
	End Property

       ''' <summary>
       ''' This property is declared last and named last in the SortOrder array. A property added
       ''' after it needs its name appended to that array as well.
       ''' </summary>
       <DisplayName("Outer Web Height (mm)")> _
       Public Property OuterWebHeight_mm() As Single
           Get
               Return _multibeamSection.OuterWebHeight_mm
           End Get
           Set(ByVal value As Single)
               _multibeamSection.OuterWebHeight_mm = value
           End Set
       End Property
       ''' <summary>
       ''' The only constructor takes the section, so no instance can be made without one. Passing
       ''' Nothing is accepted here but makes every later get or set throw a NullReferenceException.
       ''' </summary>
       Public Sub New(ByVal section As MultibeamSection)

           ' The field is set only here, so the adaptor stays bound to this one section for its
           ' lifetime.
           _multibeamSection = section

       End Sub

   End Class

''' <summary>
''' The TypeConverter attribute on MultibeamSectionUIAdaptor names this class, which is how the
''' adaptor gets this ordering. Its only work of its own is filling SortOrder in the constructor.
''' </summary>
Friend Class MultibeamSectionUISort
       Inherits BaseSorter
       Public Sub New()
           ' Thirteen names, one per property above, in declaration order. A name missing or
           ' misspelt here moves that property after the listed ones.
           MyBase.SortOrder = New String() {"SectionReference", "SectionDepth_mm", "FlangeWidth_mm", "MiddleWebHeight_mm", _
               "OverallGaugeThickness_mm", "LipWidth_mm", "LipHeight_mm", "WebArcRadiusOuter_mm", "WebArcRadiusInner_mm", "FlangeArcRadiusOuter_mm", _
               "FlangeArcRadiusInner_mm", "WebIndent_mm", "OuterWebHeight_mm"}
       End Sub
   End Class
