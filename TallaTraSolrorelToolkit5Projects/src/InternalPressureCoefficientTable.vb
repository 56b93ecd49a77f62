''' <summary>
''' Builds and refreshes one record per building face for a single frame. Each record holds the
''' worst-case dynamic pressure q, the frame's diagonal dimension a and the worst-case size effect
''' factor Ca. Calculate reads the site orientation and the frame's a from the project, then runs
''' the two worst-case searches for each face over the roof wind directions, which are indexed 0 to
''' 11 and spaced 30 degrees apart. If the orientation is unknown, every direction is searched;
''' otherwise only the 90-degree sector centred on the face normal is searched, and values at the
''' sector edges are linearly interpolated between neighbouring directions. Each face record keeps
''' its figures in a single value object that it creates itself.
''' </summary>
Public Class InternalPressureCoefficientFaces

    Inherits CollectionBase

    Private _parent As Object = Nothing
    ''' <summary>
    ''' XmlIgnore leaves the owner reference out of XML serialization, so only the faces themselves
    ''' are written.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property Parent() As Object
        Get
            Return _parent
        End Get
        Set(ByVal Value As Object)
            _parent = Value
        End Set
    End Property

    ''' <summary>
    ''' The parameterless constructor leaves Parent as Nothing, which lets XmlSerializer create the
    ''' collection before filling it.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal parent As Object)

        ' MyClass.New runs this class's own parameterless constructor before the owner is stored.
        MyClass.New()
        _parent = parent

    End Sub

    ''' <summary>
    ''' Gives typed read access to the underlying list; an index outside 0 to Count - 1 raises the
    ''' list's out-of-range exception.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As InternalPressureCoefficientFace
        Get
            Return DirectCast(List(index), InternalPressureCoefficientFace)
        End Get
    End Property

    ''' <summary>
    ''' Adds a face and ties it to this collection: the face's Parent becomes the collection and its
    ''' Face is set to the list index it was stored at, so the first face added gets index 0.
    ''' Returns that index.
    ''' </summary>
    Public Function Add(ByVal value As InternalPressureCoefficientFace) As Integer

        value.Parent = Me
        Dim index As Integer = List.Add(value)
        ' Face is assigned from the integer index, so it matches the face's position in the list
        ' at the time it was added.
        value.Face = index
        Return index

    End Function

    ''' <summary>
    ''' Fills the faces for frame number frameNumber, which is one-based, so frame 1 reads
    ''' InternalPressureCoefficientFrames(0). On the first call the collection is empty and new
    ''' faces are added in order from Face1 to Face4. Later calls overwrite the same faces in place,
    ''' so repeated calls do not grow the collection.
    ''' </summary>
    Public Sub Calculate(ByVal parentProject As Project, ByVal frameNumber As Integer)

        Dim orientationUnknown As Boolean = parentProject.Site.BuildingOrientationUnknown
        Dim orientationAngle_degrees As Double = parentProject.Site.OrientationAngle_degrees
        ' a is read once per call and shared by all faces and by every Ca search.
        Dim _calculatedDiagonalDimension_a_m As Single = parentProject.InternalPressureCoefficients.InternalPressureCoefficientFrames(frameNumber - 1).CalculatedDiagonalDimension_a
        ' This is decided once before the loop: a collection that holds any faces at all is
        ' treated as already complete.
        Dim addingFaces As Boolean = (Count = 0)
        Dim internalPressureCoefficientFace As InternalPressureCoefficientFace
        For face As Project.Faces = Project.Faces.Face1 To Project.Faces.Face4

            If addingFaces Then

                'Create a new internal pressure coefficient face.
                internalPressureCoefficientFace = New InternalPressureCoefficientFace
                Me.Add(internalPressureCoefficientFace)

            'Or, use an existing face.
            Else

                ' The face enum value is used directly as the list index, which finds the right
                ' record only if each enum value equals the index Add gave that face. A collection
                ' holding fewer faces than the loop visits raises an out-of-range error here.
                internalPressureCoefficientFace = Item(face)

            End If

            With internalPressureCoefficientFace

                ' q and Ca come from separate searches. The q search ranks directions by q times
                ' the stored Ca, while the Ca search ranks them by q times Ca evaluated at a, so
                ' the two results can come from different wind directions.
                .WorstCase_DynamicPressure_q = WorstCase_DynamicPressure_q(parentProject, orientationUnknown, orientationAngle_degrees, face)
                .CalculatedDiagonalDimension_a_m = _calculatedDiagonalDimension_a_m
                .WorstCase_SizeEffectFactor_Ca = WorstCase_SizeEffectFactor_Ca(parentProject, orientationUnknown, orientationAngle_degrees, face, _calculatedDiagonalDimension_a_m)

            End With

        Next

    End Sub

    ''' <summary>
    ''' Returns the q of the candidate whose load q × Ca is highest, using the direction's
    ''' SizeEffectFactor_Ca taken without an argument. If no candidate load exceeds zero the result
    ''' stays 0. Because the comparison is strict, the first candidate met wins a tie.
    ''' </summary>
    Private ReadOnly Property WorstCase_DynamicPressure_q(ByVal parentProject As Project, ByVal orientationUnknown As Boolean, ByVal orientationAngle_degrees As Double, ByVal face As Project.Faces) As Double
        Get

            Dim dynamicPressure_q As Double
            Dim windLoad As Double
            Dim maximumWindLoad As Double = 0
            Dim worstCase_q As Double = 0

            ' When the orientation is unknown, wind from any direction could strike the face, so
            ' every roof wind direction in the collection is a candidate.
            If orientationUnknown Then

                With parentProject.DynamicPressures
                    For Each dynamicPressureWindDirection As DynamicPressureWindDirection In .RoofDynamicPressureWindDirections
                        With dynamicPressureWindDirection
                            dynamicPressure_q = .DynamicPressure_q
                            windLoad = dynamicPressure_q * .SizeEffectFactor_Ca
                        End With
                        If windLoad > maximumWindLoad Then
                            maximumWindLoad = windLoad
                            worstCase_q = dynamicPressure_q
                        End If
                    Next
                End With

            Else

                ' When the orientation is known, the candidates are the stored directions within
                ' 45 degrees either side of the face normal, plus interpolated values at the two
                ' sector edges.
                Dim normalAngle_degrees As Double = AngleNormalToFace_degrees(orientationAngle_degrees, face)
                Dim lowerAngle_degrees As Double = normalAngle_degrees - 45
                Dim startAngle_degrees As Integer
                ' An edge that already lies on a multiple of 30 is itself a stored direction and
                ' is used as it is.
                If lowerAngle_degrees Mod 30 = 0 Then
                    startAngle_degrees = CInt(lowerAngle_degrees)
                Else
                    ' Rounds the lower edge up to the next multiple of 30. Example: orientation 10
                    ' on Face2 gives normal 10 and lower edge -35. AngleToPositive(-35) is 325 and
                    ' 325 Mod 30 is 25, so the start is -35 + 5 = -30, which AngleToIndex turns
                    ' into index 11.
                    startAngle_degrees = CInt(lowerAngle_degrees + (30 - AngleToPositive_degrees(lowerAngle_degrees) Mod 30))
                End If
                Dim startIndex As Integer = AngleToIndex(startAngle_degrees)
                Dim upperAngle_degrees As Double = normalAngle_degrees + 45
                ' Rounds the upper edge down to a multiple of 30, or keeps it if it already is
                ' one. Continuing the example, upper edge 55 gives AngleToPositive 415, and Mod 30
                ' of that is 25, so the end is 55 + 5 - 30 = 30 with endIndex 1. With orientation
                ' 15 instead, the upper edge 60 stays 60.
                Dim endAngle_degrees As Integer = CInt(upperAngle_degrees + (30 - AngleToPositive_degrees(upperAngle_degrees) Mod 30) - 30)
                Dim endIndex As Integer = AngleToIndex(endAngle_degrees)
                Dim sizeEffectFactor_Ca As Double
                Dim lowerIndex As Integer
                Dim higherIndex As Integer
                Dim lowerIndexAngle_degrees As Integer
                Dim higherIndexAngle_degrees As Integer

                With parentProject.DynamicPressures

                    ' Start and end may be negative, and each angle goes through AngleToIndex, so
                    ' the example loop visits -30, 0 and 30, which are indexes 11, 0 and 1.
                    For angle_degrees As Integer = startAngle_degrees To endAngle_degrees Step 30
                        With .RoofDynamicPressureWindDirections(AngleToIndex(angle_degrees))
                            dynamicPressure_q = .DynamicPressure_q
                            windLoad = dynamicPressure_q * .SizeEffectFactor_Ca
                        End With
                        If windLoad > maximumWindLoad Then
                            maximumWindLoad = windLoad
                            worstCase_q = dynamicPressure_q
                        End If
                    Next

                    ' When the lower edge falls between two stored directions, q and Ca at the
                    ' edge are interpolated from the direction before startIndex (wrapping from 0
                    ' to 11) and from startIndex itself.
                    If lowerAngle_degrees Mod 30 <> 0 Then
                        lowerIndex = (12 + (startIndex - 1)) Mod 12
                        higherIndex = startIndex
                        lowerIndexAngle_degrees = CInt(IndexToAngle_degrees(lowerIndex))
                        higherIndexAngle_degrees = CInt(IndexToAngle_degrees(higherIndex))
                        ' In the example lowerIndex is 10 and higherIndex is 11, at 300 and 330
                        ' degrees. ValueForIntermediateAngle moves the target -35 to 325 and
                        ' interpolates there.
                        dynamicPressure_q = ValueForIntermediateAngle(lowerIndexAngle_degrees, higherIndexAngle_degrees, .RoofDynamicPressureWindDirections(lowerIndex).DynamicPressure_q, .RoofDynamicPressureWindDirections(higherIndex).DynamicPressure_q, lowerAngle_degrees)
                        sizeEffectFactor_Ca = ValueForIntermediateAngle(lowerIndexAngle_degrees, higherIndexAngle_degrees, .RoofDynamicPressureWindDirections(lowerIndex).SizeEffectFactor_Ca, .RoofDynamicPressureWindDirections(higherIndex).SizeEffectFactor_Ca, lowerAngle_degrees)
                        windLoad = dynamicPressure_q * sizeEffectFactor_Ca
                        If windLoad > maximumWindLoad Then
                            maximumWindLoad = windLoad
                            worstCase_q = dynamicPressure_q
                        End If
                    End If

                    ' This tests the lower edge again. The upper edge is the lower edge plus 90,
                    ' so one is a multiple of 30 exactly when the other is.
                    If lowerAngle_degrees Mod 30 <> 0 Then
                        lowerIndex = endIndex
                        ' The upper edge lies between endIndex and the next direction, wrapping
                        ' from 11 to 0. In the example these are indexes 1 and 2, at 30 and 60
                        ' degrees, interpolated at 55.
                        higherIndex = (12 + (endIndex + 1)) Mod 12
                        lowerIndexAngle_degrees = CInt(IndexToAngle_degrees(lowerIndex))
                        higherIndexAngle_degrees = CInt(IndexToAngle_degrees(higherIndex))
                        dynamicPressure_q = ValueForIntermediateAngle(lowerIndexAngle_degrees, higherIndexAngle_degrees, .RoofDynamicPressureWindDirections(lowerIndex).DynamicPressure_q, .RoofDynamicPressureWindDirections(higherIndex).DynamicPressure_q, upperAngle_degrees)
                        sizeEffectFactor_Ca = ValueForIntermediateAngle(lowerIndexAngle_degrees, higherIndexAngle_degrees, .RoofDynamicPressureWindDirections(lowerIndex).SizeEffectFactor_Ca, .RoofDynamicPressureWindDirections(higherIndex).SizeEffectFactor_Ca, upperAngle_degrees)
                        windLoad = dynamicPressure_q * sizeEffectFactor_Ca
                        If windLoad > maximumWindLoad Then
                            maximumWindLoad = windLoad
                            worstCase_q = dynamicPressure_q
                        End If
                    End If

                End With

            End If

            Return worstCase_q

        End Get
    End Property

    ''' <summary>
    ''' Mirrors WorstCase_DynamicPressure_q over the same candidates but returns the winning Ca
    ''' instead of q. Every Ca, including the interpolated edge values, is evaluated at the frame's
    ''' diagonal dimension a. The result is 0 if no load is positive.
    ''' </summary>
    Private ReadOnly Property WorstCase_SizeEffectFactor_Ca(ByVal parentProject As Project, ByVal orientationUnknown As Boolean, ByVal orientationAngle_degrees As Double, ByVal face As Project.Faces, ByVal calculatedDiagonalDimension_a_m As Single) As Double
        Get

            Dim dynamicPressure_q As Double
            Dim windLoad As Double
            Dim maximumWindLoad As Double = 0
            Dim worstCase_Ca As Double = 0
            Dim sizeEffectFactor_Ca As Double

            If orientationUnknown Then

                With parentProject.DynamicPressures
                    For Each dynamicPressureWindDirection As DynamicPressureWindDirection In .RoofDynamicPressureWindDirections
                        ' Ca is taken through the direction's SizeEffectFactor_Ca(a) at this
                        ' frame's diagonal dimension a, not from its stored
                        ' SizeEffectFactor_Ca.
                        sizeEffectFactor_Ca = dynamicPressureWindDirection.SizeEffectFactor_Ca(calculatedDiagonalDimension_a_m)
                        windLoad = dynamicPressureWindDirection.DynamicPressure_q * sizeEffectFactor_Ca
                        If windLoad > maximumWindLoad Then
                            maximumWindLoad = windLoad
                            worstCase_Ca = sizeEffectFactor_Ca
                        End If
                    Next
                End With

            Else

                Dim normalAngle_degrees As Double = AngleNormalToFace_degrees(orientationAngle_degrees, face)
                Dim lowerAngle_degrees As Double = normalAngle_degrees - 45
                Dim startAngle_degrees As Integer
                If lowerAngle_degrees Mod 30 = 0 Then
                    startAngle_degrees = CInt(lowerAngle_degrees)
                Else
                    startAngle_degrees = CInt(lowerAngle_degrees + (30 - AngleToPositive_degrees(lowerAngle_degrees) Mod 30))
                End If
                Dim startIndex As Integer = AngleToIndex(startAngle_degrees)
                Dim upperAngle_degrees As Double = normalAngle_degrees + 45
                Dim endAngle_degrees As Integer = CInt(upperAngle_degrees + (30 - AngleToPositive_degrees(upperAngle_degrees) Mod 30) - 30)
                Dim endIndex As Integer = AngleToIndex(endAngle_degrees)
                Dim lowerIndex As Integer
                Dim higherIndex As Integer
                Dim lowerIndexAngle_degrees As Integer
                Dim higherIndexAngle_degrees As Integer

                With parentProject.DynamicPressures

                    For angle_degrees As Integer = startAngle_degrees To endAngle_degrees Step 30
                        Dim windDirection As DynamicPressureWindDirection = .RoofDynamicPressureWindDirections(AngleToIndex(angle_degrees))
                        sizeEffectFactor_Ca = windDirection.SizeEffectFactor_Ca(calculatedDiagonalDimension_a_m)
                        windLoad = windDirection.DynamicPressure_q * sizeEffectFactor_Ca
                        If windLoad > maximumWindLoad Then
                            maximumWindLoad = windLoad
                            worstCase_Ca = sizeEffectFactor_Ca
                        End If
                    Next

                    If lowerAngle_degrees Mod 30 <> 0 Then
                        lowerIndex = (12 + (startIndex - 1)) Mod 12
                        higherIndex = startIndex
                        lowerIndexAngle_degrees = CInt(IndexToAngle_degrees(lowerIndex))
                        higherIndexAngle_degrees = CInt(IndexToAngle_degrees(higherIndex))
                        dynamicPressure_q = ValueForIntermediateAngle(lowerIndexAngle_degrees, higherIndexAngle_degrees, .RoofDynamicPressureWindDirections(lowerIndex).DynamicPressure_q, .RoofDynamicPressureWindDirections(higherIndex).DynamicPressure_q, lowerAngle_degrees)
                        ' Edge values interpolate the two neighbours' Ca after each has been
                        ' evaluated at a, so the edge Ca lies on a straight line between those two
                        ' numbers in angle.
                        sizeEffectFactor_Ca = ValueForIntermediateAngle(lowerIndexAngle_degrees, higherIndexAngle_degrees, .RoofDynamicPressureWindDirections(lowerIndex).SizeEffectFactor_Ca(calculatedDiagonalDimension_a_m), .RoofDynamicPressureWindDirections(higherIndex).SizeEffectFactor_Ca(calculatedDiagonalDimension_a_m), lowerAngle_degrees)
                        windLoad = dynamicPressure_q * sizeEffectFactor_Ca
                        If windLoad > maximumWindLoad Then
                            maximumWindLoad = windLoad
                            worstCase_Ca = sizeEffectFactor_Ca
                        End If
                    End If

                    If lowerAngle_degrees Mod 30 <> 0 Then
                        lowerIndex = endIndex
                        higherIndex = (12 + (endIndex + 1)) Mod 12
                        lowerIndexAngle_degrees = CInt(IndexToAngle_degrees(lowerIndex))
                        higherIndexAngle_degrees = CInt(IndexToAngle_degrees(higherIndex))
                        dynamicPressure_q = ValueForIntermediateAngle(lowerIndexAngle_degrees, higherIndexAngle_degrees, .RoofDynamicPressureWindDirections(lowerIndex).DynamicPressure_q, .RoofDynamicPressureWindDirections(higherIndex).DynamicPressure_q, upperAngle_degrees)
                        sizeEffectFactor_Ca = ValueForIntermediateAngle(lowerIndexAngle_degrees, higherIndexAngle_degrees, .RoofDynamicPressureWindDirections(lowerIndex).SizeEffectFactor_Ca(calculatedDiagonalDimension_a_m), .RoofDynamicPressureWindDirections(higherIndex).SizeEffectFactor_Ca(calculatedDiagonalDimension_a_m), upperAngle_degrees)
                        windLoad = dynamicPressure_q * sizeEffectFactor_Ca
                        If windLoad > maximumWindLoad Then
                            maximumWindLoad = windLoad
                            worstCase_Ca = sizeEffectFactor_Ca
                        End If
                    End If

                End With

            End If

            Return worstCase_Ca

        End Get
    End Property

    ''' <summary>
    ''' Interpolates linearly in angle between two direction values, wrapping at 360. Example: lower
    ''' 330, higher 0 and target -5 become 330, 360 and 355, so the result lies five-sixths of the
    ''' way from the lower value to the higher one. The two angles must differ, or the division
    ''' yields a non-finite Double.
    ''' </summary>
    Public Function ValueForIntermediateAngle(ByVal angleLowerThanTarget_degrees As Double, ByVal angleHigherThanTarget_degrees As Double, ByVal valueLowerThanTarget As Double, ByVal valueHigherThanTarget As Double, ByVal targetAngle_degrees As Double) As Double

        ' Makes the higher angle exceed the lower one when the pair straddles 0 degrees.
        If angleHigherThanTarget_degrees < angleLowerThanTarget_degrees Then
            angleHigherThanTarget_degrees += 360
        End If
        ' These two steps bring the target into the same turn as the pair, moving it a full turn
        ' down or up as needed.
        If targetAngle_degrees > angleHigherThanTarget_degrees Then
            targetAngle_degrees -= 360
        End If
        If targetAngle_degrees < angleLowerThanTarget_degrees Then
            targetAngle_degrees += 360
        End If
        Return (valueLowerThanTarget - valueHigherThanTarget) / (angleLowerThanTarget_degrees - angleHigherThanTarget_degrees) * (targetAngle_degrees - angleLowerThanTarget_degrees) + valueLowerThanTarget

    End Function

    ''' <summary>
    ''' Rounds an angle to the nearest 30-degree direction index from 0 to 11. Adding 15 before
    ''' flooring rounds halfway cases upward, so 45 maps to index 2 and -30 maps to 11.
    ''' </summary>
    Private Function AngleToIndex(ByVal angle_degrees As Double) As Integer

        Return CInt(Int((AngleToPositive_degrees(angle_degrees) + 15) / 30)) Mod 12

    End Function

    ''' <summary>
    ''' Inverse of AngleToIndex for indexes 0 to 11; for example, index 11 gives 330.
    ''' </summary>
    Public Function IndexToAngle_degrees(ByVal index As Integer) As Double

        Return (index * 30) Mod 360

    End Function

    ''' <summary>
    ''' Adds 360 to the remainder so negative angles become positive. The result is greater than 0
    ''' and below 720, not reduced below 360. Callers use it only through Mod 30 or an index taken
    ''' Mod 12, where the extra turn has no effect.
    ''' </summary>
    Private Function AngleToPositive_degrees(ByVal angle_degrees As Double) As Double

        Return 360 + angle_degrees Mod 360

    End Function

    ''' <summary>
    ''' Adds a fixed offset per face to the orientation: 270 for Face1, 0 for Face2, 90 for Face3
    ''' and 180 for Face4. Mod 360 keeps the sign of the orientation, so a negative orientation can
    ''' give a negative normal, which the later helpers accept. A face value outside the four cases
    ''' leaves the normal at 0.
    ''' </summary>
    Private Function AngleNormalToFace_degrees(ByVal orientationAngle_degrees As Double, ByVal face As Project.Faces) As Double

        Dim normalAngle_degrees As Double
        Select Case face
            Case Project.Faces.Face1
                normalAngle_degrees = orientationAngle_degrees + 270
            Case Project.Faces.Face2
                normalAngle_degrees = orientationAngle_degrees + 0
            Case Project.Faces.Face3
                normalAngle_degrees = orientationAngle_degrees + 90
            Case Project.Faces.Face4
                normalAngle_degrees = orientationAngle_degrees + 180
        End Select
        Return normalAngle_degrees Mod 360

    End Function

