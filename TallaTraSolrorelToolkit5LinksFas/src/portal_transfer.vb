' Keeps a most-recent-first list of ProjectHeader entries with at most one entry per ProjectPath,
' and reads and writes that list as XML through XmlSerializer. Any entry can be opened as a new
' PortalTransfer built from its path and the stored schema path. PortalTransferUIAdaptor wraps one
' PortalTransfer and exposes its member counts as labelled read-only properties, and
' PortalTransferUISort fixes the order of those properties through the adaptor's type converter.
' RequestingImportedPurlinSettingsEventArgs carries the purlin import options between a requester
' and a handler, with defaults partly taken from application settings and a Handled flag.
Imports system.xml.serialization
Imports System.IO

Imports TallaTra.Configuration
Imports TallaTra.Solrorel.Sections.Parameters
Imports TallaTra.Solrorel.Toolkit5.Projects


Public Class PortalTransfers
    Inherits CollectionBase

    ''' <summary>
    ''' Passed to every PortalTransfer built by PortalTransferItem, so it must be set here or by
    ''' Load before that property is read.
    ''' </summary>
    Private _transferSchemaPath As String

    Public Property TransferSchemaPath() As String
        Get
            Return _transferSchemaPath
        End Get
        Set(ByVal value As String)
            _transferSchemaPath = value
        End Set
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As ProjectHeader
        Get
            ' The cast throws if something other than a ProjectHeader was put into the list, and
            ' List throws for an index outside 0 to Count - 1.
            Return CType(List.Item(index), ProjectHeader)
        End Get
    End Property

    ''' <summary>
    ''' The only public way to add entries, so it keeps each ProjectPath at most once and keeps the
    ''' newest entry first. For example, [A, B, C] plus B2 with B's path gives [B2, A, C]. The
    ''' return value is always 0, the index of the new entry.
    ''' </summary>
    Public Function Add(ByVal value As ProjectHeader) As Integer
        'first clear out existing reference to path
        For Each header As ProjectHeader In Me
            If header.ProjectPath = value.ProjectPath Then
                List.Remove(header)
                ' Leaving the loop right after the removal is what lets it change the list while
                ' enumerating it, because the next MoveNext would throw.
                Exit For
            End If
        Next
        'insert in position 0
        List.Insert(0, value)
        Return 0
    End Function

    Public ReadOnly Property PortalTransferPath(ByVal index As Integer) As String
        Get
            'create path
            Dim ph As ProjectHeader = Item(index)
            ' Reads only the header, without building a PortalTransfer.
            Return ph.ProjectPath
        End Get
    End Property

    Public ReadOnly Property PortalTransferItem(ByVal index As Integer) As PortalTransfer
        Get
            ' A new PortalTransfer is built on every read, so two reads of the same index give
            ' separate objects.
            Dim transferPath As String
            'create path
            Dim ph As ProjectHeader = Item(index)
            transferPath = ph.ProjectPath

            'return item
            Return New PortalTransfer(transferPath, _transferSchemaPath)
        End Get
    End Property

    Public Sub Load(ByVal portalTransfersPath As String, ByVal transferSchemaPath As String)
        Dim transfers As PortalTransfers
        Dim fstream As FileStream
        Dim xs As XmlSerializer
        ' The schema path is stored before the existence check, so it is kept even when the file
        ' is missing and nothing is loaded.
        _transferSchemaPath = transferSchemaPath

        ' A missing file leaves the current entries as they are.
        If IO.File.Exists(portalTransfersPath) = False Then Exit Sub

        'Open the file and read values from it.
        fstream = New FileStream(portalTransfersPath, FileMode.OpenOrCreate, FileAccess.Read, FileShare.Read)
        Try
            xs = New XmlSerializer(GetType(PortalTransfers))
            ' If deserialization throws, the Finally block still closes the stream, the exception
            ' propagates, and no entries have been added yet.
            transfers = DirectCast(xs.Deserialize(fstream), PortalTransfers)
        Finally
            fstream.Close()
        End Try
        ' Each loaded header goes through Add, which puts it at the front, so file order is
        ' reversed and loaded entries come before the existing ones. For example, a file holding
        ' [A, B, C] gives [C, B, A], and any existing entry with one of those paths is replaced.
        For Each header As ProjectHeader In transfers
            Me.Add(header)
        Next
    End Sub

    Public Sub Save(ByVal portalTransfersPath As String)
        Dim fstream As FileStream
        Dim xs As XmlSerializer
        ' FileMode.Create overwrites any existing file, and FileShare.None blocks other access
        ' while it is written.
        fstream = New FileStream(portalTransfersPath, FileMode.Create, FileAccess.Write, FileShare.None)
        Try
            xs = New XmlSerializer(GetType(PortalTransfers))
            xs.Serialize(fstream, Me)
        Finally
            fstream.Close()
        End Try
    End Sub
End Class

<System.ComponentModel.TypeConverter(GetType(PortalTransferUISort))>
Public Class PortalTransferUIAdaptor
    Inherits DisplayNameObject

    ''' <summary>
    ''' Every count property reads from this object on each call, so the counts follow changes to
    ''' the wrapped transfer.
    ''' </summary>
    Private _portalTransfer As PortalTransfer

    Public Sub New(ByVal portalTransfer As PortalTransfer)
        _portalTransfer = portalTransfer
    End Sub

    <DisplayName("Grid Line Count")>
    Public ReadOnly Property GridLineCount As Integer
        Get
            ' Like the next seven counts, this is the Count of one FrameGeometry list.
            Return _portalTransfer.FrameGeometry.GridLineList.Count
        End Get
    End Property

    <DisplayName("Column Count")>
    Public ReadOnly Property ColumnCount As Integer
        Get
            Return _portalTransfer.FrameGeometry.ColumnList.Count
        End Get
    End Property

    <DisplayName("Rafter Count")>
    Public ReadOnly Property RafterCount As Integer
        Get
            Return _portalTransfer.FrameGeometry.RafterList.Count
        End Get
    End Property

    <DisplayName("Gable Post Count")>
    Public ReadOnly Property GablePostCount As Integer
        Get
            Return _portalTransfer.FrameGeometry.GablePostList.Count
        End Get
    End Property

    <DisplayName("Parapet Count")>
    Public ReadOnly Property ParapetCount As Integer
        Get
            Return _portalTransfer.FrameGeometry.ParapetList.Count
        End Get
    End Property

    <DisplayName("Canopy Count")>
    Public ReadOnly Property CanopyCount As Integer
        Get
            Return _portalTransfer.FrameGeometry.CanopyList.Count
        End Get
    End Property

    <DisplayName("Hip Raker Count")>
    Public ReadOnly Property HipRakerCount As Integer
        Get
            Return _portalTransfer.FrameGeometry.HipRakerList.Count
        End Get
    End Property

    <DisplayName("Jack Rafter Count")>
    Public ReadOnly Property JackRafterCount As Integer
        Get
            Return _portalTransfer.FrameGeometry.JackRafterList.Count
        End Get
    End Property

    <DisplayName("Restraint Count")>
    Public ReadOnly Property RestraintCount As Integer
        Get
            ' Starts at 0, so a transfer with no restraint lists gives 0. Member lists holding 3
            ' and 2 restraints give 5.
            Dim count As Integer
            For Each memberRestraints As MemberRestraintList In _portalTransfer.RestraintList
                For Each restraintItem As Restraint In memberRestraints.Restraints
                    ' The unary plus leaves the step at one, so this counts like the other loops.
                    count += +1
                Next
            Next
            Return count
        End Get
    End Property

    <DisplayName("Purlin Count")>
    Public ReadOnly Property PurlinCount As Integer
        Get
            ' Sums the purlins across all per-member lists instead of counting the member lists.
            Dim count As Integer
            For Each memberPurlins As MemberPurlinList In _portalTransfer.PurlinList
                For Each purlinItem As Purlin In memberPurlins.Purlins
                    count += 1
                Next
            Next
            Return count
        End Get
    End Property

    <DisplayName("Rail Count")>
    Public ReadOnly Property RailCount As Integer
        Get
            ' Sums the rails across all per-member lists, the same way as PurlinCount.
            Dim count As Integer
            For Each memberRails As MemberRailList In _portalTransfer.RailList
                For Each railItem As Rail In memberRails.Rails
                    count += 1
                Next
            Next
            Return count
        End Get
    End Property

    <DisplayName("EavesBeam Count")>
    Public ReadOnly Property EavesBeamCount As Integer
        Get
            ' Sums the eaves beams across all per-member lists, the same way as PurlinCount.
            Dim count As Integer
            For Each memberBeams As MemberBeamList In _portalTransfer.EavesBeamList
                For Each eavesBeamItem As EavesBeam In memberBeams.EavesBeams
                    count += 1
                Next
            Next
            Return count
        End Get
    End Property


End Class

Friend Class PortalTransferUISort
    Inherits BaseSorter
    Public Sub New()
        ' The entries are plain strings naming the adaptor's properties, so renaming a property
        ' there does not update them.
        SortOrder = New String() {"GridLineCount", "ColumnCount", "RafterCount", "GablePostCount", "ParapetCount", "CanopyCount", "HipRakerCount", "JackRafterCount", "RestraintCount", "PurlinCount", "RailCount", "EavesBeamCount"}
    End Sub
End Class

Public Class RequestingImportedPurlinSettingsEventArgs
    Inherits EventArgs

    'used for all imported purlins
    Private _ImportedPurlinsSystemType As BayPurlin.SystemTypes
    Private _overrideImportedPurlinLayout As Boolean
    Private _importedPurlinsPositionFrom As BayPurlin.DistanceFromTypes
    Private _importedPurlinsdeflectionLimit_Downward As Integer
    Private _importedPurlinsdeflectionLimit_Upward As Integer

    Private _overrideImportedPurlinSections As Boolean
    Private _restrictSectionSelection As Boolean
    Private _restrictToSectionDepth As Integer
    Private _includeP3xxSections As Boolean
    Private _restraintOnly As Boolean

    Private _handled As Boolean


    ''' <summary>
    ''' Sets the defaults. The two deflection limits come from ApplicationSettings, with the given
    ''' strings as fallbacks, and their values are converted implicitly to Integer when assigned.
    ''' </summary>
    Public Sub New()
        _ImportedPurlinsSystemType = BayPurlin.SystemTypes.HeavyEndBayDoubleSpanLengths
        _overrideImportedPurlinLayout = False
        _importedPurlinsPositionFrom = BayPurlin.DistanceFromTypes.EavesToApexOnSlope
        _importedPurlinsdeflectionLimit_Downward = ApplicationSettings.SharedInstance("DeflectionLimit_Downward", "180").Value
        _importedPurlinsdeflectionLimit_Upward = ApplicationSettings.SharedInstance("DeflectionLimit_Upward", "150").Value
        _overrideImportedPurlinSections = False
        _restrictSectionSelection = False
        _restrictToSectionDepth = 235
        _includeP3xxSections = False
        _restraintOnly = False

        ' Neither constructor takes a value for this flag, so it always starts False.
        _handled = False
    End Sub
    ''' <summary>
    ''' Arguments match the properties of the same names, one for one.
    ''' </summary>
    Public Sub New(ImportedPurlinsSystemType As BayPurlin.SystemTypes, overrideImportedPurlinLayout As Boolean, importedPurlinsPositionFrom As BayPurlin.DistanceFromTypes, importedPurlinsDeflectionLimit_Downward As Integer, importedPurlinsDeflectionLimit_Upward As Integer, overrideImportedPurlinSections As Boolean, restrictSectionSelection As Boolean, restrictToSectionDepth As Integer, includeP3xxSections As Boolean, restraintOnly As Boolean)
        ' Calling the parameterless constructor first is what initialises _handled. It also reads
        ' the two deflection settings, which are then overwritten below.
        Me.New
        _ImportedPurlinsSystemType = ImportedPurlinsSystemType
        _overrideImportedPurlinLayout = overrideImportedPurlinLayout
        _importedPurlinsPositionFrom = importedPurlinsPositionFrom
        _importedPurlinsdeflectionLimit_Downward = importedPurlinsDeflectionLimit_Downward
        _importedPurlinsdeflectionLimit_Upward = importedPurlinsDeflectionLimit_Upward

        _overrideImportedPurlinSections = overrideImportedPurlinSections
        _restrictSectionSelection = restrictSectionSelection
        _restrictToSectionDepth = restrictToSectionDepth
        _includeP3xxSections = includeP3xxSections
        _restraintOnly = restraintOnly

    End Sub
    'used for all imported purlins
    Public Property ImportedPurlinsSystemType As BayPurlin.SystemTypes
        Get
            Return _ImportedPurlinsSystemType
        End Get
        Set(value As BayPurlin.SystemTypes)
            _ImportedPurlinsSystemType = value
        End Set
    End Property
    Public Property OverrideImportedPurlinLayout As Boolean
        Get
            Return _overrideImportedPurlinLayout
        End Get
        Set(value As Boolean)
            _overrideImportedPurlinLayout = value
        End Set
    End Property
    Public Property ImportedPurlinsPositionFrom As BayPurlin.DistanceFromTypes
        Get
            Return _importedPurlinsPositionFrom
        End Get
        Set(value As BayPurlin.DistanceFromTypes)
            _importedPurlinsPositionFrom = value
        End Set
    End Property
    Public Property ImportedPurlinsDeflectionLimit_Downward As Integer
        Get
            Return _importedPurlinsdeflectionLimit_Downward
        End Get
        Set(value As Integer)
            _importedPurlinsdeflectionLimit_Downward = value
        End Set
    End Property
    Public Property ImportedPurlinsDeflectionLimit_Upward As Integer
        Get
            Return _importedPurlinsdeflectionLimit_Upward
        End Get
        Set(value As Integer)
            _importedPurlinsdeflectionLimit_Upward = value
        End Set
    End Property

    'used for changing sections
    Public Property OverrideImportedPurlinSections As Boolean
        Get
            Return _overrideImportedPurlinSections
        End Get
        Set(value As Boolean)
            _overrideImportedPurlinSections = value
        End Set
    End Property
    Public Property RestrictSectionSelection As Boolean
        Get
            Return _restrictSectionSelection
        End Get
        Set(value As Boolean)
            _restrictSectionSelection = value
        End Set
    End Property
    Public Property RestrictToSectionDepth As Integer
        Get
            Return _restrictToSectionDepth
        End Get
        Set(value As Integer)
            _restrictToSectionDepth = value
        End Set
    End Property
    Public Property IncludeP3xxSections As Boolean
        Get
            Return _includeP3xxSections
        End Get
        Set(value As Boolean)
            _includeP3xxSections = value
        End Set
    End Property
    Public Property RestraintOnly As Boolean
        Get
            Return _restraintOnly
        End Get
        Set(value As Boolean)
            _restraintOnly = value
        End Set
    End Property

    'used by the event
    Public Property Handled As Boolean
        Get
            ' A handler sets this to True to show it has filled in the settings, and it stays
            ' False otherwise.
            Return _handled
        End Get
        Set(value As Boolean)
            _handled = value
        End Set
    End Property
End Class
