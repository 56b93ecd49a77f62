' Models one roof purlin section. Import fills its fields from the child elements of a section
' node and derives the converted values: running weight, core gauge, the moment term My, E, Iyy
' and area in other units, and the radius of gyration. Export writes the same elements back. The
' capacity functions turn these fields into ultimate pressures for single, double and continuous
' spans, downward and upward, and the deflection functions give deflections for unfactored loads,
' some of them reading two other section instances. Upward capacities can switch to a scaled
' downward capacity through UpliftCapacityRatio, which needs Parent to reach the wind uplift
' tables. The table functions map span, pitch, depth and restraint count to advice, and the snow
' drift routines return capacity ratios through ByRef arguments.
Imports System.Xml

Public Class MultibeamSection

#Region "Properties"

	''' <summary>
	''' Owning collection. UpliftCapacityRatio and WindUpliftModificationFactorApplicable cast it to
	''' MultibeamSections and then cast its Parent to Sections, so those calls throw unless both
	''' links are set to objects of those types. It is excluded from XML serialization, and Export
	''' never writes it either.
	''' </summary>
	Private _parent As Object = Nothing
	<System.Xml.Serialization.XmlIgnoreAttribute()> _
	Public Property Parent() As Object
		Get
			Return _parent
		End Get
		Set(ByVal value As Object)
			_parent = value
		End Set
	End Property

	''' <summary>
	''' Key that UpliftCapacityRatio and WindUpliftModificationFactorApplicable pass unchanged to
	''' the wind uplift tables, so a reference those tables do not hold changes the uplift path.
	''' </summary>
	Private _sectionReference As String
	Public Property SectionReference() As String
		Get
			Return _sectionReference
		End Get
		Set(ByVal value As String)
			_sectionReference = value
		End Set
	End Property

	Private _sleeveReference As String
	Public Property SleeveReference() As String
		Get
			Return _sleeveReference
		End Get
		Set(ByVal value As String)
			_sleeveReference = value
		End Set
	End Property

	''' <summary>
	''' Setting this through the property does not refresh TotalWeight_kgm; only Import recomputes
	''' it. The same holds for every other settable field that feeds a read-only value below
	''' (overall gauge, Zxx, yield, E, Iyy and area), so a section built in code without Import has
	''' stale or zero derived values.
	''' </summary>
	Private _selfWeight_W_kgm As Single
	Public Property SelfWeight_W_kgm() As Single
		Get
			Return _selfWeight_W_kgm
		End Get
		Set(ByVal value As Single)
			_selfWeight_W_kgm = value
		End Set
	End Property

	''' <summary>
	''' Depth in whole millimetres. The code branches on it at 205 and 265 in the tables and at 300
	''' in the upward capacities, where only depths under 300 can take the wind uplift ratio path.
	''' </summary>
	Private _sectionDepth_mm As Integer
	Public Property SectionDepth_mm() As Integer
		Get
			Return _sectionDepth_mm
		End Get
		Set(ByVal value As Integer)
			_sectionDepth_mm = value
		End Set
	End Property

	''' <summary>
	''' Enters the capacities through the slenderness ratio FlangeWidth_mm / CoreGaugeThickness_mm
	''' and through depth × width products in the span-dependent moment factors.
	''' </summary>
	Private _flangeWidth_mm As Single
	Public Property FlangeWidth_mm() As Single
		Get
			Return _flangeWidth_mm
		End Get
		Set(ByVal value As Single)
			_flangeWidth_mm = value
		End Set
	End Property

	Private _middleWebHeight_mm As Single
	Public Property MiddleWebHeight_mm() As Single
		Get
			Return _middleWebHeight_mm
		End Get
		Set(ByVal value As Single)
			_middleWebHeight_mm = value
		End Set
	End Property

	''' <summary>
	''' Import derives CoreGaugeThickness_mm from this by subtracting 0.04. Every capacity and snow
	''' drift formula reads the core value, not this one.
	''' </summary>
	Private _overallGaugeThickness_mm As Single
	Public Property OverallGaugeThickness_mm() As Single
		Get
			Return _overallGaugeThickness_mm
		End Get
		Set(ByVal value As Single)
			_overallGaugeThickness_mm = value
		End Set
	End Property

	Private _lipWidth_mm As Single
	Public Property LipWidth_mm() As Single
		Get
			Return _lipWidth_mm
		End Get
		Set(ByVal value As Single)
			_lipWidth_mm = value
		End Set
	End Property

	Private _lipHeight_mm As Single
	Public Property LipHeight_mm() As Single
		Get
			Return _lipHeight_mm
		End Get
		Set(ByVal value As Single)
			_lipHeight_mm = value
		End Set
	End Property

	Private _webArcRadiusOuter_mm As Single
	Public Property WebArcRadiusOuter_mm() As Single
		Get
			Return _webArcRadiusOuter_mm
		End Get
		Set(ByVal value As Single)
			_webArcRadiusOuter_mm = value
		End Set
	End Property

	Private _webArcRadiusInner_mm As Single
	Public Property WebArcRadiusInner_mm() As Single
		Get
			Return _webArcRadiusInner_mm
		End Get
		Set(ByVal value As Single)
			_webArcRadiusInner_mm = value
		End Set
	End Property

	Private _flangeArcRadiusOuter_mm As Single
	Public Property FlangeArcRadiusOuter_mm() As Single
		Get
			Return _flangeArcRadiusOuter_mm
		End Get
		Set(ByVal value As Single)
			_flangeArcRadiusOuter_mm = value
		End Set
	End Property

	Private _flangeArcRadiusInner_mm As Single
	Public Property FlangeArcRadiusInner_mm() As Single
		Get
			Return _flangeArcRadiusInner_mm
		End Get
		Set(ByVal value As Single)
			_flangeArcRadiusInner_mm = value
		End Set
	End Property

	Private _webIndent_mm As Single
	Public Property WebIndent_mm() As Single
		Get
			Return _webIndent_mm
		End Get
		Set(ByVal value As Single)
			_webIndent_mm = value
		End Set
	End Property

	Private _outerWebHeight_mm As Single
	Public Property OuterWebHeight_mm() As Single
		Get
			Return _outerWebHeight_mm
		End Get
		Set(ByVal value As Single)
			_outerWebHeight_mm = value
		End Set
	End Property

	''' <summary>
	''' Import combines this with YieldStress_Y_Nmm2 into My. The snow drift routines recompute the
	''' same product directly from these two fields instead of reading My.
	''' </summary>
	Private _sectionModulus_Zxx_cm3 As Single
	Public Property SectionModulus_Zxx_cm3() As Single
		Get
			Return _sectionModulus_Zxx_cm3
		End Get
		Set(ByVal value As Single)
			_sectionModulus_Zxx_cm3 = value
		End Set
	End Property

	''' <summary>
	''' Import reads this through CInt, so a decimal text such as 202.5 is rounded to an integer
	''' instead of being rejected.
	''' </summary>
	Private _yieldStress_Y_Nmm2 As Integer
	Public Property YieldStress_Y_Nmm2() As Integer
		Get
			Return _yieldStress_Y_Nmm2
		End Get
		Set(ByVal value As Integer)
			_yieldStress_Y_Nmm2 = value
		End Set
	End Property

	''' <summary>
	''' Multiplies the Wc limit in DoubleSpan_UltimateCapacity_Downward_kNm2 and the span-X capacity
	''' in the double-span snow drift routine. The continuous double-span methods and the continuous
	''' snow drift routine apply it only halfway, as (factor + 1) / 2, so 0.9 becomes 0.95.
	''' </summary>
	Private _download_AdjustmentFactor As Single
	Public Property Download_AdjustmentFactor() As Single
		Get
			Return _download_AdjustmentFactor
		End Get
		Set(ByVal value As Single)
			_download_AdjustmentFactor = value
		End Set
	End Property

	''' <summary>
	''' Scales the Wcs_Downward load before DoubleSpan_UltimateCapacity_Downward_kNm2 takes the
	''' smaller of its two candidate loads.
	''' </summary>
	Private _download_SleeveFactor As Single
	Public Property Download_SleeveFactor() As Single
		Get
			Return _download_SleeveFactor
		End Get
		Set(ByVal value As Single)
			_download_SleeveFactor = value
		End Set
	End Property

	''' <summary>
	''' Read only in the branch of SingleSpan_UltimateCapacity_Upward_kNm2 that does not use the
	''' wind uplift ratio, where it follows a fixed 0.8 reduction.
	''' </summary>
	Private _singleSpanUplift_AdjustmentFactor As Single
	Public Property SingleSpanUplift_AdjustmentFactor() As Single
		Get
			Return _singleSpanUplift_AdjustmentFactor
		End Get
		Set(ByVal value As Single)
			_singleSpanUplift_AdjustmentFactor = value
		End Set
	End Property

	''' <summary>
	''' Applied as 0.8 × factor in DoubleSpan_UltimateCapacity_Upward_kNm2, and averaged with 1 as
	''' (factor + 1) / 2 in both continuous double-span upward methods.
	''' </summary>
	Private _uplift_AdjustmentFactor As Single
	Public Property Uplift_AdjustmentFactor() As Single
		Get
			Return _uplift_AdjustmentFactor
		End Get
		Set(ByVal value As Single)
			_uplift_AdjustmentFactor = value
		End Set
	End Property

	''' <summary>
	''' Scales the Wcs_Upward load in DoubleSpan_UltimateCapacity_Upward_kNm2. It also scales the
	''' sleeve capacity inside UpliftCapacityRatio when sleeves are considered.
	''' </summary>
	Private _uplift_SleeveFactor As Single
	Public Property Uplift_SleeveFactor() As Single
		Get
			Return _uplift_SleeveFactor
		End Get
		Set(ByVal value As Single)
			_uplift_SleeveFactor = value
		End Set
	End Property

	''' <summary>
	''' Used with SectionInertia_Ixx_cm4 in every deflection formula. Import also stores value × 100
	''' in YoungsModulus_E_kNmm2, which UpliftCapacityRatio reads.
	''' </summary>
	Private _youngsModulus_E_kNcm2 As Single
	Public Property YoungsModulus_E_kNcm2() As Single
		Get
			Return _youngsModulus_E_kNcm2
		End Get
		Set(ByVal value As Single)
			_youngsModulus_E_kNcm2 = value
		End Set
	End Property

	''' <summary>
	''' Major-axis inertia read only by the deflection functions, including those that take it from
	''' the external and internal section instances passed in.
	''' </summary>
	Private _sectionInertia_Ixx_cm4 As Single
	Public Property SectionInertia_Ixx_cm4() As Single
		Get
			Return _sectionInertia_Ixx_cm4
		End Get
		Set(ByVal value As Single)
			_sectionInertia_Ixx_cm4 = value
		End Set
	End Property

	''' <summary>
	''' Import multiplies this by 10,000 into SectionInertia_Iyy_mm4, which with Area_A_mm2 gives
	''' the radius of gyration used in the buckling part of UpliftCapacityRatio.
	''' </summary>
	Private _sectionInertia_Iyy_cm4 As Single
	Public Property SectionInertia_Iyy_cm4() As Single
		Get
			Return _sectionInertia_Iyy_cm4
		End Get
		Set(ByVal value As Single)
			_sectionInertia_Iyy_cm4 = value
		End Set
	End Property

	''' <summary>
	''' Read as I_cm3 in UpliftCapacityRatio. Times the limiting stress it gives the base moment
	''' Rwsa_D, and times the yield stress it gives Mbs.
	''' </summary>
	Private _horizontalCladdingSectionModulus_Zxx_cm3 As Single
	Public Property HorizontalCladdingSectionModulus_Zxx_cm3() As Single
		Get
			Return _horizontalCladdingSectionModulus_Zxx_cm3
		End Get
		Set(ByVal value As Single)
			_horizontalCladdingSectionModulus_Zxx_cm3 = value
		End Set
	End Property

	''' <summary>
	''' Import stores value × 100 in Area_A_mm2, so 5 cm² becomes 500 mm².
	''' </summary>
	Private _area_A_cm2 As Single
	Public Property Area_A_cm2() As Single
		Get
			Return _area_A_cm2
		End Get
		Set(ByVal value As Single)
			_area_A_cm2 = value
		End Set
	End Property

	''' <summary>
	''' Within this class the recommended span limits are only imported, exported and exposed; no
	''' calculation here reads them.
	''' </summary>
	Private _minimumRecommendedSpan_m As Single
	Public Property MinimumRecommendedSpan_m() As Single
		Get
			Return _minimumRecommendedSpan_m
		End Get
		Set(ByVal value As Single)
			_minimumRecommendedSpan_m = value
		End Set
	End Property

	Private _maximumRecommendedSpan_m As Single
	Public Property MaximumRecommendedSpan_m() As Single
		Get
			Return _maximumRecommendedSpan_m
		End Get
		Set(ByVal value As Single)
			_maximumRecommendedSpan_m = value
		End Set
	End Property


	''' <summary>
	''' Self-weight scaled by 0.00981 in Import, so 8 kg/m becomes 0.0785. The capacity methods
	''' multiply it by the span in metres to get one member's load. The unequal-span deflection and
	''' the snow drift routines add it directly to line loads.
	''' </summary>
	Private _totalWeight_kgm As Single
	Public ReadOnly Property TotalWeight_kgm() As Single
		Get
			Return _totalWeight_kgm
		End Get
	End Property

	''' <summary>
	''' Overall gauge less 0.04, so 1.60 becomes 1.56. It sits in the denominator of the B/t ratio
	''' and of every span-dependent moment factor, so a zero value gives infinite or NaN results
	''' rather than an exception.
	''' </summary>
	Private _coreGaugeThickness_mm As Single
	Public ReadOnly Property CoreGaugeThickness_mm() As Single
		Get
			Return _coreGaugeThickness_mm
		End Get
	End Property

	''' <summary>
	''' Section modulus times yield stress, set once at the end of Import. Every capacity divides it
	''' by 1000, so 60 cm³ at 390 N/mm² gives 23,400 here and 23.4 in the formulas.
	''' </summary>
	Private _my As Double
	Public ReadOnly Property My() As Double
		Get
			Return _my
		End Get
	End Property

	''' <summary>
	''' Set by Import as YoungsModulus_E_kNcm2 × 100 and read only by UpliftCapacityRatio, where it
	''' enters the elastic buckling force under the local name E_Nmm2.
	''' </summary>
	Private _youngsModulus_E_kNmm2 As Single
	Public ReadOnly Property YoungsModulus_E_kNmm2() As Single
		Get
			Return _youngsModulus_E_kNmm2
		End Get
	End Property

	''' <summary>
	''' Square root of SectionInertia_Iyy_mm4 / Area_A_mm2. For 2,000,000 mm⁴ and 500 mm² it is 63.2
	''' mm, and it divides the restrained length in UpliftCapacityRatio's slenderness.
	''' </summary>
	Private _radiusOfGyration_Ryy_mm As Single
	Public ReadOnly Property RadiusOfGyration_Ryy_mm() As Single
		Get
			Return _radiusOfGyration_Ryy_mm
		End Get
	End Property

	''' <summary>
	''' Millimetre form of Iyy, together with the area below; both are read by the radius of
	''' gyration step and the area is also read by UpliftCapacityRatio.
	''' </summary>
	Private _sectionInertia_Iyy_mm4 As Single
	Public ReadOnly Property SectionInertia_Iyy_mm4() As Single
		Get
			Return _sectionInertia_Iyy_mm4
		End Get
	End Property

	Private _area_A_mm2 As Single
	Public ReadOnly Property Area_A_mm2() As Single
		Get
			Return _area_A_mm2
		End Get
	End Property

#End Region

