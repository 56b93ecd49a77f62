Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms
Imports TallaTra.Solrorel.Toolkit5.Projects
Imports TallaTra.Solrorel.Toolkit5.UserControls.DesignView

''' <summary>
''' The design view on a shown form under Xvfb: a 005 building in plan (BayGraphic) with two
''' purlins (PurlinPlanGraphic), at zoom 0.02 so the 40 m page fits in 800 pixels.
''' </summary>
Public Class DesignViewTests
  Implements IDisposable

  ''' <summary>
  ''' At zoom 0.02 the 40 m by 20 m page is 800 by 400 pixels, so this client area leaves room
  ''' beyond the page, where the off-page colour is sampled.
  ''' </summary>
  Private ReadOnly _form As New Form With {.ClientSize = New Size(900, 500)}
  Private ReadOnly _view As New DesignView With {.Dock = DockStyle.Fill}
  Private ReadOnly _surface As DesignSurface
  Private ReadOnly _building As BuildingDimensions
  Private ReadOnly _purlin1, _purlin2 As PurlinPlanGraphic

  ''' <summary>
  ''' xUnit makes a new instance for each fact and disposes it afterwards, so every test starts from
  ''' this same building, two purlins and view, and no state passes between tests.
  ''' </summary>
  Public Sub New()
    ' The catalogue is imported before a building is made, as at the program's start.
    Catalogue.EnsureImported()
    _building = New BuildingDimensions(Nothing)
    With _building
      .RoofType = BuildingDimensions.RoofTypes.DuoPitched
      .LengthOfFaces1And3_mm = 30000 : .LengthOfFaces2And4_mm = 12000
      .WallHeight_mm = 6000 : .ApexHeight_mm = 7000
      .RoofPitch_degrees = 10 : .Face1RoofPitch_degrees = 10 : .Face3RoofPitch_degrees = 10
      ' The counts are set before UpdateFrames and UpdateBaysAlongTheBuilding build from them;
      ' Plan reads the bays, so they must exist first.
      .NumberOfFrames = 2
      .UpdateFrames()
      .BuildingBays.NumberOfBaysAlongTheBuilding = 5
      .BuildingBays.UpdateBaysAlongTheBuilding()
    End With
    ' Both purlins run from x = 6000 to 12000 mm; with the 65 mm flange below the given y, the
    ' first covers y = 3935 to 4000, so clicks at y = 3970 land on it and clicks at 7970 land on
    ' the second.
    _purlin1 = Purlin(6000, 4000)
    _purlin2 = Purlin(6000, 8000)
    _form.Controls.Add(_view)
    ' Single throws unless the view holds exactly one DesignSurface; the tests raise mouse and key
    ' handlers on this surface directly.
    _surface = _view.Controls.OfType(Of DesignSurface)().Single()
    ' Bounds are in page millimetres: 40000 × 0.02 = 800 and 20000 × 0.02 = 400 pixels.
    _view.SurfaceBounds = New Rectangle(0, 0, 40000, 20000)
    ' Every 5000 mm is every 100 pixels at this zoom, so pixel column 100 lies on a grid line.
    _view.GridSize = 5000
    _view.Zoom = 0.02F
    ' The plan is added before the purlins, and the drawing tests expect the purlin outline to
    ' show over it.
    _view.DrawingObjects.Add(Plan(_building))
    _view.DrawingObjects.Add(_purlin1)
    _view.DrawingObjects.Add(_purlin2)
    _view.SurfaceVisible = True
    ' DoEvents handles the messages queued by Show, so handles exist and the form is laid out
    ' before any fact draws or sends keys.
    _form.Show()
    Application.DoEvents()
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    _form.Dispose()
  End Sub

  ''' <summary>
  ''' Builds the plan from the bay sizes in bay order; along(0) makes this throw for a building with
  ''' no bays, and the arguments follow the graphic's constructor by position, so their order
  ''' matters.
  ''' </summary>
  Private Shared Function Plan(ByVal b As BuildingDimensions) As BayGraphic
    Dim along As Single() = b.BuildingBays.AlongTheBuildingBays.Cast(Of Bay)().Select(Function(bay) bay.BaySize_mm).ToArray()
    Return New BayGraphic(along.Length, 0, New Single() {}, 0, along(0), along, b.LengthOfFaces1And3_mm, b.LengthOfFaces2And4_mm, b.RoofPitch_degrees, _
      b.Face1RoofPitch_degrees, b.Face3RoofPitch_degrees, b.WallHeight_mm, b.ApexHeight_mm, b.RoofType, b.HippedRoofPitch_degrees)
  End Function

  ''' <summary>A 6 m purlin, 65 mm flange, from x = 6000 at the given y (its lower edge).</summary>
  Private Shared Function Purlin(ByVal x As Double, ByVal y As Double) As PurlinPlanGraphic
    Dim p As New PurlinPlanGraphic(New TallaTra.Drawing.Point3DR(x, y, 0), New TallaTra.Drawing.Point3DR(x + 6000, y, 0))
    p.FlangeWidth_mm = 65
    Return p
  End Function

  ''' <summary>
  ''' Finds the non-public instance method by name whose one parameter has exactly e's runtime type
  ''' and invokes it, so a protected handler such as OnMouseDown runs as if Windows had delivered
  ''' the event; with a wrong name or type, GetMethod returns Nothing and the Invoke call fails.
  ''' </summary>
  Private Shared Sub Raise(ByVal target As Object, ByVal method As String, ByVal e As EventArgs)
    target.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, New Type() {e.GetType()}, Nothing).Invoke(target, New Object() {e})
  End Sub

  ''' <summary>Presses, drags and releases the left button on the surface, in page millimetres.</summary>
  Private Sub Drag(ByVal fromMm As Point, ByVal toMm As Point)
    ' Millimetres become pixels by scaling alone, with CInt rounding: (9000, 3970) at zoom 0.02 is
    ' (180, 79.4), so pixel (180, 79), inside the first purlin's flange at 78.7 to 80 pixels.
    Dim z As Single = _view.Zoom
    Dim a As New Point(CInt(fromMm.X * z), CInt(fromMm.Y * z)), b As New Point(CInt(toMm.X * z), CInt(toMm.Y * z))
    ' When both points are equal, only the press and the release are sent, which the surface takes
    ' as a click.
    Raise(_surface, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, a.X, a.Y, 0))
    ' Two moves: the surface finds what the band holds from the band of the move before.
    If a <> b Then Raise(_surface, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, b.X, b.Y, 0))
    If a <> b Then Raise(_surface, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, b.X, b.Y, 0))
    Raise(_surface, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, b.X, b.Y, 0))
  End Sub

  ''' <summary>
  ''' A toggle button's pushed state is flipped before the click is raised, as a real press does;
  ''' the index is the button's position in the toolbar.
  ''' </summary>
  Private Sub Click(ByVal index As Integer)
    Dim button As ToolBarButton = _view.ToolbarControl.Buttons(index)
    If button.Style = ToolBarButtonStyle.ToggleButton Then button.Pushed = Not button.Pushed
    Raise(_view.ToolbarControl, "OnButtonClick", New ToolBarButtonClickEventArgs(button))
  End Sub

  ''' <summary>
  ''' &amp;H100 is WM_KEYDOWN, with the key code in wParam; PreProcessMessage returns True when the
  ''' view consumed the key, even where nothing then moves.
  ''' </summary>
  Private Function Key(ByVal k As Keys) As Boolean
    Dim m As Message = Message.Create(_view.Handle, &H100, New IntPtr(k), IntPtr.Zero)
    Return _view.PreProcessMessage(m)
  End Function

  <Fact>
  Public Sub ShowsPageGridBuildingAndPurlins()
    ' The bitmap has the surface's client size, so its pixels are surface pixels at zoom 0.02.
    Dim bmp As New Bitmap(_surface.ClientSize.Width, _surface.ClientSize.Height)
    _surface.DrawToBitmap(bmp, _surface.ClientRectangle)
    ' At 0.02 px/mm: a grid line (every 5 m) above the building, the roof plan (from y = 600 mm),
    ' the first purlin's flange outline (3935 to 4000 mm) over it, and beyond the page the
    ' non-printing colour.
    Assert.Equal(Color.LightBlue.ToArgb(), bmp.GetPixel(100, 5).ToArgb())
    ' Pixel (200, 60) is (10000, 3000) mm, inside the roof plan's fill.
    Assert.Equal(Color.PowderBlue.ToArgb(), bmp.GetPixel(200, 60).ToArgb())
    ' Column 180 is x = 9000 mm on the first purlin; its edge at 3935 mm falls at 78.7 pixels, so
    ' rows 78 to 80 are searched to allow for how the outline rounds.
    Assert.Contains(Color.Black.ToArgb(), Enumerable.Range(78, 3).Select(Function(y) bmp.GetPixel(180, y).ToArgb()))
    ' Pixel (850, 450) is (42500, 22500) mm, beyond the 40 by 20 m page.
    Assert.Equal(Color.Gray.ToArgb(), bmp.GetPixel(850, 450).ToArgb())
  End Sub

  <Fact>
  Public Sub ArrowKeyOnTheFocusedSurfaceKeepsTheFocus()
    ' With the purlin selected and the surface focused, one right arrow moves the purlin 1 mm,
    ' from x = 6000 to 6001.
    _view.SelectedObject = _purlin1
    _surface.Focus()
    Assert.True(_surface.PreProcessMessage(Message.Create(_surface.Handle, &H100, New IntPtr(Keys.Right), IntPtr.Zero)))
    Assert.Equal(New Point(6001, 4000), _purlin1.Position)
    Assert.True(_surface.Focused)
  End Sub

  <Fact>
  Public Sub ArrowKeyMovesOnlyTheSelectionSetAfterAClick()
    ' A click at (9000, 3970) mm selects the first purlin; setting SelectedObject afterwards must
    ' replace that selection, not add to it.
    Drag(New Point(9000, 3970), New Point(9000, 3970))
    _view.SelectedObject = _purlin2
    Assert.True(Key(Keys.Right))
    Assert.Equal(New Point(6000, 4000), _purlin1.Position)
    Assert.Equal(New Point(6001, 8000), _purlin2.Position)
  End Sub

  <Fact>
  Public Sub ShapesFoundByTagKeepTheirContainer()
    ' New objects are used as tags, so a match can only come from the tag that was set.
    Dim tag1 As New Object, tag2 As New Object
    _purlin1.Tag = tag1
    _purlin2.Tag = tag2
    Assert.Same(_purlin1, _view.FindAnyObjectsWithTags(New Object() {tag1})(0))
    Assert.Same(_purlin2, _view.FindVisibleObjectsWithTags(New Object() {tag2})(0))
    Assert.Same(_view.DrawingObjects, _purlin1.Container)
    Assert.Same(_view.DrawingObjects, _purlin2.Container)
  End Sub

  <Fact>
  Public Sub DeleteAllObjectsEmptiesTheSelection()
    _view.SelectedObject = _purlin1
    ' DeleteAllObjects must clear the selection as well, so the arrow key that follows is consumed
    ' but moves nothing.
    _view.DeleteAllObjects()
    Assert.Equal(0, _view.SelectedObjects.Count)
    Assert.True(Key(Keys.Right))
    Assert.Equal(New Point(6000, 4000), _purlin1.Position)
  End Sub

  <Fact>
  Public Sub CoverZoneOfATurnedPurlinIsDrawnWhereItLies()
    ' A selected purlin down the page (90 degrees), its cover zone given 1 m either side of it.
    Dim p As New PurlinPlanGraphic(New TallaTra.Drawing.Point3DR(36000, 2000, 0), New TallaTra.Drawing.Point3DR(36000, 14000, 0))
    ' The cover polygon is given in page millimetres.
    p.CoverAreaPolygon = New TallaTra.Drawing.Polygon2DF(New PointF() {New PointF(35000, 2000), New PointF(37000, 2000), New PointF(37000, 14000), New PointF(35000, 14000)})
    p.ViewPurlinCoverZone = True
    p.Selected = True
    ' Pixel x = mm × 0.02, so 35500 and 38000 mm are columns 710 and 760, and y = 8000 mm is row
    ' 160.
    _view.DrawingObjects.Add(p)
    Dim bmp As New Bitmap(_surface.ClientSize.Width, _surface.ClientSize.Height)
    _surface.DrawToBitmap(bmp, _surface.ClientRectangle)
    ' Tinted at x = 35500, y = 8000 mm, in the zone; not at x = 38000 beside it.
    Assert.NotEqual(bmp.GetPixel(760, 160).ToArgb(), bmp.GetPixel(710, 160).ToArgb())
  End Sub

  <Fact>
  Public Sub ZoomAllInOutWindowBackForward()
    Click(5)                                  ' zoom to page
    Dim all As Single = _view.Zoom
    Assert.InRange(all, 0.02F, 0.03F)
    Click(2)                                  ' in
    ' Zoom in adds 0.001 and zoom out takes it away again.
    Assert.Equal(all + 0.001F, _view.Zoom, 5)
    Click(3)                                  ' out
    Assert.Equal(all, _view.Zoom, 5)
    Click(0)                                  ' zoom to window: drag round the first purlin's bay
    ' Drag converts with the current zoom, so the band is drawn at the page zoom; the 6000 by 2000
    ' mm rectangle then gives a zoom between 0.14 and 0.15.
    Drag(New Point(6000, 3000), New Point(12000, 5000))
    Assert.InRange(_view.Zoom, 0.14F, 0.15F)
    ' Click(0) pushed the zoom-to-window toggle, and it must be released once the window is
    ' zoomed.
    Assert.False(_view.ToolbarControl.Buttons(0).Pushed)
    Click(8)                                  ' back
    Assert.Equal(all, _view.Zoom, 5)
    Click(9)                                  ' forward
    Assert.InRange(_view.Zoom, 0.14F, 0.15F)
    ' The same millimetre rectangle given directly must give the same zoom as the dragged window.
    _view.ZoomToRectangle(New Rectangle(6000, 3000, 6000, 2000))
    Assert.InRange(_view.Zoom, 0.14F, 0.15F)
  End Sub

  <Fact>
  Public Sub ClickAndRubberBandSelect()
    Dim changes As New List(Of Integer)
    AddHandler _view.SelectionsChanged, Sub(s, e) changes.Add(e.SelectedObjects.Count)
    Drag(New Point(9000, 7970), New Point(9000, 7970))
    Assert.Same(_purlin2, _view.SelectedObject)
    ' The band covers x = 5000 to 33000 and y = 3000 to 5000 mm, which holds the first purlin (y =
    ' 3935 to 4000) but not the second (7935 to 8000).
    Drag(New Point(33000, 5000), New Point(5000, 3000))    ' from outside the building
    Assert.Equal(New Integer() {1, 1, 1}, changes)
    Assert.Same(_purlin1, _view.SelectedObject)
    Assert.True(_purlin1.Selected)
    Assert.False(_purlin2.Selected)
  End Sub

  <Fact>
  Public Sub DragAndArrowKeyMoveTheSelection()
    Dim moved As Integer
    AddHandler _view.ObjectsMoved, Sub(s, ByRef e) moved += 1
    ' The press lands on the first purlin, so it is picked and dragged at once: (180, 79) to (200,
    ' 99) pixels is 20 pixels, or 1000 mm, each way, so (6000, 4000) becomes (7000, 5000).
    Drag(New Point(9000, 3970), New Point(10000, 4970))
    Assert.Equal(New Point(7000, 5000), _purlin1.Position)
    Assert.True(Key(Keys.Right))
    Assert.Equal(New Point(7001, 5000), _purlin1.Position)
    Assert.Equal(2, moved)
  End Sub

  <Fact>
  Public Sub DeleteKeyRemovesTheSelection()
    _view.SelectedObject = _purlin1
    ' Delete is raised through OnKeyDown rather than PreProcessMessage.
    Raise(_surface, "OnKeyDown", New KeyEventArgs(Keys.Delete))
    Assert.False(_view.DrawingObjects.Contains(_purlin1))
    Assert.True(_view.DrawingObjects.Contains(_purlin2))
    Assert.Equal(0, _view.SelectedObjects.Count)
  End Sub

  <Fact>
  Public Sub ExportAsImageGivesTheFrames()
    ' The plan and purlins are removed first, so the export holds the frames graphic alone, whose
    ' frame width is 12000 / 2 = 6000 mm.
    _view.DeleteAllObjects()
    With _building
      _view.DrawingObjects.Add(New NumberOfFramesGraphic(CInt(.WallHeight_mm), CInt(.LengthOfFaces1And3_mm), CInt(.LengthOfFaces2And4_mm / .NumberOfFrames), _
        .NumberOfFrames, .RoofType, CInt(.RoofPitch_degrees), CInt(.Face1RoofPitch_degrees), CInt(.Face3RoofPitch_degrees), CInt(.RoofPitch_degrees), CInt(.ApexHeight_mm)))
    End With
    ' 801 by 401 is one pixel more each way than the 800 by 400 page at 0.02; columns 60 and 180
    ' are 3000 and 9000 mm, the middles of the two frames.
    Dim image As Bitmap = CType(_view.ExportAsImage(), Bitmap)
    Assert.Equal(New Size(801, 401), image.Size)
    ' Two 6 m frames side by side: each a wall (6 m high) under a gable peaking at its middle.
    Assert.Equal(Color.PowderBlue.ToArgb(), image.GetPixel(60, 100).ToArgb())
    Assert.Equal(Color.PowderBlue.ToArgb(), image.GetPixel(180, 100).ToArgb())
    Assert.Equal(Color.PowderBlue.ToArgb(), image.GetPixel(60, 5).ToArgb())
    ' Where nothing is drawn, the export stays fully transparent.
    Assert.Equal(0, image.GetPixel(5, 5).A)
  End Sub

  <Fact>
  Public Sub EavesBeamSectionInnerWebFollowsTheIndent()
    ' 200 deep, 2 thick, 40 + 10 + 100 + 10 + 40 down the web, indented 10 mm.
    Dim section As New EavesBeamElevationGraphic(Point.Empty, 200, 2, 60, 15, 60, 15, 100, 0, 40, 3, 1, 0, 10, 40, 10)
    ' The web runs 40 + 10 + 100 + 10 = 160 mm before its last 40, so y = 175 lies in that last
    ' part; x = 1 is inside the 2 mm web and x = 3 is just past it.
    Assert.True(section.Path().IsVisible(1, 175))     ' the 2 mm web below the indent
    Assert.False(section.Path().IsVisible(3, 175))    ' inside the section, not steel
  End Sub

  <Fact>
  Public Sub ImageGraphicFromAFileDrawsTheImage()
    Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "ImageGraphicFromAFile.png")
    ' The Using block disposes the Graphics and then the bitmap, after the save.
    Using red As New Bitmap(2, 2), paint As Graphics = Graphics.FromImage(red)
      paint.Clear(Color.Red)
      red.Save(file, Imaging.ImageFormat.Png)
    End Using
    Dim bmp As New Bitmap(40, 40)
    Using g As Graphics = Graphics.FromImage(bmp)
      ' The 2 by 2 image is stretched over the 20 by 20 pixels from (10, 10), so pixel (20, 20) is
      ' in its middle.
      Call New ImageGraphic(New Point(10, 10), New Size(20, 20), file).Draw(g)
    End Using
    Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(20, 20).ToArgb())
  End Sub

  <Fact>
  Public Sub LineGraphicDrawsInTheGivenWidthAndColour()
    Dim bmp As New Bitmap(40, 40)
    Using g As Graphics = Graphics.FromImage(bmp)
      Call New LineGraphic(New Point(5, 20), New Point(35, 20), 6, Color.Red).Draw(g)
    End Using
    ' A 6 pixel red line along y = 20 covers y = 18 as well.
    Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(20, 20).ToArgb())
    Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(20, 18).ToArgb())
  End Sub

  <Fact>
  Public Sub FlatRoofPlanIsDrawn()
    _building.RoofType = BuildingDimensions.RoofTypes.FlatWithSharpEaves
    Dim bmp As New Bitmap(800, 400)
    Using g As Graphics = Graphics.FromImage(bmp)
      ' The scale transform does what the view's zoom does, so a plan drawn in millimetres lands
      ' at 0.02 pixels per mm.
      g.ScaleTransform(0.02F, 0.02F)
      Plan(_building).Draw(g)
    End Using
    ' The plan, 30 m by 12 m from y = 600 mm, is filled at x = 10000, y = 3000 mm.
    Assert.Equal(Color.PowderBlue.ToArgb(), bmp.GetPixel(200, 60).ToArgb())
  End Sub

End Class
