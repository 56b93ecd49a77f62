Imports System.IO

''' <summary>
''' Imports the shipped section catalogue once, as the program's start does, before a test makes
''' or opens a project.
''' </summary>
Friend Module Catalogue

  Private _imported As Boolean
  Private ReadOnly _lock As New Object

  ''' <summary>What the import's validation handler wrote to the console.</summary>
  Friend ImportMessages As String = ""

  Friend ReadOnly Property DataFolder() As String
    Get
      Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")
    End Get
  End Property

  Friend Sub EnsureImported()
    SyncLock _lock
      If _imported Then Return
      Dim console As TextWriter = System.Console.Out
      Dim messages As New StringWriter
      System.Console.SetOut(messages)
      Try
        TallaTra.Solrorel.Sections.Sections.SharedInstance.Import( _
          Path.Combine(DataFolder, "Sections.xml"), Path.Combine(DataFolder, "Sections.xsd"), _
          Path.Combine(DataFolder, "WindUplift.xml"), Path.Combine(DataFolder, "WindUplift.xsd"))
      Finally
        System.Console.SetOut(console)
      End Try
      ImportMessages = messages.ToString()
      _imported = True
    End SyncLock
  End Sub

End Module
