Imports System.ComponentModel
Imports TallaTra.Solrorel.Sections

Public Class SortedViewTests

  ' The purlin design keeps the first section that passes, so the view must run lightest first
  ' and keep the list's own order between sections of equal weight.
  <Fact>
  Public Sub MultibeamsRunLightestFirstAndKeepListOrderOnTies()
    Dim sections As New MultibeamSections()
    For Each entry As String In New String() {"P200/120:5.2", "P170/120:3.9", "P200/140:5.2", "P140/120:2.8", "P170/140:3.9"}
      Dim section As New MultibeamSection()
      section.SectionReference = entry.Split(":"c)(0)
      section.SelfWeight_W_kgm = CSng(Val(entry.Split(":"c)(1)))
      sections.Add(section)
    Next
    Dim view As New SortedCollectionBase(sections)
    view.ApplySort("SelfWeight_W_kgm", ListSortDirection.Ascending)
    Dim order As New List(Of String)
    For Each section As MultibeamSection In view
      order.Add(section.SectionReference)
    Next
    Assert.Equal(New String() {"P140/120", "P170/120", "P170/140", "P200/120", "P200/140"}, order.ToArray())
  End Sub

End Class
