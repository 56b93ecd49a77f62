' Presents the two section types and their collections to a property grid with readable labels and
' a fixed field order. Each adaptor holds a reference to a live section or collection and forwards
' every get and set to it, so edits land directly on the model object with no copy to commit. The
' TypeConverter attribute on each adaptor names a Friend sorter whose SortOrder lists that
' adaptor's property names. DisplayNameObject supplies the labels and the sorter supplies the
' order, so adding a property means adding it both to the adaptor and to the matching SortOrder.
Imports System.ComponentModel

'********* UniversalBeamSection ***********
<TypeConverter(GetType(UniversalBeamSectionUISort))> _
Public Class UniversalBeamSectionUIAdaptor
       Inherits DisplayNameObject

       ''' <summary>
       ''' Set only by the constructor; if it is Nothing, every property access throws
       ''' NullReferenceException.
       ''' </summary>
       Private _universalBeamSection As UniversalBeamSection

       <DisplayName("Section Reference")> _
       <Description("This section's reference")> _
       Public Property SectionReference() As String
           Get
               Return _universalBeamSection.SectionReference
           End Get
           Set(ByVal value As String)
               ' Writes only when the text differs. VB string comparison treats Nothing and "" as
               ' equal, so entering an empty reference over a Nothing one leaves the section
               ' unchanged.
               Dim originalReference As String = _universalBeamSection.SectionReference
               If originalReference <> value Then
                   _universalBeamSection.SectionReference = value
               End If
           End Set
       End Property

       <DisplayName("Section Depth (mm)")> _
       Public Property SectionDepth_mm() As Single
           Get
               Return _universalBeamSection.SectionDepth_mm
           End Get
           Set(ByVal value As Single)
               ' The value goes to the section's property as given; this setter and the other
               ' dimension setters do no checking of their own.
               _universalBeamSection.SectionDepth_mm = value
           End Set
       End Property

       <DisplayName("Flange Width (mm)")> _
       Public Property FlangeWidth_mm() As Single
           Get
               Return _universalBeamSection.FlangeWidth_mm
           End Get
           Set(ByVal value As Single)
               _universalBeamSection.FlangeWidth_mm = value
           End Set
       End Property

       <DisplayName("Flange Thickness (mm)")> _
       Public Property FlangeThickness_mm() As Single
           Get
               Return _universalBeamSection.FlangeThickness_mm
           End Get
           Set(ByVal value As Single)
               _universalBeamSection.FlangeThickness_mm = value
           End Set
       End Property

       <DisplayName("Web Thickness (mm)")> _
       Public Property WebThickness_mm() As Single
           Get
               Return _universalBeamSection.WebThickness_mm
           End Get
           Set(ByVal value As Single)
               _universalBeamSection.WebThickness_mm = value
           End Set
       End Property

       <DisplayName("Root Radius (mm)")> _
       Public Property RootRadius_mm() As Single
           Get
               Return _universalBeamSection.RootRadius_mm
           End Get
           Set(ByVal value As Single)
               _universalBeamSection.RootRadius_mm = value
           End Set
       End Property

       ''' <summary>
       ''' Keeps the caller's section rather than a copy, so several adaptors over one section see
       ''' each other's edits.
       ''' </summary>
       Public Sub New(ByVal section As UniversalBeamSection)

           _universalBeamSection = section

       End Sub

   End Class

   Friend Class UniversalBeamSectionUISort
       Inherits BaseSorter
       Public Sub New()
           ' Names must match the adaptor's property names exactly; a name that is not found is
           ' skipped, and its property drops to the alphabetical tail after the listed ones.
           MyBase.SortOrder = New String() {"SectionReference", "SectionDepth_mm", "FlangeWidth_mm", "FlangeThickness_mm", _
           "WebThickness_mm", "RootRadius_mm"}
       End Sub
   End Class

   <TypeConverter(GetType(UniversalBeamSectionsUISort))> _
   Public Class UniversalBeamSectionsUIAdaptor
       Inherits DisplayNameObject

       Private _universalBeamSections As UniversalBeamSections

       <DisplayName("Universal Beam Count")> _
       Public ReadOnly Property Count() As Integer
           Get
               ' Read from the collection on every request, so the count shown follows items added
               ' after the adaptor was made.
               Return _universalBeamSections.Count
           End Get
       End Property

       Public Sub New(ByVal sections As UniversalBeamSections)

           _universalBeamSections = sections

       End Sub

   End Class

   Friend Class UniversalBeamSectionsUISort

       Inherits BaseSorter
       Public Sub New()
           ' With a single property the order has no visible effect, but SortOrder still has to be
           ' filled for BaseSorter to sort with.
           MyBase.SortOrder = New String() {"Count"}
       End Sub
   End Class

   '********* MultichannelSection ***********
   <TypeConverter(GetType(MultichannelSectionUISort))> _
   Public Class MultichannelSectionUIAdaptor
       Inherits DisplayNameObject
       Private _multichannelSection As MultichannelSection

       <DisplayName("Section Reference")> _
       <Description("This section's reference")> _
       Public Property SectionReference() As String
           Get
               Return _multichannelSection.SectionReference
           End Get
           Set(ByVal value As String)
               ' Unlike the universal beam adaptor, this setter writes on every set, even when the
               ' text is unchanged.
               _multichannelSection.SectionReference = value
           End Set
       End Property

       <DisplayName("Section Depth (mm)")> _
       Public Property SectionDepth_mm() As Single
           Get
               Return _multichannelSection.SectionDepth_mm
           End Get
           Set(ByVal value As Single)
               _multichannelSection.SectionDepth_mm = value
           End Set
       End Property

       <DisplayName("Flange Width (mm)")> _
        Public Property FlangeWidth_mm() As Single
           Get
               Return _multichannelSection.FlangeWidth_mm
           End Get
           Set(ByVal value As Single)
               _multichannelSection.FlangeWidth_mm = value
           End Set
       End Property

       <DisplayName("Thickness (mm)")> _
        Public Property Thickness_mm() As Single
           Get
               Return _multichannelSection.Thickness_mm
           End Get
           Set(ByVal value As Single)
               _multichannelSection.Thickness_mm = value
           End Set
       End Property

       <DisplayName("Lip Height (mm)")> _
        Public Property LipHeight_mm() As Single
           Get
               Return _multichannelSection.LipHeight_mm
           End Get
           Set(ByVal value As Single)
               _multichannelSection.LipHeight_mm = value
           End Set
       End Property

       <DisplayName("Arc Radius Outer (mm)")> _
        Public Property ArcRadiusOuter_mm() As Single
           Get
               Return _multichannelSection.ArcRadiusOuter_mm
           End Get
           Set(ByVal value As Single)
               _multichannelSection.ArcRadiusOuter_mm = value
           End Set
       End Property

       <DisplayName("Arc Radius Inner (mm)")> _
        Public Property ArcRadiusInner_mm() As Single
           Get
               Return _multichannelSection.ArcRadiusInner_mm
           End Get
           Set(ByVal value As Single)
               _multichannelSection.ArcRadiusInner_mm = value
           End Set
       End Property

       Public Sub New(ByVal section As MultichannelSection)

           ' Holds a reference to the caller's section, so edits made through the grid change it
           ' directly.
           _multichannelSection = section

       End Sub

   End Class

   Friend Class MultichannelSectionUISort
       Inherits BaseSorter

       Public Sub New()
           ' Seven names, one for each adaptor property, in the order the grid shows them; they
           ' must stay in step with the properties above.
           MyBase.SortOrder = New String() {"SectionReference", "SectionDepth_mm", "FlangeWidth_mm", "Thickness_mm", "LipHeight_mm", "ArcRadiusOuter_mm", "ArcRadiusInner_mm"}
       End Sub
   End Class

   <TypeConverter(GetType(MultichannelSectionsUISort))> _
   Public Class MultichannelSectionsUIAdaptor
       Inherits DisplayNameObject
       Private _multichannelSections As MultichannelSections
       <DisplayName("Multichannel Count")> _
       Public ReadOnly Property Count() As Integer
           Get
               ' A live count, as in the universal beam collection adaptor.
               Return _multichannelSections.Count
           End Get
       End Property

       Public Sub New(ByVal sections As MultichannelSections)

           _multichannelSections = sections

       End Sub

   End Class

   Friend Class MultichannelSectionsUISort
       Inherits BaseSorter
       Public Sub New()
           ' Same single-name order as the universal beam collection sorter.
           MyBase.SortOrder = New String() {"Count"}
       End Sub
   End Class
