''' <summary>
''' Gathers the project's roof dynamic-pressure results and owns the override flag that chooses
''' between calculated and overridden values. Calculate reads site and building values from the
''' parent Project and hands them, in a fixed order, to the roof wind-direction collection, so the
''' parent must be a Project before Calculate is called.
''' </summary>
Public Class DynamicPressures

#Region " Private storage "
    Private _parent As Object = Nothing
    Private _overrideCalculatedResults As Boolean = False  'default false
    ''' <summary>
    ''' Created with Me as its parent when this object is constructed; replacing it through the
    ''' property assigns the new value without setting its parent.
    ''' </summary>
    Private _roofDynamicPressureWindDirections As New DynamicPressureWindDirections(Me)
#End Region

#Region " Public methods "
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
    End Sub
    Public Sub New(ByVal parent As Object)
        Me.New()
        _parent = parent
    End Sub
    ''' <summary>
    '''     Given the site details & building height
    ''' we need to calculate values of dynamic pressure.
    ''' This routine calculates the dynamic pressure
    ''' and effective size factor for each wind direction
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Calculate()
        ' Throws if Parent is Nothing or is not a Project.
        With CType(_parent, TallaTra.Solrorel.Toolkit5.Projects.Project)
           Call _roofDynamicPressureWindDirections.Calculate( _
                     .Site.AnnualRisk, _
              .Site.Duration, _
              .Site.StartMonth, _
              .Site.AltitudeFactorBasedUpon, _
              .Site.SiteAltitude_m, _
              .Site.BasicWindSpeed_Vb_ms, _
                     .BuildingDimensions.ApexHeight_m, _
                     .BuildingDimensions.RoofDiagonalDimension_a_m)
        End With
    End Sub
#End Region

#Region " Public properties "
    <Xml.Serialization.XmlIgnore()> _
    Public Property Parent() As Object
        Get
            Return _parent
        End Get
        Set(ByVal Value As Object)
            _parent = Value
        End Set
    End Property
    Public Property OverrideCalculatedResults() As Boolean
        Get
            Return _overrideCalculatedResults
        End Get
        Set(ByVal value As Boolean)
            _overrideCalculatedResults = value
        End Set
    End Property
    Public Property RoofDynamicPressureWindDirections() As DynamicPressureWindDirections
        Get
            Return _roofDynamicPressureWindDirections
        End Get
        Set(ByVal value As DynamicPressureWindDirections)
            _roofDynamicPressureWindDirections = value
        End Set
    End Property
#End Region

End Class
