Friend MustInherit Class CellUIElementBase
	Inherits UIElement

	Protected Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	' The first embeddable element among the elements, and with recursive among their
	' descendants too; Nothing when there is none.
	Friend Shared Function FindEmbeddableUIElement(ByVal elements As UIElementsCollection, ByVal recursive As Boolean) As EmbeddableUIElementBase
		For Each element As UIElement In elements
			If TypeOf element Is EmbeddableUIElementBase Then Return DirectCast(element, EmbeddableUIElementBase)
			If recursive Then
				Dim found As EmbeddableUIElementBase = FindEmbeddableUIElement(element.ChildElements, True)
				If found IsNot Nothing Then Return found
			End If
		Next
		Return Nothing
	End Function
End Class

' A cell of a row. While a MergedCellUIElement covers it, the merged element draws it.
Friend Class CellUIElement
	Inherits CellUIElementBase

	Private _mergedCellElement As MergedCellUIElement = Nothing

	Friend Sub New(ByVal parent As RowCellAreaUIElementBase, ByVal column As UltraGridColumn)
		MyBase.New(parent)
		Me.PrimaryContext = column
	End Sub

	#Region "Properties"
	Friend ReadOnly Property Column As UltraGridColumn
		Get
			Return DirectCast(Me.PrimaryContext, UltraGridColumn)
		End Get
	End Property

	Friend ReadOnly Property RowCellAreaElement As RowCellAreaUIElementBase
		Get
			Return DirectCast(Me.Parent, RowCellAreaUIElementBase)
		End Get
	End Property

	Friend ReadOnly Property Row As UltraGridRow
		Get
			Return Me.RowCellAreaElement.Row
		End Get
	End Property

	Friend ReadOnly Property MergedCellElement As MergedCellUIElement
		Get
			Return Me._mergedCellElement
		End Get
	End Property

	' The part of the cell inside the data area when the cell reaches past it, else Empty.
	Friend ReadOnly Property ClipSelfRect As Rectangle
		Get
			Dim dataArea As UIElement = Me.GetAncestor(GetType(DataAreaUIElement))
			Dim visible As Rectangle = Rectangle.Intersect(Me.Rect, dataArea.Rect)
			Return If(visible = Me.Rect, Rectangle.Empty, visible)
		End Get
	End Property

	Public Overrides ReadOnly Property BorderStyle As UIElementBorderStyle
		Get
			Return Me.Column.Band.BorderStyleCellResolved
		End Get
	End Property

	' When borders merge, the row area's border serves the cell's outer sides and the cells
	' draw only the lines between them, also between the levels of a row. Both cells at a line
	' draw it, since each one's back color covers its whole rect.
	Public Overrides ReadOnly Property BorderSides As Border3DSide
		Get
			If Me.Column.Band.CellBorderOverlap = 0 Then Return Border3DSide.All
			Dim inner As Rectangle = Me.RowCellAreaElement.RectInsideBorders
			Dim sides As Border3DSide = Border3DSide.Left Or Border3DSide.Right
			If Me.Rect.Y > inner.Y Then sides = sides Or Border3DSide.Top
			If Me.Rect.Bottom < inner.Bottom Then sides = sides Or Border3DSide.Bottom
			If Me.Rect.X = inner.X Then sides = sides And Not Border3DSide.Left
			If Me.Rect.Right = inner.Right Then sides = sides And Not Border3DSide.Right
			Return sides
		End Get
	End Property

	Private ReadOnly Property IsSelected As Boolean
		Get
			Dim cell As UltraGridCell = Me.Row.GetCellIfAllocated(Me.Column)
			Return Me.Row.Selected OrElse (cell IsNot Nothing AndAlso cell.Selected)
		End Get
	End Property

	Protected Overrides ReadOnly Property DrawsFocusRect As Boolean
		Get
			Dim activeCell As UltraGridCell = Me.Column.Band.Layout.ActiveCellInternal
			Return Me._mergedCellElement Is Nothing AndAlso activeCell IsNot Nothing AndAlso activeCell.Row Is Me.Row AndAlso activeCell.Column Is Me.Column
		End Get
	End Property
	#End Region 'Properties

	#Region "Methods"
	Friend Sub SetMergedCellElement(ByVal element As MergedCellUIElement)
		Me._mergedCellElement = element
	End Sub

	Friend Overloads Function FindEmbeddableUIElement(ByVal recursive As Boolean) As EmbeddableUIElementBase
		Return CellUIElementBase.FindEmbeddableUIElement(Me.ChildElements, recursive)
	End Function

	Friend Sub ResolveAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
		Me.Column.ResolveCellAppearance(appData, requestedProps, Me.IsSelected)
	End Sub

	Protected Overrides Sub InitAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
		Me.ResolveAppearance(appData, requestedProps)
	End Sub

	' The editor's element fills the cell inside its borders.
	Protected Overrides Sub PositionChildElements()
		Dim column As UltraGridColumn = Me.Column, row As UltraGridRow = Me.Row
		Dim editor As EmbeddableEditorBase = column.GetEditor(row)
		If column.ShouldCheckForImageCellValue AndAlso TypeOf row.GetCellValue(column) Is Image Then editor = row.Layout.ImageRenderer

		Dim embeddableElem As EmbeddableUIElementBase = editor.GetEmbeddableElement(Me, column.EditorOwnerInfo, Me, False, False, False, False, Me.FindEmbeddableUIElement(False))
		' The cell in edit mode keeps its editor's element in edit mode through new layouts.
		Dim cell As UltraGridCell = row.GetCellIfAllocated(column)
		If cell IsNot Nothing AndAlso cell.IsInEditMode AndAlso Not embeddableElem.IsInEditMode Then editor.EnterEditMode(embeddableElem)
		embeddableElem.Rect = Me.RectInsideBorders
		Me.ChildElements.Clear()
		Me.ChildElements.Add(embeddableElem)
	End Sub
	#End Region 'Methods

	#Region "Drawing"
	' While merged, the merged element draws the cell.
	Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
		If Me._mergedCellElement Is Nothing Then MyBase.DrawBackColor(drawParams)
	End Sub

	Protected Overrides Sub DrawBorders(ByRef drawParams As UIElementDrawParams)
		If Me._mergedCellElement Is Nothing Then MyBase.DrawBorders(drawParams)
	End Sub

	Protected Overrides Sub DrawChildElements(ByRef drawParams As UIElementDrawParams)
		If Me._mergedCellElement Is Nothing Then MyBase.DrawChildElements(drawParams)
	End Sub
	#End Region 'Drawing
End Class

' A column's header: its key. A mouse down on it may start a drag of the header.
Friend Class ColumnHeaderUIElement
	Inherits HeaderUIElementBase

	Friend Sub New(ByVal parent As UIElement, ByVal header As ColumnHeader)
		MyBase.New(parent, header.Column.Band)
		Me.PrimaryContext = header
	End Sub

	Friend ReadOnly Property Header As ColumnHeader
		Get
			Return DirectCast(Me.PrimaryContext, ColumnHeader)
		End Get
	End Property

	Protected Overrides ReadOnly Property Caption As String
		Get
			Return Me.Header.Column.Key
		End Get
	End Property

	Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs) As Boolean
		DirectCast(Me.Parent, DataAreaUIElement).BeginHeaderDrag(Me.Header, e.Location)
		Return True
	End Function
End Class
