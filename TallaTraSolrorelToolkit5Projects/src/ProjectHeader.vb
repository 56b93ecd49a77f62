Option Explicit On
Option Strict On
Option Infer Off

''' <summary>
''' Holds only a project's path and header fields, without building data or loads. It is used to
''' copy to or compare with other headers and to fill in a Project's header.
''' </summary>
Public Class ProjectHeader
  Implements IComparable

  Private _projectPath As String = ""
  Public Property ProjectPath() As String
    Get
      Return _projectPath
    End Get
    Set(ByVal value As String)
      _projectPath = value
    End Set
  End Property

  Private _jobNumber As String = ""
  ''' <summary>
  ''' Gets/sets a string identifying the Job Number added to the Project.
  ''' </summary>
  ''' <value>String to represent the Project's Job Number</value>
  ''' <returns>String containing the Job Number of the Project.</returns>
  Public Property JobNumber() As String
    Get
      Return _jobNumber
    End Get
    Set(ByVal value As String)
      ' Unlike Project.JobNumber, a change here marks nothing as dirty.
      If value <> _jobNumber Then
        _jobNumber = value
      End If
    End Set
  End Property

  Private _title As String = ""
  ''' <summary>
  ''' Gets/sets a string identifying the Title added to the Project.
  ''' </summary>
  ''' <value>String to represent the Project's Title</value>
  ''' <returns>String containing the Title of the Project.</returns>
  Public Property Title() As String
    Get
      Return _title
    End Get
    Set(ByVal value As String)
      _title = value
    End Set
  End Property

  Private _structure As String = ""
  ''' <summary>
  ''' Gets/sets a string identifying the Structure added to the Project.
  ''' </summary>
  ''' <value>String to represent the Project's Structure</value>
  ''' <returns>String containing the Structure of the Project.</returns>
  Public Property [Structure]() As String
    Get
      Return _structure
    End Get
    Set(ByVal value As String)
      _structure = value
    End Set
  End Property

  Private _engineer As String = ""
  ''' <summary>
  ''' Gets/sets a string identifying the Engineer added to the Project.
  ''' </summary>
  ''' <value>String to represent the Project's Engineer</value>
  ''' <returns>String containing the Engineer of the Project.</returns>
  Public Property Engineer() As String
    Get
      Return _engineer
    End Get
    Set(ByVal value As String)
      _engineer = value
    End Set
  End Property

  Private _client As String = ""
  ''' <summary>
  ''' Gets/sets a string identifying the Client added to the Project.
  ''' </summary>
  ''' <value>String to represent the Project's Client</value>
  ''' <returns>String containing the Client of the Project.</returns>
  Public Property Client() As String
    Get
      Return _client
    End Get
    Set(ByVal value As String)
      _client = value
    End Set
  End Property

  Private _notes As String = ""
  ''' <summary>
  ''' Gets/sets a string identifying the Notes added to the Project.
  ''' </summary>
  ''' <value>String to represent the Project's Notes</value>
  ''' <returns>String containing the Notes of the Project.</returns>
  Public Property Notes() As String
    Get
      Return _notes
    End Get
    Set(ByVal value As String)
      _notes = value
    End Set
  End Property

  Private _created As Date = Nothing
  Public Property Created() As Date
    Get
      Return _created
    End Get
    Set(ByVal value As Date)
      _created = value
    End Set
  End Property

  Private _lastModified As Date = Nothing
  Public Property LastModified() As Date
    Get
      Return _lastModified
    End Get
    Set(ByVal value As Date)
      _lastModified = value
    End Set
  End Property

  ''' <summary>
  ''' Properties are matched by position. Each destination property is reset to Nothing before the
  ''' source value is copied, and the copy happens only when the names at that index agree.
  ''' </summary>
  Public Sub CopyToProjectHeader(ByVal destination As ProjectHeader)
    ' Get the properties
    Dim sourceProperties As ComponentModel.PropertyDescriptorCollection = ComponentModel.TypeDescriptor.GetProperties(Me)
    Dim destinationProperties As ComponentModel.PropertyDescriptorCollection = ComponentModel.TypeDescriptor.GetProperties(destination)

    ' Loop through each of the properties updating nothing items and string items
    For i As Integer = 0 To sourceProperties.Count - 1
      destinationProperties.Item(i).SetValue(destination, Nothing)

      If destinationProperties.Item(i).Name = sourceProperties.Item(i).Name Then
        destinationProperties.Item(i).SetValue(destination, sourceProperties.Item(i).GetValue(Me))
      End If
    Next
  End Sub

  ''' <summary>
  ''' This also overwrites the destination's path. The project's JobNumber setter marks it Dirty
  ''' only when the job number differs; the other fields leave Dirty unchanged.
  ''' </summary>
  Public Sub CopyToProject(ByVal destination As Project)
    With destination
      .ProjectPath = _projectPath
      .JobNumber = _jobNumber
      .Title = _title
      .[Structure] = _structure
      .Engineer = _engineer
      .Client = _client
      .Notes = _notes
      .Created = _created
      .LastModified = _lastModified
    End With
  End Sub

  ''' <summary>
  ''' This follows the same rule as Project.CompareTo: only string properties, matched by position,
  ''' are compared. Any difference gives -1 and none gives 0, so it cannot be used to sort headers.
  ''' Nothing and "" compare as equal, and an obj that is not a ProjectHeader throws on the cast.
  ''' </summary>
  Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
    ' Compare all items
    Dim compareSourceProperties As ComponentModel.PropertyDescriptorCollection = ComponentModel.TypeDescriptor.GetProperties(Me)
    Dim compareDestinationProperties As ComponentModel.PropertyDescriptorCollection = ComponentModel.TypeDescriptor.GetProperties(CType(obj, ProjectHeader))

    ' Loop through each of the properties comparing the string items
    For i As Integer = 0 To compareSourceProperties.Count - 1
      If compareSourceProperties.Item(i).Name = compareDestinationProperties.Item(i).Name Then
        Dim propertyType As String = compareSourceProperties.Item(i).PropertyType.Name.ToUpper
        If propertyType = "STRING" Then
          If CStr(compareSourceProperties.Item(i).GetValue(Me)) <> CStr(compareDestinationProperties.Item(i).GetValue(obj)) Then
            Return -1
          End If
        End If
      Else
        Return -1
      End If
    Next

    Return Nothing
  End Function

End Class
