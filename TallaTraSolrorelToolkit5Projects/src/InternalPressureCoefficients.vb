''' <summary>
''' Holds one coefficient frame per building frame. Parent must be the owning Project for Calculate
''' and for the frames' volume setter to work.
''' </summary>
Public Class InternalPressureCoefficients

#Region " Private variables "
    Private _parent As Object = Nothing
    Private _internalPressureCoefficientFrames As InternalPressureCoefficientFrames
#End Region

#Region " Public properties "
    <Xml.Serialization.XmlIgnore()> _
    Public Property Parent()
        Get
            Return _parent
        End Get
        Set(value)
            _parent = value
        End Set
    End Property

    Public Property InternalPressureCoefficientFrames() As InternalPressureCoefficientFrames
        Get
            Return _internalPressureCoefficientFrames
        End Get
        Set(value As InternalPressureCoefficientFrames)
            _internalPressureCoefficientFrames = value
        End Set
    End Property
#End Region

    Public Sub New()
        ' The frames get this object as their parent. A frame climbs this chain to reach the
        ' Project when its volume is set.
        _internalPressureCoefficientFrames = New InternalPressureCoefficientFrames(Me)
    End Sub
    Public Sub New(ByVal parent As Object)
        Me.New()
        Me._parent = parent
    End Sub

    Public Sub Calculate()
        Dim thisProject As Project

        thisProject = CType(_parent, Project)
        _internalPressureCoefficientFrames.Calculate(thisProject)

    End Sub


End Class

