''' <summary>
''' Checks how the grid joins runs of equal consecutive values in a column into one element that
''' spans several rows. The tests cover which rows a run covers, how the element answers lookups and
''' hit tests, how selection, focus rects and borders are painted, and how it behaves when scrolled.
''' Each test builds its own grid, so the tests share no state. They read the element tree through
''' DataArea, RowElement and CellElement, or render to a bitmap and sample pixels. Mouse input goes
''' through SendMouse and scrolling through the grid's own vertical scroll bar, so the grid handles
''' both as it would for a user.
''' </summary>
Public Class MergedCellTests
	#Region "Helpers"
	' City runs: Berlin rows 0-2, Rome rows 4-5. Active runs: rows 0-1, 2-3, 4-5.
	Private Shared Function CreateGrid() As UltraGrid
		Dim table As New DataTable
		table.Columns.Add("City", GetType(String))
		table.Columns.Add("Name", GetType(String))
		' The Boolean column is left unmerged here; tests that need its runs set its
		' MergedCellStyle themselves.
		table.Columns.Add("Active", GetType(Boolean))
		table.Rows.Add("Berlin", "Anna", True)
		table.Rows.Add("Berlin", "Ben", True)
		table.Rows.Add("Berlin", "Carl", False)
		table.Rows.Add("Paris", "Dora", False)
		table.Rows.Add("Rome", "Emil", True)
		table.Rows.Add("Rome", "Fay", True)
		' Oslo follows Rome with no equal neighbour, so row 6 belongs to no run in either column.
		table.Rows.Add("Oslo", "Gus", False)

		Return CreateMergedGrid(table, "City")
	End Function

	''' <summary>
	''' Collects one column's merged elements among the data area's direct children, in child order;
	''' the tests take index 0 as Berlin and 1 as Rome.
	''' </summary>
	Private Shared Function MergedElements(ByVal grid As UltraGrid, ByVal key As String) As List(Of MergedCellUIElement)
		Dim result As New List(Of MergedCellUIElement)
		For Each child As UIElement In DataArea(grid).ChildElements
			Dim merged As MergedCellUIElement = TryCast(child, MergedCellUIElement)
			If merged IsNot Nothing AndAlso merged.Column.Key = key Then result.Add(merged)
		Next
		Return result
	End Function

	' A pixel near the right edge of the cell, clear of the left-aligned text.
	Private Shared Function CellColor(ByVal bmp As Bitmap, ByVal cellElem As CellUIElement) As Integer
		Dim r As Rectangle = cellElem.Rect
		' ToArgb lets the result be compared directly with SystemColors values converted the same
		' way.
		Return bmp.GetPixel(r.Right - 6, r.Y + r.Height \ 2).ToArgb()
	End Function

	''' <summary>
	''' Counts pixels on line y from x1 to x2 inclusive with brightness under 0.2; a focus rect
	''' drawn across a cell yields many of them, a plain back colour none.
	''' </summary>
	Private Shared Function CountDark(ByVal bmp As Bitmap, ByVal y As Integer, ByVal x1 As Integer, ByVal x2 As Integer) As Integer
		Dim count As Integer = 0
		For x As Integer = x1 To x2
			If bmp.GetPixel(x, y).GetBrightness() < 0.2 Then count += 1
		Next
		Return count
	End Function

	''' <summary>
	''' Returns Nothing when the grid holds no vertical bar, and ScrollTo would then fail on the
	''' Nothing.
	''' </summary>
	Private Shared Function VerticalScrollBar(ByVal grid As UltraGrid) As VScrollBar
		For Each control As Control In grid.Controls
			If TypeOf control Is VScrollBar Then Return DirectCast(control, VScrollBar)
		Next
		Return Nothing
	End Function

	Private Shared Sub ScrollTo(ByVal grid As UltraGrid, ByVal rowIndex As Integer)
		' Setting the bar's Value scrolls the rows; after ScrollTo(grid, 1) the tests treat row 1
		' as the first row in view.
		VerticalScrollBar(grid).Value = rowIndex
	End Sub
	#End Region 'Helpers

	#Region "Features"
	<Fact>
	Public Sub MergedRunGetsOneElementOverItsRowsWithTheStartRowsValue()
		Dim grid As UltraGrid = CreateGrid()
		Dim elements As List(Of MergedCellUIElement) = MergedElements(grid, "City")

		' Only Berlin (rows 0-2) and Rome (rows 4-5) qualify; Paris and Oslo stand alone.
		Assert.Equal(2, elements.Count)
		Dim berlin As MergedCellUIElement = elements(0)
		' An element's Row is always its run's start row, not a later row of the run.
		Assert.Same(grid.Rows(0), berlin.Row)
		Assert.Same(grid.Rows(4), elements(1).Row)
		Assert.Equal(3, berlin.RowElements.Count)
		For i As Integer = 0 To 2
			Assert.Same(RowElement(grid, grid.Rows(i)), berlin.RowElements(i))
			Assert.Same(berlin, CellElement(grid, grid.Rows(i), "City").MergedCellElement)
		Next
		' Paris, row 3, has no equal neighbour, so its cell links to no merged element.
		Assert.Null(CellElement(grid, grid.Rows(3), "City").MergedCellElement)

		' The element spans the three rows and draws the start row's value through its editor.
		Dim first As Rectangle = RowElement(grid, grid.Rows(0)).Rect, last As Rectangle = RowElement(grid, grid.Rows(2)).Rect
		Assert.Equal(first.Y, berlin.Rect.Y)
		Assert.Equal(last.Bottom, berlin.Rect.Bottom)
		' The first child hosts the editor; its owner reads the value through the context, giving
		' the start row's "Berlin".
		Dim embeddable As EmbeddableUIElementBase = DirectCast(berlin.ChildElements(0), EmbeddableUIElementBase)
		Assert.IsType(Of TextEditor)(embeddable.Editor)
		Assert.Equal("Berlin", embeddable.Owner.GetValue(embeddable.OwnerContext))
	End Sub

	<Fact>
	Public Sub ImageValueIsDrawnWithTheLayoutsImageRenderer()
		Dim table As New DataTable
		table.Columns.Add("Photo", GetType(Object))
		' One image instance in two rows gives two equal values, hence a run of two.
		Dim image As New Bitmap(8, 8)
		table.Rows.Add(image)
		table.Rows.Add(image)
		Dim grid As New UltraGrid
		grid.Size = New Size(200, 120)
		grid.DataSource = table
		Column(grid, "Photo").MergedCellStyle = MergedCellStyle.Always

		Dim merged As MergedCellUIElement = MergedElements(grid, "Photo")(0)
		' For an image the embedded editor is the layout's own ImageRenderer, not a TextEditor as
		' for text.
		Assert.Same(grid.DisplayLayout.ImageRenderer, DirectCast(merged.ChildElements(0), EmbeddableUIElementBase).Editor)
	End Sub

	<Fact>
	Public Sub PartlySelectedRunPaintsTheSelectedRowsPartSelected()
		Dim grid As UltraGrid = CreateGrid()
		grid.Rows(1).Selected = True
		Dim bmp As Bitmap = Render(grid)

		Dim highlight As Integer = SystemColors.Highlight.ToArgb(), window As Integer = SystemColors.Window.ToArgb()
		' Each City cell in the run is painted by its own row's selection, so only row 1 shows the
		' highlight.
		Assert.Equal(window, CellColor(bmp, CellElement(grid, grid.Rows(0), "City")))
		Assert.Equal(highlight, CellColor(bmp, CellElement(grid, grid.Rows(1), "City")))
		Assert.Equal(window, CellColor(bmp, CellElement(grid, grid.Rows(2), "City")))

		' With every row of the run selected the whole run is drawn selected.
		grid.Rows(0).Selected = True
		' Row 2 is covered by selecting only its City cell; together with rows 0 and 1 that still
		' counts as the whole run selected.
		grid.Rows(2).Cells(Column(grid, "City")).Selected = True
		bmp = Render(grid)
		For i As Integer = 0 To 2
			Assert.Equal(highlight, CellColor(bmp, CellElement(grid, grid.Rows(i), "City")))
		Next
	End Sub

	<Fact>
	Public Sub ClickOnAMergedCellActivatesTheCellUnderTheMouseAndItGetsTheFocusRect()
		Dim grid As UltraGrid = CreateGrid()
		Dim cellElem As CellUIElement = CellElement(grid, grid.Rows(2), "City")
		Dim r As Rectangle = cellElem.Rect
		' The point lies 5 px right and 3 px down inside row 2's City cell, within the Berlin
		' element; the click resolves to row 2, not the run's start row.
		SendMouse(grid, "OnMouseDown", New Point(r.X + 5, r.Y + 3))

		Dim cell As UltraGridCell = grid.Rows(2).Cells(Column(grid, "City"))
		Assert.Same(cell, grid.DisplayLayout.ActiveCell)
		Assert.True(cell.Selected)

		' The focus rect lies on the active cell inside the merged element's borders.
		Dim inner As Rectangle = CellElement(grid, grid.Rows(2), "City").RectInsideBorders
		Assert.True(CountDark(Render(grid), inner.Y, inner.X + 10, inner.Right - 10) > 10)
	End Sub

	<Fact>
	Public Sub PublicElementAnswersForTheMerge()
		Dim grid As UltraGrid = CreateGrid()
		Dim city As UltraGridColumn = Column(grid, "City")
		Dim area As DataAreaUIElement = DataArea(grid)

		' Row 3 belongs to no run, so building an element for it throws.
		Dim ex As InvalidOperationException = Assert.Throws(Of InvalidOperationException)(Function() New MergedCellUIElement(area, grid.Rows(3), city))
		Assert.Contains("not merged", ex.Message)

		' Built from row 2, the element still takes the run's start row and that row's cell.
		Dim created As New MergedCellUIElement(area, grid.Rows(2), city)
		Assert.Same(grid.Rows(0), created.Row)
		Assert.Same(grid.Rows(0).Cells(city), created.Cell)

		' Any row of the run finds the run's element; a row outside it does not.
		Dim berlin As MergedCellUIElement = MergedElements(grid, "City")(0)
		Assert.Same(grid.Rows(0), berlin.GetContext(GetType(UltraGridRow), False))
		Assert.Same(grid.Rows(0).Cells(city), berlin.GetContext(GetType(UltraGridCell), False))
		Assert.Same(berlin, area.GetDescendant(GetType(MergedCellUIElement), New Object() {grid.Rows(2)}))
		Assert.Same(berlin, area.GetDescendant(GetType(MergedCellUIElement), New Object() {grid.Rows(1).Cells(city)}))
		Assert.Null(area.GetDescendant(GetType(MergedCellUIElement), New Object() {grid.Rows(3)}))
		' A plain value such as the run's text is no context the element answers to.
		Assert.Null(area.GetDescendant(GetType(MergedCellUIElement), New Object() {"Berlin"}))

		Dim r As Rectangle = berlin.Rect
		' 5 px above the bottom edge hits the element; 5 px below it misses.
		Assert.True(berlin.Contains(New Point(r.X + 5, r.Bottom - 5), False))
		Assert.False(berlin.Contains(New Point(r.X + 5, r.Bottom + 5), False))
	End Sub
	#End Region 'Features

	#Region "Rules"
	<Fact>
	Public Sub RunsNeedTwoEqualConsecutiveValues()
		Dim grid As UltraGrid = CreateGrid()
		Dim city As UltraGridColumn = Column(grid, "City"), active As UltraGridColumn = Column(grid, "Active")

		Assert.Null(city.GetMergedCell(grid.Rows(3)))
		Assert.True(city.AreCellsMerged(grid.Rows(0), grid.Rows(2)))
		' Rows 2 and 4 hold Berlin and Rome, so they share no run even though both are merged.
		Assert.False(city.AreCellsMerged(grid.Rows(2), grid.Rows(4)))
		' A row compared with itself counts as merged only when it lies in a run.
		Assert.False(city.AreCellsMerged(grid.Rows(3), grid.Rows(3)))
		' A different value between equal ones starts a new run.
		active.MergedCellStyle = MergedCellStyle.Always
		' Rows 2 and 3 are both False and form a run; rows 1 and 2 are True then False.
		Assert.True(active.AreCellsMerged(grid.Rows(2), grid.Rows(3)))
		Assert.False(active.AreCellsMerged(grid.Rows(1), grid.Rows(2)))
		Assert.Equal(3, MergedElements(grid, "Active").Count)
		' A column that does not merge has no runs.
		Assert.Null(Column(grid, "Name").GetMergedCell(grid.Rows(0)))
	End Sub

	<Fact>
	Public Sub ChangedValuesRebuildTheRuns()
		Dim grid As UltraGrid = CreateGrid()
		Dim table As DataTable = DirectCast(grid.DataSource, DataTable)
		' Changing Paris to Berlin joins row 3 to the first run, making it four rows, with no
		' refresh call on the grid.
		table.Rows(3)("City") = "Berlin"

		Assert.True(Column(grid, "City").AreCellsMerged(grid.Rows(0), grid.Rows(3)))
		Assert.Equal(4, MergedElements(grid, "City")(0).RowElements.Count)
	End Sub

	<Fact>
	Public Sub ScrolledOffStartClipsTheElementToTheRowsInView()
		Dim grid As UltraGrid = CreateGrid()
		ScrollTo(grid, 1)
		Dim berlin As MergedCellUIElement = MergedElements(grid, "City")(0)
		Dim firstRow As Rectangle = RowElement(grid, grid.Rows(1)).Rect

		' The element keeps the run's full height, with its top above the first row in view.
		Assert.Equal(2, berlin.RowElements.Count)
		' Only rows 1 and 2 keep row elements, yet the element's top reaches above the first row
		' in view.
		Assert.True(berlin.Rect.Y < firstRow.Y)
		Assert.Equal(RowElement(grid, grid.Rows(2)).Rect.Bottom, berlin.Rect.Bottom)
		' Contains rejects a point 2 px above the first row in view, in the part scrolled away.
		Assert.False(berlin.Contains(New Point(berlin.Rect.X + 5, firstRow.Y - 2), False))
		Assert.True(berlin.Contains(New Point(berlin.Rect.X + 5, firstRow.Y + 2), False))

		' The part above the rows, over the header, is not painted.
		grid.Rows(1).Selected = True
		grid.Rows(2).Selected = True
		Dim bmp As Bitmap = Render(grid)
		' Although both rows in view are selected, 4 px above the first row the pixel keeps the
		' control colour of the header, while 4 px below it is highlight.
		Assert.Equal(SystemColors.Control.ToArgb(), bmp.GetPixel(berlin.Rect.Right - 6, firstRow.Y - 4).ToArgb())
		Assert.Equal(SystemColors.Highlight.ToArgb(), bmp.GetPixel(berlin.Rect.Right - 6, firstRow.Y + 4).ToArgb())
	End Sub

	<Fact>
	Public Sub ContentAreaPlacesTheValueInTheVirtualOrTheVisibleRect()
		Dim grid As UltraGrid = CreateGrid()
		ScrollTo(grid, 1)
		Dim firstRow As Rectangle = RowElement(grid, grid.Rows(1)).Rect

		Dim berlin As MergedCellUIElement = MergedElements(grid, "City")(0)
		' By default the content fills the whole element inside its borders, including the part
		' scrolled out of view.
		Assert.Equal(berlin.RectInsideBorders, berlin.ChildElements(0).Rect)

		Column(grid, "City").MergedCellContentArea = MergedCellContentArea.VisibleRect
		berlin = MergedElements(grid, "City")(0)
		Dim content As Rectangle = berlin.ChildElements(0).Rect
		' With VisibleRect the content starts one pixel below the first row's top, inside the
		' border, and still ends at the element's inner bottom.
		Assert.Equal(firstRow.Y + 1, content.Y)
		Assert.Equal(berlin.RectInsideBorders.Bottom, content.Bottom)
		Assert.True(grid.DisplayLayout.UIElement.DataArea.dontUseUseScrollWindow)
	End Sub

	<Fact>
	Public Sub BorderSidesFollowCanMergeAdjacentBorders()
		Dim grid As UltraGrid = CreateGrid()
		Column(grid, "Active").MergedCellStyle = MergedCellStyle.Always
		Dim layout As UltraGridLayout = grid.DisplayLayout

		' Dotted and Solid can share a line; Inset never merges, and two None styles do not
		' either.
		Assert.True(layout.CanMergeAdjacentBorders(UIElementBorderStyle.Dotted, UIElementBorderStyle.Solid))
		Assert.False(layout.CanMergeAdjacentBorders(UIElementBorderStyle.Solid, UIElementBorderStyle.Inset))
		Assert.False(layout.CanMergeAdjacentBorders(UIElementBorderStyle.None, UIElementBorderStyle.None))

		' Merging borders: the row area's frame serves the first and last column's outer side,
		' and the clip leaves out the rows' top and bottom lines.
		Dim berlin As MergedCellUIElement = MergedElements(grid, "City")(0)
		' City is the first column and Active the last, so each leaves out its outer side.
		Assert.Equal(Border3DSide.All And Not Border3DSide.Left, berlin.BorderSides)
		Assert.Equal(Border3DSide.All And Not Border3DSide.Right, MergedElements(grid, "Active")(0).BorderSides)
		' The clip removes the element's top line, so Contains rejects a point on Rect.Y.
		Assert.False(berlin.Contains(New Point(berlin.Rect.X + 5, berlin.Rect.Y), False))

		' Inset borders do not merge: every side is drawn and rows do not share a line.
		grid.DisplayLayout.Bands(0).BorderStyleCell = UIElementBorderStyle.Inset
		berlin = MergedElements(grid, "City")(0)
		Assert.Equal(Border3DSide.All, berlin.BorderSides)
		' Row 1's top equals row 0's bottom, with no one-pixel overlap.
		Assert.Equal(RowElement(grid, grid.Rows(0)).Rect.Bottom, RowElement(grid, grid.Rows(1)).Rect.Y)
	End Sub

	<Fact>
	Public Sub TheLastPageEndsWithTheLastRowAfterTheBorderStyleChanges()
		Dim grid As UltraGrid = CreateGrid()
		' Four rows fit with merging borders, three without.
		grid.Height = 5 * grid.DisplayLayout.RowHeight - 4
		grid.DisplayLayout.Bands(0).BorderStyleCell = UIElementBorderStyle.Inset

		' The scroll bar's last value shows the last page.
		Dim bar As VScrollBar = VerticalScrollBar(grid)
		' Maximum - LargeChange + 1 is the highest Value the bar can reach by dragging; for
		' instance Maximum 6 with LargeChange 3 gives 4.
		bar.Value = bar.Maximum - bar.LargeChange + 1
		Assert.True(RowElement(grid, grid.Rows(6)).Rect.Bottom <= DataArea(grid).Rect.Bottom)
	End Sub

	<Fact>
	Public Sub ActiveRowWithoutActiveCellInsideAMergeGetsTheFocusRect()
		Dim grid As UltraGrid = CreateGrid()
		' Setting only ActiveRow leaves no active cell; row 5 lies inside the Rome run.
		grid.DisplayLayout.ActiveRow = grid.Rows(5)
		Dim inner As Rectangle = RowElement(grid, grid.Rows(5)).ChildElements(0).RectInsideBorders
		Dim rome As Rectangle = MergedElements(grid, "City")(1).Rect
		Dim bmp As Bitmap = Render(grid)
		' The dark pixels are counted across the Rome element's width on the row's top inner line.
		Assert.True(CountDark(bmp, inner.Y, rome.X + 10, rome.Right - 10) > 10)

		' Outside a merge the active row alone draws none.
		grid.DisplayLayout.ActiveRow = grid.Rows(3)
		inner = RowElement(grid, grid.Rows(3)).ChildElements(0).RectInsideBorders
		' Row 3 lies in no run, so the line from 10 to 90 px into the row holds no dark pixel.
		Assert.Equal(0, CountDark(Render(grid), inner.Y, inner.X + 10, inner.X + 90))
	End Sub
	#End Region 'Rules
End Class
