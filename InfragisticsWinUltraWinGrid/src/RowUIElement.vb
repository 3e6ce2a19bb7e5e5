Friend MustInherit Class RowUIElementBase
	Inherits UIElement

	' The grid has no fixed headers or row-layout mode, so a row's top border never lies
	' under the headers.
	Friend ReadOnly topBorderOverlappedWithHeaders As Boolean = False

	Protected Sub New(ByVal parent As UIElement, ByVal row As UltraGridRow)
		MyBase.New(parent)
		Me.PrimaryContext = row
	End Sub

	Friend ReadOnly Property Row As UltraGridRow
		Get
			Return DirectCast(Me.PrimaryContext, UltraGridRow)
		End Get
	End Property
End Class

' A row: its cell area fills it.
Friend Class RowUIElement
	Inherits RowUIElementBase

	Friend Sub New(ByVal parent As UIElement, ByVal row As UltraGridRow)
		MyBase.New(parent, row)
	End Sub

	Protected Overrides Sub PositionChildElements()
		If Me.ChildElements.Count = 0 Then Me.ChildElements.Add(New RowCellAreaUIElement(Me))
		Me.ChildElements(0).Rect = Me.Rect
	End Sub
End Class

Friend MustInherit Class RowCellAreaUIElementBase
	Inherits UIElement

	' The grid has no fixed headers.
	Friend ReadOnly usingFixedHeaders As Boolean = False

	Protected Sub New(ByVal parent As RowUIElementBase)
		MyBase.New(parent)
	End Sub

	' The row of the row element holding this area; GetContext finds it there too.
	Friend ReadOnly Property Row As UltraGridRow
		Get
			Return DirectCast(Me.Parent, RowUIElementBase).Row
		End Get
	End Property

	' True when adjacent rows share their border line.
	Friend ReadOnly Property mergeableCellBordersBetweenRows As Boolean
		Get
			Return Me.Row.Band.CellBorderOverlap = 1
		End Get
	End Property

	' The row area is framed in the cells' border style.
	Public Overrides ReadOnly Property BorderStyle As UIElementBorderStyle
		Get
			Return Me.Row.Band.BorderStyleCellResolved
		End Get
	End Property
End Class

' The cells of a row, one per column, inside the row area's border.
Friend Class RowCellAreaUIElement
	Inherits RowCellAreaUIElementBase

	Friend Sub New(ByVal parent As RowUIElementBase)
		MyBase.New(parent)
	End Sub

	Protected Overrides Sub PositionChildElements()
		Dim band As UltraGridBand = Me.Row.Band
		Dim inner As Rectangle = Me.RectInsideBorders
		Dim cellRects() As Rectangle = band.GetColumnRects(inner.X, inner.Y, inner.Height)

		If Me.ChildElements.Count <> band.Columns.Count Then
			Me.ChildElements.Clear()
			For i As Integer = 0 To band.Columns.Count - 1
				Me.ChildElements.Add(New CellUIElement(Me, band.Columns(i)))
			Next
		End If
		For i As Integer = 0 To cellRects.Length - 1
			Me.ChildElements(i).Rect = cellRects(i)
		Next
	End Sub
End Class
