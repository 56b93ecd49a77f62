''' <summary>
''' Holds a worst-case value and one value for each of four faces; each is 0.0 until set.
''' </summary>
Public Class UnfactoredAppliedWindLoads
    ''' <summary>
    ''' Values are stored exactly as given, with no range, sign or NaN check, so any Double a caller
    ''' sets is what later readers receive.
    ''' </summary>
    Private _unfactoredLoad_WorstCase_kNm2 As Double
    Private _unfactoredLoad_Face1_kNm2 As Double
    Private _unfactoredLoad_Face2_kNm2 As Double
    Private _unfactoredLoad_Face3_kNm2 As Double
    Private _unfactoredLoad_Face4_kNm2 As Double

    ''' <summary>
    ''' Nothing here derives the worst case from the four faces, so changing a face leaves this
    ''' value unchanged; callers must keep the two consistent themselves.
    ''' </summary>
    Public Property UnfactoredLoad_WorstCase_kNm2() As Double
        Get
            Return _unfactoredLoad_WorstCase_kNm2
        End Get
        Set(ByVal value As Double)
            _unfactoredLoad_WorstCase_kNm2 = value
        End Set
    End Property

    ''' <summary>
    ''' Each face has its own field and property, with no indexer, so code that loops over faces
    ''' must name all four properties in turn.
    ''' </summary>
    Public Property UnfactoredLoad_Face1_kNm2() As Double
        Get
            Return _unfactoredLoad_Face1_kNm2
        End Get
        Set(ByVal value As Double)
            _unfactoredLoad_Face1_kNm2 = value
        End Set
    End Property

    Public Property UnfactoredLoad_Face2_kNm2() As Double
        Get
            Return _unfactoredLoad_Face2_kNm2
        End Get
        Set(ByVal value As Double)
            _unfactoredLoad_Face2_kNm2 = value
        End Set
    End Property

    Public Property UnfactoredLoad_Face3_kNm2() As Double
        Get
            Return _unfactoredLoad_Face3_kNm2
        End Get
        Set(ByVal value As Double)
            _unfactoredLoad_Face3_kNm2 = value
        End Set
    End Property

    Public Property UnfactoredLoad_Face4_kNm2() As Double
        Get
            Return _unfactoredLoad_Face4_kNm2
        End Get
        Set(ByVal value As Double)
            _unfactoredLoad_Face4_kNm2 = value
        End Set
    End Property

    ''' <summary>
    ''' Zeroing repeats the Double default, so these lines add no behaviour beyond making the
    ''' starting state explicit; the longer constructor builds on it.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        _unfactoredLoad_WorstCase_kNm2 = 0.0
        _unfactoredLoad_Face1_kNm2 = 0.0
        _unfactoredLoad_Face2_kNm2 = 0.0
        _unfactoredLoad_Face3_kNm2 = 0.0
        _unfactoredLoad_Face4_kNm2 = 0.0
    End Sub

    ''' <summary>
    ''' The arguments interleave: unfactored worst case, factored worst case, four unfactored
    ''' faces, then four factored faces. Positional calls must follow this order.
    ''' </summary>
    Public Sub New(ByVal unfactoredLoad_WorstCase_kNm2 As Double, ByVal factoredLoad_WorstCase_kNm2 As Double, _
                   ByVal unfactoredLoad_Face1_kNm2 As Double, ByVal unfactoredLoad_Face2_kNm2 As Double, _
                   ByVal unfactoredLoad_Face3_kNm2 As Double, ByVal unfactoredLoad_Face4_kNm2 As Double, _
                   ByVal factoredLoad_Face1_kNm2 As Double, ByVal factoredLoad_Face2_kNm2 As Double, _
                   ByVal factoredLoad_Face3_kNm2 As Double, ByVal factoredLoad_Face4_kNm2 As Double)
        ' Me.New zeroes every field first; the five supplied unfactored values then overwrite
        ' them.
        Me.New()

        ' The underscore prefix is what separates each field from the parameter of the same name;
        ' without it, the assignment would write the parameter back to itself and leave the field
        ' at 0.0.
        _unfactoredLoad_WorstCase_kNm2 = unfactoredLoad_WorstCase_kNm2
        _unfactoredLoad_Face1_kNm2 = unfactoredLoad_Face1_kNm2
        _unfactoredLoad_Face2_kNm2 = unfactoredLoad_Face2_kNm2
        _unfactoredLoad_Face3_kNm2 = unfactoredLoad_Face3_kNm2
        _unfactoredLoad_Face4_kNm2 = unfactoredLoad_Face4_kNm2
    End Sub
End Class
