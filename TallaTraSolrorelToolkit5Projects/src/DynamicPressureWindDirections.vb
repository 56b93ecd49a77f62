' Holds the per-direction wind results as a twelve-entry collection, fills it by driving the
' shared BreVeControl object through three Calculate passes, and shows it in grids through a
' pivoted DataTable. Calculate pushes each entry's site inputs into that object and reads
' per-sector results back, creating the twelve entries itself on first use. DataView and DataTable
' build a fresh table whose rows are property labels and whose columns are wind angles. SaveData
' reads edited values back from the last table DataView handed out, so DataView must run before
' SaveData. Both the rows shown and whether they can be edited follow OverrideCalculatedResults on
' the parent.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports TallaTra.Solrorel.Toolkit5

'''<summary>
'''Inheritted properties whereby project level properties are passed up, rather than just storing data at project level.
'''Properties are required here for databinding in any grids
'''</summary>
Public Class DynamicPressureWindDirections
	Inherits CollectionBase
	Implements ITypedList
	Implements IBindingList

	''' <summary>
	''' Set to the shared BreApps instance by every constructor, so every collection drives the same
	''' calculation object.
	''' </summary>
	Private _breApps As BreApps
	''' <summary>
	''' Reused across calls: DataView swaps a new table into it each time, and SaveData reads
	''' whichever table it last received.
	''' </summary>
	Private _dataView As New DataView
	Private _saveDataRun As Boolean = False
	Private _parent As Object = Nothing

	Public Event ListChanged As ListChangedEventHandler Implements System.ComponentModel.IBindingList.ListChanged

	''' <summary>
	''' Excluded from XML serialization; OverrideCalculatedResults casts this to DynamicPressures,
	''' so it must hold one before that property or DataView is used.
	''' </summary>
	<XmlIgnore()> Public Property Parent() As Object
		Set(ByVal Value As Object)
			_parent = Value
		End Set
		Get
			Return _parent
		End Get
	End Property

	''' <summary>
	''' Stores nothing itself; reads and writes pass through to the parent DynamicPressures, so the
	''' flag is shared with it.
	''' </summary>
	Public Property OverrideCalculatedResults As Boolean
		Set(ByVal Value As Boolean)
			DirectCast(_parent, DynamicPressures).OverrideCalculatedResults = Value
		End Set

		Get
			Return DirectCast(_parent, DynamicPressures).OverrideCalculatedResults
		End Get
	End Property

	Public Sub New()
		MyBase.New()
		_breApps = BreApps.SharedInstance
	End Sub

	''' <summary>
	''' Chains to the parameterless constructor first, so the shared BreApps instance is picked up
	''' before the parent is stored.
	''' </summary>
	Public Sub New(ByVal parent As Object)
		Me.New()
		Me.Parent = parent
	End Sub

	Default Public ReadOnly Property Item(ByVal index As Integer) As DynamicPressureWindDirection
		Get
			Return DirectCast(List.Item(index), DynamicPressureWindDirection)
		End Get
	End Property

	''' <summary>
	''' Sets the back-reference before insertion and returns the index the inner list gives the new
	''' entry.
	''' </summary>
	Public Function Add(ByVal value As DynamicPressureWindDirection) As Integer
		value.Parent = Me
		Return List.Add(value)
	End Function

	Public Sub Calculate(ByVal annualRisk As Single, ByVal duration As Site.Durations, ByVal startMonth As Site.StartMonths, ByVal altitudeFactorBasedUpon As Site.AltitudeFactorBasedUponTypes, ByVal siteAltitude_m As Single, ByVal basicWindSpeed_Vb_ms As Single, ByVal heightAboveGround_m As Single, ByVal diagonalDimension_m As Single)

		Dim dynamicpressurewindirection As DynamicPressureWindDirection
		Dim allNew As Boolean
		' Late-bound Object, so every member used below is resolved at run time and a mistyped
		' name fails only when that line runs.
		Dim breObject As Object = _breApps.BreVeControl

		' Nothing is sent, calculated or written back unless derestrict returns true for this
		' argument.
		If breObject.derestrict(13240897) Then

			With breObject
				.Risk = annualRisk
				.Season = duration
				.StartMonth = startMonth

				' Only these two cases set TopogMode; any other value leaves whatever TopogMode
				' the shared object already held.
				Select Case altitudeFactorBasedUpon
					Case Site.AltitudeFactorBasedUponTypes.Altitude
						.TopogMode = 2
					Case Site.AltitudeFactorBasedUponTypes.Topography
						.TopogMode = 0
				End Select

				.SiteAltitude = siteAltitude_m			'metres
				.BaseV = basicWindSpeed_Vb_ms					'metres/sec

				Dim c As Integer
				' An empty collection means the entries are created after the first pass;
				' otherwise the existing entries supply per-sector inputs.
				allNew = (Count = 0)
				If Not allNew Then
					' Indexes 0 to 11 are used directly, so a non-empty collection must hold at
					' least twelve entries or Item throws.
					For c = 0 To 11
						dynamicpressurewindirection = Item(c)
						' Each setter runs only when the entry's value differs from what the
						' object already reports, so unchanged inputs are not re-sent.
						If Not dynamicpressurewindirection.CrestHeight_Z = .CrestHt(c) Then .setCrestHt(c, dynamicpressurewindirection.CrestHeight_Z)
						If Not dynamicpressurewindirection.SiteLocation_X = .CrestX(c) Then .setCrestX(c, dynamicpressurewindirection.SiteLocation_X)
						If Not dynamicpressurewindirection.UpwindLength_LU = .UpwLen(c) Then .setUpwLen(c, dynamicpressurewindirection.UpwindLength_LU)
						If Not dynamicpressurewindirection.DownwindLength_LD = .DnwLen(c) Then .setDnwLen(c, dynamicpressurewindirection.DownwindLength_LD)
						If Not dynamicpressurewindirection.BaseAltitude = .BaseAlt(c) Then .setBaseAlt(c, dynamicpressurewindirection.BaseAltitude)
						If Not dynamicpressurewindirection.ObstructionHeight_Ho = .ObsHt(c) Then .setObsHt(c, dynamicpressurewindirection.ObstructionHeight_Ho)
						If Not dynamicpressurewindirection.ObstructionSpacing_Xo = .ObsSep(c) Then .setObsSep(c, dynamicpressurewindirection.ObstructionSpacing_Xo)
						If Not dynamicpressurewindirection.FetchesToSea = .ToSea(c) Then .setToSea(c, dynamicpressurewindirection.FetchesToSea)
						If Not dynamicpressurewindirection.FetchesInTown = .InTown(c) Then .setInTown(c, dynamicpressurewindirection.FetchesInTown)
					Next
				End If

				.H = heightAboveGround_m

				' Zero or negative dimensions fall back to 1, e.g. 0 gives A = 1 while 12.5 gives
				' A = 12.5.
				If diagonalDimension_m <= 0.0 Then
					.A = 1
				Else
					.A = diagonalDimension_m
				End If

				.Units = 0
				.Calculate()

				' In the all-new case each entry is created and appended here, so after this loop
				' Count is 12 and the later loops can index 0 to 11.
				For c = 0 To 11
					If allNew Then
						dynamicpressurewindirection = New DynamicPressureWindDirection
						Add(dynamicpressurewindirection)
					Else
						dynamicpressurewindirection = Item(c)
					End If
					dynamicpressurewindirection.WindSector = c
					dynamicpressurewindirection.TopographicIncrement_Sh = .Sh(c)
					dynamicpressurewindirection.FetchFactor_Sc = .Sc(c)
					dynamicpressurewindirection.FetchAdjustmentFactor_Tc = .Tc(c)
					dynamicpressurewindirection.TurbulenceFactor_St = .St(c)
					dynamicpressurewindirection.TurbulenceAdjustmentFactor_Tt = .Tt(c)
					dynamicpressurewindirection.EffectiveWindSpeed_Ve = .DirVal(c)
					dynamicpressurewindirection.DirectionFactor_Sd = .Sd(c)
					' Read back from ToSea and InTown, which the input loop above may just have
					' set from FetchesToSea and FetchesInTown.
					dynamicpressurewindirection.DistanceToSea_km = .ToSea(c)
					dynamicpressurewindirection.DistanceToTown_km = .InTown(c)
					dynamicpressurewindirection.AltitudeFactor_Sa = .Sa(c)
					dynamicpressurewindirection.ObstructionHeight_Ho_m = .ObsHt(c)
					dynamicpressurewindirection.ObstructionSpacing_Xo_m = .ObsSep(c)
					dynamicpressurewindirection.DisplacementHeight_Hd = .Zd(c)
					dynamicpressurewindirection.EffectiveHeight_He = .He(c)
					' A fixed value, not read from the object.
					dynamicpressurewindirection.GustPeakFactor_gt = 3.44
					' Taken from this first pass, while A still holds the diagonal dimension; the
					' passes below change A, so this must be read first.
					dynamicpressurewindirection.SizeEffectFactor_Ca_calculated = .HybridCa(c)
				Next

				' Second pass with A fixed at 5; only Sb and the site speed are taken from it.
				.A = 5
				.Calculate()

				For c = 0 To 11
					dynamicpressurewindirection = Item(c)
					dynamicpressurewindirection.TerrainAndBuildingFactor_Sb = .Sb(c)
					' Multiplies the basic speed by four factors, e.g. Vb 22 with Sa 1.1 and Sd,
					' Ss and Sp all 1.0 gives 24.2.
					dynamicpressurewindirection.SiteWindSpeed_Vs = basicWindSpeed_Vb_ms * .Sa(c) * .Sd(c) * .Ss * .Sp
				Next

				' Third pass with Units switched to 1; Units stays 1 on the shared object
				' afterwards, and the next call resets it to 0 before its first pass.
				.Units = 1
				.Calculate()

				For c = 0 To 11
					dynamicpressurewindirection = Item(c)
					' BSGust is divided by 1000, e.g. 850 becomes 0.85 in the calculated pressure.
					dynamicpressurewindirection.DynamicPressure_q_calculated = .BSGust(c) / 1000
				Next

			End With
		End If
		' Drops only this method's reference; the shared object itself stays held by _breApps.
		breObject = Nothing
	End Sub

	''' <summary>
	''' Builds a new table on every call; edits are allowed only while OverrideCalculatedResults is
	''' true, and rows can never be added or deleted through the view.
	''' </summary>
	Public Function DataView() As DataView
		_dataView.AllowNew = False
		If OverrideCalculatedResults Then
			_dataView.AllowEdit = True
		Else
			_dataView.AllowEdit = False
		End If
		_dataView.AllowDelete = False
		_dataView.Table = DataTable()
		Return _dataView
	End Function

	''' <summary>
	''' An empty collection gives a table with no columns or rows. Otherwise column 0 holds labels
	''' and each entry gets a column named by its WindAngle_degrees text; two entries with the same
	''' angle text would give a duplicate column name, which the column collection rejects.
	''' </summary>
	Public Function DataTable() As DataTable
		Dim dt As DataTable = New DataTable
		dt.TableName = "Pressures"
		If Count <> 0 Then
			Dim dc As DataColumn = dt.Columns.Add("Wind Direction", GetType(String))
			dc.ColumnName = "PropertyName"
			Dim c As Integer
			For c = 0 To 11
				dc = dt.Columns.Add(Item(c).WindAngle_degrees.ToString, GetType(String))
				dc.ColumnName = Item(c).WindAngle_degrees.ToString
			Next
			CreateRows(dt)
		End If
		Return dt
	End Function

	Private Sub CreateRows(ByVal dt As DataTable)
		' With overrides on, only the two rows SaveData reads back are listed.
		If Not OverrideCalculatedResults Then
			CreateRow("Topographic Increment - Sh", dt, "TopographicIncrement_Sh")
			CreateRow("Fetch Factor - Sc", dt, "FetchFactor_Sc")
			CreateRow("Fetch Adjustment Factor - Tc", dt, "FetchAdjustmentFactor_Tc")
			CreateRow("Turbulence Factor - St", dt, "TurbulenceFactor_St")
			CreateRow("Turbulence Adjustment Factor - Tt", dt, "TurbulenceAdjustmentFactor_Tt")
			CreateRow("Effective Wind Speed - Ve (m/s)", dt, "EffectiveWindSpeed_Ve")
			CreateRow("Direction Factor - Sd", dt, "DirectionFactor_Sd")
			CreateRow("Distance To Sea (km)", dt, "DistanceToSea_km")
			CreateRow("Distance To Town (km)", dt, "DistanceToTown_km")
			CreateRow("Altitude Factor - Sa", dt, "AltitudeFactor_Sa")
			CreateRow("Obstruction Height - Ho (metres)", dt, "ObstructionHeight_Ho_m")
			CreateRow("Obstruction Spacing - Xo (metres)", dt, "ObstructionSpacing_Xo_m")
			CreateRow("Displacement Height - Hd (metres)", dt, "DisplacementHeight_Hd")
			CreateRow("Effective Height - He (metres)", dt, "EffectiveHeight_He")
			CreateRow("Gust Peak Factor - gt", dt, "GustPeakFactor_gt")
			CreateRow("Site Wind Speed - Vs (m/s)", dt, "SiteWindSpeed_Vs")
			CreateRow("Terrain and Building Factor - Sb", dt, "TerrainAndBuildingFactor_Sb")
		End If

		' These rows show DynamicPressure_q and SizeEffectFactor_Ca, not the _calculated
		' properties Calculate writes; SaveData finds them by these exact label strings.
		CreateRow("Dynamic Pressure - q (kN/m²)", dt, "DynamicPressure_q")
		CreateRow("Size Effect Factor - Ca", dt, "SizeEffectFactor_Ca")
	End Sub

	''' <summary>
	''' Looks the property up by name through TypeDescriptor for each entry and writes it to column
	''' c for entry c-1, since column 0 holds the label. Values are cast to Single, rounded to three
	''' places and formatted, e.g. 1.23456 becomes 1.235; a name with no match leaves that cell
	''' null.
	''' </summary>
	Private Sub CreateRow(ByVal Name As String, ByVal dt As DataTable, ByVal PropertyName As String)
		Dim dr As DataRow = dt.NewRow
		dr(0) = Name
		dt.Rows.Add(dr)
		Dim c As Integer
		For c = 1 To 12
			Dim pds As PropertyDescriptorCollection = TypeDescriptor.GetProperties(Item(c - 1))
			For Each pd As PropertyDescriptor In pds
				If pd.Name = PropertyName Then
					dr(c) = String.Format("{0:#########0.000}", Math.Round(CType(pd.GetValue(Item(c - 1)), Single), 3))
				End If
			Next
		Next
	End Sub

	''' <summary>
	''' Makes two passes over the last table from DataView: the first only counts errors, and values
	''' reach the entries only when the total stays zero, so one bad cell blocks every update.
	''' Errors add to the caller's ErrorCount, so passing in a non-zero count also blocks the
	''' update. Cell text is converted with CType, so non-numeric text throws rather than counting
	''' as an error.
	''' </summary>
	Public Sub SaveData(ByRef ErrorCount As Integer, ByRef ErrorString As String)
		Dim dr As DataRow
		Dim c As Integer
		For Each dr In _dataView.Table.Rows
			If dr(0).ToString = "Dynamic Pressure - q (kN/m²)" Then
				For c = 1 To 12
					' The range is inclusive, e.g. 10.0 passes and 10.001 fails; each failure
					' appends one message naming that column's angle.
					If (CType(dr(c).ToString, Single) >= 0.0) AndAlso (CType(dr(c).ToString, Single) <= 10.0) Then
					Else
						ErrorCount += 1
						ErrorString = String.Format("{0} Dynamic Pressure For Wind Direction {1}° Must Be Between 0 and 10 {2}", ErrorString, _dataView.Table.Columns(c).ColumnName, vbCrLf)
					End If
				Next
			ElseIf dr(0).ToString = "Size Effect Factor - Ca" Then
				For c = 1 To 12
					If (CType(dr(c).ToString, Single) >= 0.0) AndAlso (CType(dr(c).ToString, Single) <= 5.0) Then
					Else
						ErrorCount += 1
						ErrorString = String.Format("{0} Size Effect Factor For Wind Direction {1}° Must Be Between 0 and 5 {2}", ErrorString, _dataView.Table.Columns(c).ColumnName, vbCrLf)
					End If
				Next
			End If
		Next
		' Repeats the range check, so after a clean first pass it adds no errors and just writes
		' each cell into entry c-1.
		If ErrorCount = 0 Then
			For Each dr In _dataView.Table.Rows
				If dr(0).ToString = "Dynamic Pressure - q (kN/m²)" Then
					For c = 1 To 12
						If (CType(dr(c).ToString, Single) >= 0.0) AndAlso (CType(dr(c).ToString, Single) <= 10.0) Then
							Item(c - 1).DynamicPressure_q = CType(dr(c).ToString, Single)
						Else
							ErrorCount += 1
							ErrorString = String.Format("{0} Dynamic Pressure For Wind Direction {1}° Must Be Between 0 and 10 {2}", ErrorString, _dataView.Table.Columns(c).ColumnName, vbCrLf)
						End If
					Next
				ElseIf dr(0).ToString = "Size Effect Factor - Ca" Then
					For c = 1 To 12
						If (CType(dr(c).ToString, Single) >= 0.0) AndAlso (CType(dr(c).ToString, Single) <= 5.0) Then
							Item(c - 1).SizeEffectFactor_Ca = CType(dr(c).ToString, Single)
						Else
							ErrorCount += 1
							ErrorString = String.Format("{0} Size Effect Factor For Wind Direction {1}° Must Be Between 0 and 5 {2}", ErrorString, _dataView.Table.Columns(c).ColumnName, vbCrLf)
						End If
					Next
				End If
			Next
		End If
	End Sub

	''' <summary>
	''' Descriptors come from the entry type rather than an item, so grids get columns even when the
	''' list is empty.
	''' </summary>
	Public Function GetItemProperties(ByVal listAccessors() As System.ComponentModel.PropertyDescriptor) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ITypedList.GetItemProperties
		Return TypeDescriptor.GetProperties(GetType(DynamicPressureWindDirection))
	End Function

	Public Function GetListName(ByVal listAccessors() As System.ComponentModel.PropertyDescriptor) As String Implements System.ComponentModel.ITypedList.GetListName
		Return "DynamicPressureWindDirections"
	End Function

	Public Sub AddIndex(ByVal [property] As System.ComponentModel.PropertyDescriptor) Implements System.ComponentModel.IBindingList.AddIndex

	End Sub

	Public Function AddNew() As Object Implements System.ComponentModel.IBindingList.AddNew

	End Function

	Public ReadOnly Property AllowEdit() As Boolean Implements System.ComponentModel.IBindingList.AllowEdit
		Get
			Return True
		End Get
	End Property

	''' <summary>
	''' Adding and removing through binding are refused; entries come only from Calculate or Add.
	''' </summary>
	Public ReadOnly Property AllowNew() As Boolean Implements System.ComponentModel.IBindingList.AllowNew
		Get
			Return False
		End Get
	End Property

	Public ReadOnly Property AllowRemove() As Boolean Implements System.ComponentModel.IBindingList.AllowRemove
		Get
			Return False
		End Get
	End Property

	Public Sub ApplySort(ByVal [property] As System.ComponentModel.PropertyDescriptor, ByVal direction As System.ComponentModel.ListSortDirection) Implements System.ComponentModel.IBindingList.ApplySort

	End Sub

	Public Function Find(ByVal [property] As System.ComponentModel.PropertyDescriptor, ByVal key As Object) As Integer Implements System.ComponentModel.IBindingList.Find

	End Function

	Public ReadOnly Property IsSorted() As Boolean Implements System.ComponentModel.IBindingList.IsSorted
		Get

		End Get
	End Property

	Public Sub RemoveIndex(ByVal [property] As System.ComponentModel.PropertyDescriptor) Implements System.ComponentModel.IBindingList.RemoveIndex

	End Sub

	Public Sub RemoveSort() Implements System.ComponentModel.IBindingList.RemoveSort

	End Sub

	Public ReadOnly Property SortDirection() As System.ComponentModel.ListSortDirection Implements System.ComponentModel.IBindingList.SortDirection
		Get

		End Get
	End Property

	Public ReadOnly Property SortProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.IBindingList.SortProperty
		Get

		End Get
	End Property

	Public ReadOnly Property SupportsChangeNotification() As Boolean Implements System.ComponentModel.IBindingList.SupportsChangeNotification
		Get
			Return False
		End Get
	End Property

	Public ReadOnly Property SupportsSearching() As Boolean Implements System.ComponentModel.IBindingList.SupportsSearching
		Get
			Return False
		End Get
	End Property

	Public ReadOnly Property SupportsSorting() As Boolean Implements System.ComponentModel.IBindingList.SupportsSorting
		Get
			Return False
		End Get
	End Property
End Class