End Class

''' <summary>
''' Holds one face's results for one frame. Everything except Parent and Face lives in element 0 of
''' an InternalPressureCoefficientValues collection that the constructor creates, and the public
''' properties read and write through to that element.
''' </summary>
Public Class InternalPressureCoefficientFace

    Private _parent As Object = Nothing
    <Xml.Serialization.XmlIgnore()> _
    Public Property Parent() As Object
        Get
            Return _parent
        End Get
        Set(ByVal Value As Object)
            _parent = Value
        End Set
    End Property

    ''' <summary>
    ''' InternalPressureCoefficientFaces.Add sets Face to the face's list index.
    ''' </summary>
    Private _face As Project.Faces
    Public Property Face() As Project.Faces
        Get
            Return _face
        End Get
        Set(ByVal Value As Project.Faces)
            _face = Value
        End Set
    End Property

    Private _internalPressureCoefficientValues As InternalPressureCoefficientValues
    ''' <summary>
    ''' XmlIgnore drops the value collection from serialization; its state is written through the
    ''' forwarding properties below instead.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property InternalPressureCoefficientValues() As InternalPressureCoefficientValues
        Get
            Return _internalPressureCoefficientValues
        End Get
        Set(ByVal Value As InternalPressureCoefficientValues)
            _internalPressureCoefficientValues = Value
        End Set
    End Property

    ''' <summary>
    ''' Like every forwarding property here, this relies on the constructor having placed one value
    ''' at index 0. Replacing InternalPressureCoefficientValues with an empty collection would make
    ''' these properties fail.
    ''' </summary>
    Public Property WorstCase_DynamicPressure_q() As Double
        Get
            Return _internalPressureCoefficientValues(0).WorstCase_DynamicPressure_q
        End Get
        Set(ByVal Value As Double)
            _internalPressureCoefficientValues(0).WorstCase_DynamicPressure_q = Value
        End Set
    End Property

    Public Property CalculatedDiagonalDimension_a_m() As Single
        Get
            Return _internalPressureCoefficientValues(0).CalculatedDiagonalDimension_a_m
        End Get
        Set(ByVal Value As Single)
            _internalPressureCoefficientValues(0).CalculatedDiagonalDimension_a_m = Value
        End Set
    End Property

    Public Property WorstCase_SizeEffectFactor_Ca() As Double
        Get
            Return _internalPressureCoefficientValues(0).WorstCase_SizeEffectFactor_Ca
        End Get
        Set(ByVal Value As Double)
            _internalPressureCoefficientValues(0).WorstCase_SizeEffectFactor_Ca = Value
        End Set
    End Property

    Public Property InternalCoefficientFactor_Cpi_Pressure() As Double
        Get
            Return _internalPressureCoefficientValues(0).InternalCoefficientFactor_Cpi_Pressure
        End Get
        Set(ByVal Value As Double)
            _internalPressureCoefficientValues(0).InternalCoefficientFactor_Cpi_Pressure = Value
        End Set
    End Property

    Public Property InternalCoefficientFactor_Cpi_Suction() As Double
        Get
            Return _internalPressureCoefficientValues(0).InternalCoefficientFactor_Cpi_Suction
        End Get
        Set(ByVal Value As Double)
            _internalPressureCoefficientValues(0).InternalCoefficientFactor_Cpi_Suction = Value
        End Set
    End Property

    ''' <summary>
    ''' This property is read-only, so XmlSerializer skips it and it is not restored when a saved
    ''' face is loaded.
    ''' </summary>
    Public ReadOnly Property InternalAppliedLoad_Pressure() As Double
        Get
            Return _internalPressureCoefficientValues(0).InternalAppliedLoad_Pressure
        End Get
    End Property

    Public ReadOnly Property InternalAppliedLoad_Suction() As Double
        Get
            Return _internalPressureCoefficientValues(0).InternalAppliedLoad_Suction
        End Get
    End Property

    Public ReadOnly Property InternalAppliedLoads() As String
        Get
            Return _internalPressureCoefficientValues(0).InternalAppliedLoads
        End Get
    End Property

    ''' <summary>
    ''' Creates the value store owned by this face, then creates the single value with the store as
    ''' its owner and adds it.
    ''' </summary>
    Public Sub New()

        _internalPressureCoefficientValues = New InternalPressureCoefficientValues(Me)
        Dim internalPressureCoefficientValue As New InternalPressureCoefficientValue(_internalPressureCoefficientValues)
        _internalPressureCoefficientValues.Add(internalPressureCoefficientValue)

    End Sub

    Public Sub New(ByVal parent As Object)

        ' MyClass.New builds the one-value store first, so the forwarding properties work before
        ' the owner is set.
        MyClass.New()
        _parent = parent

    End Sub

End Class
