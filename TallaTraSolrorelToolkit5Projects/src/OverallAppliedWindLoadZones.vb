' Builds and exposes, for one face of one frame, a row per roof zone that combines external and
' internal wind pressures into resultant pressure and suction loads. Calculate looks up the
' frame's internal coefficients for the face and the external coefficient zones for the same frame
' and face, then clears the list. It adds one zone per external zone, with copied identity,
' dimensions and load texts plus two resultants from the private combination functions. The
' binding interfaces give data-bound controls a fixed, read-only set of five display columns. Log
' appends a timestamped line to a dated file beside the entry assembly.
Option Explicit On
Option Strict On

#Region "Imports statements"

#End Region

Public Class OverallAppliedWindLoadZones
    Inherits CollectionBase
    Implements ComponentModel.ITypedList, ComponentModel.IBindingList



#Region " ComponentModel.IBindingList Implementation "

    ''' <summary>
    ''' Declared to satisfy IBindingList; nothing in this class raises it, in line with
    ''' SupportsChangeNotification returning False.
    ''' </summary>
    Public Event ListChanged As ComponentModel.ListChangedEventHandler Implements ComponentModel.IBindingList.ListChanged

#End Region

#Region " Properties "

    Private _parent As Object = Nothing

    <Xml.Serialization.XmlIgnore()> Public Property Parent() As Object
        Get
            Parent = _parent
        End Get
        Set(ByVal Value As Object)
            _parent = Value
        End Set
    End Property

#End Region

#Region " Constructors "

    Public Sub New()
    End Sub

    Public Sub New(ByVal parent As Object)
        MyClass.New()
        _parent = parent
    End Sub

#End Region

