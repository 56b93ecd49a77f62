Imports System.IO
Imports TallaTra.Solrorel.Sections

Namespace My

  ''' <summary>
  ''' The program's start: the section catalogue is imported once from the shipped Data folder,
  ''' before any project is made or opened, and the main window is shown.
  ''' </summary>
  Partial Friend Class MyApplication

    Protected Overrides Sub OnCreateMainForm()
      Dim data As String = Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "Data")
      Sections.Sections.SharedInstance.Import(Path.Combine(data, "Sections.xml"), Path.Combine(data, "Sections.xsd"), _
        Path.Combine(data, "WindUplift.xml"), Path.Combine(data, "WindUplift.xsd"))
      Me.MainForm = New MainWindow
    End Sub

  End Class

End Namespace
