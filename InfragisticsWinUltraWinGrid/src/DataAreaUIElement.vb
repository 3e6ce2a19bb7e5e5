' The area beside the scroll bar: the column headers on top, then the rows from the first
' visible one, then one MergedCellUIElement per merged run in view, drawn over the rows.
Friend Class DataAreaUIElement
	Inherits UIElement

	Private _layout As UltraGridLayout

	' This grid repaints the whole area when it scrolls and never scrolls rows with
	' ScrollWindow, so the flag is only kept.
	Friend dontUseUseScrollWindow As Boolean = False

	Friend Sub New(ByVal parent As UIElement, ByVal layout As UltraGridLayout)
		MyBase.New(parent)
		Me._layout = layout
	End Sub

	Friend Sub DirtyChildElements()
		Me.childElementsCollectionDirty = True
	End Sub

	Protected Overrides Sub PositionChildElements()
		' A disposed element leaves the collection.
		For i As Integer = Me.ChildElements.Count - 1 To 0 Step -1
			Me.ChildElements(i).Dispose()
		Next
		If Me._layout.Bands.Count = 0 Then Return

		Dim band As UltraGridBand = Me._layout.Bands(0)
		Dim rowElements As ArrayList = Me.PositionHeadersAndRows(band)
		Me.CreateMergedCellElements(band, rowElements)
	End Sub

	' Places the headers, then the rows from the first visible one down to the bottom.
	' Adjacent rows and header lines share their border line when the cell borders merge.
	' With groups, the group headers come first, and under each one the group's LevelCount
	' lines of column headers, a level without columns getting an empty header. Returns the
	' row elements from top to bottom.
	Private Function PositionHeadersAndRows(ByVal band As UltraGridBand) As ArrayList
		Dim area As Rectangle = Me.Rect
		Dim lineHeight As Integer = Me._layout.RowHeight
		Dim rowHeight As Integer = band.GetRowHeight(lineHeight)
		Dim rowStep As Integer = rowHeight - band.CellBorderOverlap
		Dim top As Integer = area.Y
		Dim right As Integer = area.X + 1

		If band.Groups.Count > 0 Then
			Dim groupRects() As Rectangle = band.GetGroupRects(area.X + 1, top, lineHeight)
			Dim levelRects() As Rectangle = band.GetGroupRects(area.X + 1, top + lineHeight - band.CellBorderOverlap, rowHeight)
			Dim g As Integer = 0
			For Each group As UltraGridGroup In band.Groups
				Dim groupElem As New GroupHeaderUIElement(Me, group.Header)
				groupElem.Rect = groupRects(g)
				Me.ChildElements.Add(groupElem)

				Dim usedLevels As New List(Of Integer)
				For Each column As UltraGridColumn In group.Columns
					usedLevels.Add(column.Level)
				Next
				For level As Integer = 0 To band.LevelCount - 1
					If usedLevels.Contains(level) Then Continue For
					Dim emptyLevelElem As New EmptyLevelUIElement(Me, group.Header, level)
					emptyLevelElem.Rect = band.GetLevelRect(levelRects(g), level)
					Me.ChildElements.Add(emptyLevelElem)
				Next
				right = Math.Max(right, groupRects(g).Right)
				g += 1
			Next
			top += lineHeight - band.CellBorderOverlap
		End If

		Dim headerRects() As Rectangle = band.GetColumnRects(area.X + 1, top, rowHeight)
		For i As Integer = 0 To band.Columns.Count - 1
			If headerRects(i).IsEmpty Then Continue For
			Dim headerElem As New ColumnHeaderUIElement(Me, band.Columns(i).Header)
			headerElem.Rect = headerRects(i)
			Me.ChildElements.Add(headerElem)
			right = Math.Max(right, headerRects(i).Right)
		Next

		' The row is as wide as its cells plus the row area's border on each side.
		Dim rowWidth As Integer = right + 1 - area.X
		Dim rowElements As New ArrayList
		Dim rows As ReadOnlyCollection(Of UltraGridRow) = Me._layout.Grid.Rows
		Dim y As Integer = area.Y + band.GetHeadersHeight(lineHeight)
		Dim index As Integer = Me._layout.Grid.FirstVisibleRowIndex
		While index < rows.Count AndAlso y < area.Bottom
			Dim rowElem As New RowUIElement(Me, rows(index))
			rowElem.Rect = New Rectangle(area.X, y, rowWidth, rowHeight)
			Me.ChildElements.Add(rowElem)
			rowElements.Add(rowElem)
			y += rowStep
			index += 1
		End While

		Return rowElements
	End Function

	' Each merged run meeting the rows in view gets its element with the run's full top and
	' height, also where rows of the run are scrolled out of view, and the row elements of
	' the run in view.
	Private Sub CreateMergedCellElements(ByVal band As UltraGridBand, ByVal rowElements As ArrayList)
		Dim rowStep As Integer = band.GetRowHeight(Me._layout.RowHeight) - band.CellBorderOverlap
		Dim mergedElems As New ArrayList

		For Each column As UltraGridColumn In band.Columns
			If MergedCellStyle.Always <> column.MergedCellStyle Then Continue For
			' With groups, a column in no group is not shown.
			If band.Groups.Count > 0 AndAlso column.Group Is Nothing Then Continue For

			Dim mergedElem As MergedCellUIElement = Nothing
			For Each rowElem As RowUIElement In rowElements
				Dim mergedCell As MergedCell = column.GetMergedCell(rowElem.Row)
				If mergedCell Is Nothing Then Continue For

				If mergedElem Is Nothing OrElse mergedElem.MergedCell IsNot mergedCell Then
					Dim rowCount As Integer = mergedCell.EndRow.Index - mergedCell.StartRow.Index + 1
					Dim top As Integer = rowElem.Rect.Y - (rowElem.Row.Index - mergedCell.StartRow.Index) * rowStep
					mergedElem = New MergedCellUIElement(Me)
					mergedElem.Initialize(mergedCell, top, rowCount * rowStep + band.CellBorderOverlap)
					mergedElems.Add(mergedElem)
				End If
				mergedElem.RowElements.Add(rowElem)
			Next
		Next

		For Each mergedElem As MergedCellUIElement In mergedElems
			Me.ChildElements.Add(mergedElem)
		Next
	End Sub

	' A mouse down on a cell, merged or not, activates and selects the cell under the mouse.
	Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs) As Boolean
		For Each child As UIElement In Me.ChildElements
			If Not TypeOf child Is RowUIElementBase OrElse Not child.Contains(e.Location, False) Then Continue For

			Dim rowCellAreaElem As UIElement = child.GetDescendant(GetType(RowCellAreaUIElement))
			For Each cellElem As UIElement In rowCellAreaElem.ChildElements
				If TypeOf cellElem Is CellUIElement AndAlso cellElem.Rect.Contains(e.Location) Then
					Dim cellElement As CellUIElement = DirectCast(cellElem, CellUIElement)
					Me._layout.ActivateAndSelectCell(cellElement.Row.Cells(cellElement.Column))
					Return True
				End If
			Next
		Next
		Return False
	End Function
End Class

Friend Class LayoutUtility
	' The grid has one scroll region: the data area.
	Friend Shared Function IsElementInActiveScrollRegion(ByVal element As UIElement) As Boolean
		Return element.GetAncestor(GetType(DataAreaUIElement)) IsNot Nothing
	End Function
End Class