#Region " Collection "

    Default Public ReadOnly Property Item(ByVal index As Integer) As OverallAppliedWindLoadZone
        Get
            Item = CType(List.Item(index), OverallAppliedWindLoadZone)
        End Get
    End Property

    Public Function Add(ByVal value As OverallAppliedWindLoadZone) As Integer
        ' Sets this collection as the zone's parent before storing it; no dimensions or loads are
        ' touched.
        value.Parent = Me
        Add = List.Add(value)
    End Function

    Public Sub Calculate(ByVal parentProject As Project, ByVal frameNumber As Integer, ByVal face As Project.Faces)

        ' frameNumber is one-based (list position plus one in the frames collection), so one is
        ' subtracted for every per-frame lookup, and frame 1 reads element 0 of each per-frame
        ' list.
        Dim buildingDimensionsFrame As BuildingDimensionsFrame = parentProject.BuildingDimensions.BuildingDimensionsFrames(frameNumber - 1)
        Dim numberOfBuildingFrames As Integer = parentProject.BuildingDimensions.NumberOfFrames
        Dim internalPressureCoefficientFace As InternalPressureCoefficientFace
        Dim enclosedBuilding_NoPositiveInternalPressure As Boolean
        With parentProject.InternalPressureCoefficients.InternalPressureCoefficientFrames(frameNumber - 1)
            ' The face enum value is used directly as an index into the frame's internal faces,
            ' matching the position the faces collection assigned it.
            internalPressureCoefficientFace = .InternalPressureCoefficientFaces(CInt(face))
            ' Frame-wide flag, read once and passed to both combination functions, where it forces
            ' the internal pressure case to take part.
            enclosedBuilding_NoPositiveInternalPressure = .EnclosedBuilding_NoPositiveInternalPressure
        End With
        'Calculate applied loads for each zone on the face of the roof
        Clear()
        ' The external coefficient zones for the same frame and face drive the list: one result
        ' zone per external zone, in the same order. An empty source leaves this collection empty
        ' after the Clear.
        For Each externalPressureCoefficientZone As ExternalPressureCoefficientZone In parentProject.ExternalPressureCoefficients.RoofExternalPressureCoefficientFrames(frameNumber - 1).ExternalPressureCoefficientFaces(CInt(face)).ExternalPressureCoefficientZones
            Dim overallAppliedWindLoadZone As New OverallAppliedWindLoadZone(Me)
            overallAppliedWindLoadZone.ZoneIndex = externalPressureCoefficientZone.ZoneIndex
            overallAppliedWindLoadZone.ZoneString = externalPressureCoefficientZone.ZoneString
            overallAppliedWindLoadZone.ZoneDimensions = externalPressureCoefficientZone.ZoneDimensions
            overallAppliedWindLoadZone.Theta_degrees = externalPressureCoefficientZone.Theta_degrees
            overallAppliedWindLoadZone.Dim_L = externalPressureCoefficientZone.Dim_L
            overallAppliedWindLoadZone.Dim_W = externalPressureCoefficientZone.Dim_W
            overallAppliedWindLoadZone.Dim_H = externalPressureCoefficientZone.Dim_H
            overallAppliedWindLoadZone.Dim_gap = externalPressureCoefficientZone.Dim_gap
            overallAppliedWindLoadZone.ExternalAppliedLoads = externalPressureCoefficientZone.ExternalAppliedLoads
            ' Internal loads are per face, so every zone on the face gets the same internal text.
            overallAppliedWindLoadZone.InternalAppliedLoads = internalPressureCoefficientFace.InternalAppliedLoads
            ' Each resultant works through the same four inputs on its own; the functions below
            ' show how the extreme value is chosen.
            overallAppliedWindLoadZone.OverallAppliedLoad_Pressure = Me.OverallAppliedLoad_Pressure(externalPressureCoefficientZone, internalPressureCoefficientFace, enclosedBuilding_NoPositiveInternalPressure)
            overallAppliedWindLoadZone.OverallAppliedLoad_Suction = OverallAppliedLoad_Suction(externalPressureCoefficientZone, internalPressureCoefficientFace, enclosedBuilding_NoPositiveInternalPressure)
            ' Added only after all fields are set, so the list holds no half-filled zone once
            ' Calculate returns.
            Add(overallAppliedWindLoadZone)
        Next
    End Sub

    ''' <summary>
    ''' Returns the largest resultant load among the allowed external-minus-internal combinations. A
    ''' side takes part only when its coefficient is nonzero to three decimals, since the format
    ''' gives an empty string otherwise, and suction loads are negated before use. Because maxValue
    ''' starts at 0 (Nothing for a Double), the result is never below 0, and it is 0 when no
    ''' combination applies or all of them are negative.
    ''' </summary>
    Private Function OverallAppliedLoad_Pressure(ByVal externalPressureCoefficientZone As ExternalPressureCoefficientZone, ByVal internalPressureCoefficientFace As InternalPressureCoefficientFace, ByVal enclosedBuilding_NoPositiveInternalPressure As Boolean) As Double
        Dim maxValue As Double = Nothing
        Dim canApplyCpe_Pressure As Boolean = False
        Dim canApplyCpe_Suction As Boolean = False
        Dim canApplyCpi_Pressure As Boolean = False
        Dim canApplyCpi_Suction As Boolean = False
        Dim cpe_Pressure_Load As Double = 0
        Dim cpe_Suction_Load As Double = 0
        Dim cpi_Pressure_Load As Double = 0
        Dim cpi_Suction_Load As Double = 0
        With externalPressureCoefficientZone
            If Format(.ExternalCoefficientFactor_Cpe_Pressure, "+0.000;-0.000;#").Trim <> "" Then
                cpe_Pressure_Load = .ExternalAppliedLoad_Pressure
                canApplyCpe_Pressure = True
            End If
            If Format(.ExternalCoefficientFactor_Cpe_Suction, "+0.000;-0.000;#").Trim <> "" Then
                cpe_Suction_Load = ReverseSign(.ExternalAppliedLoad_Suction)
                canApplyCpe_Suction = True
            End If
        End With
        With internalPressureCoefficientFace
            ' When the building is flagged as having no positive internal pressure, the internal
            ' pressure load is used even if its coefficient is zero.
            If (enclosedBuilding_NoPositiveInternalPressure Or Format(.InternalCoefficientFactor_Cpi_Pressure, "+0.000;-0.000;#").Trim <> "") Then
                cpi_Pressure_Load = .InternalAppliedLoad_Pressure
                canApplyCpi_Pressure = True
            End If
            If Format(.InternalCoefficientFactor_Cpi_Suction, "+0.000;-0.000;#").Trim <> "" Then
                cpi_Suction_Load = ReverseSign(.InternalAppliedLoad_Suction)
                canApplyCpi_Suction = True
            End If
        End With
        Dim value As Double

        ' Example: external pressure 0.6, external suction 0.9 (used as -0.9), internal pressure
        ' 0.2 and internal suction 0.3 (used as -0.3) give 0.4, 0.9, -1.1 and -0.6, so the result
        ' is 0.9.
        If canApplyCpe_Pressure And canApplyCpi_Pressure Then
            value = cpe_Pressure_Load - cpi_Pressure_Load
            If value > maxValue Then maxValue = value
        End If
        If canApplyCpe_Pressure And canApplyCpi_Suction Then
            value = cpe_Pressure_Load - cpi_Suction_Load
            If value > maxValue Then maxValue = value
        End If
        If canApplyCpe_Suction And canApplyCpi_Pressure Then
            value = cpe_Suction_Load - cpi_Pressure_Load
            If value > maxValue Then maxValue = value
        End If
        If canApplyCpe_Suction And canApplyCpi_Suction Then
            value = cpe_Suction_Load - cpi_Suction_Load
            If value > maxValue Then maxValue = value
        End If
        Return maxValue
    End Function

    ''' <summary>
    ''' Mirror of the pressure function, with the same inputs and combinations, but it keeps the
    ''' smallest value. The result is therefore never above 0, and it is 0 when nothing applies or
    ''' every combination is positive.
    ''' </summary>
    Private Function OverallAppliedLoad_Suction(ByVal externalPressureCoefficientZone As ExternalPressureCoefficientZone, ByVal internalPressureCoefficientFace As InternalPressureCoefficientFace, ByVal enclosedBuilding_NoPositiveInternalPressure As Boolean) As Double
        Dim maxValue As Double = Nothing
        Dim canApplyCpe_Pressure As Boolean = False
        Dim canApplyCpe_Suction As Boolean = False
        Dim canApplyCpi_Pressure As Boolean = False
        Dim canApplyCpi_Suction As Boolean = False
        Dim cpe_Pressure_Load As Double = 0
        Dim cpe_Suction_Load As Double = 0
        Dim cpi_Pressure_Load As Double = 0
        Dim cpi_Suction_Load As Double = 0
        With externalPressureCoefficientZone
            If Format(.ExternalCoefficientFactor_Cpe_Pressure, "+0.000;-0.000;#").Trim <> "" Then
                cpe_Pressure_Load = .ExternalAppliedLoad_Pressure
                canApplyCpe_Pressure = True
            End If
            If Format(.ExternalCoefficientFactor_Cpe_Suction, "+0.000;-0.000;#").Trim <> "" Then
                cpe_Suction_Load = ReverseSign(.ExternalAppliedLoad_Suction)
                canApplyCpe_Suction = True
            End If
        End With
        With internalPressureCoefficientFace
            If (enclosedBuilding_NoPositiveInternalPressure Or Format(.InternalCoefficientFactor_Cpi_Pressure, "+0.000;-0.000;#").Trim <> "") Then
                cpi_Pressure_Load = .InternalAppliedLoad_Pressure
                canApplyCpi_Pressure = True
            End If
            If Format(.InternalCoefficientFactor_Cpi_Suction, "+0.000;-0.000;#").Trim <> "" Then
                cpi_Suction_Load = ReverseSign(.InternalAppliedLoad_Suction)
                canApplyCpi_Suction = True
            End If
        End With
        Dim value As Double
        ' With the example figures from the pressure case, the four combinations give 0.4, 0.9,
        ' -1.1 and -0.6, so the suction result is -1.1.
        If canApplyCpe_Pressure And canApplyCpi_Pressure Then
            value = cpe_Pressure_Load - cpi_Pressure_Load
            If value < maxValue Then maxValue = value
        End If
        If canApplyCpe_Pressure And canApplyCpi_Suction Then
            value = cpe_Pressure_Load - cpi_Suction_Load
            If value < maxValue Then maxValue = value
        End If
        If canApplyCpe_Suction And canApplyCpi_Pressure Then
            value = cpe_Suction_Load - cpi_Pressure_Load
            If value < maxValue Then maxValue = value
        End If
        If canApplyCpe_Suction And canApplyCpi_Suction Then
            value = cpe_Suction_Load - cpi_Suction_Load
            If value < maxValue Then maxValue = value
        End If
        Return maxValue
    End Function