#Region "Member Functions"

	''' <summary>
	''' Reads one section from its child elements by name. Unknown names are skipped, absent
	''' ones keep their current value, and a repeated name keeps the last value. Single.Parse
	''' reads the invariant culture's decimal point, as Export writes it, whatever the machine's
	''' culture; it and CInt throw on non-numeric text.
	''' </summary>
	Friend Sub Import(ByVal sourceNodes As XmlNodeList)

           ' Each child is matched on its full element name, prefix included, so a case or prefix
           ' difference leaves that field unchanged. Derived fields are set in the same branch as
           ' their source, so a later repeat of an element refreshes both.
           For Each prodNode As XmlNode In sourceNodes
               Dim c As XmlNode
               c = prodNode
               Select Case c.Name
                   Case "SectionReference"
                       _sectionReference = c.InnerText
                   Case "SleeveReference"
                       _sleeveReference = c.InnerText
                   Case "SelfWeight_W_kgm"
                       _selfWeight_W_kgm = Single.Parse(c.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                       ' Example: 8 kg/m gives 0.0785, the figure every capacity method multiplies
                       ' by the span in metres.
                       _totalWeight_kgm = _selfWeight_W_kgm * 0.00981F
                   Case "SectionDepth_mm"
                       _sectionDepth_mm = CInt(c.InnerText)
                   Case "FlangeWidth_mm"
                       _flangeWidth_mm = Single.Parse(c.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                   Case "MiddleWebHeight_mm"
                       _middleWebHeight_mm = Single.Parse(c.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                   Case "OverallGaugeThickness_mm"
                       _overallGaugeThickness_mm = Single.Parse(c.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                       ' Example: 1.60 overall gives a core of 1.56, the thickness every capacity
                       ' formula divides by.
                       _coreGaugeThickness_mm = _overallGaugeThickness_mm - 0.04F
                   Case "LipWidth_mm"
                       _lipWidth_mm = Single.Parse(c.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                   Case "LipHeight_mm"
                       _lipHeight_mm = Single.Parse(c.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                   Case "WebArcRadiusOuter_mm"
                       _webArcRadiusOuter_mm = Single.Parse(c.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                   Case "WebArcRadiusInner_mm"
                       _webArcRadiusInner_mm = Single.Parse(c.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                   Case "FlangeArcRadiusOuter_mm"
                       _flangeArcRadiusOuter_mm = Single.Parse(c.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                   Case "FlangeArcRadiusInner_mm"
                       _flangeArcRadiusInner_mm = Single.Parse(c.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                   Case "WebIndent_mm"
                       _webIndent_mm = Single.Parse(c.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                   Case "OuterWebHeight_mm"
                       _outerWebHeight_mm = Single.Parse(c.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                   Case "SectionModulus_Zxx_cm3"
                       _sectionModulus_Zxx_cm3 = Single.Parse(c.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                   Case "YieldStress_Y_Nmm2"
                       _yieldStress_Y_Nmm2 = CInt(c.InnerText)
                   Case "Download_AdjustmentFactor"
                       _download_AdjustmentFactor = Single.Parse(c.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                   Case "Download_SleeveFactor"
                       _download_SleeveFactor = Single.Parse(c.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                   Case "SingleSpanUplift_AdjustmentFactor"
                       _singleSpanUplift_AdjustmentFactor = Single.Parse(c.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                   Case "Uplift_AdjustmentFactor"
                       _uplift_AdjustmentFactor = Single.Parse(c.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                   Case "Uplift_SleeveFactor"
                       _uplift_SleeveFactor = Single.Parse(c.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                   Case "YoungsModulus_E_kNcm2"
                       _youngsModulus_E_kNcm2 = Single.Parse(c.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                       ' Example: 20,500 becomes 2,050,000 in the derived field
                       ' UpliftCapacityRatio reads.
                       _youngsModulus_E_kNmm2 = _youngsModulus_E_kNcm2 * 100.0F
                   Case "SectionInertia_Ixx_cm4"
                       _sectionInertia_Ixx_cm4 = Single.Parse(c.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                   Case "SectionInertia_Iyy_cm4"
                       _sectionInertia_Iyy_cm4 = Single.Parse(c.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                       ' Example: 250 cm⁴ becomes 2,500,000 mm⁴, which feeds the radius of
                       ' gyration after the loop.
                       _sectionInertia_Iyy_mm4 = _sectionInertia_Iyy_cm4 * 10000.0F
                   Case "HorizontalCladdingSectionModulus_Zxx_cm3"
                       _horizontalCladdingSectionModulus_Zxx_cm3 = Single.Parse(c.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                   Case "Area_A_cm2"
                       _area_A_cm2 = Single.Parse(c.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                       _area_A_mm2 = _area_A_cm2 * 100.0F
                   Case "MinimumRecommendedSpan_m"
                       _minimumRecommendedSpan_m = Single.Parse(c.InnerText, System.Globalization.CultureInfo.InvariantCulture)
                   Case "MaximumRecommendedSpan_m"
                       _maximumRecommendedSpan_m = Single.Parse(c.InnerText, System.Globalization.CultureInfo.InvariantCulture)
               End Select
               c = Nothing
           Next
		' Computed after the loop so that the order of the SectionModulus and YieldStress elements
		' does not matter. If either element is missing, the earlier field value is used, which is
		' zero on a new object.
		_my = _sectionModulus_Zxx_cm3 * _yieldStress_Y_Nmm2

		'Cant think where to put this one
		_radiusOfGyration_Ryy_mm = CSng(Math.Sqrt(_sectionInertia_Iyy_mm4 / _area_A_mm2))

	End Sub

	''' <summary>
	''' Writes one Section element whose children carry the names Import reads, in a fixed order.
	''' Read-only derived values are not written because Import rebuilds them from these. The caller
	''' owns the document and any enclosing element. Decimals use the invariant culture to match
	''' Import's Single.Parse, so a file written under one regional setting reads back under
	''' another.
	''' </summary>
	Public Sub Export(ByVal xmlTextWriter As System.Xml.XmlTextWriter)

           With xmlTextWriter
               .WriteStartElement("Section")
               .WriteElementString("SectionReference", _sectionReference)
               .WriteElementString("SleeveReference", _sleeveReference)
               .WriteElementString("SelfWeight_W_kgm", _selfWeight_W_kgm.ToString(System.Globalization.CultureInfo.InvariantCulture))
               ' Integers go out with the default ToString, and Import reads them back through
               ' CInt.
               .WriteElementString("SectionDepth_mm", _sectionDepth_mm.ToString)
               .WriteElementString("FlangeWidth_mm", _flangeWidth_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
               .WriteElementString("MiddleWebHeight_mm", _middleWebHeight_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
               .WriteElementString("OverallGaugeThickness_mm", _overallGaugeThickness_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
               .WriteElementString("LipWidth_mm", _lipWidth_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
               .WriteElementString("LipHeight_mm", _lipHeight_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
               .WriteElementString("WebArcRadiusOuter_mm", _webArcRadiusOuter_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
               .WriteElementString("WebArcRadiusInner_mm", _webArcRadiusInner_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
               .WriteElementString("FlangeArcRadiusOuter_mm", _flangeArcRadiusOuter_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
               .WriteElementString("FlangeArcRadiusInner_mm", _flangeArcRadiusInner_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
               .WriteElementString("WebIndent_mm", _webIndent_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
               .WriteElementString("OuterWebHeight_mm", _outerWebHeight_mm.ToString(System.Globalization.CultureInfo.InvariantCulture))
               .WriteElementString("SectionModulus_Zxx_cm3", _sectionModulus_Zxx_cm3.ToString(System.Globalization.CultureInfo.InvariantCulture))
               .WriteElementString("YieldStress_Y_Nmm2", _yieldStress_Y_Nmm2.ToString)
               .WriteElementString("Download_AdjustmentFactor", _download_AdjustmentFactor.ToString(System.Globalization.CultureInfo.InvariantCulture))
               .WriteElementString("Download_SleeveFactor", _download_SleeveFactor.ToString(System.Globalization.CultureInfo.InvariantCulture))
               .WriteElementString("SingleSpanUplift_AdjustmentFactor", _singleSpanUplift_AdjustmentFactor.ToString(System.Globalization.CultureInfo.InvariantCulture))
               .WriteElementString("Uplift_AdjustmentFactor", _uplift_AdjustmentFactor.ToString(System.Globalization.CultureInfo.InvariantCulture))
               .WriteElementString("Uplift_SleeveFactor", _uplift_SleeveFactor.ToString(System.Globalization.CultureInfo.InvariantCulture))
               .WriteElementString("YoungsModulus_E_kNcm2", _youngsModulus_E_kNcm2.ToString(System.Globalization.CultureInfo.InvariantCulture))
               .WriteElementString("SectionInertia_Ixx_cm4", _sectionInertia_Ixx_cm4.ToString(System.Globalization.CultureInfo.InvariantCulture))
               .WriteElementString("SectionInertia_Iyy_cm4", _sectionInertia_Iyy_cm4.ToString(System.Globalization.CultureInfo.InvariantCulture))
               .WriteElementString("HorizontalCladdingSectionModulus_Zxx_cm3", _horizontalCladdingSectionModulus_Zxx_cm3.ToString(System.Globalization.CultureInfo.InvariantCulture))
               .WriteElementString("Area_A_cm2", _area_A_cm2.ToString(System.Globalization.CultureInfo.InvariantCulture))
               .WriteElementString("MinimumRecommendedSpan_m", _minimumRecommendedSpan_m.ToString(System.Globalization.CultureInfo.InvariantCulture))
               .WriteElementString("MaximumRecommendedSpan_m", _maximumRecommendedSpan_m.ToString(System.Globalization.CultureInfo.InvariantCulture))
               .WriteEndElement()
           End With

	End Sub

#Region "Calculation Functions"

	''' <summary>
	''' Ultimate downward pressure for a simply supported span. The limiting moment Mr gives a total
	''' load of 8·Mr/L, factored self-weight over the span is removed, and the rest is spread over
	''' span × centres. Worked: My 23,400, flange 65 and core 1.56 give Mr = 23.4 × (1.4 − 0.01 ×
	''' 41.67) = 23.0. At 6 m that is 30.7, less 1.4 × 0.0785 × 6 = 0.66, leaving 30.0 over 6 × 1.5
	''' m, or 3.34.
	''' </summary>
	Public Function SingleSpan_UltimateCapacity_Downward_kNm2( _
	ByVal span_mm As Double, _
	ByVal span_m As Double, _
	ByVal centres_mm As Double, _
	ByVal centres_m As Double, _
	ByVal criticalDeadLoadFactor As Double) As Double


		Dim fy As Double = _yieldStress_Y_Nmm2
		' The 1.4 − 0.01·B/t factor shrinks as B/t grows: it is 1.0 at B/t 40 and reaches zero at
		' 140. Every capacity method repeats this same Mr expression.
		Dim Mr As Double = (_my) / 1000.0 * (1.4F - 0.01F * (_flangeWidth_mm / _coreGaugeThickness_mm))
		Dim wcDerived As Double
		wcDerived = Mr * 8.0 / span_m

		'Loading
		Dim sv As Double
		sv = _totalWeight_kgm * span_m

		' Downward capacity is net of factored self-weight, so criticalDeadLoadFactor sets how
		' much of the member's own weight uses up capacity.
		wcDerived -= sv * criticalDeadLoadFactor
		Dim wsq As Double = wcDerived / (span_m * centres_m)

		Return wsq
	End Function

	''' <summary>
	''' Ultimate uplift pressure for a simple span. With the wind uplift flag set and depth under
	''' 300, the result is the downward capacity at dead load factor 1.4 times UpliftCapacityRatio,
	''' which is capped at 1. Otherwise the moment load is cut by 0.8 and
	''' SingleSpanUplift_AdjustmentFactor, and unfactored self-weight is added, since that weight
	''' acts against the uplift.
	''' </summary>
	Public Function SingleSpan_UltimateCapacity_Upward_kNm2( _
	ByVal span_mm As Double, _
	ByVal span_m As Double, _
	ByVal centres_mm As Double, _
	ByVal centres_m As Double, _
	ByVal windUpliftModificationFactorApplicable As Boolean, _
	ByVal selectedNumberOfRestraints As Integer, _
	ByVal considerSleeves As Boolean) As Double

		If windUpliftModificationFactorApplicable = True AndAlso _sectionDepth_mm < 300 Then
			Dim wsd As Double = SingleSpan_UltimateCapacity_Downward_kNm2( _
			span_mm, _
			span_m, _
			centres_mm, _
			centres_m, _
			1.4)
			Return wsd * UpliftCapacityRatio(selectedNumberOfRestraints, span_m, considerSleeves)
		End If

		Dim fy As Double = _yieldStress_Y_Nmm2
		Dim Mr As Double = (_my) / 1000.0 * (1.4F - 0.01F * (_flangeWidth_mm / _coreGaugeThickness_mm))
		Dim wcDerived As Double
		wcDerived = Mr * 8.0 / span_m
		' Example: 30.7 × 0.8 = 24.5, then × SingleSpanUplift_AdjustmentFactor, then 0.47 of
		' self-weight over 6 m is added before dividing by the loaded area.
		wcDerived = wcDerived * 0.8
		wcDerived = wcDerived * _singleSpanUplift_AdjustmentFactor

		'Loading
		Dim sv As Double
		sv = _totalWeight_kgm * span_m

		wcDerived += sv
		Dim wsq As Double = wcDerived / (span_m * centres_m)

		Return wsq
	End Function

	''' <summary>
	''' End-bay downward capacity. The total load comes from Wc, with the span-dependent moment m1
	''' computed inside and Mr passed as m2, taken unreduced (× 1.0). Factored self-weight is then
	''' removed as in the simple-span case.
	''' </summary>
	Public Function SingleSpanContinuousExternal_UltimateCapacity_Downward_kNm2( _
	ByVal span_mm As Double, _
	ByVal span_m As Double, _
	ByVal centres_mm As Double, _
	ByVal centres_m As Double, _
	ByVal criticalDeadLoadFactor As Double) As Double

		Dim fy As Double = _yieldStress_Y_Nmm2
		Dim Mr As Double = (_my) / 1000.0 * (1.4F - 0.01F * (_flangeWidth_mm / _coreGaugeThickness_mm))
		Dim wcDerived As Double
		wcDerived = Wc(span_mm, span_m, _coreGaugeThickness_mm, _my, Mr) * 1.0

		'Loading
		Dim sv As Double
		sv = _totalWeight_kgm * span_m

		wcDerived -= sv * criticalDeadLoadFactor
		Dim wsq As Double = wcDerived / (span_m * centres_m)

		Return wsq
	End Function

	''' <summary>
	''' End-bay uplift. The same wind uplift switch applies; otherwise the Wc load is cut by 0.8 and
	''' unfactored self-weight is added back.
	''' </summary>
	Public Function SingleSpanContinuousExternal_UltimateCapacity_Upward_kNm2( _
	ByVal span_mm As Double, _
	ByVal span_m As Double, _
	ByVal centres_mm As Double, _
	ByVal centres_m As Double, _
	ByVal windUpliftModificationFactorApplicable As Boolean, _
	ByVal selectedNumberOfRestraints As Integer, _
	ByVal considerSleeves As Boolean) As Double

		If windUpliftModificationFactorApplicable = True AndAlso _sectionDepth_mm < 300 Then
			Dim wsd As Double
			wsd = SingleSpanContinuousExternal_UltimateCapacity_Downward_kNm2( _
			span_mm, _
			span_m, _
			centres_mm, _
			centres_m, _
			1.4)
			Return wsd * UpliftCapacityRatio(selectedNumberOfRestraints, span_m, considerSleeves)
		End If

		Dim fy As Double = _yieldStress_Y_Nmm2
		Dim Mr As Double = (_my) / 1000.0 * (1.4F - 0.01F * (_flangeWidth_mm / _coreGaugeThickness_mm))
		Dim wcDerived As Double
		wcDerived = Wc(span_mm, span_m, _coreGaugeThickness_mm, _my, Mr) * 0.8

		'Loading
		Dim sv As Double
		sv = _totalWeight_kgm * span_m

		wcDerived += sv * 1.0
		Dim wsq As Double = wcDerived / (span_m * centres_m)

		Return wsq
	End Function

	''' <summary>
	''' Interior-bay downward capacity using Wc_Internal, which treats the span as simply supported
	''' with both m1 and Mr available.
	''' </summary>
	Public Function SingleSpanContinuousInternal_UltimateCapacity_Downward_kNm2( _
	ByVal span_mm As Double, _
	ByVal span_m As Double, _
	ByVal centres_mm As Double, _
	ByVal centres_m As Double, _
	ByVal criticalDeadLoadFactor As Double) As Double

		Dim fy As Double = _yieldStress_Y_Nmm2
		Dim Mr As Double = (_my) / 1000.0 * (1.4F - 0.01F * (_flangeWidth_mm / _coreGaugeThickness_mm))
		Dim wcDerived As Double
		wcDerived = Wc_Internal(span_mm, span_m, _coreGaugeThickness_mm, _my, Mr) * 1.0

		'Loading
		Dim sv As Double
		sv = _totalWeight_kgm * span_m

		wcDerived -= sv * criticalDeadLoadFactor
		Dim wsq As Double = wcDerived / (span_m * centres_m)

		Return wsq
	End Function

	''' <summary>
	''' Interior-bay uplift. Outside the wind uplift path, the governing load is the smaller of
	''' Wc_Internal and the sleeve-based Wcs_Upward, each cut by 0.8.
	''' </summary>
	Public Function SingleSpanContinuousInternal_UltimateCapacity_Upward_kNm2( _
	ByVal span_mm As Double, _
	ByVal span_m As Double, _
	ByVal centres_mm As Double, _
	ByVal centres_m As Double, _
	ByVal windUpliftModificationFactorApplicable As Boolean, _
	ByVal selectedNumberOfRestraints As Integer, _
	ByVal considerSleeves As Boolean) As Double

		If windUpliftModificationFactorApplicable = True AndAlso _sectionDepth_mm < 300 Then
			Dim wsd As Double = SingleSpanContinuousInternal_UltimateCapacity_Downward_kNm2( _
			span_mm, _
			span_m, _
			centres_mm, _
			centres_m, _
			1.4)
			Return wsd * UpliftCapacityRatio(selectedNumberOfRestraints, span_m, considerSleeves)
		End If

		Dim fy As Double = _yieldStress_Y_Nmm2
		Dim Mr As Double = (_my) / 1000.0 * (1.4F - 0.01F * (_flangeWidth_mm / _coreGaugeThickness_mm))
		Dim wcDerived1 As Double
		wcDerived1 = Wc_Internal(span_mm, span_m, _coreGaugeThickness_mm, _my, Mr) * 0.8

		Dim wcDerived2 As Double
		wcDerived2 = Wcs_Upward(span_mm, span_m, _coreGaugeThickness_mm, _my) * 0.8

		Dim wcDerived As Double
		' Takes the lower of the two reduced loads; on a tie the second is taken, which is the
		' same number.
		If wcDerived1 < wcDerived2 Then
			wcDerived = wcDerived1
		Else
			wcDerived = wcDerived2
		End If

		'Loading
		Dim sv As Double
		sv = _totalWeight_kgm * span_m

		wcDerived += sv * 1.0
		Dim wsq As Double = wcDerived / (span_m * centres_m)

		Return wsq
	End Function

	''' <summary>
	''' Double-span downward capacity. The lower of the Wc limit times Download_AdjustmentFactor and
	''' the sleeve limit from Wcs_Downward times Download_SleeveFactor governs, before factored
	''' self-weight is removed.
	''' </summary>
	Public Function DoubleSpan_UltimateCapacity_Downward_kNm2( _
	ByVal span_mm As Double, _
	ByVal span_m As Double, _
	ByVal centres_mm As Double, _
	ByVal centres_m As Double, _
	ByVal criticalDeadLoadFactor As Double) As Double

		Dim fy As Double = _yieldStress_Y_Nmm2
		Dim Mr As Double = (_my) / 1000.0 * (1.4F - 0.01F * (_flangeWidth_mm / _coreGaugeThickness_mm))
		Dim wcDerived1 As Double
		wcDerived1 = Wc(span_mm, span_m, _coreGaugeThickness_mm, _my, Mr) * _download_AdjustmentFactor

		Dim wcDerived2 As Double
		wcDerived2 = Wcs_Downward(span_m, _coreGaugeThickness_mm, _my) * _download_SleeveFactor

		Dim wcDerived As Double
		If wcDerived1 < wcDerived2 Then
			wcDerived = wcDerived1
		Else
			wcDerived = wcDerived2
		End If

		'Loading
		Dim sv As Double
		sv = _totalWeight_kgm * span_m


		wcDerived -= sv * criticalDeadLoadFactor
		Dim wsq As Double = wcDerived / (span_m * centres_m)
		Return wsq

	End Function

	''' <summary>
	''' Double-span uplift. Outside the wind uplift path, the Wc limit is cut by 0.8 and
	''' Uplift_AdjustmentFactor and compared with Wcs_Upward times Uplift_SleeveFactor; the lower
	''' governs and self-weight is added.
	''' </summary>
	Public Function DoubleSpan_UltimateCapacity_Upward_kNm2( _
	ByVal span_mm As Double, _
	ByVal span_m As Double, _
	ByVal centres_mm As Double, _
	ByVal centres_m As Double, _
	ByVal windUpliftModificationFactorApplicable As Boolean, _
	ByVal selectedNumberOfRestraints As Integer, _
	ByVal considerSleeves As Boolean) As Double


		If windUpliftModificationFactorApplicable = True AndAlso _sectionDepth_mm < 300 Then
			Dim wsd As Double = DoubleSpan_UltimateCapacity_Downward_kNm2( _
			span_mm, _
			span_m, _
			centres_mm, _
			centres_m, _
			1.4)
			Return wsd * UpliftCapacityRatio(selectedNumberOfRestraints, span_m, considerSleeves)
		End If

		Dim fy As Double = _yieldStress_Y_Nmm2
		Dim Mr As Double = (_my) / 1000.0 * (1.4F - 0.01F * (_flangeWidth_mm / _coreGaugeThickness_mm))
		Dim wcDerived1 As Double
		wcDerived1 = Wc(span_mm, span_m, _coreGaugeThickness_mm, _my, Mr) * 0.8F * _uplift_AdjustmentFactor

		Dim wcDerived2 As Double
		wcDerived2 = Wcs_Upward(span_mm, span_m, _coreGaugeThickness_mm, _my) * _uplift_SleeveFactor

		Dim wcDerived As Double
		If wcDerived1 < wcDerived2 Then
			wcDerived = wcDerived1
		Else
			wcDerived = wcDerived2
		End If

		'Loading
		Dim sv As Double
		sv = _totalWeight_kgm * span_m

		wcDerived += sv
		Dim wsq As Double = wcDerived / (span_m * centres_m)

		Return wsq
	End Function

	''' <summary>
	''' Continuous double-span end bay, downward. The Wc limit is scaled by the average of
	''' Download_AdjustmentFactor and 1, so 0.9 becomes 0.95, and no sleeve check is made.
	''' </summary>
	Public Function DoubleSpanContinuousExternal_UltimateCapacity_Downward_kNm2( _
	ByVal span_mm As Double, _
	ByVal span_m As Double, _
	ByVal centres_mm As Double, _
	ByVal centres_m As Double, _
	ByVal criticalDeadLoadFactor As Double) As Double

		Dim fy As Double = _yieldStress_Y_Nmm2
		Dim Mr As Double = (_my) / 1000.0 * (1.4F - 0.01F * (_flangeWidth_mm / _coreGaugeThickness_mm))

		'Wc	
		Dim wcDerived As Double
		Dim wcGovernanceDefault As Double = Wc(span_mm, span_m, _coreGaugeThickness_mm, _my, Mr)
		wcDerived = wcGovernanceDefault * ((_download_AdjustmentFactor + 1.0F) / 2.0F)

		'Loading
		Dim sv As Double
		sv = _totalWeight_kgm * span_m

		wcDerived -= sv * criticalDeadLoadFactor
		Dim wsq As Double = wcDerived / (span_m * centres_m)
		Return wsq
	End Function

	''' <summary>
	''' Continuous double-span end bay, uplift. Outside the wind uplift path, the Wc limit is cut by
	''' 0.8 and by (Uplift_AdjustmentFactor + 1) / 2, then unfactored self-weight is added.
	''' </summary>
	Public Function DoubleSpanContinuousExternal_UltimateCapacity_Upward_kNm2( _
	ByVal span_mm As Double, _
	ByVal span_m As Double, _
	ByVal centres_mm As Double, _
	ByVal centres_m As Double, _
	ByVal windUpliftModificationFactorApplicable As Boolean, _
	ByVal selectedNumberOfRestraints As Integer, _
	ByVal considerSleeves As Boolean) As Double

		If windUpliftModificationFactorApplicable = True AndAlso _sectionDepth_mm < 300 Then
			Dim wsd As Double
			wsd = DoubleSpanContinuousExternal_UltimateCapacity_Downward_kNm2( _
			span_mm, _
			span_m, _
			centres_mm, _
			centres_m, _
			1.4)
			Return wsd * UpliftCapacityRatio(selectedNumberOfRestraints, span_m, considerSleeves)
		End If

		Dim fy As Double = _yieldStress_Y_Nmm2
		Dim Mr As Double = (_my) / 1000.0 * (1.4F - 0.01F * (_flangeWidth_mm / _coreGaugeThickness_mm))
		'Wc
		Dim wcDerived As Double
		Dim wcGovernanceDefault As Double = Wc(span_mm, span_m, _coreGaugeThickness_mm, _my, Mr)
		wcDerived = wcGovernanceDefault * 0.8 * ((_uplift_AdjustmentFactor + 1.0F) / 2.0F)

		'Loading
		Dim sv As Double
		sv = _totalWeight_kgm * span_m

		wcDerived += sv * 1.0
		Dim wsq As Double = wcDerived / (span_m * centres_m)

		Return wsq
	End Function

	''' <summary>
	''' Continuous double-span interior bay, downward: as the end-bay version but with Wc_Internal
	''' as the base load.
	''' </summary>
	Public Function DoubleSpanContinuousInternal_UltimateCapacity_Downward_kNm2( _
	ByVal span_mm As Double, _
	ByVal span_m As Double, _
	ByVal centres_mm As Double, _
	ByVal centres_m As Double, _
	ByVal criticalDeadLoadFactor As Double) As Double

		Dim fy As Double = _yieldStress_Y_Nmm2
		Dim Mr As Double = (_my) / 1000.0 * (1.4F - 0.01F * (_flangeWidth_mm / _coreGaugeThickness_mm))

		'Wc	
		Dim wcDerived As Double
		Dim wcGovernanceDefault As Double = Wc_Internal(span_mm, span_m, _coreGaugeThickness_mm, _my, Mr)
		wcDerived = wcGovernanceDefault * ((_download_AdjustmentFactor + 1.0F) / 2.0F)

		'Loading
		Dim sv As Double
		sv = _totalWeight_kgm * span_m

		wcDerived -= sv * criticalDeadLoadFactor
		Dim wsq As Double = wcDerived / (span_m * centres_m)

		Return wsq
	End Function

	''' <summary>
	''' Continuous double-span interior bay, uplift: Wc_Internal cut by 0.8 and the averaged uplift
	''' factor, with self-weight added when the wind uplift path does not apply.
	''' </summary>
	Public Function DoubleSpanContinuousInternal_UltimateCapacity_Upward_kNm2( _
	ByVal span_mm As Double, _
	ByVal span_m As Double, _
	ByVal centres_mm As Double, _
	ByVal centres_m As Double, _
	ByVal windUpliftModificationFactorApplicable As Boolean, _
	ByVal selectedNumberOfRestraints As Integer, _
	ByVal considerSleeves As Boolean) As Double


		If windUpliftModificationFactorApplicable = True AndAlso _sectionDepth_mm < 300 Then
			Dim wsd As Double = DoubleSpanContinuousInternal_UltimateCapacity_Downward_kNm2( _
			span_mm, _
			span_m, _
			centres_mm, _
			centres_m, _
			1.4)
			Return wsd * UpliftCapacityRatio(selectedNumberOfRestraints, span_m, considerSleeves)
		End If

		Dim fy As Double = _yieldStress_Y_Nmm2
		Dim Mr As Double = (_my) / 1000.0 * (1.4F - 0.01F * (_flangeWidth_mm / _coreGaugeThickness_mm))


		'Wc
		Dim wcDerived As Double
		Dim wcGovernanceDefault As Double = Wc_Internal(span_mm, span_m, _coreGaugeThickness_mm, _my, Mr)
		wcDerived = wcGovernanceDefault * 0.8 * ((_uplift_AdjustmentFactor + 1.0F) / 2.0F)

		'Loading
		Dim sv As Double
		sv = _totalWeight_kgm * span_m

		wcDerived += sv * 1.0
		Dim wsq As Double = wcDerived / (span_m * centres_m)

		Return wsq
	End Function

	''' <summary>
	''' Total span load from two moments: m1 is My/1000 × (1.06 − 0.25·D·B/(span_mm·gauge)) and m2
	''' is the Mr passed in. The roots ((m1 + m2) ± s1)·L/m1 give a distance r3 along the span, and
	''' the result is 2(m2·L + m1(L − r3))/(r3(L − r3)). Worked: m1 = m2 = 1 and L = 6 give s1 =
	''' 1.414 and roots 20.5 and 3.51; r3 = 3.51 gives 2 × 8.49 / 8.73 = 1.94.
	''' </summary>
	Private Function Wc( _
	ByVal span_mm As Double, _
	ByVal span_m As Double, _
	ByVal gauge_mm As Double, _
	ByVal my As Double, _
	ByVal m2 As Double) As Double

		' span_mm and span_m must describe the same span, because the function never checks that
		' they agree. Callers in this class pass the core gauge as gauge_mm.
		Dim m1 As Double = my / 1000.0 * (1.06F - 0.25F * _sectionDepth_mm * _flangeWidth_mm / (span_mm * gauge_mm))
		Dim s1 As Single = System.Math.Sqrt((m1 + m2) ^ 2 - m1 * (m1 + m2))
		Dim r3 As Double

		Dim x As Double
		Dim y As Double
		x = ((m1 + m2) + s1) * span_m / m1
		y = ((m1 + m2) - s1) * span_m / m1


		' Only x is range-checked. When x falls outside (0, L), y is taken without a check, as in
		' the worked example above.
		If x > 0 And x < span_m Then
			r3 = x
		Else
			r3 = y
		End If

		Dim c2 As Double = 2.0 * (m2 * span_m + m1 * (span_m - r3)) / (r3 * (span_m - r3))

		Return c2
	End Function

	''' <summary>
	''' Interior-bay load 8 × (m1 + m2) / L, the simple-span formula with the span-dependent moment
	''' m1 added to Mr. Example: m1 20, m2 23 and L 6 give 57.3.
	''' </summary>
	Private Function Wc_Internal( _
	ByVal span_mm As Double, _
	ByVal span_m As Double, _
	ByVal gauge_mm As Double, _
	ByVal my As Double, _
	ByVal m2 As Double) As Double

		Dim m1 As Double = my / 1000.0 * (1.06F - 0.25F * _sectionDepth_mm * _flangeWidth_mm / (span_mm * gauge_mm))

		Return 8.0 * ((m1 + m2) / span_m)
	End Function

	''' <summary>
	''' Sleeve-limited load. m1 = 0.09·D + 9·t − 20, so D 200 and t 1.56 give 12.04, and m2 =
	''' My/1000. Unlike Wc it always uses the smaller root for r3, then applies the same load
	''' expression.
	''' </summary>
	Private Function Wcs_Downward( _
	ByVal span_m As Double, _
	ByVal gauge_mm As Double, _
	ByVal my As Double) As Double

		Dim m1 As Double = 0.09F * _sectionDepth_mm + 9.0 * gauge_mm - 20.0
		Dim m2 As Double = my / 1000.0
		Dim s2 As Single = System.Math.Sqrt((m1 + m2) ^ 2 - m1 * (m1 + m2))
		Dim r3 As Double = ((m1 + m2) - s2) * span_m / m1
		Dim rcs As Double = 2.0 * (m2 * span_m + m1 * (span_m - r3)) / (r3 * (span_m - r3))

		Return rcs
	End Function

	''' <summary>
	''' As Wcs_Downward, but m2 is first scaled by 0.86 − 0.2·B·D/(span_mm·t). For B 65, D 200, a
	''' 6000 mm span and t 1.56 that factor is 0.86 − 0.278 = 0.582.
	''' </summary>
	Private Function Wcs_Upward( _
	ByVal span_mm As Double, _
	ByVal span_m As Double, _
	ByVal gauge_mm As Double, _
	ByVal my As Double) As Double

		Dim m1 As Double = 0.09F * _sectionDepth_mm + 9.0 * gauge_mm - 20.0
		Dim m2 As Double = my / 1000.0
		m2 *= (0.86F - (0.2F * (_flangeWidth_mm * _sectionDepth_mm) / (span_mm * gauge_mm)))
		Dim s2 As Single = System.Math.Sqrt((m1 + m2) ^ 2 - m1 * (m1 + m2))
		Dim r3 As Double = ((m1 + m2) - s2) * span_m / m1
		Dim rcs As Double = 2.0 * (m2 * span_m + m1 * (span_m - r3)) / (r3 * (span_m - r3))

		Return rcs
	End Function

	''' <summary>
	''' Simple-span deflection from 5·w·L³/(384·E·I), where w is the whole span load: pressure ×
	''' span × centres, plus self-weight over the span when addTotalWeight is true or minus it when
	''' false. The constant 1000 is the only scaling applied to the kN/cm² and cm⁴ inputs.
	''' </summary>
	Public Function SingleSpan_Deflection_mm(ByVal unfactoredLoads_kNm2 As Double, ByVal span_m As Double, ByVal centres_m As Double, ByVal addTotalWeight As Boolean) As Double
		Dim w As Double = unfactoredLoads_kNm2 * span_m * centres_m
		Dim s As Double = _totalWeight_kgm * span_m
		If addTotalWeight Then w = w + s Else w = w - s
		Return 5.0 * w * 1000.0 * (span_m ^ 3) / (384.0F * _youngsModulus_E_kNcm2 * _sectionInertia_Ixx_cm4)
	End Function

	''' <summary>
	''' Same load handling as the single-span case, with w·L³/(185·E·I). For identical inputs the
	''' result is 384/(5 × 185) = 0.415 times the single-span figure.
	''' </summary>
	Public Function DoubleSpanEqual_Deflection_mm(ByVal unfactoredLoads_kNm2 As Double, ByVal span_m As Double, ByVal centres_m As Double, ByVal addTotalWeight As Boolean) As Double
		Dim w As Double = unfactoredLoads_kNm2 * span_m * centres_m
		Dim s As Double = _totalWeight_kgm * span_m
		If addTotalWeight Then w = w + s Else w = w - s
		Return w * 1000.0 * (span_m ^ 3) / (185.0F * _youngsModulus_E_kNcm2 * _sectionInertia_Ixx_cm4)
	End Function

	''' <summary>
	''' Works per unit length: w = pressure × centres ± TotalWeight_kgm, not multiplied by span
	''' here. r is the end reaction of the selected span: w·L1/2 less the central support moment
	''' w(L1³ + L2³)/(8(L1 + L2)) divided by L1. Example: two 6 m spans with w = 1 give a support
	''' moment of 4.5 and r = 3 − 0.75 = 2.25.
	''' </summary>
	Public Function DoubleSpanUnequal_Deflection_mm( _
	ByVal unfactoredLoads_kNm2 As Double, _
	ByVal selectedSpan_mm As Double, _
	ByVal selectedSpan_m As Double, _
	ByVal otherSpan_mm As Double, _
	ByVal otherSpan_m As Double, _
	ByVal centres_mm As Double, _
	ByVal centres_m As Double, _
	ByVal addTotalWeight As Boolean) As Double

		Dim w As Double = unfactoredLoads_kNm2 * centres_m
		If addTotalWeight Then w = w + _totalWeight_kgm Else w = w - _totalWeight_kgm
		Dim r As Double = (1.0 / selectedSpan_m) * ( _
		   (w * selectedSpan_m ^ 2) / 2.0 _
		   - ((w * selectedSpan_m ^ 3) + (w * otherSpan_m ^ 3)) / (8.0 * (selectedSpan_m + otherSpan_m)))
		' Finds the zero-slope point along the selected span, then evaluates the elastic
		' deflection curve there with E × 100, Ixx × 10,000 and a final 10⁹ scaling. Math.Abs
		' makes upward and downward results alike positive. In the example above x comes out near
		' 2.53 m.
		Dim x As Double = MaximumDeflectionPoint(w, r, selectedSpan_m)
		Return Math.Abs((1.0 / (_youngsModulus_E_kNcm2 * 100.0 * (_sectionInertia_Ixx_cm4 * 10000.0))) * ( _
		   ((r * x ^ 3) / 6.0) _
		   - ((w * x ^ 4) / 24.0) _
		   + (((selectedSpan_m ^ 2) / 24.0) * ((w * selectedSpan_m) - (4.0 * r)) * x)) * 1000000000)
	End Function

	''' <summary>
	''' Newton's method on 4w·x³ − 12r·x² + 4r·L² − w·L³ = 0, which is −24 times the slope of the
	''' curve in DoubleSpanUnequal_Deflection_mm; the divisor is that polynomial's derivative. It
	''' starts at mid-span and stops when a step moves x by less than 0.00001. With w = 1, r = 2.25
	''' and L = 6 the first step goes from 3.0 to 2.5, and the method then settles near 2.53.
	''' </summary>
	Private Function MaximumDeflectionPoint(ByVal w As Double, ByVal r As Double, ByVal span_m As Double) As Double
		' Return value of x for which dD/dx = 0 (use Newton's method)
		Dim b As Double = 4.0 * w
		Dim c As Double = 12.0 * w
		Dim e As Double = 12.0 * r
		Dim f As Double = 24.0 * r
		Dim g As Double = 4.0 * r * (span_m ^ 2)
		Dim h As Double = w * (span_m ^ 3)
		Dim x, x1, x2 As Double
		x1 = span_m / 2.0
		x2 = x1 ^ 2
		Do
			x = x1 - (((b * x1 ^ 3) - (e * x2) + g - h) / ((c * x2) - (f * x1)))
			If Math.Abs(x - x1) < 0.00001 Then Exit Do
			x1 = x
			x2 = x1 ^ 2
		Loop
		Return x
	End Function

	''' <summary>
	''' Deflection of the external bay of a continuous run. Both bays' total loads (pressure × span
	''' × centres plus each section's own weight over the span) feed GetMb for the first internal
	''' support moment. The end reaction follows, GetM finds the zero-slope point, and GetDe gives
	''' the deflection there with the external section's E and Ixx. Only the two sections passed in
	''' are read, not this instance's fields.
	''' </summary>
	Public Function ContinuousExternal_DownwardDeflection_mm( _
	ByVal unfactoredLoads_kNm2 As Double, _
	ByVal span_m As Double, _
	ByVal centres_m As Double, _
	ByVal externalMultibeamSection As MultibeamSection, _
	ByVal internalMultibeamSection As MultibeamSection) As Double
		Dim uD As Double = unfactoredLoads_kNm2 * span_m * centres_m
		Dim weD As Double = externalMultibeamSection.TotalWeight_kgm * span_m
		Dim udeD As Double = uD + weD
		Dim weI As Double = internalMultibeamSection.TotalWeight_kgm * span_m
		Dim udeI As Double = uD + weI
		Dim sinMb As Double = GetMb(udeD, udeI, span_m, externalMultibeamSection.SectionInertia_Ixx_cm4, internalMultibeamSection.SectionInertia_Ixx_cm4)
		' End reaction of the external bay: half its load less the support moment spread over the
		' span. With equal sections and loads, U = 12 and L = 6 give Mb = 2 × 12 × 6 / 19 = 7.58
		' and Rd = 6 − 1.26 = 4.74.
		Dim sinRd As Double = udeD / 2.0 - sinMb / span_m
		Dim sinMD As Double = GetM(sinRd, udeD, span_m)
		Dim De As Double = GetDe(sinRd, sinMD, udeD, span_m, externalMultibeamSection.YoungsModulus_E_kNcm2, externalMultibeamSection.SectionInertia_Ixx_cm4)
		Return De
	End Function

	''' <summary>
	''' Upward counterpart of the external-bay deflection. Each section's weight is subtracted from
	''' the applied load instead of added; the rest of the chain is the same.
	''' </summary>
	Public Function ContinuousExternal_UpwardDeflection_mm( _
	ByVal unfactoredLoads_kNm2 As Double, _
	ByVal span_m As Double, _
	ByVal centres_m As Double, _
	ByVal externalMultibeamSection As MultibeamSection, _
	ByVal internalMultibeamSection As MultibeamSection) As Double

		Dim uD As Double = unfactoredLoads_kNm2 * span_m * centres_m
		Dim weD As Double = externalMultibeamSection.TotalWeight_kgm * span_m
		Dim udeD As Double = uD - weD
		Dim weI As Double = internalMultibeamSection.TotalWeight_kgm * span_m
		Dim udeI As Double = uD - weI
		Dim Mb As Double = GetMb(udeD, udeI, span_m, externalMultibeamSection.SectionInertia_Ixx_cm4, internalMultibeamSection.SectionInertia_Ixx_cm4)
		Dim Rd As Double = udeD / 2 - Mb / span_m
		Dim MD As Double = GetM(Rd, udeD, span_m)
		Dim De As Double = GetDe(Rd, MD, udeD, span_m, externalMultibeamSection.YoungsModulus_E_kNcm2, externalMultibeamSection.SectionInertia_Ixx_cm4)
		Return De
	End Function

	''' <summary>
	''' The update is exact in one step. sinA1 is linear in sinMbD with slope 7 + 12ρ, where ρ =
	''' Ie/Ii, and that slope is sinA2. The first pass therefore lands on Mb = L(Ue(0.75 + 1.5ρ) −
	''' Ui·ρ/4)/(7 + 12ρ), and the second pass only confirms it, so the starting guess does not
	''' change the result. Equal sections and loads U give 2UL/19, about 0.105·UL.
	''' </summary>
	Public Function GetMb(ByVal sinUe As Double, ByVal sinUi As Double, ByVal sinL As Double, ByVal sinIe As Double, ByVal sinIi As Double) As Double
		Dim sinMbD As Double = sinUe * sinL * 1000000 / 8.0
		Dim sinMb2 As Double

		Do
			Dim sinA1 As Double = sinUe * sinL / 4 + sinUi * sinL * sinIe / (4 * sinIi) - sinUe * sinL + 8.0 * sinMbD - (3.0 * sinUe * sinL * sinIe) / (2.0 * sinIi) + 12.0 * sinMbD * sinIe / sinIi - sinMbD
			Dim sinA2 As Double = 12.0 * sinIe / sinIi + 7
			sinMb2 = sinMbD - sinA1 / sinA2

			If Math.Abs(sinMb2 - sinMbD) < 0.00001 Then Exit Do
			sinMbD = sinMb2
		Loop

		Return sinMb2
	End Function

	''' <summary>
	''' Newton's method for the zero-slope point of the end span. sinA1 is the derivative of the
	''' curve GetDe evaluates, R·x²/2 − Ue·x³/(6L) − R·L²/6 + Ue·L²/24, and sinA2 is its own
	''' derivative. It starts at L/2 and stops when x moves less than 0.00001.
	''' </summary>
	Public Function GetM(ByVal sinR As Double, ByVal sinUe As Double, ByVal sinL As Double) As Double
		Dim sinMD As Double = sinL / 2.0
		Dim sinM As Double
		Do
			Dim sinA1 As Double = sinR * sinMD ^ 2 / 2 - sinUe * (sinMD ^ 3) / (6.0 * sinL) - sinR * (sinL ^ 2) / 6 + sinUe * sinL ^ 2 / 24
			Dim sinA2 As Double = sinR * sinMD - sinUe * (sinMD ^ 2) / (2 * sinL)
			sinM = sinMD - sinA1 / (sinA2)
			If Math.Abs(sinM - sinMD) < 0.00001 Then Exit Do
			sinMD = sinM
		Loop
		Return sinM
	End Function

	''' <summary>
	''' Evaluates R·x³/6 − Ue·x⁴/(24L) − R·L²·x/6 + Ue·L²·x/24 at x = sinMD, then multiplies by
	''' −10¹² / (E·1000 · Ixx·10⁶). For positive loads the bracket is negative, so the leading minus
	''' gives a positive sag figure.
	''' </summary>
	Public Function GetDe(ByVal sinRd As Double, ByVal sinMD As Double, ByVal sinDue As Double, ByVal sinL As Double, ByVal SinExtYs As Double, ByVal SinExtIxx As Double) As Double
		Dim sinA1 As Double = sinRd * (sinMD ^ 3) / 6.0 - sinDue * (sinMD ^ 4) / (24.0 * sinL)
		sinA1 = sinA1 - sinRd * sinL ^ 2 * sinMD / 6 + sinDue * sinL ^ 2 * (sinMD / 24.0)
		sinA1 *= (-1000000000000.0 / (SinExtYs * 1000.0 * (SinExtIxx * 1000000.0)))
		Return sinA1
	End Function

	''' <summary>
	''' Interior-bay deflection. GetMc gives the support moment from both bays' loads and inertias,
	''' and getDi takes the internal bay's simple-span midspan deflection less the lift from equal
	''' end moments of that size. Only the sections passed in are read.
	''' </summary>
	Public Function ContinuousInternal_DownwardDeflection_mm( _
	ByVal unfactoredLoads_kNm2 As Double, _
	ByVal span_m As Double, _
	ByVal centres_m As Double, _
	ByVal externalMultibeamSection As MultibeamSection, _
	ByVal internalMultibeamSection As MultibeamSection) As Double

		Dim uD As Double = unfactoredLoads_kNm2 * span_m * centres_m
		Dim weD As Double = externalMultibeamSection.TotalWeight_kgm * span_m
		Dim udeD As Double = uD + weD
		Dim weI As Double = internalMultibeamSection.TotalWeight_kgm * span_m
		Dim udeI As Double = uD + weI
		Dim sinMc As Double = GetMc(udeD, udeI, span_m, externalMultibeamSection.SectionInertia_Ixx_cm4, internalMultibeamSection.SectionInertia_Ixx_cm4)
		Dim sindi As Double = getDi(udeI, span_m, internalMultibeamSection.YoungsModulus_E_kNcm2, internalMultibeamSection.SectionInertia_Ixx_cm4, sinMc)
		Return sindi
	End Function

	''' <summary>
	''' Upward counterpart of the interior-bay deflection: the section weights are subtracted from
	''' the applied load rather than added.
	''' </summary>
	Public Function ContinuousInternal_UpwardDeflection_mm( _
	ByVal unfactoredLoads_kNm2 As Double, _
	ByVal span_m As Double, _
	ByVal centres_m As Double, _
	ByVal externalMultibeamSection As MultibeamSection, _
	ByVal internalMultibeamSection As MultibeamSection) As Double

		Dim uD As Double = unfactoredLoads_kNm2 * span_m * centres_m
		Dim weD As Double = externalMultibeamSection.TotalWeight_kgm * span_m
		Dim udeD As Double = uD - weD
		Dim weI As Double = internalMultibeamSection.TotalWeight_kgm * span_m
		Dim udeI As Double = uD - weI
		Dim sinMc As Double = GetMc(udeD, udeI, span_m, externalMultibeamSection.SectionInertia_Ixx_cm4, internalMultibeamSection.SectionInertia_Ixx_cm4)
		Dim sindi As Double = getDi(udeI, span_m, internalMultibeamSection.YoungsModulus_E_kNcm2, internalMultibeamSection.SectionInertia_Ixx_cm4, sinMc)
		Return sindi
	End Function


	''' <summary>
	''' Same one-step structure as GetMb: sinA1 is linear in the moment with slope 7 + 12ρ, so the
	''' result is Mc = L(Ue/2 + Ui·ρ)/(7 + 12ρ). Equal sections and loads give 1.5·UL/19, about
	''' 0.079·UL, below GetMb's 0.105·UL for the same case.
	''' </summary>
	Public Function GetMc(ByVal sinUe As Double, ByVal sinUi As Double, ByVal sinL As Double, ByVal sinIe As Double, ByVal sinIi As Double) As Double
		Dim sinMbD As Double = sinUe * sinL * 1000000 / 8.0
		Dim sinMb2 As Double
		Do
			Dim sinA1 As Double = sinUe * sinL / 2 - sinUe * sinL - sinUi * sinL * (sinIe / sinIi) + 8.0 * sinMbD + 12.0 * sinMbD * (sinIe / sinIi) - sinMbD
			Dim sinA2 As Double = 12.0 * sinIe / sinIi + 7
			sinMb2 = sinMbD - sinA1 / sinA2
			If Math.Abs(sinMb2 - sinMbD) < 0.00001 Then Exit Do
			sinMbD = sinMb2
		Loop
		Return sinMb2
	End Function

	''' <summary>
	''' Returns 5·U·L³/(384·E·I) for the total load U, less M·L²/(8·E·I), the midspan lift from
	''' equal end moments M. Inputs are scaled inside: U × 1000, L × 1000, M × 10⁶, E × 100,000 and
	''' Ixx × 10,000. E and Ixx are reassigned only locally, since they are passed ByVal.
	''' </summary>
	Public Function getDi(ByVal sinUi As Double, ByVal sinL As Double, ByVal sinIntYs As Double, ByVal sinIntIxx As Double, ByVal sinMc As Double) As Double
		'units in mm and kNm
		sinIntYs = sinIntYs * 100000
		sinIntIxx = sinIntIxx * 10000
		Dim sinD As Double = 5 * sinUi * 1000 * (sinL * 1000) ^ 3 / (384.0 * sinIntYs * sinIntIxx)
		sinD = sinD - sinMc * 1000000.0 * (sinL * 1000) ^ 2 / (8.0 * sinIntYs * sinIntIxx)
		Return sinD
	End Function

#End Region

#Region "Tables"

	' NOTE: Using case indexes below as those were the order they were generated, the order currently processed from DB is irrelevant
	Public Function BreakPointSpan_LB_m(ByVal numberOfRestraints As Integer, ByVal span_m As Double) As Double
		' Breakpoint span in metres for a restraint count. −1 marks spans above the limit for that
		' count: 7.5 m with none, 9.1 m with one or two. Depth over 205 changes the values for
		' zero and one restraint. Example: one restraint at 8 m gives 8.2 for both depth 240 and
		' depth 200, but 6.5 m at depth 240 gives 7.0. Only counts 0, 1 and 2 have entries.
		Select Case numberOfRestraints

			Case 0

				If _sectionDepth_mm > 205 Then

					If span_m > 7.5 Then
						Return -1.0
					Else
						Return 6.1
					End If

				Else
					If span_m > 7.5 Then
						Return -1.0
					Else
						Return 7.0
					End If
				End If

			Case 1

				If _sectionDepth_mm > 205 Then

					If span_m > 9.1 Then
						Return -1.0
					ElseIf span_m > 7.0 Then
						Return 8.2
					Else
						Return 7.0
					End If
				Else
					If span_m > 9.1 Then
						Return -1.0
					Else
						Return 8.2
					End If
				End If

			Case 2

				If span_m > 9.1 Then
					Return -1.0
				Else
					Return 9.1
				End If

		End Select
	End Function

	''' <summary>
	''' Ratio, capped at 1, of the uplift pressure the section carries at the actual span to a
	''' reference pressure at the breakpoint span. The upward capacities multiply a downward
	''' capacity by it. The reference Lds comes from the stress-limited moment at LBreak. The
	''' actual-span value LdsU uses the smaller of that moment and a buckling-reduced one, and when
	''' sleeves are considered a sleeve-limited pressure can lower it further.
	''' </summary>
	Function UpliftCapacityRatio(ByVal numberOfRestraints As Integer, ByVal span_m As Double, ByVal considerSleeves As Boolean) As Double

		' Breakpoint span for the restraint count. It sets the reference span and is also one of
		' the keys of the table lookup below.
		Dim LBreak_m As Double = Me.BreakPointSpan_LB_m(numberOfRestraints, span_m)

		' Looks up the wind uplift entry by restraint count, section reference and breakpoint span
		' through the parent chain. RCM_m divides both pressures, and FMS scales the restrained
		' length.
		Dim TableB As WindUpliftModificationFactor = CType(CType(_parent, MultibeamSections).Parent, Sections).WindUpliftModificationFactors(numberOfRestraints, _sectionReference, LBreak_m)
		Dim RCM_m As Double = TableB.SpecificCentresRequirement_m
		Dim FMS As Double = TableB.SectionModification_factor
		TableB = Nothing

		' Local copies under the names the formulas below use. E_Nmm2 takes the derived
		' YoungsModulus_E_kNmm2, and I_cm3 takes the horizontal cladding section modulus.
		Dim Lb_m As Double = span_m
		Dim Ds_mm As Single = _sectionDepth_mm
		Dim Ts_mm As Single = _coreGaugeThickness_mm
		Dim Ys_Nmm2 As Single = _yieldStress_Y_Nmm2
		Dim I_cm3 As Single = _horizontalCladdingSectionModulus_Zxx_cm3
		Dim B_mm As Single = _flangeWidth_mm
		Dim Area_mm2 As Single = _area_A_mm2
		Dim E_Nmm2 As Single = _youngsModulus_E_kNmm2
		Dim ry_mm As Single = _radiusOfGyration_Ryy_mm
		Dim Ws_kgm As Single = _selfWeight_W_kgm
		Dim Ss As Single = _uplift_SleeveFactor

		' Anm, set below, is the restrained length in millimetres: span divided by restraint count
		' + 1, times FMS. A 7 m span with one restraint and FMS 1.0 gives 3500 mm.
		Dim Anm As Double
		Dim β As Double
		Dim rcs As Double
		Dim Mbs As Single
		Dim DRn As Double
		Dim kc1 As Double
		Dim Rwn1 As Double
		Dim Rwn_cs As Double
		Dim Rwn2 As Double
		Dim Rwn As Double
		Dim Rwsa_D As Double
		Dim Lds As Double
		Dim RcsD As Double

		' uplift Ly mm
		Anm = Lb_m / (numberOfRestraints + 1) * FMS * 1000

		' useful
		Dim dsof As Single
		Dim bn As Single
		Dim ds As Single
		' ds is the larger of D − 51 and 0.75·D + 12.75. For D = 200 these are 149 and 162.75, so
		' 162.75 enters the slenderness term.
		dsof = Ds_mm - 51
		bn = 0.75F * Ds_mm + 12.75F

		ds = Math.Max(dsof, bn)

		' wn for lb
		Dim fbX As Double
		' The limiting stress falls with ds/t scaled by √(Ys/280), and fxX caps it at yield.
		' Example: ds 162.75, t 1.56 and Ys 390 give 1.13 − 0.0019 × 104.3 × 1.18 = 0.896 times
		' yield, about 349 N/mm².
		fbX = (1.13 - 0.0019 * (ds / Ts_mm) * (Ys_Nmm2 / 280) ^ 0.5) * Ys_Nmm2
		Dim Ys_w As Single = Ys_Nmm2
		Dim fxX As Double = Math.Min(fbX, Ys_w)

		' Rwsa_D is that stress times I_cm3, scaled by 1/1000. It feeds both the breakpoint half
		' and the actual-span half of the ratio.
		Rwsa_D = fxX * I_cm3 / 1000.0

		Dim k1 As Double
		' k1 here uses the breakpoint span and is recomputed further down with the actual span. D
		' 200, B 65, LBreak 8.2 m and t 1.56 give 1 − 3250/12,792 = 0.746.
		k1 = 1.0 - 0.25 * Ds_mm * B_mm / (LBreak_m * 1000.0 * Ts_mm)

		kc1 = Rwsa_D * k1
		' Adds half the k1-scaled moment, so the breakpoint moment is Rwsa_D·(1 + k1/2).
		Rwn2 = Rwsa_D + (kc1 * 0.5)

		' Turns the moment into a simple-span total load 8M/L and then into a pressure over LBreak
		' × RCM_m. Lds is the denominator of the final ratio.
		RcsD = Rwn2 * 8.0 / LBreak_m
		Lds = RcsD / (LBreak_m * RCM_m)

		'uplift
		Dim Rccs As Double
		' The elastic buckling force rcs grows with area, E and depth, falls with the square of
		' the slenderness Anm/ry, and is multiplied by kEff and by √(1 + 0.05·(Anm/ry · t/D)²). It
		' is then divided by 1000.
		Dim kEff As Single = 1.75F
		rcs = 9.869604401089358 * Area_mm2 * E_Nmm2 * Ds_mm / (2.0 * (Anm / ry_mm) ^ 2) * kEff * (1.0 + 0.05 * (Anm / ry_mm * (Ts_mm / Ds_mm)) ^ 2) ^ 0.5
		rcs /= 1000.0
		Mbs = Ys_Nmm2 * (I_cm3 / 1000.0F)
		' β is zero up to a slenderness of 40 × kEff = 70 and rises by 0.002 per unit above that,
		' so Anm/ry of 90 gives 0.04.
		If Anm / ry_mm > 40 * kEff Then
			β = 0.002 * (Anm / ry_mm - 40 * kEff)
		Else
			β = 0.0 ' mm
		End If
		Dim D As Double
		D = (Mbs + (1.0 + β) * rcs) * 1 / 2.0
		' Rccs is the smaller root of x² − 2D·x + rcs·Mbs = 0, written as rcs·Mbs/(D + √(D² −
		' rcs·Mbs)).
		Rccs = rcs * Mbs / (D + Math.Sqrt(D ^ 2 - rcs * Mbs))

		Rwn1 = Rwsa_D
		Rwn_cs = Rccs
		' At the actual span, the moment is the smaller of the stress-limited moment and the
		' buckling-reduced one.
		Rwn = Math.Min(Rwn1, Rwn_cs)

		'uplift
		k1 = 1.0 - 0.25 * Ds_mm * B_mm / (Lb_m * 1000.0 * Ts_mm)
		' k1 is recomputed with the actual span, and DRn mirrors the breakpoint step, Rwn +
		' Rwsa_D·k1/2, but starts from the possibly lower Rwn.
		kc1 = Rwsa_D * k1

		DRn = Rwn + kc1 * 0.5
		Dim RcsU As Double
		RcsU = DRn * 8.0 / Lb_m
		' LdsU is the actual-span pressure over Lb × RCM_m, and it is the numerator of the ratio
		' when sleeves are ignored.
		Dim LdsU As Double = RcsU / (Lb_m * RCM_m)

		Dim Rc1 As Double
		If considerSleeves = True Then

			Dim ms1 As Double
			Dim ms2 As Double
			' Sleeve path: the same m1 expression and smaller-root length as Wcs_Downward, with
			' Rwn as m2. The load is then scaled by Uplift_SleeveFactor, and self-weight × 0.00981
			' × span is added.
			ms1 = 0.09 * Ds_mm + 9 * Ts_mm - 20
			ms2 = Rwn
			Dim Ls As Double = (ms1 + ms2 - Math.Sqrt((ms1 + ms2) ^ 2 - ms1 * (ms1 + ms2))) / ms1 * Lb_m
			Rc1 = 2.0 * (ms2 * Lb_m + ms1 * (Lb_m - Ls)) / (Ls * (Lb_m - Ls))
			Rc1 = Rc1 * Ss + (Ws_kgm * 0.00981 * Lb_m)
		End If

		Dim Ldcs As Double
		' Ldcs is only set and read when considerSleeves is true.
		If considerSleeves = True Then
			Ldcs = Rc1 / (Lb_m * RCM_m)
		End If

		Dim Ldmin As Double
		If considerSleeves = True Then
			' With sleeves, the lower of the two pressures governs.
			If LdsU < Ldcs Then
				Ldmin = LdsU
			Else
				Ldmin = Ldcs
			End If
		Else
			Ldmin = LdsU
		End If

		Dim intUplift_Capacity As Double
		' Example: LdsU 1.2 against Lds 1.5 gives 0.8, while 1.8 against 1.5 gives 1.2, which is
		' cut to 1.0, so the wind uplift branch never scales a downward capacity by more than 1.
		intUplift_Capacity = Ldmin / Lds
		' REDUCE TO 1.0
		If intUplift_Capacity > 1.0 Then
			intUplift_Capacity = 1.0
		End If

		Return intUplift_Capacity

	End Function

	''' <summary>
	''' True only for spans up to 9.1 m, pitches from 3 to 18 degrees inclusive, and a section
	''' reference the wind uplift tables support. AndAlso stops before the parent casts when a range
	''' test fails, so Parent is touched only for spans and pitches inside the range.
	''' </summary>
	Public Function WindUpliftModificationFactorApplicable(ByVal span_m As Double, ByVal roofPitch_degrees As Double) As Boolean

		If span_m <= 9.1 AndAlso (roofPitch_degrees >= 3.0 And roofPitch_degrees <= 18.0) AndAlso _
		   CType(CType(_parent, MultibeamSections).Parent, Sections).WindUpliftModificationFactors.SectionSupported(_sectionReference) Then

			Return True
		End If
		Return False

	End Function

	''' <summary>
	''' Restraint advice text, empty when no restraints are used. Depths over 265 check only centres
	''' against 2.5 m. Depths over 205 also check pitch and, between 2 and 10 degrees, span against
	''' 6.1 m. Shallower sections use a 2.0 m centres limit and pitch bands at 2, 10 and 15 degrees.
	''' Example: depth 220, centres 2.0, pitch 5 and span 6.5 give the continuous-over-the-bay text.
	''' </summary>
	Public Function WarningMessage1(ByVal numberOfRestraints As Integer, ByVal span_m As Double, ByVal centres_m As Double, ByVal roofPitch_degrees As Double) As String
		If numberOfRestraints = 0 Then
			Return ""
		Else
			If _sectionDepth_mm > 265 Then
				If centres_m > 2.5 Then
					Return "Centres exceed 2.5 metres consult Solrorel Technical Services."
				Else
					Return "Anti Sag Requirements shown are to be continuous over the entire bay."
				End If

			Else

				If _sectionDepth_mm > 205 Then

					If centres_m > 2.5 Then
						Return "Centres exceed 2.5 metres consult Solrorel Technical Services."
					ElseIf roofPitch_degrees > 10 Then
						Return "Anti Sag Requirements shown are to be continuous over the entire bay."
					ElseIf roofPitch_degrees > 2 Then
						If span_m > 6.1 Then
							Return "Anti Sag Requirements shown are to be continuous over the entire bay."
						Else
							Return "Anti Sag Requirements shown are only required in areas of design wind uplift."
						End If
					Else
						Return "Anti Sag Requirements shown are to be continuous over the entire bay."
					End If
				Else
					If centres_m > 2.0 Then
						Return "Centres exceed 2.0 metres consult Solrorel Technical Services."
					ElseIf roofPitch_degrees > 15 Then
						Return "Anti Sag Requirements shown are to be continuous over the entire bay."
					ElseIf roofPitch_degrees > 10 Then
						If span_m > 6.1 Then
							Return "Anti Sag Requirements shown are to be continuous over the entire bay."
						Else
							Return "Anti Sag Requirements shown are only required in areas of design wind uplift."
						End If
					ElseIf roofPitch_degrees > 2 Then
						If span_m > 7.0 Then
							Return "Anti Sag Requirements shown are to be continuous over the entire bay."
						Else
							Return "Anti Sag Requirements shown are only required in areas of design wind uplift."
						End If
					Else
						Return "Anti Sag Requirements shown are to be continuous over the entire bay."
					End If

				End If

			End If
		End If
	End Function

       ''' <summary>
       ''' Its branches mirror WarningMessage3 one for one. Where this returns the sentence that
       ''' ends in "to", WarningMessage3 returns its continuation, and both return the same error
       ''' texts elsewhere. Texts beginning "ERROR:" mark combinations the tables do not cover.
       ''' </summary>
       Public Function WarningMessage2(ByVal numberOfRestraints As Integer, ByVal span_m As Double, ByVal roofPitch_degrees As Double, ByVal unequalSpanB As Boolean) As String

           ' Depth over 265 checks span first. One restraint is the only option between 6.099 and
           ' 8.2 m and two above that; below 6.099 m only unequalSpanB gives a result. Example:
           ' depth 300, span 7 m, pitch 10 and one restraint give an empty string.
           If _sectionDepth_mm > 265 Then
               If span_m > 9.1 Then
                   Return "ERROR: Existing results screen should be shown"
               ElseIf span_m > 8.2 Then
                   If roofPitch_degrees > 18.0 Then
                       Return "ERROR: Existing results screen should be shown"
                   ElseIf roofPitch_degrees > 2.0 Then ' TABLE
                       Select Case numberOfRestraints
                           Case 0
                               Return "ERROR: Restraint option unavailable"
                           Case 1
                               Return "ERROR: Restraint option unavailable"
                           Case 2
                               Return "" ' TABLE
                       End Select
                   Else
                       Return "ERROR: Existing results screen should be shown"
                   End If
               ElseIf span_m > 6.099 Then
                   If roofPitch_degrees > 18.0 Then
                       Return "ERROR: Existing results screen should be shown"
                   ElseIf roofPitch_degrees > 2.0 Then ' TABLE
                       Select Case numberOfRestraints
                           Case 0
                               Return "ERROR: Restraint option unavailable"
                           Case 1
                               Return "" ' TABLE
                           Case 2
                               Return "ERROR: Restraint option unavailable"
                       End Select
                   Else
                       Return "ERROR: Existing results screen should be shown"
                   End If
               ElseIf unequalSpanB Then
                   If roofPitch_degrees > 18.0 Then
                       Return "ERROR: Existing results screen should be shown"
                   ElseIf roofPitch_degrees > 2.0 Then
                       Select Case numberOfRestraints
                           Case 0
                               Return "ERROR: Restraint option unavailable"
                           Case 1
                               Return ""
                           Case 2
                               Return "ERROR: Restraint option unavailable"
                       End Select
                   Else
                       Return "ERROR: Existing results screen should be shown"
                   End If
               Else
                   Return "ERROR: Not applicable for this span range"
               End If
           Else
               ' Shallower sections branch on restraint count first, then pitch, then span. With
               ' no restraints, spans over 7.5 m get the unavailable error and spans over 9.1 m
               ' the results-screen error.
               Select Case numberOfRestraints
                   Case 0
                       If _sectionDepth_mm > 205 Then

                           If roofPitch_degrees > 18.0 Then
                               Return "ERROR: Existing results screen should be shown"
                           ElseIf roofPitch_degrees > 10.0 Then
                               If span_m > 9.1 Then
                                   Return "ERROR: Existing results screen should be shown"
                               ElseIf span_m > 7.5 Then
                                   Return "ERROR: Restraint option unavailable"
                               ElseIf span_m > 6.1 Then ' TABLE
                                   Return "Care and attention must be taken when fixing purlins and cladding to"
                               Else
                                   Return "Care and attention must be taken when fixing purlins and cladding to"
                               End If
                           ElseIf roofPitch_degrees > 2.0 Then
                               If span_m > 9.1 Then
                                   Return "ERROR: Existing results screen should be shown"
                               ElseIf span_m > 7.5 Then
                                   Return "ERROR: Restraint option unavailable"
                               ElseIf span_m > 6.1 Then ' TABLE
                                   Return "Care and attention must be taken when fixing purlins and cladding to"
                               Else
                                   Return ""
                               End If
                           Else
                               Return "ERROR: Existing results screen should be shown"
                           End If

                       Else ' 205 and less
                           If roofPitch_degrees > 18.0 Then
                               Return "ERROR: Existing results screen should be shown"
                           ElseIf roofPitch_degrees > 15.0 Then
                               If span_m > 9.1 Then
                                   Return "ERROR: Existing results screen should be shown"
                               ElseIf span_m > 7.5 Then
                                   Return "ERROR: Restraint option unavailable"
                               Else
                                   Return "Care and attention must be taken when fixing purlins and cladding to"
                               End If
                           ElseIf roofPitch_degrees > 10.0 Then
                               If span_m > 9.1 Then
                                   Return "ERROR: Existing results screen should be shown"
                               ElseIf span_m > 7.5 Then
                                   Return "ERROR: Restraint option unavailable"
                               ElseIf span_m > 6.1 Then ' TABLE
                                   Return "Care and attention must be taken when fixing purlins and cladding to"
                               Else
                                   Return ""
                               End If
                           ElseIf roofPitch_degrees > 2.0 Then
                               If span_m > 9.1 Then
                                   Return "ERROR: Existing results screen should be shown"
                               ElseIf span_m > 7.5 Then
                                   Return "ERROR: Restraint option unavailable"
                               ElseIf span_m > 7.0 Then
                                   Return "Care and attention must be taken when fixing purlins and cladding to"
                               Else
                                   Return ""
                               End If
                           Else
                               Return "ERROR: Existing results screen should be shown"
                           End If
                       End If
                   Case 1
                       If roofPitch_degrees > 18.0 Then
                           Return "ERROR: Existing results screen should be shown"
                       ElseIf roofPitch_degrees > 2.0 Then
                           If span_m > 9.1 Then
                               Return "ERROR: Existing results screen should be shown"
                           ElseIf span_m > 8.2 Then
                               Return "Care and attention must be taken when fixing purlins and cladding to"
                           Else
                               Return ""
                           End If
                       Else
                           Return "ERROR: Existing results screen should be shown"
                       End If
                   Case 2
                       If roofPitch_degrees > 18.0 Then
                           Return "ERROR: Existing results screen should be shown"
                       ElseIf roofPitch_degrees > 2.0 Then
                           If span_m > 9.1 Then
                               Return "ERROR: Existing results screen should be shown"
                           Else
                               Return ""
                           End If
                       Else
                           Return "ERROR: Existing results screen should be shown"
                       End If
               End Select
           End If
       End Function

       ''' <summary>
       ''' Continuation of WarningMessage2 along the same branches. It returns the straightness text
       ''' wherever WarningMessage2 returns the care-and-attention text, and it returns the same
       ''' errors and empty strings.
       ''' </summary>
       Public Function WarningMessage3(ByVal numberOfRestraints As Integer, ByVal span_m As Double, ByVal roofPitch_degrees As Double, ByVal unequalSpanB As Boolean) As String

           If _sectionDepth_mm > 265 Then
               If span_m > 9.1 Then
                   Return "ERROR: Existing results screen should be shown"
               ElseIf span_m > 8.2 Then
                   If roofPitch_degrees > 18.0 Then
                       Return "ERROR: Existing results screen should be shown"
                   ElseIf roofPitch_degrees > 2.0 Then
                       Select Case numberOfRestraints
                           Case 0
                               Return "ERROR: Restraint option unavailable"
                           Case 1
                               Return "ERROR: Restraint option unavailable"
                           Case 2
                               Return ""
                       End Select
                   Else
                       Return "ERROR: Existing results screen should be shown"
                   End If
               ElseIf span_m > 6.099 Then
                   If roofPitch_degrees > 18.0 Then
                       Return "ERROR: Existing results screen should be shown"
                   ElseIf roofPitch_degrees > 2.0 Then
                       Select Case numberOfRestraints
                           Case 0
                               Return "ERROR: Restraint option unavailable"
                           Case 1
                               Return ""
                           Case 2
                               Return "ERROR: Restraint option unavailable"
                       End Select
                   Else
                       Return "ERROR: Existing results screen should be shown"
                   End If
               ElseIf unequalSpanB Then
                   If roofPitch_degrees > 18.0 Then
                       Return "ERROR: Existing results screen should be shown"
                   ElseIf roofPitch_degrees > 2.0 Then
                       Select Case numberOfRestraints
                           Case 0
                               Return "ERROR: Restraint option unavailable"
                           Case 1
                               Return ""
                           Case 2
                               Return "ERROR: Restraint option unavailable"
                       End Select
                   Else
                       Return "ERROR: Existing results screen should be shown"
                   End If
               Else
                   Return "ERROR: Not applicable for this span range"
               End If

           Else
               Select Case numberOfRestraints
                   Case 0
                       If _sectionDepth_mm > 205 Then

                           If roofPitch_degrees > 18.0 Then
                               Return "ERROR: Existing results screen should be shown"
                           ElseIf roofPitch_degrees > 10.0 Then
                               If span_m > 9.1 Then
                                   Return "ERROR: Existing results screen should be shown"
                               ElseIf span_m > 7.5 Then
                                   Return "ERROR: Restraint option unavailable"
                               ElseIf span_m > 6.1 Then
                                   Return "ensure straightness, this may include temporary propping"
                               Else
                                   Return "ensure straightness, this may include temporary propping" ' TABLE IF DEFLECTION
                               End If
                           ElseIf roofPitch_degrees > 2.0 Then
                               If span_m > 9.1 Then
                                   Return "ERROR: Existing results screen should be shown"
                               ElseIf span_m > 7.5 Then
                                   Return "ERROR: Restraint option unavailable"
                               ElseIf span_m > 6.1 Then
                                   Return "ensure straightness, this may include temporary propping"
                               Else
                                   Return "" ' TABLE IF DEFLECTION
                               End If
                           Else
                               Return "ERROR: Existing results screen should be shown"
                           End If

                       Else
                           If roofPitch_degrees > 18.0 Then
                               Return "ERROR: Existing results screen should be shown"
                           ElseIf roofPitch_degrees > 15.0 Then
                               If span_m > 9.1 Then
                                   Return "ERROR: Existing results screen should be shown"
                               ElseIf span_m > 7.5 Then
                                   Return "ERROR: Restraint option unavailable"
                               Else
                                   Return "ensure straightness, this may include temporary propping"
                               End If
                           ElseIf roofPitch_degrees > 10.0 Then
                               If span_m > 9.1 Then
                                   Return "ERROR: Existing results screen should be shown"
                               ElseIf span_m > 7.5 Then
                                   Return "ERROR: Restraint option unavailable"
                               ElseIf span_m > 6.1 Then
                                   Return "ensure straightness, this may include temporary propping"
                               Else
                                   Return "" ' TABLE IF DEFLECTION
                               End If
                           ElseIf roofPitch_degrees > 2.0 Then
                               If span_m > 9.1 Then
                                   Return "ERROR: Existing results screen should be shown"
                               ElseIf span_m > 7.5 Then
                                   Return "ERROR: Restraint option unavailable"
                               ElseIf span_m > 7.0 Then
                                   Return "ensure straightness, this may include temporary propping"
                               Else
                                   Return ""
                               End If
                           Else
                               Return "ERROR: Existing results screen should be shown"
                           End If
                       End If
                   Case 1
                       If roofPitch_degrees > 18.0 Then
                           Return "ERROR: Existing results screen should be shown"
                       ElseIf roofPitch_degrees > 2.0 Then
                           If span_m > 9.1 Then
                               Return "ERROR: Existing results screen should be shown"
                           ElseIf span_m > 8.2 Then
                               Return "ensure straightness, this may include temporary propping"
                           Else
                               Return ""
                           End If
                       Else
                           Return "ERROR: Existing results screen should be shown"
                       End If
                   Case 2
                       If roofPitch_degrees > 18.0 Then
                           Return "ERROR: Existing results screen should be shown"
                       ElseIf roofPitch_degrees > 2.0 Then
                           If span_m > 9.1 Then
                               Return "ERROR: Existing results screen should be shown"
                           Else
                               Return ""
                           End If
                       Else
                           Return "ERROR: Existing results screen should be shown"
                       End If
               End Select
           End If
       End Function

       ''' <summary>
       ''' −1 marks an unsupported combination. Depth over 265 ignores pitch and uses span alone;
       ''' other depths give −1 above 18 or below 3 degrees. Otherwise the count is three above 9.1
       ''' m and two above 8.2 m. Below that it is one, except that it is zero up to 6.1 m for pitch
       ''' 3–10 at depth over 205 and for pitch 10–15 at depth 205 or less, and zero up to 7.0 m for
       ''' shallow sections at pitch 3–10. Example: depth 200, pitch 12 and span 6.5 give 1.
       ''' </summary>
       Public Function RecommendedNumberOfRestraints(ByVal span_m As Double, ByVal roofPitch_degrees As Double, ByVal unequalSpanB As Boolean) As Integer
           'Derived from Textual Data
           If _sectionDepth_mm > 265 Then
               If span_m > 9.1 Then
                   Return -1
               ElseIf span_m > 8.2 Then
                   Return 2
               ElseIf span_m > 6.099 Then
                   Return 1
               ElseIf unequalSpanB = True Then
                   Return 1
               Else
                   Return -1
               End If
           ElseIf roofPitch_degrees > 18.0 Then
               Return -1
           ElseIf roofPitch_degrees > 15.0 Then
               If _sectionDepth_mm > 205 Then
                   If span_m > 10.5 Then
                       Return 3
                   ElseIf span_m > 9.1 Then
                       Return 3
                   ElseIf span_m > 8.2 Then
                       Return 2
                   ElseIf span_m > 7.0 Then
                       Return 1
                   ElseIf span_m > 6.1 Then
                       Return 1
                   ElseIf span_m > 5.1 Then
                       Return 1
                   Else
                       Return 1
                   End If
               Else
                   If span_m > 10.5 Then
                       Return 3
                   ElseIf span_m > 9.1 Then
                       Return 3
                   ElseIf span_m > 8.2 Then
                       Return 2
                   ElseIf span_m > 7.0 Then
                       Return 1
                   ElseIf span_m > 6.1 Then
                       Return 1
                   ElseIf span_m > 5.1 Then
                       Return 1
                   Else
                       Return 1
                   End If
               End If
           ElseIf roofPitch_degrees > 10.0 Then
               If _sectionDepth_mm > 205 Then
                   If span_m > 10.5 Then
                       Return 3
                   ElseIf span_m > 9.1 Then
                       Return 3
                   ElseIf span_m > 8.2 Then
                       Return 2
                   ElseIf span_m > 7.0 Then
                       Return 1
                   ElseIf span_m > 6.1 Then
                       Return 1
                   ElseIf span_m > 5.1 Then
                       Return 1
                   Else
                       Return 1
                   End If
               Else
                   If span_m > 10.5 Then
                       Return 3
                   ElseIf span_m > 9.1 Then
                       Return 3
                   ElseIf span_m > 8.2 Then
                       Return 2
                   ElseIf span_m > 7.0 Then
                       Return 1
                   ElseIf span_m > 6.1 Then
                       Return 1
                   ElseIf span_m > 5.1 Then
                       Return 0
                   Else
                       Return 0
                   End If
               End If
           ElseIf roofPitch_degrees >= 3.0 Then
               If _sectionDepth_mm > 205 Then
                   If span_m > 10.5 Then
                       Return 3
                   ElseIf span_m > 9.1 Then
                       Return 3
                   ElseIf span_m > 8.2 Then
                       Return 2
                   ElseIf span_m > 7.0 Then
                       Return 1
                   ElseIf span_m > 6.1 Then
                       Return 1
                   ElseIf span_m > 5.1 Then
                       Return 0
                   Else
                       Return 0
                   End If
               Else
                   If span_m > 10.5 Then
                       Return 3
                   ElseIf span_m > 9.1 Then
                       Return 3
                   ElseIf span_m > 8.2 Then
                       Return 2
                   ElseIf span_m > 7.0 Then
                       Return 1
                   ElseIf span_m > 6.1 Then
                       Return 0
                   ElseIf span_m > 5.1 Then
                       Return 0
                   Else
                       Return 0
                   End If
               End If
           Else
               Return -1
           End If
       End Function

       ''' <summary>
       ''' Chooses the tie type from centres, with 0.1 m of tolerance over the limit: 2.5 m for
       ''' depths over 205, 2.0 m otherwise. Example: depth 220 at 2.55 m stays within tolerance and
       ''' gets tubular ties, while 2.65 m exceeds it and gets non-standard struts.
       ''' </summary>
       Public Function RestraintType(ByVal centres_m As Double) As String

           If _sectionDepth_mm > 205 Then
               If centres_m - 2.5 > 0.1 Then
                   Return "Non standard struts"
               Else
                   Return "Tubular ties"
               End If

           ElseIf centres_m - 2.0 > 0.1 Then
               Return "Non standard struts"
           Else
               Return "Multilok ties"
           End If

       End Function

       ''' <summary>
       ''' Adds the position to RestraintType's text: mid span for one restraint, third points for
       ''' two. Counts outside 0 to 2 match no case.
       ''' </summary>
       Public Function RestraintDescription(ByVal numberOfRestraints As Integer, ByVal centres_m As Single) As String
           Select Case numberOfRestraints
               Case 0
                   Return "No ties required"
               Case 1
                   Return RestraintType(centres_m) & " at mid span"
               Case 2
                   Return RestraintType(centres_m) & " at third points"
           End Select
       End Function

#End Region

       ' NOTE !!!!!!!!!!!!!!!!!!!!
       ' All return values are Upward Load Capacity Ratios Less than 1.0 (when positive)
       ' So if you want a udl then they need to be negated.
       ' Assuming DOWNWARD LOAD DEAD AND UNFACTORED INTENTED AS PLUS !!!!
       ' Ensure proper use of BOTH Effective Centres and Centres
       ' Centres are used for Serviceability Limit State Deflection calculations
       ' EffectiveCentres are used for Ultimate Limit State Caluclations, The EffectiveCentres will adjust to being much smaller than Centres when there is an unequal Span Rafter Configuration

#Region "Snow Drift Calculations - replication of issues 26 and 27 on Word Sheets"

       ''' <summary>
       ''' Returns through the two ByRef ratios the drift moment in span X as a fraction of its
       ''' downward capacity, and the span Y value as a fraction of Mr. Cases follow the drift
       ''' length ls: A when it covers both spans, B when it ends in span Y, and C when it ends
       ''' inside span X. msd_kNm2 and snowDriftLoadFactor must be nonzero, because w2b divides the
       ''' root formulas.
       ''' </summary>
       Public Sub CalculateAppliedCapacity_SnowDriftAlong_DoubleSpan( _
ByVal msd_kNm2 As Double, _
ByVal ls_m As Double, _
ByVal ls_mm As Double, _
ByVal maxSpan_m As Double, _
ByVal maxSpan_mm As Double, _
ByVal spanX_m As Double, _
ByVal spanX_mm As Double, _
ByVal spanY_m As Double, _
ByVal spanY_mm As Double, _
ByVal centres_m As Double, _
ByVal baySlope_cos As Double, _
ByVal unfactoredDeadLoad_kNm2 As Double, _
ByVal unfactoredServiceLoad_kNm2 As Double, _
ByVal deadLoadFactor As Double, _
ByVal serviceLoadFactor As Double, _
ByVal snowDriftLoadFactor As Double, _
ByRef spanX_AppliedCapacity_Ratio As Double, _
ByRef spanY_AppliedCapacity_Ratio As Double _
)

           ' w1c is the factored uniform line load: dead load over the centres, service load over
           ' the centres taken on the slope through baySlope_cos, and factored self-weight.
           ' Example: dead 0.2, service 0.6, cos 0.99, centres 1.5, factors 1.4 and 1.6, and
           ' self-weight 0.0785 give 0.42 + 0.11 + 1.426 = 1.956.
           Dim w1c As Double = deadLoadFactor * unfactoredDeadLoad_kNm2 * centres_m + deadLoadFactor * _totalWeight_kgm + serviceLoadFactor * unfactoredServiceLoad_kNm2 * centres_m * baySlope_cos

           Dim Qsd As Double
           ' Qsd first holds the drift total msd × ls / 2 for w2d, then is reused as the peak
           ' intensity msd for w2b. w2d feeds the span Y moment areas, and w2b feeds the span X
           ' root formulas.
           Qsd = msd_kNm2 * ls_m / 2

           Dim w2d As Double = snowDriftLoadFactor * Qsd * centres_m * baySlope_cos

           Qsd = msd_kNm2
           Dim w2b As Double = snowDriftLoadFactor * Qsd * centres_m * baySlope_cos

           ' VARIABLES NEEDED FOR THE EQUATIONS FOR WC
           Dim SinLambda As Double
           Dim sinKn1 As Double
           Dim sinSGov As Double

           ' The same moments as the other capacity methods: SinLambda equals My/1000, sinSGov
           ' equals Mr, and sinKn1 is the span-dependent m1 taken at maxSpan_mm rather than at the
           ' span being checked.
           SinLambda = _sectionModulus_Zxx_cm3 * _yieldStress_Y_Nmm2 / 1000.0F
           sinSGov = SinLambda * (1.4 - 0.01 * (_flangeWidth_mm / _coreGaugeThickness_mm))
           sinKn1 = SinLambda * (1.06 - (0.25 * (_sectionDepth_mm * _flangeWidth_mm / (maxSpan_mm * _coreGaugeThickness_mm))))

           ' As in Wc, but the smallest root lying strictly inside (0, spanX_m) is taken. The
           ' result is span X's downward capacity load, which is then scaled by
           ' Download_AdjustmentFactor.
           Dim root1 As Double = (sinKn1 + sinSGov + Math.Sqrt((sinKn1 + sinSGov) ^ 2 - (sinKn1 * (sinKn1 + sinSGov)))) * spanX_m / sinKn1
           Dim root2 As Double = (sinKn1 + sinSGov - Math.Sqrt((sinKn1 + sinSGov) ^ 2 - (sinKn1 * (sinKn1 + sinSGov)))) * spanX_m / sinKn1
           Dim sinLy As Double
           If root1 > 0.0 And root1 < spanX_m Then sinLy = root1
           If root2 > 0.0 And root2 < spanX_m AndAlso ((sinLy = 0.0) Or (root2 < sinLy)) Then sinLy = root2
           Dim sinExt_Qb2 As Double = 2 * (sinSGov * spanX_m + sinKn1 * (spanX_m - sinLy)) / (sinLy * (spanX_m - sinLy))
           sinExt_Qb2 *= _download_AdjustmentFactor

           Dim sinW1 As Double
           Dim sinW2 As Double
           Dim sinW3 As Double
           Dim sinRc As Double
           Dim sinExtY_Qb2 As Double

           ' sinLy is reused as the left reaction of span X under w1c and a drift falling linearly
           ' from w2b over ls: w1c·L/2 + w2b·L/2 − w2b·L²/(6·ls). The roots are where the shear R
           ' − w1c·x − w2b(x − x²/(2·ls)) is zero; the smaller root is preferred when positive,
           ' and sinW1 is the moment there.
           If ls_m >= spanX_m + spanY_m Then
               ' SECTION A
               sinLy = -1 * ((-0.5 * w1c * spanX_m ^ 2 - 0.5 * w2b * spanX_m ^ 2 + 1 / 6 * (w2b / ls_m) * spanX_m ^ 3) / spanX_m)
               Dim sinA As Double = ls_m * w1c ^ 2 + 2 * ls_m * w1c * w2b + ls_m * w2b ^ 2 - 2 * w2b * sinLy
               Dim sinW1_min As Double
               Dim root11 As Double = -1 / w2b * ls_m * (-w1c - w2b - Math.Sqrt(sinA) / Math.Sqrt(ls_m))
               Dim root22 As Double = -1 / w2b * ls_m * (-w1c - w2b + Math.Sqrt(sinA) / Math.Sqrt(ls_m))
               If root22 <= root11 Then
                   If root22 > 0.0 Then
                       sinW1_min = root22
                   Else
                       sinW1_min = root11
                   End If
               ElseIf root11 > 0.0 Then
                   sinW1_min = root11
               Else
                   sinW1_min = root22
               End If
               sinW1 = sinLy * sinW1_min - (w1c * (sinW1_min ^ 2 / 2) + w2b / ls_m * (ls_m - sinW1_min) * (sinW1_min ^ 2 / 3) * 0.5 + w2b * (sinW1_min ^ 2 / 3))

           ElseIf spanX_m <= ls_m And ls_m < spanX_m + spanY_m Then
               ' SECTION B
               sinLy = -1 * ((-0.5 * w1c * spanX_m ^ 2 - 0.5 * w2b * spanX_m ^ 2 + 1 / 6 * (w2b / ls_m) * spanX_m ^ 3) / spanX_m)
               ' Case B repeats case A's span X formulas exactly; the split only changes the span
               ' Y calculation below.
               Dim sinA As Double = ls_m * w1c ^ 2 + 2 * ls_m * w1c * w2b + ls_m * w2b ^ 2 - 2 * w2b * sinLy
               Dim sinW1_min As Double
               Dim root11 As Double = -1 / w2b * ls_m * (-w1c - w2b - Math.Sqrt(sinA) / Math.Sqrt(ls_m))
               Dim root22 As Double = -1 / w2b * ls_m * (-w1c - w2b + Math.Sqrt(sinA) / Math.Sqrt(ls_m))
               If root22 <= root11 Then
                   If root22 > 0.0 Then
                       sinW1_min = root22
                   Else
                       sinW1_min = root11
                   End If
               ElseIf root11 > 0.0 Then
                   sinW1_min = root11
               Else
                   sinW1_min = root22
               End If
               sinW1 = sinLy * sinW1_min - (w1c * (sinW1_min ^ 2 / 2) + w2b / ls_m * (ls_m - sinW1_min) * (sinW1_min ^ 2 / 3) * 0.5 + w2b * (sinW1_min ^ 2 / 3))

           ElseIf ls_m < spanX_m Then
               ' SECTION C
               sinLy = -1 * (-0.5 * w1c * spanX_m ^ 2 - 0.5 * w2b * ls_m * spanX_m + 1 / 6 * w2b * ls_m ^ 2) / spanX_m
               ' The drift ends inside span X, so the reaction counts drift only over ls: R =
               ' w1c·L/2 + w2b·ls/2 − w2b·ls²/(6L).
               Dim sinA As Double = ls_m * w1c ^ 2 + 2 * ls_m * w1c * w2b + ls_m * w2b ^ 2 - 2 * w2b * sinLy
               Dim sinW1_min As Double
               ' With no real root, or a root beyond ls, zero shear lies past the drift, where the
               ' shear is R − w1c·x − w2b·ls/2. That gives x = (R − w2b·ls/2)/w1c, and the moment
               ' has the whole drift acting at ls/3.
               If sinA <= 0 Then
                   sinW1_min = -1 * (-sinLy + w2b * ls_m / 2) / w1c
                   sinW1 = sinLy * sinW1_min - (w1c * sinW1_min ^ 2 / 2 + 0.5 * w2b * ls_m * (sinW1_min - ls_m / 3))
               Else
                   Dim root11 As Double = -1 / w2b * ls_m * (-w1c - w2b - Math.Sqrt(sinA) / Math.Sqrt(ls_m))
                   Dim root22 As Double = -1 / w2b * ls_m * (-w1c - w2b + Math.Sqrt(sinA) / Math.Sqrt(ls_m))
                   If root22 <= root11 Then
                       If root22 > 0.0 Then
                           sinW1_min = root22
                       Else
                           sinW1_min = root11
                       End If
                   ElseIf root11 > 0.0 Then
                       sinW1_min = root11
                   Else
                       sinW1_min = root22
                   End If
                   If ls_m < sinW1_min Then
                       sinW1_min = -1 * (-sinLy + w2b * ls_m / 2) / w1c
                       sinW1 = sinLy * sinW1_min - (w1c * sinW1_min ^ 2 / 2 + 0.5 * w2b * ls_m * (sinW1_min - ls_m / 3))
                   Else
                       sinW1 = sinLy * sinW1_min - (w1c * (sinW1_min ^ 2 / 2) + w2b / ls_m * (ls_m - sinW1_min) * (sinW1_min ^ 2 / 3) * 0.5 + w2b * (sinW1_min ^ 2 / 3))
                   End If
               End If
           End If

           ' Equivalent uniform load 8M/L so that the moment compares with the capacity load:
           ' sinW1 of 30 over 6 m gives 40, and a capacity of 50 gives a ratio of 0.8.
           Dim sinWa As Double = 8 * (sinW1 / spanX_m)
           spanX_AppliedCapacity_Ratio = sinWa / sinExt_Qb2

           ' Span Y in case A: the areas and centroids of the free moment diagrams from fsinArea
           ' and fsinCG for both spans give the support moment sinMs and then span Y's reaction
           ' sinRc. Solve_Shii gives the point sinW3, and sinW2 is the moment there.
           If ls_m >= spanX_m + spanY_m Then
               ' SECTION A
               Dim sinAreaX As Double = fsinArea(1, w1c, spanX_m, 0) + fsinArea(6, w2d, spanX_m, ls_m) + fsinArea(8, w2d, spanX_m, ls_m)
               Dim sinAreaY As Double
               Dim sinCGX As Double = (fsinArea(1, w1c, spanX_m, 0) * fsinCG(1, spanX_m, 0, 0) + fsinArea(6, w2d, spanX_m, ls_m) * fsinCG(6, spanX_m, 0, 0) + fsinArea(8, w2d, spanX_m, ls_m) * fsinCG(8, spanX_m, 0, 0)) / sinAreaX
               sinAreaY = fsinArea(1, w1c, spanY_m, 0) + fsinArea(7, w2d, spanY_m, ls_m) + fsinArea(8, w2d, spanY_m, ls_m)
               Dim sinCGY As Double = (fsinArea(1, w1c, spanY_m, 0) * fsinCG(1, spanY_m, 0, 0) + fsinArea(7, w2d, spanY_m, ls_m) * fsinCG(7, spanY_m, 0, 0) + fsinArea(8, w2d, spanY_m, ls_m) * fsinCG(8, spanY_m, 0, 0)) / sinAreaY
               Dim sinMs As Double = 6 / (4 * spanY_m) * (sinAreaX * sinCGX / spanY_m + sinAreaY * (spanY_m - sinCGY) / spanY_m)

               sinRc = w1c * spanY_m / 2 _
                + w2d * (ls_m - 2 * spanY_m) * spanY_m / (ls_m * ls_m) _
                + w2d * spanY_m ^ 2 / (3 * ls_m * ls_m) - sinMs / spanY_m

               sinW3 = Solve_Shii(w1c, w2d, spanY_m, ls_m, sinRc, sinKn1)

               sinW2 = sinRc * spanY_m - sinRc * sinW3 _
                 - w1c * spanY_m ^ 2 / 2 + w1c * spanY_m * sinW3 - w1c * sinW3 ^ 2 / 2 _
                 - w2d * (ls_m - 2 * spanY_m) * spanY_m ^ 2 / (ls_m * ls_m) _
                 + 2 * w2d * (ls_m - 2 * spanY_m) * spanY_m * sinW3 / (ls_m * ls_m) _
                 - w2d * (ls_m - 2 * spanY_m) * sinW3 ^ 2 / (ls_m * ls_m) _
                 - w2d * spanY_m ^ 3 / (3 * ls_m * ls_m) _
                 + w2d * sinW3 * spanY_m ^ 2 / (ls_m * ls_m) _
                 - w2d * spanY_m * sinW3 ^ 2 / (ls_m * ls_m) _
                 - w2d * sinW3 ^ 3 / (3 * ls_m * ls_m)

               ' Subtracts sinKn1 scaled by (spanY − sinW3)/spanY; the total is divided by sinSGov
               ' at the end.
               sinExtY_Qb2 = sinW2 - sinKn1 * (spanY_m - sinW3) / spanY_m
               spanX_AppliedCapacity_Ratio = sinWa / sinExt_Qb2

           ElseIf spanX_m <= ls_m And ls_m < spanX_m + spanY_m Then
               ' SECTION B
               sinRc = w2d * (ls_m - spanY_m) ^ 3 / (3 * ls_m * ls_m * spanY_m) _
                  + w1c * spanY_m / 2 _
                  - w1c * spanY_m / 8 _
                  - 6 / (4 * spanY_m * spanY_m) _
                  * ( _
                      fsinArea(2, w2d, spanY_m, ls_m) * fsinCG(2, spanY_m, 0, 0) / spanY_m _
                    + fsinArea(3, w2d, spanY_m, ls_m) * fsinCG(3, spanY_m, 0, 0) / spanY_m _
                    + fsinArea(4, w2d, spanY_m, ls_m) * fsinCG(4, spanY_m, 0, 0) / spanY_m _
                  )
               ' sinRc, built just above from the drift beyond span Y and three moment-area terms,
               ' feeds Solve_Sjii. That solver returns 0 after 15 steps without converging, and
               ' the guard below then takes the Solve_Skii branch.
               sinW3 = Solve_Sjii(w1c, w2d, spanY_m, ls_m, sinRc, sinKn1)
               ' GUARD AGAINST POINT LOAD FALLING OUTSIDE END ZONE
               If ls_m >= spanX_m + sinW3 And Not sinW3 = 0 Then
                   sinW2 = sinRc * (spanY_m - sinW3) _
                   - w2d / (3 * ls_m * ls_m) * (ls_m - spanY_m - sinW3) ^ 3 _
                   - w1c * (spanY_m - sinW3) ^ 2 / 2

                   sinExtY_Qb2 = sinW2 - sinKn1 * (spanY_m - sinW3) / spanY_m
               Else
                   ' Solve_Skii's expression is linear in the guess, so it lands on L − (RC −
                   ' M1/L)/W1 in one step; the moment then counts the uniform load alone.
                   sinW3 = Solve_Skii(w1c, w2d, spanY_m, ls_m, sinRc, sinKn1)
                   sinW2 = sinRc * (spanY_m - sinW3) _
                       - w1c * (spanY_m - sinW3) ^ 2 / 2

                   sinExtY_Qb2 = sinW2 - sinKn1 * (spanY_m - sinW3) / spanY_m
               End If
           End If

           ' Stays 0 when ls_m < spanX_m, because neither span Y branch runs in that case.
           spanY_AppliedCapacity_Ratio = sinExtY_Qb2 / sinSGov

       End Sub

       ''' <summary>
       ''' Single-span version. Each span carries a uniform load, which includes any drift level
       ''' left at its far end, plus a triangular drift excess, and each ratio is its peak moment
       ''' over Mr (sinSGov). w1c must be nonzero, because SolveX_Sf divides by it.
       ''' </summary>
       Public Sub CalculateAppliedCapacity_SnowDriftAlong_SingleSpan( _
         ByVal msd_kNm2 As Double, _
         ByVal ls_m As Double, _
         ByVal maxSpan_mm As Double, _
         ByVal spanX_m As Double, _
         ByVal spanY_m As Double, _
         ByVal centres_m As Double, _
         ByVal baySlope_cos As Double, _
         ByVal unfactoredDeadLoad_kNm2 As Double, _
         ByVal unfactoredServiceLoad_kNm2 As Double, _
         ByVal deadLoadFactor As Double, _
         ByVal serviceLoadFactor As Double, _
         ByVal snowDriftLoadFactor As Double, _
         ByRef spanX_AppliedCapacity_Ratio As Double, _
         ByRef spanY_AppliedCapacity_Ratio As Double _
         )


           Dim QsdX As Double
           ' QsdX first is the drift intensity left at the far end of span X, on a line from msd
           ' down to zero over ls. msd 2, ls 10 m and spanX 6 m give 0.8, and this uniform part
           ' goes into w1c.
           If ls_m >= spanX_m Then
               QsdX = msd_kNm2 - ((msd_kNm2 * spanX_m) / ls_m)
           Else
               QsdX = 0
           End If

           Dim w1c As Double = deadLoadFactor * unfactoredDeadLoad_kNm2 * centres_m + deadLoadFactor * _totalWeight_kgm + serviceLoadFactor * unfactoredServiceLoad_kNm2 * centres_m * baySlope_cos + snowDriftLoadFactor * QsdX * centres_m * baySlope_cos
           Dim qsX As Double = (unfactoredDeadLoad_kNm2 + unfactoredServiceLoad_kNm2 * baySlope_cos) * centres_m + _totalWeight_kgm


           Dim QsdY As Double
           If ls_m >= spanX_m Then
               ' QsdX is reused as the drift above that uniform level over span X, msd·X²/(2·ls).
               ' The same numbers give 3.6, which with 0.8 × 6 = 4.8 makes up the trapezoid 8.4.
               ' When the drift ends inside span X, it is the whole triangle msd·ls/2.
               QsdX = msd_kNm2 * (spanX_m ^ 2) / (2 * ls_m)
           Else
               QsdX = msd_kNm2 * (ls_m / 2)
           End If

           Dim w2d As Double = snowDriftLoadFactor * QsdX * centres_m * baySlope_cos

           If ls_m >= spanX_m + spanY_m Then
               ' Span Y's uniform part, the drift intensity at the end of span Y. It is zero
               ' unless the drift passes both spans.
               QsdY = msd_kNm2 * (ls_m - (spanX_m + spanY_m)) / ls_m
           Else
               QsdY = 0
           End If
           Dim w3c As Double = deadLoadFactor * unfactoredDeadLoad_kNm2 * centres_m + deadLoadFactor * _totalWeight_kgm + serviceLoadFactor * unfactoredServiceLoad_kNm2 * centres_m * baySlope_cos + snowDriftLoadFactor * QsdY * centres_m * baySlope_cos
           Dim qsY As Double = (unfactoredDeadLoad_kNm2 + unfactoredServiceLoad_kNm2 * baySlope_cos) * centres_m + _totalWeight_kgm

           If ls_m >= spanX_m + spanY_m Then
               ' Triangular excess over span Y, msd·Y²/(2·ls), when the drift covers both spans.
               QsdY = msd_kNm2 * (spanY_m ^ 2) / (2 * ls_m)
           ElseIf ls_m > spanX_m And ls_m < spanX_m + spanY_m Then
               QsdY = msd_kNm2 * ls_m / 2
           Else
               QsdY = 0
           End If

           Dim w2c As Double = snowDriftLoadFactor * QsdY * centres_m * baySlope_cos

           Dim QsdW As Double = msd_kNm2 * (ls_m / 2)
           Dim wd As Double = QsdW * centres_m * baySlope_cos * 1000.0

           Dim sinLambda As Double = _sectionModulus_Zxx_cm3 * _yieldStress_Y_Nmm2 / 1000.0F
           Dim sinSGov As Double = sinLambda * (1.4 - 0.01 * (_flangeWidth_mm / _coreGaugeThickness_mm))
           Dim sinKn1 As Double = sinLambda * (1.06 - 0.25 * (_sectionDepth_mm * _flangeWidth_mm / (maxSpan_mm * _coreGaugeThickness_mm)))

           Dim sinW1 As Double

           Dim sinExt_Qb2 As Double

           ' The drift reaches the end of span X. SolveX_Sd finds the zero-shear point for w1c
           ' plus a triangular load w2d peaking at x = 0, and sinExt_Qb2 is the moment there.
           If ls_m >= spanX_m Then
               sinW1 = SolveX_Sd(w1c, w2d, spanX_m)
               sinExt_Qb2 = ((w1c * sinW1) / 2 * (spanX_m - sinW1)) _
                           + ((w2d * sinW1) / (3 * spanX_m * spanX_m)) * (sinW1 ^ 2 - 3 * spanX_m * sinW1 + 2 * spanX_m ^ 2)
           Else
               ' The drift ends inside span X. If SolveX_Se's zero-shear point lies beyond ls, or
               ' the solver gave up and returned 0, SolveX_Sf gives the closed-form point with the
               ' whole triangle acting.
               sinW1 = SolveX_Se(w1c, w2d, spanX_m, ls_m)
               If ls_m >= sinW1 And Not sinW1 = 0 Then
                   sinExt_Qb2 = ((w1c * sinW1) / 2 * (spanX_m - sinW1)) _
                               + w2d * sinW1 _
                               - ((w2d * ls_m * sinW1) / (3 * spanX_m)) _
                               - ((w2d * sinW1 ^ 2) / ls_m) _
                               + ((w2d * sinW1 ^ 3) / (3 * ls_m * ls_m))
               Else
                   sinW1 = SolveX_Sf(w1c, w2d, spanX_m, ls_m)
                   sinExt_Qb2 = ((w1c * sinW1) / 2 * (spanX_m - sinW1)) _
                               + ((w2d * ls_m) / 3) _
                               - ((w2d * sinW1 * ls_m) / (3 * spanX_m))
               End If
           End If

           spanX_AppliedCapacity_Ratio = sinExt_Qb2 / sinSGov

           Dim sinW3 As Double
           Dim sinExtY_Qb2 As Double

           ' When the drift covers both spans, span Y uses the SolveX_Sd form on w3c and w2c. When
           ' it ends inside span Y, SolveY_Sh is used with the reaction sinR3, plus a closed-form
           ' fallback. A drift shorter than span Y leaves a plain w3c·L²/8.
           If ls_m >= spanX_m + spanY_m Then
               sinW3 = SolveX_Sd(w3c, w2c, spanY_m)
               sinExtY_Qb2 = ((w3c * sinW3) / 2 * (spanY_m - sinW3)) _
                           + ((w2c * sinW3) / (3 * spanY_m * spanY_m)) * (sinW3 ^ 2 - 3 * spanY_m * sinW3 + 2 * spanY_m ^ 2)
           ElseIf spanY_m < ls_m And ls_m < spanX_m + spanY_m Then
               Dim sinR3 As Double = w3c * spanY_m / 2 + 2 * w2c / ls_m * (1 - spanY_m / ls_m) * (ls_m - spanY_m) / 2 * (1 - (ls_m - spanY_m) / (3 * spanY_m))
               sinW3 = SolveY_Sh(w3c, w2c, spanY_m, ls_m, sinR3)
               If ls_m >= spanX_m + sinW3 And Not sinW3 = 0 Then
                   sinExtY_Qb2 = sinR3 * sinW3 - w3c * sinW3 ^ 2 / 2 _
                           - w2c * sinW3 ^ 2 / ls_m * (ls_m - spanY_m - sinW3) / ls_m _
                           - 2 * w2c * sinW3 ^ 3 / (3 * ls_m ^ 2)
               Else
                   Dim sinA As Double = 2 * w2c / ls_m * (1 - spanY_m / ls_m) * (ls_m - spanY_m) / 2
                   sinW3 = (sinR3 - sinA) / w3c
                   sinExtY_Qb2 = sinR3 * sinW3 - sinA * (sinW3 - (ls_m - spanY_m) / 3) - w3c * sinW3 ^ 2 / 2
               End If
           ElseIf ls_m < spanY_m Then
               sinExtY_Qb2 = w3c * spanY_m * spanY_m / 8
           End If

           spanY_AppliedCapacity_Ratio = sinExtY_Qb2 / sinSGov

       End Sub

#End Region



       ''' <summary>
       ''' Areas of free bending moment diagrams for the load shapes used in the continuous-span
       ''' moment equations, selected by intWhich 1 to 8; other values return 0. Case 1 is the
       ''' parabola of a uniform load, (2/3)·(wL²/8)·L = wL³/12, so w 2 over 6 m gives 36.
       ''' </summary>
       Private Function fsinArea(ByVal intWhich As Integer, _
         ByVal sinW As Double, _
         ByVal sinL As Double, _
         ByVal sinLs As Double) As Double

           Select Case intWhich
               Case 1
                   Return sinW * sinL ^ 3 / 12
               Case 2
                   Return sinW * sinL ^ 4 / (12 * sinLs * sinLs)
               Case 3
                   Return 2 * sinW * sinL * (sinLs - sinL) ^ 3 / (9 * sinLs * sinLs) _
                     * (1 - ((sinLs - sinL) / sinL) + (2 * (sinLs - sinL) / (3 * sinL)) * Math.Sqrt((sinLs - sinL) / (3 * sinL)))
               Case 4
                   Return sinW * (sinLs - sinL) * sinL ^ 3 / (6 * sinLs * sinLs)
               Case 5
                   Dim sinM As Double
                   sinM = sinW * (1 - (sinLs / (3 * sinL)))
                   Return sinM * sinL ^ 2 / 2 - sinW * sinL ^ 2 / 2 + sinW * sinLs * sinL / 3 - sinW * sinLs ^ 2 / 12
               Case 6
                   Return 2 * sinW * (sinLs - sinL) * sinL ^ 3 / (12 * sinLs * sinLs)
               Case 7
                   Return 2 * sinW * (sinLs - 2 * sinL) * sinL ^ 3 / (12 * sinLs * sinLs)
               Case 8
                   Return sinW * sinL ^ 4 / (12 * sinLs * sinLs)
           End Select

       End Function
       ''' <summary>
       ''' Centroid positions for fsinArea's cases: the symmetric shapes at L/2, cases 2 and 8 at
       ''' 7L/15 (21/45 and 42/90), case 3 at 0.55L, and case 5 from its first moment divided by its
       ''' area.
       ''' </summary>
       Private Function fsinCG(ByVal intWhich As Integer, _
                  ByVal sinL As Double, _
                  ByVal sinW2 As Double, _
                  ByVal sinLs As Double) As Double

           Select Case intWhich
               Case 1, 4, 6, 7
                   Return sinL / 2
               Case 2
                   Return 21 * sinL / 45
               Case 3
                   Return 0.55 * sinL
               Case 5
                   Dim sinM As Double
                   sinM = sinW2 * (1 - (sinLs / (3 * sinL)))
                   Return (sinM * sinL ^ 3 / 3 - sinW2 * sinL ^ 3 / 3 + sinW2 * sinLs * sinL ^ 2 / 6 - sinW2 * sinLs ^ 3 / 60) / fsinArea(5, sinW2, sinL, sinLs)
               Case 8
                   Return 42 * sinL / 90
           End Select

       End Function
       ''' <summary>
       ''' Newton's method from L/2 on sinA, a quadratic in the guess; sinB is its derivative, −W1 −
       ''' 2·W2(Ls − L + x)/Ls². It stops when a step moves less than 0.00001. The M1/L term offsets
       ''' the reaction RC.
       ''' </summary>
       Private Function Solve_Shii(ByVal W1 As Double, _
         ByVal W2 As Double, _
         ByVal L As Double, _
         ByVal Ls As Double, _
         ByVal RC As Double, _
         ByVal M1 As Double) As Double

           Dim sinWGuess As Double = L / 2
           Dim intCountSolve As Integer = 1
           Dim sinA As Double
           Dim sinWbar As Double
           Do


               sinA = -RC _
               + W1 * L _
               - W1 * sinWGuess _
               + 2 * W2 * (Ls - 2 * L) * L / Ls ^ 2 _
               - 2 * W2 * (Ls - 2 * L) * sinWGuess / Ls ^ 2 _
               + W2 * L ^ 2 / Ls ^ 2 _
               - 2 * W2 * L * sinWGuess / Ls ^ 2 _
               - W2 * sinWGuess ^ 2 / Ls ^ 2 _
               + M1 / L
               Dim sinB As Double
               sinB = -W1 - 2 * W2 / Ls ^ 2 * (Ls - L + sinWGuess)
               sinWbar = sinWGuess - sinA / sinB
               If Math.Abs(sinWbar - sinWGuess) < 0.00001 Then Exit Do
               sinWGuess = sinWbar
               intCountSolve += 1
           Loop
           Return sinWbar

       End Function
       ''' <summary>
       ''' Newton's method from L/2 on a quadratic whose derivative is sinB. When it has not
       ''' converged within 15 steps it returns 0, and its caller checks for that.
       ''' </summary>
       Private Function Solve_Sjii(ByVal W1 As Double, _
         ByVal W2 As Double, _
         ByVal L As Double, _
         ByVal Ls As Double, _
          ByVal RC As Double, _
         ByVal m1 As Double) As Double


           Dim sinWGuess As Double = L / 2
           Dim intCountSolve As Integer = 1

           Dim sinA As Double
           Dim sinWbar As Double
           Do


               sinA = -RC + (W2 * sinWGuess ^ 2 / Ls ^ 2) _
                              - (2 * W2 * sinWGuess * (Ls - L) / Ls ^ 2) _
                              - W2 / (3 * Ls ^ 2) * (6 * Ls * L - 3 * L ^ 2 - 3 * Ls ^ 2) _
                              - W1 * sinWGuess _
                              + W1 * L _
                              + m1 / L
               Dim sinB As Double
               sinB = 2 * W2 * sinWGuess / Ls ^ 2 _
                     - 2 * W2 * (Ls - L) / Ls ^ 2 _
                     - W1
               sinWbar = sinWGuess - sinA / sinB
               If Math.Abs(sinWbar - sinWGuess) < 0.00001 Then Exit Do
               If intCountSolve > 15 Then Return 0
               sinWGuess = sinWbar
               intCountSolve += 1
           Loop
           Return sinWbar

       End Function
       ''' <summary>
       ''' sinA is linear in the guess with slope −W1, so the first step lands on the root and the
       ''' second pass only confirms it.
       ''' </summary>
       Private Function Solve_Skii(ByVal W1 As Double, _
         ByVal W2 As Double, _
         ByVal L As Double, _
         ByVal Ls As Double, _
         ByVal RC As Double, _
         ByVal M1 As Double) As Double


           Dim sinWGuess As Double = L / 2
           Dim intCountSolve As Integer = 1
           Dim sinA As Double
           Dim sinWbar As Double
           Do


               sinA = -RC - W1 * (sinWGuess - L) + M1 / L
               Dim sinB As Double
               sinB = -W1
               sinWbar = sinWGuess - sinA / sinB
               If Math.Abs(sinWbar - sinWGuess) < 0.0001 Then Exit Do
               sinWGuess = sinWbar
               intCountSolve += 1
           Loop
           Return sinWbar

       End Function
       ''' <summary>
       ''' Newton's method from L/2 for the zero-shear point of a span carrying a uniform load W1
       ''' and a triangular load of total W2 that peaks at x = 0. The left reaction is W1·L/2 +
       ''' 2·W2/3. After 20 steps without convergence it returns 0.
       ''' </summary>
       Private Function SolveX_Sd(ByVal W1 As Double, _
         ByVal W2 As Double, _
         ByVal L As Double) As Double

           Dim sinWGuess As Double = L / 2
           Dim intCountSolve As Integer = 1

           Dim sinA As Double
           Dim sinWbar As Double

           Do
               sinA = W1 * L / 2 _
               - W1 * sinWGuess _
               + W2 * sinWGuess ^ 2 / L ^ 2 _
               - 2 * W2 * sinWGuess / L _
               + 2 * W2 / 3

               Dim sinB As Double
               sinB = -W1 + 2 * W2 * sinWGuess / L ^ 2 - 2 * W2 / L
               sinWbar = sinWGuess - sinA / sinB

               If Math.Abs(sinWbar - sinWGuess) < 0.00001 Then Exit Do
               sinWGuess = sinWbar
               intCountSolve += 1
               If intCountSolve > 20 Then Return 0
           Loop
           Return sinWbar

       End Function
       ''' <summary>
       ''' Like SolveX_Sd, but the triangle covers only length Ls, so the reaction is W1·L/2 + W2(1
       ''' − Ls/(3L)). It starts at L/4, uses a 0.0001 tolerance, and returns 0 after about 20 steps
       ''' without convergence.
       ''' </summary>
       Private Function SolveX_Se(ByVal W1 As Double, _
         ByVal W2 As Double, _
         ByVal L As Double, _
         ByVal Ls As Double) As Double

           Dim sinWGuess As Double = L / 4
           Dim intCountSolve As Integer = 1

           Dim sinA As Double
           Dim sinWbar As Double

           Do

               sinA = W1 * L / 2 _
               - W1 * sinWGuess _
               + W2 _
               - W2 * Ls / (3 * L) _
               - 2 * W2 * sinWGuess / Ls _
               + W2 * sinWGuess ^ 2 / Ls ^ 2

               Dim sinB As Double
               sinB = -W1 - 2 * W2 / Ls + 2 * W2 * sinWGuess / Ls ^ 2
               sinWbar = sinWGuess - sinA / sinB
               If Math.Abs(sinWbar - sinWGuess) < 0.0001 Then Exit Do
               sinWGuess = sinWbar
               If intCountSolve > 20 Then Return 0
               intCountSolve += 1
           Loop
           Return sinWbar

       End Function

       ''' <summary>
       ''' The zero-shear point when it lies beyond the drift: the reaction W1·L/2 + W2(1 − Ls/(3L))
       ''' less the whole drift W2, divided by W1.
       ''' </summary>
       Private Function SolveX_Sf(ByVal W1 As Double, _
         ByVal W2 As Double, _
         ByVal L As Double, _
         ByVal Ls As Double) As Double

           Return (W1 * L / 2 - W2 * Ls / (3 * L)) / W1

       End Function
       ''' <summary>
       ''' Newton's method from L/2 on a quadratic in the guess, with sinB its derivative and R3 the
       ''' reaction. It returns 0 after about 20 steps, which the callers' guards treat as no
       ''' solution.
       ''' </summary>
       Private Function SolveY_Sh(ByVal W1 As Double, _
        ByVal W2 As Double, _
        ByVal L As Double, _
        ByVal Ls As Double, _
        ByVal R3 As Double) As Double

           Dim sinWGuess As Double = L / 2
           Dim intCountSolve As Integer = 1

           Dim sinA As Double
           Dim sinWbar As Double

           Do

               sinA = R3 _
               - 2 * W2 * sinWGuess / Ls _
               + 2 * W2 * sinWGuess * L / Ls ^ 2 _
               + W2 * sinWGuess ^ 2 / Ls ^ 2 _
               - W1 * sinWGuess

               Dim sinB As Double
               sinB = -2 * W2 / Ls _
                      + 2 * W2 * L / Ls ^ 2 _
                      + 2 * W2 * sinWGuess / Ls ^ 2 - W1
               sinWbar = sinWGuess - sinA / sinB
               If Math.Abs(sinWbar - sinWGuess) < 0.0001 Then Exit Do
               sinWGuess = sinWbar
               If intCountSolve > 20 Then Return 0
               intCountSolve += 1
           Loop
           Return sinWbar

       End Function

       ''' <summary>
       ''' Continuous-run snow drift check using the two section instances passed in. Span X's drift
       ''' moment is computed as in the double-span case with the drift-free load w3a and divided by
       ''' w1c, a capacity load built from wcExternal. Span Y's ratio is w3c·spanY²/8 over the
       ''' internal section's sinKn1 + sinSGov, averaged with its Download_AdjustmentFactor unless
       ''' isSingleSpan.
       ''' </summary>
       Public Sub CalculateAppliedCapacity_SnowDriftAlong_Continuous(ByVal isSingleSpan As Boolean, _
ByVal wcExternal As Double, _
ByVal externalMultibeamSection As MultibeamSection, _
ByVal internalMultibeamSection As MultibeamSection, _
ByVal msd_kNm2 As Double, _
ByVal ls_m As Double, _
ByVal maxSpan_m As Double, _
ByVal maxSpan_mm As Double, _
ByVal spanX_m As Double, _
ByVal spanY_m As Double, _
ByVal centres_m As Double, _
ByVal baySlope_cos As Double, _
ByVal unfactoredDeadLoad_kNm2 As Double, _
ByVal unfactoredServiceLoad_kNm2 As Double, _
ByVal deadLoadFactor As Double, _
ByVal serviceLoadFactor As Double, _
ByVal snowDriftLoadFactor As Double, _
ByRef spanX_AppliedCapacity_Ratio As Double, _
ByRef spanY_AppliedCapacity_Ratio As Double _
)

           ' The uniform drift intensity left beyond both spans, which is part of w3c.
           Dim Qsd As Double
           If ls_m >= spanX_m + spanY_m Then
               Qsd = msd_kNm2 * (ls_m - (spanX_m + spanY_m)) / ls_m
           Else
               Qsd = 0
           End If

           Dim w3c As Double = deadLoadFactor * unfactoredDeadLoad_kNm2 * centres_m + deadLoadFactor * internalMultibeamSection.TotalWeight_kgm + serviceLoadFactor * unfactoredServiceLoad_kNm2 * centres_m * baySlope_cos + snowDriftLoadFactor * Qsd * centres_m * baySlope_cos


           If ls_m >= spanX_m + spanY_m Then
               Qsd = msd_kNm2 * (spanY_m ^ 2) / (2 * ls_m)
           ElseIf ls_m > spanX_m And ls_m < spanX_m + spanY_m Then
               Qsd = msd_kNm2 * ls_m / 2
           Else
               Qsd = 0
           End If
           Dim w2c As Double = snowDriftLoadFactor * Qsd * centres_m * baySlope_cos

           ' w3a is w3c without any drift part, and it is the uniform load used for span X.
           Dim w3a As Double = deadLoadFactor * unfactoredDeadLoad_kNm2 * centres_m + deadLoadFactor * internalMultibeamSection.TotalWeight_kgm + serviceLoadFactor * unfactoredServiceLoad_kNm2 * centres_m * baySlope_cos

           Dim QsdW As Double = msd_kNm2 * ls_m / 2
           Dim w2d As Double = snowDriftLoadFactor * QsdW * centres_m * baySlope_cos

           Dim qs As Double = msd_kNm2
           Dim w2b As Double = snowDriftLoadFactor * qs * centres_m * baySlope_cos

           ' VARIABLES NEEDED FOR THE EQUATIONS FOR WC
           Dim sinSGov As Double
           Dim sinKC3 As Double
           Dim sinLambda As Double


           ' BE CAREFUL INTERNAL SECTION HAS A DIFFERENT GAUGE FROM EXTERNAL SECTION !!!!!!!

           sinLambda = externalMultibeamSection.SectionModulus_Zxx_cm3 * externalMultibeamSection.YieldStress_Y_Nmm2 / 1000.0F
           ' sinKC3 takes the external section's properties. sinLambda is then overwritten with
           ' the internal section's value, which sinSGov and sinKn1 use.
           sinKC3 = sinLambda * (1.06 - 0.25 * (externalMultibeamSection.SectionDepth_mm * externalMultibeamSection.FlangeWidth_mm / (maxSpan_mm * externalMultibeamSection.CoreGaugeThickness_mm)))

           sinLambda = internalMultibeamSection.SectionModulus_Zxx_cm3 * internalMultibeamSection.YieldStress_Y_Nmm2 / 1000.0F

           sinSGov = sinLambda * (1.4 - 0.01 * (internalMultibeamSection.FlangeWidth_mm / internalMultibeamSection.CoreGaugeThickness_mm))

           Dim sinKn1 As Double
           sinKn1 = sinLambda * (1.06 - 0.25 * (internalMultibeamSection.SectionDepth_mm * internalMultibeamSection.FlangeWidth_mm / (maxSpan_mm * internalMultibeamSection.CoreGaugeThickness_mm)))

           ' Capacity line load for span X: the wcExternal pressure over maxSpan × centres plus
           ' factored external self-weight over maxSpan. Example: 3.0 × 6 × 1.5 + 1.4 × 0.0785 × 6
           ' = 27.66.
           Dim w1c As Double = wcExternal * maxSpan_m * centres_m + deadLoadFactor * externalMultibeamSection.TotalWeight_kgm * maxSpan_m

           Dim sinW1 As Double
           Dim sinExt_Qb2 As Double
           Dim Wa As Double

           ' Cases A, B and C repeat the span X moment of
           ' CalculateAppliedCapacity_SnowDriftAlong_DoubleSpan with w3a in place of w1c, and
           ' divide 8M/L by w1c instead of by a section capacity.
           If ls_m >= spanX_m + spanY_m Then
               ' SECTION A
               Dim sinR As Double = -1 * ((-0.5 * w3a * spanX_m ^ 2 - 0.5 * w2b * spanX_m ^ 2 + 1 / 6 * (w2b / ls_m) * spanX_m ^ 3) / spanX_m)
               Dim sinA As Double = ls_m * w3a ^ 2 + 2 * ls_m * w3a * w2b + ls_m * w2b ^ 2 - 2 * w2b * sinR
               Dim sinWa As Double
               Dim sinW1_min As Double
               Dim root11 As Double = -1 / w2b * ls_m * (-w3a - w2b - Math.Sqrt(sinA) / Math.Sqrt(ls_m))
               Dim root22 As Double = -1 / w2b * ls_m * (-w3a - w2b + Math.Sqrt(sinA) / Math.Sqrt(ls_m))
               If root22 <= root11 Then
                   If root22 > 0.0 Then
                       sinW1_min = root22
                   Else
                       sinW1_min = root11
                   End If
               ElseIf root11 > 0.0 Then
                   sinW1_min = root11
               Else
                   sinW1_min = root22
               End If
               sinW1 = sinR * sinW1_min - (w3a * (sinW1_min ^ 2 / 2) + w2b / ls_m * (ls_m - sinW1_min) * (sinW1_min ^ 2 / 3) * 0.5 + w2b * (sinW1_min ^ 2 / 3))
               sinWa = 8 * (sinW1 / spanX_m)
               spanX_AppliedCapacity_Ratio = sinWa / w1c

           ElseIf spanX_m <= ls_m And ls_m < spanX_m + spanY_m Then
               ' SECTION B
               Dim sinR As Double = -1 * ((-0.5 * w3a * spanX_m ^ 2 - 0.5 * w2b * spanX_m ^ 2 + 1 / 6 * (w2b / ls_m) * spanX_m ^ 3) / spanX_m)
               Dim sinA As Double = ls_m * w3a ^ 2 + 2 * ls_m * w3a * w2b + ls_m * w2b ^ 2 - 2 * w2b * sinR
               Dim sinWa As Double
               Dim sinW1_min As Double
               Dim root11 As Double = -1 / w2b * ls_m * (-w3a - w2b - Math.Sqrt(sinA) / Math.Sqrt(ls_m))
               Dim root22 As Double = -1 / w2b * ls_m * (-w3a - w2b + Math.Sqrt(sinA) / Math.Sqrt(ls_m))
               If root22 <= root11 Then
                   If root22 > 0.0 Then
                       sinW1_min = root22
                   Else
                       sinW1_min = root11
                   End If
               ElseIf root11 > 0.0 Then
                   sinW1_min = root11
               Else
                   sinW1_min = root22
               End If
               sinW1 = sinR * sinW1_min - (w3a * (sinW1_min ^ 2 / 2) + w2b / ls_m * (ls_m - sinW1_min) * (sinW1_min ^ 2 / 3) * 0.5 + w2b * (sinW1_min ^ 2 / 3))
               sinWa = 8 * (sinW1 / spanX_m)
               spanX_AppliedCapacity_Ratio = sinWa / w1c

           ElseIf ls_m < spanX_m Then
               ' SECTION C
               Dim sinR As Double = -1 * (-0.5 * w3a * spanX_m ^ 2 - 0.5 * w2b * ls_m * spanX_m + 1 / 6 * w2b * ls_m ^ 2) / spanX_m
               Dim sinA As Double = ls_m * w3a ^ 2 + 2 * ls_m * w3a * w2b + ls_m * w2b ^ 2 - 2 * w2b * sinR
               Dim sinW1_min As Double
               If sinA <= 0 Then
                   sinW1_min = -1 * (-sinR + w2b * ls_m / 2) / w3a
                   sinW1 = sinR * sinW1_min - (w3a * sinW1_min ^ 2 / 2 + 0.5 * w2b * ls_m * (sinW1_min - ls_m / 3))
                   Dim sinWa As Double = 8 * (sinW1 / spanX_m)
                   spanX_AppliedCapacity_Ratio = sinWa / w1c
               Else
                   Dim root11 As Double = -1 / w2b * ls_m * (-w3a - w2b - Math.Sqrt(sinA) / Math.Sqrt(ls_m))
                   Dim root22 As Double = -1 / w2b * ls_m * (-w3a - w2b + Math.Sqrt(sinA) / Math.Sqrt(ls_m))
                   If root22 <= root11 Then
                       If root22 > 0.0 Then
                           sinW1_min = root22
                       Else
                           sinW1_min = root11
                       End If
                   ElseIf root11 > 0.0 Then
                       sinW1_min = root11
                   Else
                       sinW1_min = root22
                   End If
                   If ls_m < sinW1_min Then
                       sinW1_min = -1 * (-sinR + w2b * ls_m / 2) / w3a
                       sinW1 = sinR * sinW1_min - (w3a * sinW1_min ^ 2 / 2 + 0.5 * w2b * ls_m * (sinW1_min - ls_m / 3))
                       Dim sinWa As Double = 8 * (sinW1 / spanX_m)
                       spanX_AppliedCapacity_Ratio = sinWa / w1c
                   Else
                       sinW1 = sinR * sinW1_min - (w3a * (sinW1_min ^ 2 / 2) + w2b / ls_m * (ls_m - sinW1_min) * (sinW1_min ^ 2 / 3) * 0.5 + w2b * (sinW1_min ^ 2 / 3))
                       Dim sinWa As Double = 8 * sinW1 / spanX_m
                       spanX_AppliedCapacity_Ratio = sinWa / w1c
                   End If
               End If
           End If

           If ls_m >= spanX_m + spanY_m Then

               ' SECTION A
               Dim sinAreaX As Double = fsinArea(1, w3a, spanX_m, 0) + fsinArea(6, w2d, spanX_m, ls_m) + fsinArea(8, w2d, spanX_m, ls_m)
               Dim sinAreaY As Double
               Dim sinW2 As Double
               Dim sinCGX As Double = (fsinArea(1, w3a, spanX_m, 0) * fsinCG(1, spanX_m, 0, 0) + fsinArea(6, w2d, spanX_m, ls_m) * fsinCG(6, spanX_m, 0, 0) + fsinArea(8, w2d, spanX_m, ls_m) * fsinCG(8, spanX_m, 0, 0)) / sinAreaX

               ' SECTION B
               sinAreaY = fsinArea(1, w3a, spanY_m, 0) + fsinArea(7, w2d, spanY_m, ls_m) + fsinArea(8, w2d, spanY_m, ls_m)
               Dim sinCGY As Double = (fsinArea(1, w3a, spanY_m, 0) * fsinCG(1, spanY_m, 0, 0) + fsinArea(7, w2d, spanY_m, ls_m) * fsinCG(7, spanY_m, 0, 0) + fsinArea(8, w2d, spanY_m, ls_m) * fsinCG(8, spanY_m, 0, 0)) / sinAreaY
               Dim sinMs As Double = 6 / (4 * spanY_m) * (sinAreaX * sinCGX / spanY_m + sinAreaY * (spanY_m - sinCGY) / spanY_m)

               Dim sinW4 As Double = SolveX_Sd(w3c, w2c, spanY_m)

               sinW2 = w3c * sinW4 / 2 * (spanY_m - sinW4) _
                 + w2c * sinW4 / (3 * spanY_m * spanY_m) * (sinW4 ^ 2 - 3 * spanY_m * sinW4 + 2 * spanY_m ^ 2)

               Wa = w3c * spanY_m * spanY_m / 8.0

               ' With isSingleSpan the plain sum is used. Otherwise the sum is scaled by
               ' (Download_AdjustmentFactor + 1) / 2 of the internal section, so 0.9 gives 0.95 of
               ' it.
               If isSingleSpan Then
                   sinExt_Qb2 = sinKn1 + sinSGov
               Else
                   sinExt_Qb2 = (sinKn1 + sinSGov) * ((internalMultibeamSection.Download_AdjustmentFactor + 1.0) / 2.0)
               End If
               sinSGov = sinExt_Qb2

           ElseIf spanX_m <= ls_m And ls_m < spanX_m + spanY_m Then
               ' SECTION B

               Dim sinR3 As Double = w3c * spanY_m / 2 _
              + 2 * w2c / ls_m * (1 - spanY_m / ls_m) * (ls_m - spanY_m) / 2 _
              * (1 - (ls_m - spanY_m) / (3 * spanY_m))

               Dim sinW3 As Double = SolveY_Sh(w3c, w2c, spanY_m, ls_m, sinR3)

               If ls_m >= spanX_m + sinW3 And Not sinW3 = 0 Then

                   Dim sinW2 As Double = sinR3 * sinW3 - w3c * sinW3 ^ 2 / 2 _
                           - w2c * sinW3 ^ 2 / ls_m * (ls_m - spanY_m - sinW3) / ls_m _
                           - 2 * w2c * sinW3 ^ 3 / (3 * ls_m ^ 2)

                   Wa = w3c * spanY_m * spanY_m / 8.0

                   If isSingleSpan Then
                       sinExt_Qb2 = sinKn1 + sinSGov
                   Else
                       sinExt_Qb2 = (sinKn1 + sinSGov) * ((internalMultibeamSection.Download_AdjustmentFactor + 1.0) / 2.0)
                   End If
                   sinSGov = sinExt_Qb2

               Else
                   Dim sinW2 As Double
                   Dim sinA As Double = 2 * w2c / ls_m * (1 - spanY_m / ls_m) * (ls_m - spanY_m) / 2
                   sinW3 = (sinR3 - sinA) / w3c

                   sinW2 = sinR3 * sinW3 - sinA _
                           * (sinW3 - (ls_m - spanY_m) / 3) _
                           - w3c * sinW3 ^ 2 / 2

                   Wa = w3c * spanY_m * spanY_m / 8.0

                   If isSingleSpan Then
                       sinExt_Qb2 = sinKn1 + sinSGov
                   Else
                       sinExt_Qb2 = (sinKn1 + sinSGov) * ((internalMultibeamSection.Download_AdjustmentFactor + 1.0) / 2.0)
                   End If
                   sinSGov = sinExt_Qb2

               End If

           ElseIf ls_m < spanY_m Then
               Wa = w3c * spanY_m * spanY_m / 8.0

               If isSingleSpan Then
                   sinExt_Qb2 = sinKn1 + sinSGov
               Else
                   sinExt_Qb2 = (sinKn1 + sinSGov) * ((internalMultibeamSection.Download_AdjustmentFactor + 1.0) / 2.0)
               End If
               sinSGov = sinExt_Qb2

           End If

           ' When spanY_m ≤ ls_m < spanX_m no branch runs and Wa stays 0, so the span Y ratio is
           ' 0.
           spanY_AppliedCapacity_Ratio = Wa / sinSGov

       End Sub

#End Region

   End Class
