' Divides a building frame into bays in two directions and hands each bay the column and rafter
' lines that stand at its start. UpdateBaysAlongTheBuilding and UpdateBaysAcrossTheBuilding lay
' out the two Bays collections from the parent's Length_mm, Width_mm and Origin_mm, so the parent
' must be a BuildingDimensionsFrame once a count is non-zero. The UpdateBaySupports overloads and
' UpdateHippedRoofBaySupports then walk the bays in order and add up bay sizes to place each set
' of lines. Changing a bay count has no effect until the matching layout method runs, so call it
' before building supports.
Option Strict On
Option Explicit On

Imports TallaTra.Drawing

Public Class BuildingBays
    ''' <summary>
    ''' Held as Object, but the layout methods cast it to BuildingDimensionsFrame, so a parent of
    ''' any other type throws InvalidCastException there once a bay count is non-zero.
    ''' </summary>
    Private _parent As Object = Nothing
    ''' <summary>
    ''' These are the requested bay counts. They can differ from the collection sizes until the
    ''' matching Update method resizes the collection, and UpdateBaySupports tests this count rather
    ''' than the collection's Count.
    ''' </summary>
    Private _numberOfBaysAlongTheBuilding As Integer = 0
    Private _numberOfBaysAcrossTheBuilding As Integer = 0
    Private WithEvents _alongTheBuildingBays As Bays 'Around Rafters / Longitudinal Rafters / Columns
    Private WithEvents _acrossTheBuildingBays As Bays 'Eaves Beams / Gable Frames

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Parent() As Object
        Get
            Return _parent
        End Get
        Set(ByVal Value As Object)
            _parent = Value
        End Set
    End Property

    Public Property NumberOfBaysAlongTheBuilding() As Integer
        Get
            Return _numberOfBaysAlongTheBuilding
        End Get
        Set(ByVal Value As Integer)
            _numberOfBaysAlongTheBuilding = Value
        End Set
    End Property
    Public Property AlongTheBuildingBays() As Bays
        Get
            Return _alongTheBuildingBays
        End Get
        Set(ByVal Value As Bays)
            ' Value must not be Nothing. The parent link is set before storing, so every Bays
            ' collection held here points back to this object.
            Value.Parent = Me
            _alongTheBuildingBays = Value
        End Set
    End Property

    Public Property NumberOfBaysAcrossTheBuilding() As Integer
        Get
            Return _numberOfBaysAcrossTheBuilding
        End Get
        Set(ByVal Value As Integer)
            _numberOfBaysAcrossTheBuilding = Value
        End Set
    End Property
    Public Property AcrossTheBuildingBays() As Bays
        Get
            Return _acrossTheBuildingBays
        End Get
        Set(ByVal Value As Bays)
            Value.Parent = Me
            _acrossTheBuildingBays = Value
        End Set
    End Property

    Public Sub New()
        ' Assigning through the properties rather than the fields gives each new collection its
        ' Parent link.
        AlongTheBuildingBays = New Bays
        AcrossTheBuildingBays = New Bays
    End Sub

    Public Sub New(ByVal parent As Object)
        Me.New()

        _parent = parent

        ' Both counts are still 0 here, so these calls only empty the collections and never reach
        ' the cast of the parent.
        UpdateBaysAlongTheBuilding()
        UpdateBaysAcrossTheBuilding()
    End Sub

    Public Sub UpdateBaysAlongTheBuilding()
        With _alongTheBuildingBays
            ' Resizing comes first, so the loop below sees exactly the requested number of bays.
            ' With a count of 0 the collection is left empty and no layout is done.
            .Resize(_numberOfBaysAlongTheBuilding)

            If (_numberOfBaysAlongTheBuilding <> 0) Then
                Dim parent As BuildingDimensionsFrame = CType(_parent, BuildingDimensionsFrame)

                Dim overallBaySize_mm As Single = parent.Length_mm
                ' This is a Single division: a length of 10000 split into 3 bays gives about
                ' 3333.333 per bay, with rounding.
                Dim uniformBaySize_mm As Single = (overallBaySize_mm / _numberOfBaysAlongTheBuilding)

                ' Every along-bay origin keeps the frame's Origin_mm.Y as its second coordinate,
                ' while its first coordinate starts at 0 and grows by each bay size.
                Dim buildingXStart_mm As Single = parent.Origin_mm.Y

                Dim buildingYStart_mm As Single = 0

                With _alongTheBuildingBays
                    ' Every bay except the last gets the uniform size. With one bay this loop does
                    ' not run, and the single bay starts at 0.
                    For index As Integer = 1 To _numberOfBaysAlongTheBuilding - 1
                        With .Item(index - 1)
                            .BayOrigin_mm = New Point3DF(buildingYStart_mm, buildingXStart_mm, 0)
                            .BaySize_mm = uniformBaySize_mm
                            buildingYStart_mm += .BaySize_mm
                        End With
                    Next

                    'Put the remainder in the last bay.
                    With .Item(_numberOfBaysAlongTheBuilding - 1)
                        .BayOrigin_mm = New Point3DF(buildingYStart_mm, buildingXStart_mm, 0)
                        ' The last bay's size is zeroed first so its old value stays out of
                        ' SumOfBaySize_mm. The bay then receives the overall length less the
                        ' earlier bays and absorbs the Single rounding: 10000 in 3 bays puts
                        ' origins at 0, 3333.333 and 6666.667, and the last size comes out near
                        ' 3333.333.
                        .BaySize_mm = 0
                        .BaySize_mm = overallBaySize_mm - _alongTheBuildingBays.SumOfBaySize_mm
                    End With
                End With
            End If
        End With
    End Sub

    Public Sub UpdateBaysAcrossTheBuilding()
        With _acrossTheBuildingBays
            .Resize(_numberOfBaysAcrossTheBuilding)

            If (_numberOfBaysAcrossTheBuilding <> 0) Then
                Dim parent As BuildingDimensionsFrame = CType(_parent, BuildingDimensionsFrame)

                Dim overallBaySize_mm As Single = parent.Width_mm
                Dim uniformBaySize_mm As Single = (overallBaySize_mm / _numberOfBaysAcrossTheBuilding)

                ' Unlike the along layout, the first coordinate stays at Origin_mm.X and the
                ' second starts at Origin_mm.Y and advances.
                Dim buildingYStart_mm As Single = parent.Origin_mm.X
                Dim buildingXStart_mm As Single = parent.Origin_mm.Y

                With _acrossTheBuildingBays
                    For index As Integer = 1 To _numberOfBaysAcrossTheBuilding - 1
                        With .Item(index - 1)
                            .BayOrigin_mm = New Point3DF(buildingYStart_mm, buildingXStart_mm, 0)
                            .BaySize_mm = uniformBaySize_mm
                            ' Only the second coordinate advances: a width of 6000 in 2 bays with
                            ' an Origin_mm.Y of 500 gives origins at 500 and 3500.
                            buildingXStart_mm += .BaySize_mm
                        End With
                    Next

                    'Put the remainder in the last bay.
                    With .Item(_numberOfBaysAcrossTheBuilding - 1)
                        .BayOrigin_mm = New Point3DF(buildingYStart_mm, buildingXStart_mm, 0)
                        ' The same remainder rule as the along bays applies: zero the last size
                        ' first, then set it to the width less the earlier bays.
                        .BaySize_mm = 0
                        .BaySize_mm = overallBaySize_mm - _acrossTheBuildingBays.SumOfBaySize_mm
                    End With
                End With
            End If
        End With
    End Sub

    ''' <summary>
    ''' For each along bay in order, builds two vertical column lines and a left and a right rafter
    ''' line, all at the bay's start position in the first coordinate, and passes them with the
    ''' reference strings to that bay. Positions come from adding up earlier BaySize_mm values,
    ''' starting at 0.
    ''' </summary>
    Public Sub UpdateBaySupports(ByVal lastFrame As Boolean, ByVal Origin_mm As Point3DF, ByVal leftHandColumnReference As String, ByVal rightHandColumnReference As String, ByVal columnBottom_mm As Double, ByVal leftHandColumnTop_mm As Double, ByVal rightHandColumnTop_mm As Double, ByVal leftHandColumnY_mm As Double, ByVal rightHandColumnY_mm As Double, ByVal rafterReference As String, ByVal leftHandRafterTop_mm As Double, ByVal rightHandRafterTop_mm As Double, ByVal leftHandRafterBottom_mm As Double, ByVal rightHandRafterBottom_mm As Double, ByVal alongLeftHandRafterStartY_mm As Double, ByVal alongLeftHandRafterEndY_mm As Double, ByVal alongRightHandRafterStartY_mm As Double, ByVal alongRightHandRafterEndY_mm As Double)
        ' This guard tests the requested count but the loop walks the collection, so the two must
        ' agree. That holds after UpdateBaysAlongTheBuilding has run.
        If (Not _numberOfBaysAlongTheBuilding = 0) Then
            Dim bay As Bay
            Dim lastBay As Boolean = False
            Dim currentYDis_mm As Single = 0

            Dim columnLHStart As Point3DR
            Dim columnLHEnd As Point3DR
            Dim columnLH As Line3DR

            Dim columnRHStart As Point3DR
            Dim columnRHEnd As Point3DR
            Dim columnRH As Line3DR

            Dim rafterLHStart As Point3DR
            Dim rafterLHEnd As Point3DR
            Dim rafterLH As Line3DR

            Dim rafterRHStart As Point3DR
            Dim rafterRHEnd As Point3DR
            Dim rafterRH As Line3DR

            For index As Integer = 0 To _alongTheBuildingBays.Count - 1
                bay = _alongTheBuildingBays.Item(index)

                With bay
                    ' Each column keeps a fixed Y and runs straight up in Z, from columnBottom_mm
                    ' to its own top.
                    columnLHStart = New Point3DR(currentYDis_mm, leftHandColumnY_mm, columnBottom_mm)
                    columnLHEnd = New Point3DR(currentYDis_mm, leftHandColumnY_mm, leftHandColumnTop_mm)
                    columnLH = New Line3DR(columnLHStart, columnLHEnd)

                    columnRHStart = New Point3DR(currentYDis_mm, rightHandColumnY_mm, columnBottom_mm)
                    columnRHEnd = New Point3DR(currentYDis_mm, rightHandColumnY_mm, rightHandColumnTop_mm)
                    columnRH = New Line3DR(columnRHStart, columnRHEnd)

                    ' Each rafter rises from its start Y at the bottom level to its end Y at the
                    ' top level, in the same cross-building plane as the columns.
                    rafterLHStart = New Point3DR(currentYDis_mm, alongLeftHandRafterStartY_mm, leftHandRafterBottom_mm)
                    rafterLHEnd = New Point3DR(currentYDis_mm, alongLeftHandRafterEndY_mm, leftHandRafterTop_mm)
                    rafterLH = New Line3DR(rafterLHStart, rafterLHEnd)

                    rafterRHStart = New Point3DR(currentYDis_mm, alongRightHandRafterStartY_mm, rightHandRafterBottom_mm)
                    rafterRHEnd = New Point3DR(currentYDis_mm, alongRightHandRafterEndY_mm, rightHandRafterTop_mm)
                    rafterRH = New Line3DR(rafterRHStart, rafterRHEnd)

                    ' lastBay becomes True only on the final iteration. The far end of the last
                    ' bay gets no position of its own here; only this flag marks it.
                    If (index = (_alongTheBuildingBays.Count - 1)) Then
                        lastBay = True
                    End If

                    .UpdateBaySupports(lastFrame, lastBay, leftHandColumnReference, rightHandColumnReference, columnLH, columnRH, rafterReference, rafterLH, rafterRH)

                    ' Bays of 3333.333 each give line positions of 0, 3333.333 and 6666.667.
                    currentYDis_mm += bay.BaySize_mm
                End With
            Next
        End If
    End Sub

    ''' <summary>
    ''' Follows the same walk as the overload above, but builds one rafter line per bay instead of a
    ''' left and right pair.
    ''' </summary>
    Public Sub UpdateBaySupports(ByVal lastFrame As Boolean, ByVal Origin_mm As Point3DF, ByVal leftHandColumnReference As String, ByVal rightHandColumnReference As String, ByVal columnBottom_mm As Double, ByVal leftHandColumnTop_mm As Double, ByVal rightHandColumnTop_mm As Double, ByVal leftHandColumnY_mm As Double, ByVal rightHandColumnY_mm As Double, ByVal rafterReference As String, ByVal rafterTop_mm As Double, ByVal rafterBottom_mm As Double, ByVal rafterStartY_mm As Double, ByVal rafterEndY_mm As Double)
        If (Not _numberOfBaysAlongTheBuilding = 0) Then
            Dim bay As Bay
            Dim lastBay As Boolean = False
            Dim currentYDis_mm As Single = 0

            Dim columnLHStart As Point3DR
            Dim columnLHEnd As Point3DR
            Dim columnLH As Line3DR

            Dim columnRHStart As Point3DR
            Dim columnRHEnd As Point3DR
            Dim columnRH As Line3DR

            Dim rafterStart As Point3DR
            Dim rafterEnd As Point3DR
            Dim rafter As Line3DR

            For index As Integer = 0 To _alongTheBuildingBays.Count - 1
                bay = _alongTheBuildingBays.Item(index)

                With bay
                    columnLHStart = New Point3DR(currentYDis_mm, leftHandColumnY_mm, columnBottom_mm)
                    columnLHEnd = New Point3DR(currentYDis_mm, leftHandColumnY_mm, leftHandColumnTop_mm)
                    columnLH = New Line3DR(columnLHStart, columnLHEnd)

                    columnRHStart = New Point3DR(currentYDis_mm, rightHandColumnY_mm, columnBottom_mm)
                    columnRHEnd = New Point3DR(currentYDis_mm, rightHandColumnY_mm, rightHandColumnTop_mm)
                    columnRH = New Line3DR(columnRHStart, columnRHEnd)

                    rafterStart = New Point3DR(currentYDis_mm, rafterStartY_mm, rafterBottom_mm)
                    rafterEnd = New Point3DR(currentYDis_mm, rafterEndY_mm, rafterTop_mm)
                    rafter = New Line3DR(rafterStart, rafterEnd)

                    If (index = (_alongTheBuildingBays.Count - 1)) Then lastBay = True
                    .UpdateBaySupports(lastFrame, lastBay, leftHandColumnReference, rightHandColumnReference, columnLH, columnRH, rafterReference, rafter)

                    currentYDis_mm += bay.BaySize_mm
                End With
            Next
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the supports of a hipped roof. It first empties the BaySupports of every bay in
    ''' both directions, then gives the along bays south and north column pairs and the across bays
    ''' west and east column pairs, each pair at the start of its bay. The rafter slope levels reach
    ''' every bay unchanged.
    ''' </summary>
    Public Sub UpdateHippedRoofBaySupports(ByVal lastFrame As Boolean, ByVal Origin_mm As Point3DF, ByVal southFaceColumnReference As String, ByVal northFaceColumnReference As String, ByVal westFaceColumnReference As String, ByVal eastFaceColumnReference As String, ByVal columnBottom_mm As Double, ByVal southFaceColumnTop_mm As Double, ByVal southFaceColumnY_mm As Double, ByVal northFaceColumnTop_mm As Double, ByVal northFaceColumnY_mm As Double, ByVal westFaceColumnTop_mm As Double, ByVal westFaceColumnX_mm As Double, ByVal eastFaceColumnTop_mm As Double, ByVal eastFaceColumnX_mm As Double, ByVal rafterReference As String, ByVal rafterSlopeTop_mm As Double, ByVal rafterSlopeBottom_mm As Double)
        Dim bay As Bay

        ' Clearing happens before the count checks, so supports left on existing bays are removed
        ' even when a count is 0.
        For Each bay In _alongTheBuildingBays
            bay.BaySupports.Clear()
        Next

        For Each bay In _acrossTheBuildingBays
            bay.BaySupports.Clear()
        Next

        If (Not _numberOfBaysAlongTheBuilding = 0) Then
            Dim lastBay As Boolean = False
            Dim currentYDis_mm As Single = 0

            Dim southColumnStartR3D As Point3DR
            Dim southColumnEndR3D As Point3DR
            Dim southColumn As Line3DR

            Dim northColumnStartR3D As Point3DR
            Dim northColumnEndR3D As Point3DR
            Dim northColumn As Line3DR

            Dim I As Integer
            For I = 0 To _alongTheBuildingBays.Count - 1
                With _alongTheBuildingBays.Item(I)
                    ' Like UpdateBaySupports, the along columns are placed from 0 in the first
                    ' coordinate.
                    southColumnStartR3D = New Point3DR(currentYDis_mm, southFaceColumnY_mm, columnBottom_mm)
                    southColumnEndR3D = New Point3DR(currentYDis_mm, southFaceColumnY_mm, southFaceColumnTop_mm)
                    southColumn = New Line3DR(southColumnStartR3D, southColumnEndR3D)

                    northColumnStartR3D = New Point3DR(currentYDis_mm, northFaceColumnY_mm, columnBottom_mm)
                    northColumnEndR3D = New Point3DR(currentYDis_mm, northFaceColumnY_mm, northFaceColumnTop_mm)
                    northColumn = New Line3DR(northColumnStartR3D, northColumnEndR3D)

                    If (I = (_alongTheBuildingBays.Count - 1)) Then
                        lastBay = True
                    End If
                    .UpdateHippedRoofBaySupportsAlong(lastFrame, lastBay, southFaceColumnReference, northFaceColumnReference, southColumn, northColumn, rafterReference, rafterSlopeTop_mm, rafterSlopeBottom_mm)

                    currentYDis_mm += .BaySize_mm
                End With
            Next
        End If

        If (Not _numberOfBaysAcrossTheBuilding = 0) Then
            ' firstBay is True only for index 0 and lastBay only for the final index, so a single
            ' across bay receives both flags as True.
            Dim firstBay As Boolean = True
            Dim lastBay As Boolean = False

            Dim currentXDis_mm As Single = 0

            Dim westColumnStartR3D As Point3DR
            Dim westColumnEndR3D As Point3DR
            Dim westColumn As Line3DR

            Dim eastColumnStartR3D As Point3DR
            Dim eastColumnEndR3D As Point3DR
            Dim eastColumn As Line3DR

            Dim I As Integer
            For I = 0 To _acrossTheBuildingBays.Count - 1
                With _acrossTheBuildingBays.Item(I)
                    ' Across columns fix X at the west or east face and set Y to Origin_mm.Y plus
                    ' the sizes of the earlier across bays. With an Origin_mm.Y of 500 and bays of
                    ' 3000, the second pair stands at Y 3500.
                    westColumnStartR3D = New Point3DR(westFaceColumnX_mm, Origin_mm.Y + currentXDis_mm, columnBottom_mm)
                    westColumnEndR3D = New Point3DR(westFaceColumnX_mm, Origin_mm.Y + currentXDis_mm, westFaceColumnTop_mm)
                    westColumn = New Line3DR(westColumnStartR3D, westColumnEndR3D)

                    eastColumnStartR3D = New Point3DR(eastFaceColumnX_mm, Origin_mm.Y + currentXDis_mm, columnBottom_mm)
                    eastColumnEndR3D = New Point3DR(eastFaceColumnX_mm, Origin_mm.Y + currentXDis_mm, eastFaceColumnTop_mm)
                    eastColumn = New Line3DR(eastColumnStartR3D, eastColumnEndR3D)

                    If (I = (_acrossTheBuildingBays.Count - 1)) Then
                        lastBay = True
                    End If
                    .UpdateHippedRoofBaySupportsAcross(lastFrame, firstBay, lastBay, westFaceColumnReference, eastFaceColumnReference, westColumn, eastColumn, rafterReference, rafterSlopeTop_mm, rafterSlopeBottom_mm)

                    firstBay = False
                    currentXDis_mm += .BaySize_mm
                End With
            Next
        End If

    End Sub
End Class