#End Region

#Region " Overridden methods "

    ''' <summary>
    ''' Negates a value; the combination functions use it to turn the stored suction loads into
    ''' negative contributions.
    ''' </summary>
    Private Function ReverseSign(ByVal value As Double) As Double
        Return (0 - value)
    End Function
#End Region

#Region " ComponentModel.ITypedList Implementation "

    ''' <summary>
    ''' Gives bound controls exactly five columns in a fixed order: zone letter, dimension text,
    ''' external loads, internal loads and overall loads. The order comes from adding them after the
    ''' loop, not from the order TypeDescriptor returns. Other public properties of the zone class
    ''' are not shown as columns.
    ''' </summary>
    Public Function GetItemProperties(ByVal listAccessors() As System.ComponentModel.PropertyDescriptor) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ITypedList.GetItemProperties
        Dim pdc As New System.ComponentModel.PropertyDescriptorCollection(Nothing)
        Dim externalAppliedLoadsPd As ComponentModel.PropertyDescriptor
        Dim internalAppliedLoadsPd As ComponentModel.PropertyDescriptor
        Dim overallAppliedLoadsPd As ComponentModel.PropertyDescriptor
        Dim zoneDimensionsPd As ComponentModel.PropertyDescriptor
        Dim zoneStringPd As ComponentModel.PropertyDescriptor
        For Each pd As ComponentModel.PropertyDescriptor In ComponentModel.TypeDescriptor.GetProperties(GetType(OverallAppliedWindLoadZone))
            Dim name As String = pd.Name
            Select Case name
                Case "ZoneString"
                    zoneStringPd = pd
                Case "ZoneDimensionsString"
                    zoneDimensionsPd = pd
                Case "ExternalAppliedLoads"
                    externalAppliedLoadsPd = pd
                Case "InternalAppliedLoads"
                    internalAppliedLoadsPd = pd
                Case "OverallAppliedLoads"
                    overallAppliedLoadsPd = pd
            End Select
        Next
        pdc.Add(zoneStringPd)
        pdc.Add(zoneDimensionsPd)
        pdc.Add(externalAppliedLoadsPd)
        pdc.Add(internalAppliedLoadsPd)
        pdc.Add(overallAppliedLoadsPd)
        Return pdc
    End Function

    Public Function GetListName(ByVal listAccessors() As ComponentModel.PropertyDescriptor) As String Implements ComponentModel.ITypedList.GetListName
        'Return name that will appear in the binding contexts of all the controls 
        'bound to the binding source, which uses this list
        Return "OverallAppliedWindLoadZones"
    End Function

