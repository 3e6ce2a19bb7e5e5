' The test classes build Windows Forms controls, which Mono's native drawing does not survive
' on parallel threads: they run one after the other.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Helpers the grid's test classes share.
Friend Module GridTestHelpers
	Friend Function Column(ByVal grid As UltraGrid, ByVal key As String) As UltraGridColumn
		Return grid.DisplayLayout.Bands(0).Columns(key)
	End Function

	' A grid bound to the table, with the column of the key merged.
	Friend Function CreateMergedGrid(ByVal table As DataTable, ByVal mergedKey As String) As UltraGrid
		Dim grid As New UltraGrid
		grid.Size = New Size(360, 170)
		grid.DataSource = table
		Column(grid, mergedKey).MergedCellStyle = MergedCellStyle.Always
		Return grid
	End Function

	Friend Function DataArea(ByVal grid As UltraGrid) As DataAreaUIElement
		grid.DisplayLayout.UIElement.VerifyChildElements()
		Return grid.DisplayLayout.UIElement.DataArea
	End Function

	Friend Function RowElement(ByVal grid As UltraGrid, ByVal row As UltraGridRow) As RowUIElement
		Return DirectCast(DataArea(grid).GetDescendant(GetType(RowUIElement), row), RowUIElement)
	End Function

	Friend Function CellElement(ByVal grid As UltraGrid, ByVal row As UltraGridRow, ByVal key As String) As CellUIElement
		Return DirectCast(RowElement(grid, row).GetDescendant(GetType(CellUIElement), Column(grid, key)), CellUIElement)
	End Function

	Friend Function Render(ByVal grid As UltraGrid) As Bitmap
		Dim bmp As New Bitmap(grid.Width, grid.Height)
		grid.DrawToBitmap(bmp, New Rectangle(Point.Empty, grid.Size))
		Return bmp
	End Function

	' A left-button mouse event through the grid's own handling: method is the control's
	' OnMouseDown, OnMouseMove or OnMouseUp.
	Friend Sub SendMouse(ByVal grid As UltraGrid, ByVal method As String, ByVal point As Point)
		Dim args As New MouseEventArgs(MouseButtons.Left, 1, point.X, point.Y, 0)
		GetType(Control).GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, New Object() {args})
	End Sub
End Module
