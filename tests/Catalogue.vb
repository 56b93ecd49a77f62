Imports System.IO

''' <summary>
''' Imports the shipped section catalogue once, as the program's start does, before a test makes
''' or opens a project.
''' </summary>
Friend Module Catalogue

  Private _imported As Boolean

  Friend ReadOnly Property DataFolder() As String
    Get
      Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")
    End Get
  End Property

  Friend Sub EnsureImported()
    If _imported Then Return
    TallaTra.Solrorel.Sections.Sections.SharedInstance.Import( _
      Path.Combine(DataFolder, "Sections.xml"), Path.Combine(DataFolder, "Sections.xsd"), _
      Path.Combine(DataFolder, "WindUplift.xml"), Path.Combine(DataFolder, "WindUplift.xsd"))
    _imported = True
  End Sub

End Module
