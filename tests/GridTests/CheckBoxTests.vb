''' <summary>
''' Drives a grid whose Boolean Done column is merged, sending mouse messages to the grid and
''' checking the active cell, edit mode, the stored values and how the merged element is laid out.
''' CreateGrid gives two runs, True in rows 0-1 and False in rows 2-3, and can make the column
''' read-only. DoneValues reads the bound DataTable, and Wants calls the merged element's non-public
''' WantsInputNotification by reflection.
''' </summary>
Public Class CheckBoxTests
	#Region "Helpers"
	' Done runs: True rows 0-1, False rows 2-3.
	Private Shared Function CreateGrid(ByVal readOnlyDone As Boolean) As UltraGrid
		Dim table As New DataTable
		table.Columns.Add("Name", GetType(String))
		table.Columns.Add("Done", GetType(Boolean))
		table.Rows.Add("Anna", True)
		table.Rows.Add("Ben", True)
		table.Rows.Add("Carl", False)
		table.Rows.Add("Dora", False)
		' The column's descriptor reports this as IsReadOnly, which keeps its check out of edit
		' mode.
		table.Columns("Done").ReadOnly = readOnlyDone

		Return CreateMergedGrid(table, "Done")
	End Function

	Private Shared Function DoneValues(ByVal grid As UltraGrid) As String
		Dim values As New List(Of String)
		For Each row As DataRow In DirectCast(grid.DataSource, DataTable).Rows
			' Read from the DataTable rather than the cells, so asserts see what the editor
			' stored; the start state is "True True False False".
			values.Add(row("Done").ToString())
		Next
		Return String.Join(" ", values)
	End Function

	Private Shared Function CenterOf(ByVal grid As UltraGrid, ByVal rowIndex As Integer, ByVal key As String) As Point
		Dim r As Rectangle = CellElement(grid, grid.Rows(rowIndex), key).Rect
		' Integer halves, e.g. a rect at X 10 with width 101 gives X 60.
		Return New Point(r.X + r.Width \ 2, r.Y + r.Height \ 2)
	End Function

	Private Shared Sub Click(ByVal grid As UltraGrid, ByVal point As Point)
		SendMouse(grid, "OnMouseDown", point)
		SendMouse(grid, "OnMouseUp", point)
	End Sub

	Private Shared Function Wants(ByVal elem As MergedCellUIElement, ByVal inputType As UIElementInputType, ByVal point As Point) As Boolean
		' Looked up by name among non-public instance methods and invoked with the input type and
		' point.
		Dim method As Reflection.MethodInfo = GetType(MergedCellUIElement).GetMethod("WantsInputNotification", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
		Return CBool(method.Invoke(elem, New Object() {inputType, point}))
	End Function
	#End Region 'Helpers

	#Region "Features"
	<Fact>
	Public Sub ClickOnTheSecondRowOfAMergedCheckRunEditsAndTogglesThatCell()
		Dim grid As UltraGrid = CreateGrid(False)
		Dim cell As UltraGridCell = grid.Rows(1).Cells(Column(grid, "Done"))
		Dim point As Point = CenterOf(grid, 1, "Done")

		' Only the mouse down is sent, so the state between down and up can be checked.
		SendMouse(grid, "OnMouseDown", point)
		Assert.True(cell.IsInEditMode)
		Assert.Same(cell, grid.DisplayLayout.ActiveCell)
		' The next layout cuts the cell out of the merged element; it draws its own check, in
		' edit mode, and the mouse up reaches that check.
		Dim cellElem As CellUIElement = CellElement(grid, grid.Rows(1), "Done")
		Dim merged As MergedCellUIElement = CellElement(grid, grid.Rows(0), "Done").MergedCellElement
		Assert.Null(cellElem.MergedCellElement)
		Assert.NotNull(merged)
		Using region As Region = merged.Region
			' The cell in edit mode is cut out of the merged region, so the point falls outside
			' it.
			Assert.False(region.IsVisible(point))
		End Using
		Assert.True(cellElem.FindEmbeddableUIElement(False).IsInEditMode)

		SendMouse(grid, "OnMouseUp", point)
		' Row 1 toggles from True to False, leaving row 0 alone in the True run and rows 1-3 in
		' one False run.
		Assert.Equal("True False False False", DoneValues(grid))
		' The runs are rebuilt: the cell now starts the False run, still in edit mode and cut out.
		Assert.True(Column(grid, "Done").AreCellsMerged(grid.Rows(1), grid.Rows(3)))
		Assert.True(cell.IsInEditMode)
		Assert.Null(CellElement(grid, grid.Rows(1), "Done").MergedCellElement)
	End Sub
	#End Region 'Features

	#Region "Rules"
	<Fact>
	Public Sub ClickInEditModeTogglesBackAndActivatingAnotherCellEndsEditMode()
		Dim grid As UltraGrid = CreateGrid(False)
		Dim cell As UltraGridCell = grid.Rows(1).Cells(Column(grid, "Done"))
		Click(grid, CenterOf(grid, 1, "Done"))
		' The check in edit mode gets the next click itself; activating its cell again keeps
		' edit mode.
		Click(grid, CenterOf(grid, 1, "Done"))
		' The second click toggles row 1 back, so the values match the start.
		Assert.Equal("True True False False", DoneValues(grid))
		Assert.True(cell.IsInEditMode)

		Click(grid, CenterOf(grid, 0, "Name"))
		Assert.False(cell.IsInEditMode)
		Assert.Same(grid.Rows(0).Cells(Column(grid, "Name")), grid.DisplayLayout.ActiveCell)
		' Once edit mode ends, the cell is drawn by the merged element again.
		Assert.NotNull(CellElement(grid, grid.Rows(1), "Done").MergedCellElement)
		Assert.Equal("True True False False", DoneValues(grid))
	End Sub

	<Fact>
	Public Sub ReadOnlyColumnDoesNotEnterEditMode()
		Dim grid As UltraGrid = CreateGrid(True)
		Dim cell As UltraGridCell = grid.Rows(1).Cells(Column(grid, "Done"))
		Click(grid, CenterOf(grid, 1, "Done"))

		Assert.Same(cell, grid.DisplayLayout.ActiveCell)
		' The cell is still activated by the click, but a read-only column keeps it out of edit
		' mode.
		Assert.False(cell.IsInEditMode)
		Assert.Equal("True True False False", DoneValues(grid))
	End Sub

	<Fact>
	Public Sub MergedElementRefusesMouseMoveEnterLeaveUnlessACheckCanEnterEditMode()
		Dim grid As UltraGrid = CreateGrid(True)
		Dim point As Point = CenterOf(grid, 1, "Done")
		Dim merged As MergedCellUIElement = CellElement(grid, grid.Rows(1), "Done").MergedCellElement
		Assert.True(Wants(merged, UIElementInputType.MouseDown, point))
		Assert.True(Wants(merged, UIElementInputType.MouseUp, point))
		' With a read-only column no check can enter edit mode, so only mouse down and up are
		' wanted.
		Assert.False(Wants(merged, UIElementInputType.MouseMove, point))
		Assert.False(Wants(merged, UIElementInputType.MouseEnter, point))
		Assert.False(Wants(merged, UIElementInputType.MouseLeave, point))

		' Over a check that can enter edit mode it wants every input.
		grid = CreateGrid(False)
		merged = CellElement(grid, grid.Rows(1), "Done").MergedCellElement
		' With the column editable, the merged element also wants mouse moves over its check.
		Assert.True(Wants(merged, UIElementInputType.MouseMove, point))
	End Sub
	#End Region 'Rules
End Class
