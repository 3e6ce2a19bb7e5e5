' Column header drag and drop: a mouse down on a column header and a move past the drag
' threshold start a drag of the header; the mouse up drops it on the column header, group
' header or empty level under the mouse, and the group's columns take the order
' OrderedDropColumns gives.
Partial Friend Class DataAreaUIElement
	Private _dragHeader As ColumnHeader = Nothing
	Private _dragStart As Point
	Private _dragging As Boolean = False

	Friend Sub BeginHeaderDrag(ByVal header As ColumnHeader, ByVal point As Point)
		Me._dragHeader = header
		Me._dragStart = point
		Me._dragging = False
	End Sub

	Protected Overrides Function OnMouseMove(ByVal e As MouseEventArgs) As Boolean
		If Me._dragHeader Is Nothing Then Return False
		If Not Me._dragging Then
			' The drag starts once the mouse leaves the drag size centered on the mouse down.
			Dim threshold As New Rectangle(Me._dragStart, SystemInformation.DragSize)
			threshold.Offset(-threshold.Width \ 2, -threshold.Height \ 2)
			Me._dragging = Not threshold.Contains(e.Location)
		End If
		Return True
	End Function

	Protected Overrides Function OnMouseUp(ByVal e As MouseEventArgs) As Boolean
		If Me._dragHeader Is Nothing Then Return False
		If Me._dragging Then Me.DropHeader(Me._dragHeader, e.Location)
		Me._dragHeader = Nothing
		Me._dragging = False
		Return True
	End Function

	Private Sub DropHeader(ByVal header As ColumnHeader, ByVal point As Point)
		Dim info As DropLocationInfo = Me.GetDropLocationInfo(point)
		If info Is Nothing Then Return

		Dim dragItems As New ArrayList
		dragItems.Add(header)
		Dim dropColumns As New OrderedDropColumns(info, dragItems)
		Dim headers As ArrayList = dropColumns.GetHeaderList()
		If dropColumns.Valid AndAlso headers IsNot Nothing Then
			Dim group As UltraGridGroup = info.GroupHeader.Group
			For Each columnHeader As ColumnHeader In headers
				' A column dragged in from another group leaves that group.
				If columnHeader.Column.Group IsNot group Then columnHeader.Column.Group = group
				columnHeader.Column.Level = dropColumns.GetPositionInfo(columnHeader).Level
			Next
			group.Columns.SetOrder(headers)
		End If
		dropColumns.Dispose()
		Me._layout.DirtyDataArea()
	End Sub

	' What the header under the point makes of a drop; Nothing off the headers of a group.
	Private Function GetDropLocationInfo(ByVal point As Point) As DropLocationInfo
		For Each child As UIElement In Me.ChildElements
			If Not TypeOf child Is HeaderUIElementBase OrElse Not child.Contains(point, False) Then Continue For

			Dim info As New DropLocationInfo
			If TypeOf child Is ColumnHeaderUIElement Then
				info.ColumnHeader = DirectCast(child, ColumnHeaderUIElement).Header
				If info.ColumnHeader.Group Is Nothing Then Return Nothing
				info.GroupHeader = info.ColumnHeader.Group.Header
				info.DropLocation = If(point.X < child.Rect.X + child.Rect.Width \ 2, DropLocation.Before, DropLocation.After)
			ElseIf TypeOf child Is GroupHeaderUIElement Then
				info.GroupHeader = DirectCast(child, GroupHeaderUIElement).Header
				info.IsDropTargetGroup = True
			Else
				Dim emptyLevelElem As EmptyLevelUIElement = DirectCast(child, EmptyLevelUIElement)
				info.GroupHeader = emptyLevelElem.Header
				info.IsDropTargetEmptyLevel = True
				info.Level = emptyLevelElem.Level
			End If
			Return info
		Next
		Return Nothing
	End Function
End Class
