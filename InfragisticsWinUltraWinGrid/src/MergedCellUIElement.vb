Imports System.Windows.Forms
Imports System.Drawing

Imports Infragistics.Shared
Imports Infragistics.Win

Public Class MergedCellUIElement
	Inherits AdjustableUIElement
	#Region "MergedCellUIElement Construction"

	Friend Sub New(ByVal parent As UIElement)
		MyBase.New(parent, False, False)
	End Sub

	Public Sub New(ByVal parent As UIElement, ByVal row As UltraGridRow, ByVal column As UltraGridColumn)
		MyBase.New(parent, True, True)

		Dim currentMergedCell As MergedCell = column.GetMergedCell(row)
		' Only cells that belong to a merge may get this element.
		If currentMergedCell Is Nothing Then Throw New InvalidOperationException("Cell designated by the specified row and column is not merged with any other cell.")

		Me.Initialize(currentMergedCell, 0, 0)
	End Sub
	#End Region 'MergedCellUIElement Construction

	#Region "Non-Overridded Properties/Methods"
	Public ReadOnly Property Row As UltraGridRow
		Get
			Return Me.MergedCell.StartRow
		End Get
	End Property

	Public ReadOnly Property Column As UltraGridColumn
		Get
			Return Me.MergedCell.Column
		End Get
	End Property

	Public ReadOnly Property Cell As UltraGridCell
		Get
			If Me.Row Is Nothing OrElse Me.Column Is Nothing Then Return Nothing

			Return Me.Row.Cells(Me.Column)
		End Get
	End Property
	#End Region 'Non-Overridded Properties/Methods

	#Region "Friend Properties/Methods"
	Friend ReadOnly Property MergedCell As MergedCell
		Get
			' PrimaryContext holds the MergedCell and is set only through Initialize.
			Return CType(Me.PrimaryContext, MergedCell)
		End Get
	End Property

	Private _rowElements As ArrayList = Nothing
	Friend ReadOnly Property RowElements As ArrayList
		Get
			If _rowElements Is Nothing Then _rowElements = New ArrayList
			Return _rowElements
		End Get
	End Property

	Private _cellElements As ArrayList = Nothing
	Friend ReadOnly Property CellElements As ArrayList
		Get
			If _cellElements Is Nothing Then _cellElements = New ArrayList
			Return _cellElements
		End Get
	End Property

	Friend Sub Initialize(ByVal mergedCell As MergedCell, ByVal top As Integer, ByVal height As Integer)
		If mergedCell Is Nothing Then Throw New ArgumentNullException("mergedCell")
		_elemTop = top : _elemHeight = height

		' Decrementing the verified version makes it differ from the column's
		' CellChildElementsCacheVersion. PositionSelf then skips its offset-only shortcut and
		' assigns Rect afresh. This compares against the old PrimaryContext, so it must run
		' before PrimaryContext is reassigned below.
		If Me.childElementsCollectionDirty OrElse Me.PrimaryContext IsNot mergedCell Then
			_verifiedCellChildElementsCacheVersion -= 1
		End If
		Me.childElementsCollectionDirty = True

		Me.PrimaryContext = mergedCell
		' This clears RowElements, so the row elements this merged cell spans must be added
		' after Initialize, not before.
		Me.ResetCachedInfo()
	End Sub

	Private Sub ResetCellElemsList()
		Me._activeCellElem = Nothing
		Me._activeRowElem = Nothing

		Me._selectedCellsCount = 0
		Me._isActiveCellElemInEditMode = False

		If Me._cellElements IsNot Nothing Then
			For i As Integer = 0 To Me._cellElements.Count - 1
				Dim cellElem As CellUIElement = DirectCast(Me._cellElements(i), CellUIElement)
				' Only elements still pointing at this element are detached, because another
				' merged element may have claimed them since.
				If Me Is cellElem.MergedCellElement Then cellElem.SetMergedCellElement(Nothing)
			Next

			Me._cellElements.Clear()
		End If
	End Sub

	Private Sub InitCellElemsList()
		Me.ResetCellElemsList()
		Dim currentMergedCell As MergedCell = Me.MergedCell
		Dim mergedColumn As UltraGridColumn = currentMergedCell.Column
		Dim layout As UltraGridLayout = mergedColumn.Band.Layout
		Dim activeCell As UltraGridCell = layout.ActiveCellInternal
		Dim activeRow As UltraGridRow = layout.ActiveRowInternal
		' The index where the merged column's cell element was last found is shared through
		' the parent collection and tried first in each row. For example, if the cell is child
		' 3 of every row's cell area, only the first row pays for a descendant search.
		Dim likelyCellElementIdx As Integer = currentMergedCell.ParentCollection.likelyCellElementIndex

		For i As Integer = 0 To Me.RowElements.Count - 1
			Dim rowCellAreaElem As RowCellAreaUIElement = DirectCast(DirectCast(Me._rowElements(i), RowUIElementBase).GetDescendant(GetType(RowCellAreaUIElement)), RowCellAreaUIElement)
			If rowCellAreaElem Is Nothing Then Continue For

			Dim candidateCellElem As CellUIElement = Nothing
			Dim childElems As UIElementsCollection = rowCellAreaElem.ChildElements
			If likelyCellElementIdx >= 0 AndAlso likelyCellElementIdx < childElems.Count Then
				candidateCellElem = TryCast(childElems(likelyCellElementIdx), CellUIElement)
				' The hinted slot may hold another column's cell element, so it only counts
				' when the column matches.
				If candidateCellElem IsNot Nothing AndAlso mergedColumn IsNot candidateCellElem.Column Then candidateCellElem = Nothing
			End If

			If candidateCellElem Is Nothing Then
				candidateCellElem = DirectCast(rowCellAreaElem.GetDescendant(GetType(CellUIElement), mergedColumn), CellUIElement)
				' IndexOf gives -1 when the found element is not a direct child, and the range
				' check above then skips the hint for the next row.
				If candidateCellElem IsNot Nothing Then likelyCellElementIdx = childElems.IndexOf(candidateCellElem)
			End If

			If candidateCellElem IsNot Nothing Then
				candidateCellElem.SetMergedCellElement(Me)
				Me.CellElements.Add(candidateCellElem)

				Dim cellRow As UltraGridRow = rowCellAreaElem.Row
				If cellRow IsNot Nothing Then
					Dim rowCell As UltraGridCell = cellRow.GetCellIfAllocated(mergedColumn)

					If cellRow Is activeRow Then Me._activeRowElem = rowCellAreaElem

					If rowCell IsNot Nothing AndAlso rowCell Is activeCell Then
						Me._activeCellElem = candidateCellElem
						Me._isActiveCellElemInEditMode = rowCell.IsInEditMode AndAlso LayoutUtility.IsElementInActiveScrollRegion(Me._activeCellElem)
						' The active cell in edit mode is detached from this element so it
						' draws its own editor. CreateRegion and ClipSelf then cut its area
						' out of this element.
						If Me._isActiveCellElemInEditMode Then candidateCellElem.SetMergedCellElement(Nothing)
					End If

					' A cell counts as selected when either its row or the cell itself is
					' selected. When the count equals CellElements.Count, every covered cell
					' is selected and the cached appearance below is resolved as selected.
					' Partial selection is handled at draw time by CalculateSelectedRegion.
					If cellRow.Selected OrElse (rowCell IsNot Nothing AndAlso rowCell.Selected) Then Me._selectedCellsCount += 1
				End If
			End If
		Next
		currentMergedCell.ParentCollection.likelyCellElementIndex = likelyCellElementIdx

		' To optimize performance the resolved appearance for the element is cached.
		'
		Dim props As AppearancePropFlags = CType(17179869183L, AppearancePropFlags)
		Me.cachedAppData = New AppearanceData
		' With no cell elements the comparison is 0 = 0 and resolves as selected, but
		' PositionSelf then disposes the element anyway.
		currentMergedCell.ResolveAppearance(Me.cachedAppData, props, Me._selectedCellsCount = Me.CellElements.Count)
	End Sub

	Private Sub ResetCachedInfo()
		If Me._rowElements IsNot Nothing Then Me._rowElements.Clear()
		Me.ResetCellElemsList()
	End Sub

	Friend Sub OnEmbeddableElementMouseDown(ByVal sender As Object, ByVal e As EmbeddableMouseDownEventArgs)
		Dim mouseCapturePoint As New Point(e.MouseArgs.X, e.MouseArgs.Y)
		If Me.ShouldMannuallyEnterEditMode(mouseCapturePoint) Then
			Dim cellElem As CellUIElement = Me.GetCellElemFromPoint(mouseCapturePoint)
			Dim embeddableElem As EmbeddableUIElementBase = If(cellElem Is Nothing, Nothing, cellElem.FindEmbeddableUIElement(False))
			If embeddableElem IsNot Nothing AndAlso embeddableElem.Editor IsNot Nothing Then
				' When entering edit mode manually, just pass the embeddable element.
				'
				embeddableElem.Editor.EnterEditMode(embeddableElem)
			End If
		End If
	End Sub

	Friend Sub ResolveAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
		' The resolved appearance of the merged cell is cached when the cell
		' elements are initialized, so just merge it in.
		'
		AppearanceData.Merge(appData, cachedAppData, requestedProps)
	End Sub
	#End Region 'Friend Properties/Methods

	#Region "Private Properties/Methods"

	#Region "PositionSelf"
	' The appearance for a cell does not change based on the element it is
	' displayed in, so it is resolved once and cached rather than during drawing.
	'
	Private cachedAppData As AppearanceData

	''' <summary>
	''' This shrinks the clip by one pixel at the top and/or bottom where it meets the first or
	''' last row's edge, so the row borders stay visible. For example, clip Y=100 H=60 with the
	''' first row at Y=100 and the last row's bottom at 160 becomes Y=101 H=58.
	''' </summary>
	Private Shared Sub ExcludeHorizBorders(ByRef mergedCellClipRect As Rectangle, ByVal firstRowElem As RowUIElementBase, ByVal lastRowElem As RowUIElementBase)
		If firstRowElem IsNot Nothing AndAlso mergedCellClipRect.Y = firstRowElem.Rect.Y Then
			mergedCellClipRect.Y += 1 : mergedCellClipRect.Height -= 1
		End If
		If lastRowElem IsNot Nothing AndAlso mergedCellClipRect.Bottom = lastRowElem.Rect.Bottom Then mergedCellClipRect.Height -= 1
	End Sub

	Private _verifiedCellChildElementsCacheVersion As Integer = -1
	Private _borderStyle As UIElementBorderStyle
	Private _borderSides As Border3DSide = Border3DSide.All
	Private Function PositionSelf() As Boolean
		Dim mergedColumn As UltraGridColumn = Me.Column, band As UltraGridBand = mergedColumn.Band
		Dim firstRowElem As RowUIElementBase = Nothing
		Dim lastRowElem As RowUIElementBase = Nothing
		Dim firstCellElem As CellUIElement = Nothing

		Me.InitCellElemsList()

		If Me.RowElements.Count > 0 Then
			firstRowElem = DirectCast(Me._rowElements(0), RowUIElementBase)
			lastRowElem = DirectCast(Me._rowElements(Me._rowElements.Count - 1), RowUIElementBase)
		End If

		If Me.CellElements.Count > 0 Then
			firstCellElem = DirectCast(Me._cellElements(0), CellUIElement)
		End If

		If firstCellElem IsNot Nothing AndAlso firstRowElem IsNot Nothing AndAlso lastRowElem IsNot Nothing Then
			' Since the cell elements are not at the row's top, pick up the border info
			' from the first cell element.
			' 
			Me._borderStyle = firstCellElem.BorderStyle

			' Compute the rect.
			Dim elemRect As Rectangle = firstCellElem.Rect
			' X and width come from the first cell element. Top and height come from
			' Initialize, because the element spans several rows.
			elemRect.Y = Me._elemTop : elemRect.Height = Me._elemHeight

			Dim currentRect As Rectangle = Me.Rect
			' The offset-only path needs an unchanged size, an unchanged cell child cache
			' version and a content area other than VisibleRect. In VisibleRect mode
			' PositionChildElements sizes the editor from clipSelfRect, which can change while
			' the size stays the same, so that mode always takes the Rect assignment.
			If currentRect.Size = elemRect.Size AndAlso Me._verifiedCellChildElementsCacheVersion = mergedColumn.CellChildElementsCacheVersion AndAlso mergedColumn.MergedCellContentAreaResolved <> MergedCellContentArea.VisibleRect Then
				' If the size of the element hasn't changed and the cell child elements cache version hasn't
				' changed, then don't set Rect of this element. Instead just offset this element if needed.
				' 
				Me.Offset(elemRect.X - currentRect.X, elemRect.Y - currentRect.Y, True)
				' Offset already moved the children along with this element, so they are not
				' marked for rebuilding.
				Me.childElementsCollectionDirty = False
			Else
				Me._verifiedCellChildElementsCacheVersion = mergedColumn.CellChildElementsCacheVersion
				Me.Rect = elemRect
			End If

			' Compute the cliprect.
			Dim clipRect As Rectangle = elemRect

			' The clip top never lies above the first row. For example, an element at Y=80
			' H=100 with the first row at Y=100 gives a clip of Y=100 H=80.
			Dim top As Integer = Math.Max(clipRect.Y, firstRowElem.Rect.Y)
			clipRect.Height += clipRect.Y - top : clipRect.Y = top

			' Use the last row's clip rect when the merged cell spans more than one row.
			' 
			clipRect.Height = Math.Min(clipRect.Height, If(firstRowElem Is lastRowElem, lastRowElem.Rect.Bottom, lastRowElem.ClipRect.Bottom) - clipRect.Y)


			' Horizontal bounds follow the first cell's own clip when it has one, so the
			' merged element is cut exactly where the cell is.
			Dim rectInCellArea As Rectangle = firstCellElem.ClipSelfRect
			If Not rectInCellArea.IsEmpty Then
				clipRect.X = rectInCellArea.X
				clipRect.Width = rectInCellArea.Width
			End If

			Dim rowCellAreaElem As RowCellAreaUIElementBase = firstCellElem.RowCellAreaElement
			If rowCellAreaElem.usingFixedHeaders Then
				' Cap the clip rect to the row areas's innerborder rect.
				Dim delta As Integer = rowCellAreaElem.RectInsideBorders.X - clipRect.X
				If delta > 0 Then clipRect.X += delta : clipRect.Width -= delta
			End If

			' Compute the border sides.

			Me._borderSides = Border3DSide.All

			If rowCellAreaElem IsNot Nothing Then
				Dim rowLayouted As Boolean = band.UseRowLayoutResolved

				If band.Layout.CanMergeAdjacentBorders(rowCellAreaElem.BorderStyle, _borderStyle) Then
					If Not rowLayouted Then
						Dim rowCellAreaRect As Rectangle = rowCellAreaElem.Rect
						' A merged border lying one pixel inside the row area coincides with
						' the row area's border, so that side is not drawn twice.
						If elemRect.X = rowCellAreaRect.X + 1 Then Me._borderSides = Me._borderSides And Not Border3DSide.Left
						If clipRect.Right + 1 = rowCellAreaRect.Right Then Me._borderSides = Me._borderSides And Not Border3DSide.Right
						MergedCellUIElement.ExcludeHorizBorders(clipRect, firstRowElem, lastRowElem)
					Else
						' In row-layout mode only the top is adjusted, and only where the
						' first row's top border overlaps the headers.
						If firstRowElem.topBorderOverlappedWithHeaders Then
							MergedCellUIElement.ExcludeHorizBorders(clipRect, firstRowElem, Nothing)
						End If
					End If
				Else
					If Not rowLayouted AndAlso rowCellAreaElem.mergeableCellBordersBetweenRows Then
						Me._borderSides = Me._borderSides And Not Border3DSide.Top
					ElseIf UIElementBorderStyle.None = Me._borderStyle AndAlso UIElementBorderStyle.None <> rowCellAreaElem.BorderStyle Then
						' Otherwise, if the merged cell has no border but the data area does,
						' exclude the row's borders.
						'
						ExcludeHorizBorders(clipRect, firstRowElem, lastRowElem)
					End If
				End If
			End If

			' An empty clipSelfRect means "no extra clipping". ClipSelf, Contains,
			' IntersectInvalidRect, Offset and CreateRegion all test for Empty.
			Me.clipSelfRect = If(elemRect <> clipRect, clipRect, Rectangle.Empty)

			Return True
		End If

		' With no row or cell elements there is nothing to cover, so the element disposes
		' itself and returns False. VerifyChildElements then skips the children.
		If Not MyBase.Disposed Then MyBase.Dispose()
		Return False
	End Function
	#End Region 'PositionSelf

	#Region "ShouldManuallyEnterEditMode"
	Private Function ShouldMannuallyEnterEditMode(ByVal point As Point) As Boolean
		Dim cellElem As CellUIElement = Me.GetCellElemFromPoint(point)
		Dim embeddableElem As EmbeddableUIElementBase = If(cellElem Is Nothing, Nothing, cellElem.FindEmbeddableUIElement(False))
		' Manual entry applies only to a CheckEditor that is not already editing and whose
		' owner is enabled and not read-only for this context.
		Return embeddableElem IsNot Nothing AndAlso TypeOf embeddableElem.Editor Is CheckEditor AndAlso embeddableElem.Owner IsNot Nothing _
					AndAlso Not embeddableElem.IsInEditMode AndAlso Not embeddableElem.Owner.IsReadOnly(embeddableElem.OwnerContext) AndAlso embeddableElem.Owner.IsEnabled(embeddableElem.OwnerContext)
	End Function
	#End Region 'ShouldManuallyEnterEditMode

	#Region "ClipSelfRect"
	' Similar to the row element's ClipSelfRect.
	'
	Private clipSelfRect As Rectangle = Rectangle.Empty
	#End Region 'ClipSelfRect

	#Region "ClipActiveCell"
	Private _activeCellElem As CellUIElement = Nothing
	Private _activeRowElem As RowCellAreaUIElement = Nothing

	' Keeps track of whether CellUIElement of the ActiveCell is in EditMode.
	'
	Private _isActiveCellElemInEditMode As Boolean = False
	#End Region 'ClipActiveCell

	#Region "ColoredRegion"
	Private _selectedCellsCount As Integer = 0

	' Computes and returns the region of the selected cells, which is painted
	' with the selected appearance.
	'
	Private Function CalculateSelectedRegion() As Region
		Dim regionOfSelectedCells As Region = Nothing

		' A region is built only for partial selection. With none selected, or all selected
		' (covered by the cached selected appearance), it returns Nothing and drawing takes
		' the plain path.
		If Me._selectedCellsCount > 0 AndAlso Me._selectedCellsCount < Me._cellElements.Count Then
			Dim mergedColumn As UltraGridColumn = Me.Column
			regionOfSelectedCells = New Region(Rectangle.Empty)

			For i As Integer = 0 To Me._cellElements.Count - 1
				Dim cellElem As CellUIElement = DirectCast(Me._cellElements(i), CellUIElement)
				Dim cellRow As UltraGridRow = cellElem.Row
				Dim rowCell As UltraGridCell = If(cellRow Is Nothing, Nothing, cellRow.GetCellIfAllocated(mergedColumn))

				If rowCell IsNot Nothing AndAlso rowCell.Selected Then
					regionOfSelectedCells.Union(Me.GetCellRectHelper(cellElem, False))
				ElseIf cellRow IsNot Nothing AndAlso cellRow.Selected Then
					' A selected row colours the full row height. A selected cell colours only
					' its cell plus the borderless one-pixel gaps.
					regionOfSelectedCells.Union(Me.GetCellRectHelper(cellElem, True))
				End If
			Next
		End If

		Return regionOfSelectedCells
	End Function
	#End Region 'ColoredRegion

	#Region "Region"
	Private _elemTop As Integer = 0, _elemHeight As Integer = 0

	Private Function GetCellRectHelper(ByVal cellElem As CellUIElement, ByVal includeEntireRowHeight As Boolean) As Rectangle
		Dim cellRect As Rectangle = cellElem.Rect, rowCellAreaRect As Rectangle = cellElem.RowCellAreaElement.Rect
		Dim cellBorderSides As Border3DSide = cellElem.BorderSides

		If includeEntireRowHeight Then
			cellRect.Y = rowCellAreaRect.Y : cellRect.Height = rowCellAreaRect.Height
		Else
			' When the cell has no top or bottom border and sits one pixel inside the row
			' area, the rect grows into that gap. For example, a cell at Y=101 in a row at
			' Y=100 becomes Y=100 with height +1.
			If (cellBorderSides And Border3DSide.Top) = 0 AndAlso cellRect.Y - 1 = rowCellAreaRect.Y Then
				cellRect.Y -= 1 : cellRect.Height += 1
			End If
			If (cellBorderSides And Border3DSide.Bottom) = 0 AndAlso cellRect.Bottom + 1 = rowCellAreaRect.Bottom Then
				cellRect.Height += 1
			End If
		End If

		Return cellRect
	End Function

	Private Function CreateRegion(ByVal forceCreation As Boolean) As Region
		' The base Region may be Nothing. A set clipSelfRect always yields a new Region.
		Dim clipRegion As Region = If(Me.clipSelfRect.IsEmpty, MyBase.Region, New Region(Me.clipSelfRect))

		' Exclude the cell when it's in editmode.
		If Me._activeCellElem IsNot Nothing AndAlso Me._isActiveCellElemInEditMode Then
			' The editing cell's area is cut out so this element never paints over the live
			' editor.
			If clipRegion Is Nothing Then clipRegion = New Region(MyBase.ClipRect)

			Dim cellRect As Rectangle = Me.GetCellRectHelper(Me._activeCellElem, False)
			clipRegion.Exclude(cellRect)
		ElseIf clipRegion Is Nothing AndAlso forceCreation Then
			clipRegion = New Region(MyBase.ClipRect)
		End If

		Return clipRegion
	End Function
	#End Region 'Region

	#Region "HasFocusRect"
	Private Function GetFocusRectHelper() As Rectangle
		Dim elementOfInterest As UIElement = Nothing
		If Me._activeCellElem IsNot Nothing Then
			' No focus rect is drawn for a cell in edit mode. The row's rect is used only when
			' the active row lies in this merge and the layout has no active cell.
			elementOfInterest = If(Me._isActiveCellElemInEditMode, Nothing, Me._activeCellElem)
		ElseIf Me._activeRowElem IsNot Nothing Then
			Dim band As UltraGridBand = If(Me.MergedCell Is Nothing, Nothing, Me.MergedCell.Band)
			If band IsNot Nothing AndAlso band.Layout IsNot Nothing Then
				elementOfInterest = If(band.Layout.ActiveCell Is Nothing, Me._activeRowElem, Nothing)
			End If
		End If

		' A focus rect is drawn only when this element lies in the active scroll region.
		Return If(elementOfInterest IsNot Nothing AndAlso LayoutUtility.IsElementInActiveScrollRegion(Me), elementOfInterest.RectInsideBorders, Rectangle.Empty)
	End Function
	#End Region 'HasFocusRect

	#Region "GetCellElemFromPoint"
	Private Function GetCellElemFromPoint(ByVal point As Point) As CellUIElement
		If Me._cellElements IsNot Nothing Then
			For i As Integer = 0 To Me._cellElements.Count - 1
				Dim elem As CellUIElement = DirectCast(Me._cellElements(i), CellUIElement)
				If elem IsNot Nothing AndAlso elem.Rect.Contains(point) Then Return elem
			Next
		End If
		Return Nothing
	End Function
	#End Region 'GetCellElemFromPoint

	#End Region 'Private Properties/Methods

	#Region "Overridded Properties/Methods"

	#Region "BorderStyle"
	Public Overrides ReadOnly Property BorderStyle As UIElementBorderStyle
		Get
			Return Me.Column.Band.BorderStyleCellResolved
		End Get
	End Property
	#End Region 'BorderStyle

	#Region "BorderSides"
	Public Overrides ReadOnly Property BorderSides As System.Windows.Forms.Border3DSide
		Get
			Return Me._borderSides
		End Get
	End Property
	#End Region 'BorderSides

	#Region "ClipSelf"
	Protected Overrides ReadOnly Property ClipSelf() As Boolean
		Get
			' This must agree with CreateRegion: clip whenever there is a clip rect or an
			' editing cell to exclude.
			Return Not Me.clipSelfRect.IsEmpty OrElse (Me._activeCellElem IsNot Nothing AndAlso Me._isActiveCellElemInEditMode)
		End Get
	End Property
	#End Region 'ClipSelf

	#Region "Region"
	Public Overrides ReadOnly Property Region As Region
		Get
			Return Me.CreateRegion(True)
		End Get
	End Property

	Public Overrides ReadOnly Property ThemedElementRegion As Region
		Get
			Return Me.CreateRegion(False)
		End Get
	End Property
	#End Region 'Region

	#Region "HasFocusRect"
	Protected Overrides ReadOnly Property DrawsFocusRect() As Boolean
		Get
			Return Not Me.GetFocusRectHelper().IsEmpty
		End Get
	End Property
	#End Region 'HasFocusRect

	#Region "InitAppearance"
	Protected Overrides Sub InitAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
		Me.ResolveAppearance(appData, requestedProps)
	End Sub
	#End Region 'InitAppearance

	#Region "GetContext"
	Public Overrides Function GetContext(ByVal type As System.Type, ByVal checkParentElementContexts As Boolean) As Object
		' Both contexts resolve to the start row, so any row inside the merge reports the
		' first row's cell.
		If GetType(UltraGridCell) Is type Then Return Me.Cell
		If GetType(UltraGridRow) Is type Then Return Me.Row

		Return MyBase.GetContext(type, checkParentElementContexts)
	End Function
	#End Region 'GetContext

	#Region "GetDescendant"
	Public Overrides Function GetDescendant(ByVal type As Type, ByVal contexts() As Object) As UIElement
		' This returns itself only when every context is a row, or a cell's row, merged with
		' the start row. Any other context type fails the match. An empty contexts array
		' leaves the match True and returns this element.
		If contexts IsNot Nothing AndAlso UIElement.IsContextOfType(Me, type) Then
			Dim areEqualContexts As Boolean = True
			Dim i As Integer = 0
			While areEqualContexts AndAlso i < contexts.Length
				Dim contextRow As UltraGridRow = If(TypeOf contexts(i) Is UltraGridRow, DirectCast(contexts(i), UltraGridRow), If(TypeOf contexts(i) Is UltraGridCell, DirectCast(contexts(i), UltraGridCell).Row, Nothing))
				areEqualContexts = contextRow IsNot Nothing AndAlso Me.Column.AreCellsMerged(Me.Row, contextRow)

				i += 1
			End While

			If areEqualContexts Then Return Me
		End If

		Return MyBase.GetDescendant(type, contexts)
	End Function
	#End Region 'GetDescendant

	#Region "WantsInputNotification"
	Protected Overrides Function WantsInputNotification(ByVal inputType As UIElementInputType, ByVal point As System.Drawing.Point) As Boolean
		' If the mouse is down on a merged cell that contains a CheckBox editor
		' manually enter edit mode. This won't be called if the editor enters 
		' edit mode when you click on it directly such as if your UseEditorMouse
		' is set to OnMouseEnter (the default) as opposed to just OnMouseDown.
		'
		If Me.ShouldMannuallyEnterEditMode(point) Then Return True

		' We don't want this to see the mouse move messages.
		' When some other element enters/exits edit mode, this element can get
		' mouse move which can sometimes reenter edit mode.
		'
		Return UIElementInputType.MouseMove <> inputType AndAlso UIElementInputType.MouseEnter <> inputType AndAlso UIElementInputType.MouseLeave <> inputType
	End Function
	#End Region 'WantsInputNotification

	#Region "Contains"
	Public Overrides Function Contains(ByVal point As System.Drawing.Point, ByVal ignoreClipping As Boolean) As Boolean
		' When a clip rect is set, hit-testing is confined to it regardless of ignoreClipping.
		If Me.clipSelfRect.IsEmpty Then Return MyBase.Contains(point, ignoreClipping)
		Return Me.clipSelfRect.Contains(point)
	End Function
	#End Region 'Contains

	#Region "DrawBackColor"
	Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
		' Don't paint back colors merged cell element.
	End Sub
	#End Region 'DrawBackColor

	#Region "DrawChildElements"
	Protected Overrides Sub DrawChildElements(ByRef drawParams As UIElementDrawParams)
		Dim currentMergedCell As MergedCell = Me.MergedCell, selectedRegion As Region = If(currentMergedCell Is Nothing, Nothing, Me.CalculateSelectedRegion())

		' With no partial selection there is no selected region: draw normally with the cached appearance.
		If selectedRegion Is Nothing Then MyBase.DrawChildElements(drawParams) : Return

		' Initialize variables that we need to keep track of.
		Dim initialClipRegion As Region = drawParams.Graphics.Clip

		' Paint with the CellAppearance.
		Try
			' Exclude the selected area so it doesn't get painted with CellAppearance.
			drawParams.Graphics.ExcludeClip(selectedRegion)
			' First pass: everything outside the selected area, drawn with the normal
			' appearance.
			MyBase.DrawChildElements(drawParams)

			' Next paint with the selected appearance within whatever area is remaining in the ClipRegion
			' (which will be just the area for the selected cells).
			Dim selectedAppData As New AppearanceData
			Dim selectedProps As AppearancePropFlags = CType(10940514307L, AppearancePropFlags)
			currentMergedCell.ResolveAppearance(selectedAppData, selectedProps, True)

			' Set the requestedProps to the opposite of the unmergable properties.
			selectedProps = selectedProps Xor CType(6239354876L, AppearancePropFlags)

			' Need to temporarily set our appearance to the selected appearance so that
			' Border3DSides are drawn properly, and the drawing hook draw properly.
			AppearanceData.Merge(selectedAppData, drawParams.AppearanceData, selectedProps)
			' The selected appearance replaces the draw params for the second pass so borders
			' and draw hooks see it.
			drawParams.AppearanceData = selectedAppData

			' Save the cached app data.
			Dim origCachedAppData As AppearanceData = Me.cachedAppData
			' Child elements resolve their appearance through ResolveAppearance, so swapping
			' the cache makes them draw selected during the second pass. It is put back after
			' that pass.
			Me.cachedAppData = selectedAppData

			If initialClipRegion IsNot Nothing Then
				' The selected region is limited to the existing clip, or to this element's
				' region, so the second pass stays inside the element.
				selectedRegion.Intersect(initialClipRegion)
			Else
				Using r As Region = Me.CreateRegion(True)
					selectedRegion.Intersect(r)
				End Using

			End If
			drawParams.Graphics.Clip = selectedRegion

			MyBase.DrawChildElements(drawParams)

			' Restore the cached app data.
			Me.cachedAppData = origCachedAppData
		Finally
			' Restore the clip region, and dispose of the new clip region that was set
			drawParams.Graphics.Clip = initialClipRegion
			If initialClipRegion IsNot Nothing Then initialClipRegion.Dispose()
			selectedRegion.Dispose()
		End Try
	End Sub
	#End Region 'DrawChildElements

	#Region "DrawImageBackground"
	Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
		' The image background is drawn by the child elements.
	End Sub
	#End Region 'DrawImageBackground

	#Region "IntersectInvalidRect"
	Protected Overrides Function IntersectInvalidRect(ByVal invalidRect As Rectangle) As Rectangle
		' Invalidation is narrowed to the visible clip when one is set.
		If Not Me.clipSelfRect.IsEmpty Then Return Rectangle.Intersect(invalidRect, Me.clipSelfRect)
		Return MyBase.IntersectInvalidRect(invalidRect)
	End Function
	#End Region 'IntersectInvalidRect

	#Region "VerifyChildElements"
	' Override VerifyChildElements so we can position this element before anything else.
	'
	Protected Overrides Sub VerifyChildElements(ByVal controlElement As ControlUIElementBase, ByVal recursive As Boolean)
		' PositionSelf must run before the base verifies children, because it sets Rect and
		' clipSelfRect, which PositionChildElements reads.
		If Me.childElementsCollectionDirty AndAlso Not Me.PositionSelf() Then Return

		MyBase.VerifyChildElements(controlElement, recursive)
	End Sub
	#End Region 'VerifyChildElements

	#Region "PositionChildElements"
	Protected Overrides Sub PositionChildElements()
		' Initialize the editor owner.
		Dim embeddableElem As EmbeddableUIElementBase = CellUIElementBase.FindEmbeddableUIElement(Me.childElementsCollection, True)

		' Set the editor.
		Dim mergedColumn As UltraGridColumn = Me.Column, startRow As UltraGridRow = Me.Row
		' The editor and value come from the start row, so the whole merged area shows the
		' first row's value.
		Dim editor As EmbeddableEditorBase = mergedColumn.GetEditor(startRow)

		' Added support for images.
		Dim val As Object = If(mergedColumn.ShouldCheckForImageCellValue, startRow.GetCellValue(mergedColumn), Nothing)
		' An Image value in a column whose editor is not an image renderer is drawn with the
		' layout's ImageRenderer.
		If TypeOf val Is System.Drawing.Image AndAlso Not TypeOf editor Is EmbeddableImageRenderer Then
			editor = startRow.Layout.ImageRenderer
		End If

		' The existing embeddable child is passed in so it can be reused instead of rebuilt.
		embeddableElem = editor.GetEmbeddableElement(Me, mergedColumn.EditorOwnerInfo, Me, False, False, False, False, embeddableElem)
		' Position the embeddable element within clipped bounds so it doesn't draw
		' over the edited cell.
		Dim mainRect As Rectangle = Me.RectInsideBorders
		If MergedCellContentArea.VisibleRect = mergedColumn.MergedCellContentAreaResolved Then
			If Not Me.clipSelfRect.IsEmpty Then
				' The editor is confined vertically to the visible clip. For example, main
				' Y=50 bottom=250 with clip Y=100 bottom=200 gives Y=100 H=100.
				Dim top As Integer = Math.Max(mainRect.Y, Me.clipSelfRect.Y)
				Dim bottom As Integer = Math.Min(mainRect.Bottom, Me.clipSelfRect.Bottom)
				mainRect.Y = top : mainRect.Height = bottom - top
			End If

			' Set the dontUseUseScrollWindow flag of the DataAreaUIElement to true which will 
			' prevent it from scrolling rows.
			' 
			Dim dataAreaElement As DataAreaUIElement = DirectCast(MyBase.GetAncestor(GetType(DataAreaUIElement)), DataAreaUIElement)
			' The content position here depends on the visible part, which changes as rows
			' scroll.
			If dataAreaElement IsNot Nothing Then dataAreaElement.dontUseUseScrollWindow = True
		End If
		embeddableElem.Rect = mainRect
		' This element always ends up with exactly one child: the embeddable element.
		Me.ChildElements.Clear()
		Me.ChildElements.Add(embeddableElem)
	End Sub
	#End Region 'PositionChildElements

	#Region "DrawFocus"
	' Override for object model.
	Protected Overrides Sub DrawFocus(ByRef drawParams As UIElementDrawParams)
		Dim focusRect As Rectangle = Me.GetFocusRectHelper()
		If Not focusRect.IsEmpty Then drawParams.DrawFocusRectangle(focusRect)
	End Sub
	#End Region 'DrawFocus

	#Region "Offset"
	Public Overrides Sub Offset(ByVal deltaX As Integer, ByVal deltaY As Integer, ByVal recursive As Boolean)
		' Offset the clip rect if its not Empty.
		If Not Me.clipSelfRect.IsEmpty Then Me.clipSelfRect.Offset(deltaX, deltaY)

		' The clip rect is shifted together with the element; the offset-only path in
		' PositionSelf relies on this to keep the two aligned.
		MyBase.Offset(deltaX, deltaY, recursive)
	End Sub
	#End Region 'Offset

	#End Region 'Overridded Properties/Methods
End Class

''' <summary>
''' This holds one header list per level, built by scanning the input once and moving to the
''' next level at the first header whose column level differs. For example, with LevelCount 2
''' and header levels [0,0,1], Levels(0) holds the first two headers and Levels(1) holds the
''' third.
''' </summary>
Friend Class OrderedGroupColLevels
	' Fields
	Private _levels As ArrayList = Nothing
	Private _levelCount As Integer = -1

	' Constructor
	Friend Sub New(ByVal colHeaderList As ArrayList, ByVal levelCount As Integer)
		Me._levelCount = levelCount
		Me.CreateColLevels(colHeaderList)
	End Sub

	Friend Sub Dispose()
		If _levels IsNot Nothing Then
			Me.Levels.Clear()
		End If
	End Sub

	' Get an arraylist of column headers
	'
	Friend Function GetLevelColHeaderList(ByVal level As Integer) As ArrayList
		' An out-of-range level gives Nothing, not an empty list.
		If level < 0 OrElse level >= Me.Levels.Count Then
			Return Nothing
		End If

		Return DirectCast(Me.Levels(level), ArrayList)
	End Function

	' Property: Levels
	'
	Friend ReadOnly Property Levels As ArrayList
		Get
			If _levels Is Nothing Then _levels = New ArrayList
			Return _levels
		End Get
	End Property
	' Property: LevelCount
	'
	Friend ReadOnly Property LevelCount As Integer
		Get
			Return Me._levelCount
		End Get
	End Property

	Friend Function GetHeaderList() As ArrayList
		Dim totalHeaderList As New ArrayList
		' The flat result lists headers level by level, left to right within each level.
		For level As Integer = 0 To Me.LevelCount - 1
			Dim levColHeaderList As ArrayList = Me.GetLevelColHeaderList(level)
			If levColHeaderList IsNot Nothing Then
				For pos As Integer = 0 To levColHeaderList.Count - 1
					Try
						totalHeaderList.Add(levColHeaderList(pos))
					Catch
						' Any failure while copying returns Nothing rather than a partial
						' list.
						totalHeaderList.Clear()
						totalHeaderList = Nothing
						Return Nothing
					End Try
				Next
			End If
		Next
		Return totalHeaderList
	End Function
	Friend Function ClearLevels() As Boolean
		' Each level list is emptied as well, so lists previously handed out by
		' GetLevelColHeaderList become empty too.
		For level As Integer = 0 To Me.Levels.Count - 1
			Dim HeaderList As ArrayList = TryCast(Me.Levels(level), ArrayList)
			If HeaderList IsNot Nothing Then
				Me.ClearLevel(HeaderList)
				HeaderList.Clear()
				HeaderList = Nothing
			End If
		Next
		Me.Levels.Clear()
		Return True
	End Function
	' Friend Function: ClearLevel (Clears the columns list of a level)
	Friend Function ClearLevel(ByVal columnHeaderList As ArrayList) As Boolean
		If columnHeaderList Is Nothing Then
			Return False
		End If

		columnHeaderList.Clear()
		Return True
	End Function

	' Creates a stucture of columnheaders slotted based on the levels
	' Friend Function: CreateColLevels
	'
	Friend Function CreateColLevels(ByVal colHeaderList As ArrayList) As Boolean
		' Reset Levels list and properties
		Me.ClearLevels()

		' Start by iterating through the col headers and creating level
		' ColList items
		'
		Me.CreateLevel(colHeaderList, 0, 0)

		' We have the columns slotted, by level, with the top level
		' representing the level zero colum groups and so on...
		' 
		' This collection represents the columns to be rendered in an
		' ordered list they will be dropped into. Thus, the end element
		' of the last level is the rightmost column in the last level

		Return True
	End Function
	' Friend Function: CreateLevel
	'
	Friend Function CreateLevel(ByVal colHeaderList As ArrayList, ByVal startCol As Integer, ByVal lastLevel As Integer) As Boolean
		' Setup variables
		Dim currentLevel As Integer = lastLevel
		Dim success As Boolean = True

		' Create a new arraylist for the current level and add it in the
		' next available slot (which should be the proper slot based on the
		' current level).
		Dim levColHeaderList As New ArrayList

		' Find out if there ar columns left. If not then look for additional rows.
		' If there are no additional rows left then none of the following columns
		' fit so just stick them in all the rest of the levels
		'
		If colHeaderList IsNot Nothing AndAlso colHeaderList.Count = 0 Then
			Try
				Me.Levels.Add(levColHeaderList)
			Catch
				success = False
			End Try

			If currentLevel < (Me.LevelCount - 1) Then
				Me.CreateLevel(colHeaderList, 0, currentLevel + 1)
				Return True
			End If
		Else
			Try
				Me.Levels.Add(levColHeaderList)

				Dim col As Integer = startCol
				While col < colHeaderList.Count
					Dim colHeader As ColumnHeader = TryCast(colHeaderList(col), ColumnHeader)
					If colHeader IsNot Nothing Then
						If currentLevel <> colHeader.Column.Level Then
							' If we are on the wrong level then we are done with
							' this level and should increment to the next level and restart
							'
							Me.CreateLevel(colHeaderList, col, currentLevel + 1)
							Return True
						End If

						levColHeaderList.Add(colHeader)
					End If

					col += 1
				End While

				' If we have not reached the number of levels then we will
				' need to add new levels 
				'
				If col >= colHeaderList.Count AndAlso currentLevel < (Me.LevelCount - 1) Then
					Me.CreateLevel(colHeaderList, col, currentLevel + 1)
					Return True
				End If
			Catch
				' A Nothing input list is added as one empty level and then reported as False.
				success = False
			End Try
		End If

		Return success
	End Function
End Class

''' <summary>
''' This computes a group's header order after a drop: dragged headers are removed, the target
''' position is found, and they are reinserted there.
''' </summary>
Friend Class OrderedDropColumns
	' Fields
	Private _valid As Boolean
	Private _dropLocation As DropLocation
	Private dropGroupHeader As GroupHeader = Nothing
	Private dragItems As ArrayList = Nothing

	Private groupColLevels As OrderedGroupColLevels = Nothing

	' Constructor
	Friend Sub New(ByVal dropLocationInfo As DropLocationInfo, ByVal dragItems As ArrayList)
		Me._dropLocation = dropLocationInfo.DropLocation
		Me.dragItems = dragItems
		Me.dropGroupHeader = dropLocationInfo.GroupHeader

		Me.groupColLevels = Nothing
		Me.Valid = True

		' Call function to create list of col headers to work with.
		'
		Me.CreateDropColumnsList(dropLocationInfo)
	End Sub

	Friend Sub Dispose()
		If Me.groupColLevels IsNot Nothing Then
			Me.groupColLevels.Dispose()
			Me.groupColLevels = Nothing
		End If
	End Sub

	Friend Function GetHeaderList() As ArrayList
		If Me.groupColLevels IsNot Nothing Then
			Return Me.groupColLevels.GetHeaderList()
		End If

		Return Nothing
	End Function
	''' <summary>
	''' The position is the index within the header's level. Group is always the drop group's
	''' Group, and Nothing means not found.
	''' </summary>
	Friend Function GetPositionInfo(ByVal columnHeader As ColumnHeader) As PositionInfo
		Dim posInfo As New PositionInfo

		If Me.groupColLevels Is Nothing Then
			Return Nothing
		End If

		' Cycle the columns looking for the first matching the colheader passed
		' and return the position info for the first occurrence.
		'
		posInfo.Level = -1
		posInfo.VisiblePos = -1
		posInfo.Group = Nothing

		For level As Integer = 0 To Me.groupColLevels.LevelCount - 1
			Dim colHeaders As ArrayList = Me.groupColLevels.GetLevelColHeaderList(level)
			If colHeaders IsNot Nothing Then
				Dim pos As Integer = 0
				Dim col As Integer = 0
				While col < colHeaders.Count
					If columnHeader Is colHeaders(col) Then
						posInfo.Level = CShort(level)
						posInfo.VisiblePos = CShort(pos)
						posInfo.Group = Me.dropGroupHeader.Group

						Return posInfo
					End If

					pos += 1
					col += 1
				End While
			End If
		Next

		Return Nothing
	End Function

	' Property: Valid
	'
	Friend Property Valid As Boolean
		Get
			Return Me._valid
		End Get
		Set(ByVal value As Boolean)
			Me._valid = value
		End Set
	End Property

	Friend Function CreateDropColumnsList(ByVal dropLocationInfo As DropLocationInfo) As Boolean
		Dim targetGroupHeader As GroupHeader = dropLocationInfo.GroupHeader
		Dim colHeader As ColumnHeader = dropLocationInfo.ColumnHeader
		Dim designatedPosInfoFound As Boolean = False
		If Me.groupColLevels IsNot Nothing Then
			Me.groupColLevels.ClearLevels()
			Me.groupColLevels = Nothing
		End If

		' Valid is set False only when no drop position is found, so this early return leaves
		' it True.
		If Me.dragItems Is Nothing OrElse targetGroupHeader Is Nothing Then
			Return False
		End If

		' Get a copy of the col headers
		'
		Dim columns As GroupColumnsCollection = targetGroupHeader.Group.Columns
		Dim colHeaderList As New ArrayList(columns.Count)
		For col As Integer = 0 To columns.Count - 1
			colHeaderList.Add(columns(col).Header)
		Next
		If columns Is Nothing Then
			Return False
		End If

		' Create new ordered col levels list based on the number of levels in group header
		'
		Me.groupColLevels = New OrderedGroupColLevels(colHeaderList, targetGroupHeader.Band.LevelCount)

		' Dragged headers are removed before the target is located, so positions are counted
		' without them. For example, in [A,B,C,D] with B dropped after D: removing B gives
		' [A,C,D], D is at 2, After makes it 3, and the result is [A,C,D,B].
		For index As Integer = 0 To Me.dragItems.Count - 1
			Dim dragColHeader As ColumnHeader = TryCast(Me.dragItems(index), ColumnHeader)

			' Remove each dragged col header from the list.
			'
			If dragColHeader IsNot Nothing Then
				Me.Remove(dragColHeader)
			End If
		Next

		' Make sure we have a valid position set
		'
		Dim posInfo As New PositionInfo

		' If you can find the target col header, use its position.
		'
		If colHeader IsNot Nothing Then
			' If the target header is itself among the dragged headers from this group, it has
			' been removed and is not found, making the drop invalid.
			posInfo = Me.GetPositionInfo(colHeader)
			designatedPosInfoFound = posInfo IsNot Nothing
		Else
			If targetGroupHeader IsNot Nothing Then
				posInfo.Group = targetGroupHeader.Group

				' Without a target header the drop goes to position 0 of level 0 for a group
				' target, or of the given level for an empty-level target.
				posInfo.VisiblePos = 0

				If dropLocationInfo.IsDropTargetGroup Then
					posInfo.Level = 0
				ElseIf dropLocationInfo.IsDropTargetEmptyLevel Then
					posInfo.Level = CShort(dropLocationInfo.Level)
				End If
				designatedPosInfoFound = True
			Else
				designatedPosInfoFound = False
			End If
		End If

		' Make sure you have a drop position value
		'
		If Not designatedPosInfoFound Then
			Me.Valid = False
			Return False
		End If

		' Set the position after/before column header
		'
		If DropLocation.After = Me._dropLocation Then
			posInfo.VisiblePos += 1
		End If

		' Insert the arraylist items in reverse order.
		'
		For index As Integer = Me.dragItems.Count - 1 To 0 Step -1
			Dim dragColHeader As ColumnHeader = TryCast(Me.dragItems(index), ColumnHeader)

			If dragColHeader IsNot Nothing Then
				' All dragged headers go into the target's level, whatever their own column
				' level.
				Me.Insert(dragColHeader, posInfo)
			End If
		Next

		Return designatedPosInfoFound
	End Function
	Friend Function Insert(ByVal columnHeader As ColumnHeader, ByVal newPosInfo As PositionInfo) As Boolean
		If Me.groupColLevels Is Nothing Then
			Return False
		End If

		Dim success As Boolean = False

		' Based on newPosInfo, find the location to add the col header and add it
		' to the appropriate level's list.
		'
		Dim list As ArrayList = Me.groupColLevels.GetLevelColHeaderList(newPosInfo.Level)
		Try
			If list IsNot Nothing Then
				' A position past the end appends. For example, position 3 in a list of 3 adds
				' at the end.
				list.Insert(Math.Min(CInt(newPosInfo.VisiblePos), list.Count), columnHeader)
				success = True
			End If
		Catch
			Return False
		End Try

		Return success
	End Function
	Friend Function Remove(ByVal columnHeader As ColumnHeader) As Boolean
		If Me.groupColLevels Is Nothing Then
			Return False
		End If

		'  Will only remove list items belonging to the current group
		If columnHeader.Group.Header IsNot Me.dropGroupHeader Then
			Return True
		End If

		Dim success As Boolean = False

		' The header is looked up under its column's level. A header not present there still
		' counts as success.
		Dim list As ArrayList = Me.groupColLevels.GetLevelColHeaderList(columnHeader.Column.Level)

		If list IsNot Nothing Then
			Try
				If list.IndexOf(columnHeader) >= 0 Then
					list.Remove(columnHeader)
				End If
				success = True
			Catch
				success = False
			End Try
		End If

		Return success
	End Function
End Class