''' <summary>
''' Frames here are kept position for position with the building dimensions frames.
''' </summary>
Public Class InternalPressureCoefficientFrames
    Inherits CollectionBase

    Private _parent As Object = Nothing
    <Xml.Serialization.XmlIgnore()> _
    Public Property Parent()
        Get
            Return _parent
        End Get
        Set(value)
            _parent = value
        End Set
    End Property

    Public Sub New()
    End Sub
    Public Sub New(ByVal parent As Object)
        Me.New()
        Me._parent = parent
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As InternalPressureCoefficientFrame
        Get
            Item = CType(MyBase.List(index), InternalPressureCoefficientFrame)
        End Get
    End Property
    Public Function Add(ByVal value As InternalPressureCoefficientFrame) As Integer

        ' Do some housekeeping

        value.Parent = Me
        Dim returnValue As Integer = MyBase.List.Add(value)

        ' FrameNumber is one-based: the frame stored at index 0 gets FrameNumber 1. The frame's
        ' Calculate reads building frame FrameNumber - 1, so the two lists must keep the same
        ' order.
        value.FrameNumber = returnValue + 1

        ' Return the handle to the customer.

        Return returnValue

    End Function

    Public Sub Calculate(ByVal parentProject As Project)

        ' Updates the framework in response to a calculation cycle.
        ' 1.  First, add or remove elevations to match those of the parent building.
        ' 2.  Then these can be sent to the child calculator.

        Dim testFrame As BuildingDimensionsFrame
        Dim thisFrame As InternalPressureCoefficientFrame
        Dim refFrame As BuildingDimensionsFrame

        ' Only the counts are compared. When the counts differ, every frame is discarded and
        ' rebuilt, which drops all coefficient choices; the new frames come back with the
        ' general-case defaults. When the counts match, existing frames keep their settings.
        If Not Me.Count = parentProject.BuildingDimensions.BuildingDimensionsFrames.Count Then

            ' The number of frames don't match.  Start again!

            ' First, clear down the collection.

            Me.Clear()

            ' Now add back the number we need.

            For Each testFrame In parentProject.BuildingDimensions.BuildingDimensionsFrames
                thisFrame = New InternalPressureCoefficientFrame(Me)
                ' Add must come before Calculate. Calculate indexes the building frames with
                ' FrameNumber, and that number is 0 until Add sets it.
                Me.Add(thisFrame)
                thisFrame.Calculate(parentProject)
            Next
        Else
            ' The numbers match - good.  Just trigger the child calculator.
            For Each refFrame In parentProject.BuildingDimensions.BuildingDimensionsFrames
                ' Frames are paired by refFrame.Index, which has to be a valid zero-based position
                ' in this collection because Item reads the list directly.
                Me.Item(refFrame.Index).Calculate(parentProject)
            Next
        End If

    End Sub

End Class

''' <summary>
''' One building frame's internal volume, diagonal dimension and coefficient cases, with one face
''' entry per face.
''' </summary>
Public Class InternalPressureCoefficientFrame

#Region " Private variables "

    Private _parent As Object = Nothing
    Private _frameNumber As Integer = 0
    Private _internalVolume_m3 As Double = 0.0
    Private _enclosedBuilding_WindNormalToPermeableFace As Boolean = False
    Private _enclosedBuilding_WindNormalToImpermeableFace As Boolean = False
    Private _enclosedBuilding_FourWallsEquallyPermeable As Boolean = False
    Private _enclosedBuilding_GeneralCase As Boolean = False
    Private _enclosedBuilding_NoPositiveInternalPressure As Boolean = False
    Private _internalPressureCoefficientFaces As InternalPressureCoefficientFaces

#End Region

#Region " Public properties "
    <Xml.Serialization.XmlIgnore()> _
    Public Property Parent()
        Get
            Return _parent
        End Get
        Set(value)
            _parent = value
        End Set
    End Property

    Public Property FrameNumber() As Integer
        Get
            Return _frameNumber

        End Get
        Set(value As Integer)
            _frameNumber = value
        End Set
    End Property
    Public Property InternalVolume_m3() As Double
        Get
            Return _internalVolume_m3
        End Get
        Set(value As Double)
            _internalVolume_m3 = value

            ' This setting has been amended, and we need to re-calculate the faces.
            If Not _parent Is Nothing Then
                Dim parentProject As Project
                ' Walks frames collection → InternalPressureCoefficients → Project. Every parent
                ' in that chain must be set with those types.
                parentProject = CType(CType(_parent, InternalPressureCoefficientFrames).Parent, InternalPressureCoefficients).Parent
                _internalPressureCoefficientFaces.Calculate(parentProject, _frameNumber)
            End If

        End Set
    End Property

    ''' <summary>
    ''' a = 10 × cube root of the volume. For example, 1000 m³ gives about 100. Negative volumes
    ''' give 0.
    ''' </summary>
    Public ReadOnly Property CalculatedDiagonalDimension_a() As Single
        Get
            Dim _result As Single = 0.0
            ' Math.Pow returns NaN for a negative base with a fractional exponent, so negative
            ' volumes are caught here first.
            If _internalVolume_m3 < 0 Then
                _result = 0.0
            Else
                _result = 10 * CubeRoot(_internalVolume_m3)
            End If
            Return _result
        End Get

    End Property

    ''' <summary>
    ''' Reads True only if the stored flag is set and every face has Cpi pressure 0.200 and suction
    ''' 0.000 at three decimals. With no faces, the stored flag is returned as is. If the faces
    ''' later match again, a flag that was left set reads True again.
    ''' </summary>
    Public Property EnclosedBuilding_WindNormalToPermeableFace() As Boolean
        Get
            ' Now we look at our child Faces to determine if the checkbox should be checked or not.  Checked or not
            ' depends on whether the child tabs have:
            ' Cpi +ve = 0.2
            ' CPi -ve = 0.0
            ' If they don't all have this, we return FALSE.

            ' Figure out whether the checkbox state has changed.

            Dim returnSetting As Boolean = _enclosedBuilding_WindNormalToPermeableFace

            For Each tempFace As InternalPressureCoefficientFace In _internalPressureCoefficientFaces
                With tempFace
                    If Not .InternalCoefficientFactor_Cpi_Pressure.ToString("0.000", System.Globalization.CultureInfo.InvariantCulture) = "0.200" Or _
                        Not .InternalCoefficientFactor_Cpi_Suction.ToString("0.000", System.Globalization.CultureInfo.InvariantCulture) = "0.000" Then
                        returnSetting = False
                        Exit For
                    End If
                End With
            Next
            Return returnSetting
        End Get
        Set(value As Boolean)
            ' A local check against the current return value - so we don't run through this
            ' routine gratuitously.
            If value <> EnclosedBuilding_WindNormalToPermeableFace Then
                ' we are go!
                _enclosedBuilding_WindNormalToPermeableFace = value
                ' Setting False only clears the stored flag and leaves the faces untouched. The
                ' other flags are not cleared here because this pair differs from theirs, so their
                ' getters already read False.
                If value Then
                    For Each tempFace As InternalPressureCoefficientFace In _internalPressureCoefficientFaces

                        With tempFace

                            .InternalCoefficientFactor_Cpi_Pressure = 0.2
                            .InternalCoefficientFactor_Cpi_Suction = 0.0

                        End With

                    Next
                End If
            End If
        End Set
    End Property

    Public Property EnclosedBuilding_WindNormalToImpermeableFace() As Boolean
        Get
            ' Now we look at our child Faces to determine if the checkbox should be checked or not.  Checked or not
            ' depends on whether the child tabs have:
            ' Cpi +ve = 0.0
            ' CPi -ve = 0.3
            ' If they don't all have this, we return FALSE.

            ' Figure out whether the checkbox state has changed.

            Dim returnSetting As Boolean = _enclosedBuilding_WindNormalToImpermeableFace

            For Each tempFace As InternalPressureCoefficientFace In _internalPressureCoefficientFaces
                With tempFace
                    If Not .InternalCoefficientFactor_Cpi_Pressure.ToString("0.000", System.Globalization.CultureInfo.InvariantCulture) = "0.000" Or _
                        Not .InternalCoefficientFactor_Cpi_Suction.ToString("0.000", System.Globalization.CultureInfo.InvariantCulture) = "0.300" Then
                        returnSetting = False
                        Exit For
                    End If
                End With
            Next
            Return returnSetting
        End Get
        Set(value As Boolean)
            ' A local check against the current return value - so we don't run through this
            ' routine gratuitously.
            If value <> EnclosedBuilding_WindNormalToImpermeableFace Then
                ' we are go!
                _enclosedBuilding_WindNormalToImpermeableFace = value
                ' The three cases that share Cpi 0.0 / 0.3 clear each other's stored flags.
                ' Otherwise all three getters would read True at the same time.
                If value Then
                    _enclosedBuilding_FourWallsEquallyPermeable = False
                    _enclosedBuilding_NoPositiveInternalPressure = False
                    For Each tempFace As InternalPressureCoefficientFace In _internalPressureCoefficientFaces

                        With tempFace

                            .InternalCoefficientFactor_Cpi_Pressure = 0
                            .InternalCoefficientFactor_Cpi_Suction = 0.3

                        End With

                    Next
                End If
            End If
        End Set
    End Property

    Public Property EnclosedBuilding_FourWallsEquallyPermeable() As Boolean
        Get
            ' Now we look at our child Faces to determine if the checkbox should be checked or not.  Checked or not
            ' depends on whether the child tabs have:
            ' Cpi +ve = 0.0
            ' CPi -ve = 0.3
            ' If they don't all have this, we return FALSE.

            ' Figure out whether the checkbox state has changed.

            Dim returnSetting As Boolean = _enclosedBuilding_FourWallsEquallyPermeable

            ' The check is the same 0.000 / 0.300 pair that the impermeable-face and
            ' no-positive-pressure getters use.
            For Each tempFace As InternalPressureCoefficientFace In _internalPressureCoefficientFaces
                With tempFace
                    If Not .InternalCoefficientFactor_Cpi_Pressure.ToString("0.000", System.Globalization.CultureInfo.InvariantCulture) = "0.000" Or _
                        Not .InternalCoefficientFactor_Cpi_Suction.ToString("0.000", System.Globalization.CultureInfo.InvariantCulture) = "0.300" Then
                        returnSetting = False
                        Exit For
                    End If
                End With
            Next
            Return returnSetting
        End Get
        Set(value As Boolean)
            ' A local check against the current return value - so we don't run through this
            ' routine gratuitously.
            If value <> EnclosedBuilding_FourWallsEquallyPermeable Then
                ' we are go!
                _enclosedBuilding_FourWallsEquallyPermeable = value
                If value Then
                    _enclosedBuilding_WindNormalToImpermeableFace = False
                    _enclosedBuilding_NoPositiveInternalPressure = False
                    For Each tempFace As InternalPressureCoefficientFace In _internalPressureCoefficientFaces

                        With tempFace

                            .InternalCoefficientFactor_Cpi_Pressure = 0
                            .InternalCoefficientFactor_Cpi_Suction = 0.3

                        End With

                    Next
                End If
            End If

        End Set


    End Property

    Public Property EnclosedBuilding_GeneralCase() As Boolean
        Get
            ' Now we look at our child Faces to determine if the checkbox should be checked or not.  Checked or not
            ' depends on whether the child tabs have:
            ' Cpi +ve = 0.2
            ' CPi -ve = 0.3
            ' If they don't all have this, we return FALSE.

            ' Figure out whether the checkbox state has changed.

            Dim returnSetting As Boolean = _enclosedBuilding_GeneralCase

            For Each tempFace As InternalPressureCoefficientFace In _internalPressureCoefficientFaces
                With tempFace
                    If Not .InternalCoefficientFactor_Cpi_Pressure.ToString("0.000", System.Globalization.CultureInfo.InvariantCulture) = "0.200" Or _
                        Not .InternalCoefficientFactor_Cpi_Suction.ToString("0.000", System.Globalization.CultureInfo.InvariantCulture) = "0.300" Then
                        returnSetting = False
                        Exit For
                    End If
                End With
            Next
            Return returnSetting
        End Get
        Set(value As Boolean)
            ' A local check against the current return value - so we don't run through this
            ' routine gratuitously.
            If value <> EnclosedBuilding_GeneralCase Then
                ' we are go!
                _enclosedBuilding_GeneralCase = value
                ' This pair (0.2 / 0.3) matches no other case, so no other stored flags are
                ' cleared here.
                If value Then
                    For Each tempFace As InternalPressureCoefficientFace In _internalPressureCoefficientFaces

                        With tempFace

                            .InternalCoefficientFactor_Cpi_Pressure = 0.2
                            .InternalCoefficientFactor_Cpi_Suction = 0.3

                        End With

                    Next
                End If
            End If

        End Set

    End Property

    Public Property EnclosedBuilding_NoPositiveInternalPressure() As Boolean
        Get
            ' Now we look at our child Faces to determine if the checkbox should be checked or not.  Checked or not
            ' depends on whether the child tabs have:
            ' Cpi +ve = 0.0
            ' CPi -ve = 0.3
            ' If they don't all have this, we return FALSE.

            ' Figure out whether the checkbox state has changed.

            Dim returnSetting As Boolean = _enclosedBuilding_NoPositiveInternalPressure

            For Each tempFace As InternalPressureCoefficientFace In _internalPressureCoefficientFaces
                With tempFace
                    If Not .InternalCoefficientFactor_Cpi_Pressure.ToString("0.000", System.Globalization.CultureInfo.InvariantCulture) = "0.000" Or _
                        Not .InternalCoefficientFactor_Cpi_Suction.ToString("0.000", System.Globalization.CultureInfo.InvariantCulture) = "0.300" Then
                        returnSetting = False
                        Exit For
                    End If
                End With
            Next
            Return returnSetting
        End Get
        Set(value As Boolean)
            ' A local check against the current return value - so we don't run through this
            ' routine gratuitously.
            If value <> EnclosedBuilding_NoPositiveInternalPressure Then
                ' we are go!
                _enclosedBuilding_NoPositiveInternalPressure = value
                ' Clears the two other flags that share this coefficient pair.
                If value Then
                    _enclosedBuilding_WindNormalToImpermeableFace = False
                    _enclosedBuilding_FourWallsEquallyPermeable = False
                    For Each tempFace As InternalPressureCoefficientFace In _internalPressureCoefficientFaces

                        With tempFace

                            .InternalCoefficientFactor_Cpi_Pressure = 0.0
                            .InternalCoefficientFactor_Cpi_Suction = 0.3

                        End With

                    Next
                End If
            End If

        End Set

    End Property

    Public Property InternalPressureCoefficientFaces() As InternalPressureCoefficientFaces
        Get
            Return _internalPressureCoefficientFaces
        End Get
        Set(value As InternalPressureCoefficientFaces)
            _internalPressureCoefficientFaces = value

        End Set
    End Property

