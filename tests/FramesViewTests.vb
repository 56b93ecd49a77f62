Imports System.Linq
Imports System.Windows.Forms
Imports TallaTra.Solrorel.Toolkit5
Imports TallaTra.Solrorel.Toolkit5.Projects
Imports TallaTra.Solrorel.Toolkit5.UserControls.DesignView
Imports TallaTra.Windows.Forms

''' <summary>
''' The Frames view of the main window: the frame's members and its purlin runs in section.
''' </summary>
Public Class FramesViewTests

  <Fact>
  Public Sub FramesShowMembersAndPurlinRunsInSectionAndAClickedRunInTheProperties()
    Using window As MainWindow = MainWindowTests.DesignedWindow()
      Dim tabs As TabControl = window.Controls.OfType(Of TabControl).Single()
      tabs.SelectedIndex = 2
      Dim frames As DesignView = CType(tabs.SelectedTab.Controls(0), DesignView)
      Application.DoEvents()
      ' One column and one rafter each side of the 10 m frame: upright columns on the column lines
      ' and rafters from them at 10 degrees, up to the right and up to the left.
      Dim columns As UniversalColumnAlongGraphic() = frames.DrawingObjects.OfType(Of UniversalColumnAlongGraphic).ToArray()
      With window.CurrentProject.BuildingDimensions
        Assert.Equal(New Integer() {CInt(.OffsetFromFace3_mm), CInt(.LengthOfFaces2And4_mm - .OffsetFromFace1_mm)}, columns.Select(Function(c) c.Position.X))
      End With
      Assert.Equal(New Integer() {-90, -90}, columns.Select(Function(c) CInt(c.Rotation)))
      Assert.Equal(New Integer() {-10, -170}, frames.DrawingObjects.OfType(Of UniversalBeamAcrossGraphic).Select(Function(r) CInt(r.Rotation)))
      ' A section per run, 2.5 m further up the 10 degree slope for the second run.
      Dim sections As PurlinElevationGraphic() = frames.DrawingObjects.OfType(Of PurlinElevationGraphic).ToArray()
      Assert.Equal(2, sections.Length)
      Assert.InRange(sections(1).Position.X - sections(0).Position.X, 2450, 2475)
      Assert.InRange(sections(0).Position.Y - sections(1).Position.Y, 425, 445)
      Assert.Equal("3700", sections(1).DimensionText)
      ' A click inside the upper run's section shows that run.
      Dim centre As New Drawing2D.Matrix
      centre.RotateAt(sections(1).Rotation, sections(1).Position)
      Dim bounds As RectangleF = sections(1).Path.GetBounds()
      Dim at As PointF() = {New PointF(bounds.X + bounds.Width / 2, bounds.Y + bounds.Height / 2)}
      centre.TransformPoints(at)
      MainWindowTests.Mouse(frames, "OnMouseDown", Point.Round(at(0)))
      Dim shown As PropertyView = window.Controls.OfType(Of Panel).Single().Controls.OfType(Of PropertyView).Single()
      Assert.Equal(2, CType(shown.SelectedObject, BayPurlinUIAdaptor).PurlinRunNumber)
    End Using
  End Sub

End Class