#End Region

#Region " ComponentModel.IBindingList Implementation "

    Public Sub AddIndex(ByVal [property] As ComponentModel.PropertyDescriptor) Implements ComponentModel.IBindingList.AddIndex
    End Sub

    Public Function AddNew() As Object Implements ComponentModel.IBindingList.AddNew
    End Function

    ''' <summary>
    ''' Edit, add and remove all report False, so binding controls do not offer editing, adding or
    ''' removing rows.
    ''' </summary>
    Public ReadOnly Property AllowEdit() As Boolean Implements ComponentModel.IBindingList.AllowEdit
        Get
            AllowEdit = False
        End Get
    End Property

    Public ReadOnly Property AllowNew() As Boolean Implements ComponentModel.IBindingList.AllowNew
        Get
            AllowNew = False
        End Get
    End Property

    Public ReadOnly Property AllowRemove() As Boolean Implements ComponentModel.IBindingList.AllowRemove
        Get
            AllowRemove = False
        End Get
    End Property

    Public Sub ApplySort(ByVal [property] As System.ComponentModel.PropertyDescriptor, ByVal direction As System.ComponentModel.ListSortDirection) Implements System.ComponentModel.IBindingList.ApplySort
    End Sub

    Public Function Find(ByVal [property] As ComponentModel.PropertyDescriptor, ByVal key As Object) As Integer Implements ComponentModel.IBindingList.Find
    End Function

    ''' <summary>
    ''' Sorting, searching and change notification are all reported as unsupported, matching the
    ''' empty ApplySort, Find, RemoveSort and index members.
    ''' </summary>
    Public ReadOnly Property IsSorted() As Boolean Implements ComponentModel.IBindingList.IsSorted
        Get
            IsSorted = False
        End Get
    End Property

    Public Sub RemoveIndex(ByVal [property] As ComponentModel.PropertyDescriptor) Implements ComponentModel.IBindingList.RemoveIndex
    End Sub

    Public Sub RemoveSort() Implements ComponentModel.IBindingList.RemoveSort
    End Sub

    Public ReadOnly Property SortDirection() As System.ComponentModel.ListSortDirection _
     Implements System.ComponentModel.IBindingList.SortDirection
        Get
        End Get
    End Property

    Public ReadOnly Property SortProperty() As ComponentModel.PropertyDescriptor Implements ComponentModel.IBindingList.SortProperty
        Get
        End Get
    End Property

    Public ReadOnly Property SupportsChangeNotification() As Boolean Implements ComponentModel.IBindingList.SupportsChangeNotification
        Get
            SupportsChangeNotification = False
        End Get
    End Property

    Public ReadOnly Property SupportsSearching() As Boolean Implements ComponentModel.IBindingList.SupportsSearching
        Get
            SupportsSearching = False
        End Get
    End Property

    Public ReadOnly Property SupportsSorting() As Boolean Implements ComponentModel.IBindingList.SupportsSorting
        Get
            SupportsSorting = False
        End Get
    End Property

#End Region

#Region " File operations "

    Private Sub Log(ByVal logText As String)

        ' Appends to a file named by today's date in day-month-year order in the entry assembly's
        ' folder, creating the file if it is absent; each line starts with the current local time.
        Dim logFile As New System.IO.StreamWriter(ApplicationStartupPath() & "\" & Now.ToString("dd-MM-yyyy") & ".log", True)
        logFile.WriteLine(Now.ToString & " : " & logText)
        logFile.Close()
    End Sub

    Private Function ApplicationStartupPath() As String
        ' Directory of the entry assembly's file, used by Log as the folder for the dated log
        ' files.
        Return System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location)
    End Function

#End Region

End Class