#End Region

    Public Sub New()
        _internalPressureCoefficientFaces = New InternalPressureCoefficientFaces(Me)
    End Sub
    Public Sub New(ByVal parent As Object)
        Me.New()
        Me._parent = parent
    End Sub


#Region " Private methods "

    ''' <summary>
    ''' Uses floating-point division: 1 / 3 is about 0.3333, so the result is approximate.
    ''' </summary>
    Private Function CubeRoot(ByVal value As Double) As Double
        Return Math.Pow(value, (1 / 3))

    End Function
#End Region

    ''' <summary>
    ''' FrameNumber must be set, from 1 up to the building frame count, before this runs. The volume
    ''' is written to the field directly and does not go through the property setter, so the faces
    ''' are recalculated once, below, rather than twice.
    ''' </summary>
    Public Sub Calculate(ByVal parentProject As Project)

        Dim thisBuildingDimensionsFrame As BuildingDimensionsFrame
        Dim numFrames As Integer
        Dim calculatedValue As Double
        Dim isThisANewFrame As Boolean

        ' Get the bulding dimensions frames, and match up their number with ours.
        thisBuildingDimensionsFrame = parentProject.BuildingDimensions.BuildingDimensionsFrames(_frameNumber - 1)
        ' NumberOfFrames comes from the building dimensions and is used for the volume share, not
        ' the count of this collection.
        numFrames = parentProject.BuildingDimensions.NumberOfFrames
        calculatedValue = 0.0
        With thisBuildingDimensionsFrame

            Select Case .TypeOfStructure

                Case BuildingDimensions.StructureTypes.EnclosedBuilding
                    ' An enclosed building shares its volume evenly across the frames: 6000 m³
                    ' over 4 frames is 1500 m³ each. An open building keeps the whole volume, and
                    ' any other structure type leaves 0.
                    calculatedValue = .InternalVolumeOfBuilding_m3 / numFrames
                Case BuildingDimensions.StructureTypes.OpenBuilding
                    calculatedValue = .InternalVolumeOfBuilding_m3

            End Select
        End With

        ' Send the value in.
        _internalVolume_m3 = calculatedValue

        ' Is this a new frame?

        isThisANewFrame = (_internalPressureCoefficientFaces.Count = 0)

        ' Calculate the faces of this frame.

        _internalPressureCoefficientFaces.Calculate(parentProject, _frameNumber)

        ' Set the default frame to 'enclosed building', to set the tab values.

        If isThisANewFrame Then
            ' Whether the frame is new was decided from the face count taken before the faces were
            ' calculated. Only new frames get the general-case coefficients written to every face,
            ' so existing frames keep their choices.
            EnclosedBuilding_GeneralCase = True
        End If

    End Sub

End Class
