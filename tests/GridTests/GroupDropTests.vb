Public Class GroupDropTests
	#Region "Helpers"
	' Group G1: A, B, C on level 0 and D on level 1. Group G2: E on level 0; its level 1 is empty.
	Private Shared Function CreateGrid() As UltraGrid
		Dim table As New DataTable
		For Each key As String In New String() {"A", "B", "C", "D", "E"}
			table.Columns.Add(key, GetType(String))
		Next
		table.Rows.Add("a", "b", "c", "d", "e")

		Dim grid As New UltraGrid
		grid.Size = New Size(520, 200)
		grid.DataSource = table
		Dim band As UltraGridBand = grid.DisplayLayout.Bands(0)
		band.LevelCount = 2
		Dim g1 As UltraGridGroup = band.Groups.Add("G1")
		For Each key As String In New String() {"A", "B", "C", "D"}
			band.Columns(key).Group = g1
		Next
		band.Columns("D").Level = 1
		band.Columns("E").Group = band.Groups.Add("G2")
		Return grid
	End Function

	' The group's columns in order with their levels, such as "A0 B0 C0 D1".
	Private Shared Function Order(ByVal grid As UltraGrid, ByVal groupKey As String) As String
		Dim parts As New List(Of String)
		For Each column As UltraGridColumn In grid.DisplayLayout.Bands(0).Groups(groupKey).Columns
			parts.Add(column.Key & column.Level)
		Next
		Return String.Join(" ", parts)
	End Function

	' The rect of a column's or group's header by key, or of a group's empty level as "G2:1".
	Private Shared Function HeaderRect(ByVal grid As UltraGrid, ByVal key As String) As Rectangle
		For Each child As UIElement In DataArea(grid).ChildElements
			Dim name As String = Nothing
			If TypeOf child Is ColumnHeaderUIElement Then name = DirectCast(child, ColumnHeaderUIElement).Header.Column.Key
			If TypeOf child Is GroupHeaderUIElement Then name = DirectCast(child, GroupHeaderUIElement).Header.Group.Key
			If TypeOf child Is EmptyLevelUIElement Then name = DirectCast(child, EmptyLevelUIElement).Header.Group.Key & ":" & DirectCast(child, EmptyLevelUIElement).Level
			If name = key Then Return child.Rect
		Next
		Return Rectangle.Empty
	End Function

	Private Shared Function CellRect(ByVal grid As UltraGrid, ByVal key As String) As Rectangle
		Return DataArea(grid).GetDescendant(GetType(CellUIElement), Column(grid, key)).Rect
	End Function

	Private Shared Function LeftHalf(ByVal r As Rectangle) As Point
		Return New Point(r.X + 5, r.Y + r.Height \ 2)
	End Function

	Private Shared Function RightHalf(ByVal r As Rectangle) As Point
		Return New Point(r.Right - 5, r.Y + r.Height \ 2)
	End Function

	' Mouse down in the middle of the header, a move to the target, the mouse up there.
	Private Shared Sub Drag(ByVal grid As UltraGrid, ByVal key As String, ByVal target As Point)
		Dim r As Rectangle = HeaderRect(grid, key)
		SendMouse(grid, "OnMouseDown", New Point(r.X + r.Width \ 2, r.Y + r.Height \ 2))
		SendMouse(grid, "OnMouseMove", target)
		SendMouse(grid, "OnMouseUp", target)
	End Sub
	#End Region 'Helpers

	#Region "Features"
	<Fact>
	Public Sub DraggingAHeaderOntoTheRightHalfOfAnotherPutsItsColumnAfterIt()
		Dim grid As UltraGrid = CreateGrid()
		Drag(grid, "A", RightHalf(HeaderRect(grid, "B")))

		Assert.Equal("B0 A0 C0 D1", Order(grid, "G1"))
		' Headers and cells are laid out again in the new order.
		Assert.Equal(HeaderRect(grid, "G1").X, HeaderRect(grid, "B").X)
		Assert.Equal(HeaderRect(grid, "B").Right - 1, HeaderRect(grid, "A").X)
		Assert.Equal(HeaderRect(grid, "A").X, CellRect(grid, "A").X)
	End Sub
	#End Region 'Features

	#Region "Rules"
	<Fact>
	Public Sub TheHalfOfTheTargetHeaderGivesBeforeOrAfter()
		Dim grid As UltraGrid = CreateGrid()
		Drag(grid, "A", LeftHalf(HeaderRect(grid, "C")))
		Assert.Equal("B0 A0 C0 D1", Order(grid, "G1"))
		Drag(grid, "A", RightHalf(HeaderRect(grid, "C")))
		Assert.Equal("B0 C0 A0 D1", Order(grid, "G1"))
	End Sub

	<Fact>
	Public Sub DropOnTheGroupHeaderPutsTheColumnFirstOnLevelZero()
		Dim grid As UltraGrid = CreateGrid()
		Drag(grid, "D", RightHalf(HeaderRect(grid, "G1")))
		Assert.Equal("D0 A0 B0 C0", Order(grid, "G1"))
	End Sub

	<Fact>
	Public Sub DropOnAnEmptyLevelMovesTheColumnToThatLevel()
		Dim grid As UltraGrid = CreateGrid()
		Assert.True(HeaderRect(grid, "G1:1").IsEmpty)
		Drag(grid, "E", LeftHalf(HeaderRect(grid, "G2:1")))

		Assert.Equal("E1", Order(grid, "G2"))
		' Now level 0 of the group is the empty one.
		Assert.True(HeaderRect(grid, "G2:1").IsEmpty)
		Assert.Equal(HeaderRect(grid, "G2").Bottom - 1, HeaderRect(grid, "G2:0").Y)
	End Sub

	<Fact>
	Public Sub TheDraggedHeaderAsItsOwnTargetChangesNothing()
		Dim grid As UltraGrid = CreateGrid()
		Drag(grid, "A", RightHalf(HeaderRect(grid, "A")))
		Assert.Equal("A0 B0 C0 D1", Order(grid, "G1"))
	End Sub

	<Fact>
	Public Sub AHeaderFromAnotherGroupMovesItsColumnToTheTargetGroup()
		Dim grid As UltraGrid = CreateGrid()
		Drag(grid, "E", RightHalf(HeaderRect(grid, "A")))

		Assert.Equal("A0 E0 B0 C0 D1", Order(grid, "G1"))
		Assert.Equal("", Order(grid, "G2"))
		Assert.Equal("G1", Column(grid, "E").Group.Key)
	End Sub

	<Fact>
	Public Sub DropOnAHeaderOfAnotherLevelChangesTheColumnsLevel()
		Dim grid As UltraGrid = CreateGrid()
		Drag(grid, "A", LeftHalf(HeaderRect(grid, "D")))

		Assert.Equal("B0 C0 A1 D1", Order(grid, "G1"))
		' The cell moves to the row's second line, under its header.
		Assert.Equal(HeaderRect(grid, "B").X, HeaderRect(grid, "A").X)
		Assert.True(CellRect(grid, "A").Y > CellRect(grid, "B").Y)
	End Sub

	<Fact>
	Public Sub NoDropWithoutAMovePastTheThresholdOrOffTheHeaders()
		Dim grid As UltraGrid = CreateGrid()
		Dim a As Rectangle = HeaderRect(grid, "A")
		' A move inside the drag threshold starts no drag, so the mouse up is no drop.
		SendMouse(grid, "OnMouseDown", LeftHalf(a))
		SendMouse(grid, "OnMouseMove", LeftHalf(a) + New Size(1, 0))
		SendMouse(grid, "OnMouseUp", RightHalf(HeaderRect(grid, "C")))
		' A drop on a cell does nothing.
		Drag(grid, "A", LeftHalf(CellRect(grid, "C")))
		Assert.Equal("A0 B0 C0 D1", Order(grid, "G1"))
	End Sub

	<Fact>
	Public Sub ThePageSizeCountsTheRowsThatFitWholeUnderTheGroupHeaders()
		Dim grid As UltraGrid = CreateGrid()
		Dim row As Rectangle = RowElement(grid, grid.Rows(0)).Rect
		Assert.Equal(1, grid.DisplayLayout.GetRowsInView(row.Bottom))
		Assert.Equal(0, grid.DisplayLayout.GetRowsInView(row.Bottom - 1))
	End Sub

	<Fact>
	Public Sub TheCellsOnBothLevelsOfARowDrawTheLineBetweenThem()
		Dim grid As UltraGrid = CreateGrid()
		Assert.Equal(Border3DSide.Right Or Border3DSide.Bottom, CellElement(grid, grid.Rows(0), "A").BorderSides)
		Assert.Equal(Border3DSide.Right Or Border3DSide.Top, CellElement(grid, grid.Rows(0), "D").BorderSides)
	End Sub
	#End Region 'Rules
End Class
