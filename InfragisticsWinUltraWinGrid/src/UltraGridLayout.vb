Public Class UltraGridLayout
	#Region "Member Variables"
	Private _grid As UltraGrid
	Private _bands As New List(Of UltraGridBand)
	Private _activeCell As UltraGridCell = Nothing
	Private _activeRow As UltraGridRow = Nothing
	Private _cellInEditMode As UltraGridCell = Nothing
	Private _imageRenderer As EmbeddableImageRenderer = Nothing
	Private _uiElement As UltraGridUIElement
	#End Region 'Member Variables

	#Region "Constructor"
	Friend Sub New(ByVal grid As UltraGrid)
		Me._grid = grid
		Me._uiElement = New UltraGridUIElement(grid)
	End Sub
	#End Region 'Constructor

	#Region "Public Properties"
	Public ReadOnly Property Bands As ReadOnlyCollection(Of UltraGridBand)
		Get
			Return Me._bands.AsReadOnly()
		End Get
	End Property

	' Setting the active cell makes its row the active row; another cell ends edit mode.
	Public Property ActiveCell As UltraGridCell
		Get
			Return Me.ActiveCellInternal
		End Get
		Set(ByVal value As UltraGridCell)
			If value IsNot Me._cellInEditMode Then Me._cellInEditMode = Nothing
			Me._activeCell = value
			If value IsNot Nothing Then Me._activeRow = value.Row
			Me.DirtyDataArea()
		End Set
	End Property

	' Setting the active row leaves no active cell.
	Public Property ActiveRow As UltraGridRow
		Get
			Return Me.ActiveRowInternal
		End Get
		Set(ByVal value As UltraGridRow)
			Me._activeRow = value
			Me._activeCell = Nothing
			Me._cellInEditMode = Nothing
			Me.DirtyDataArea()
		End Set
	End Property
	#End Region 'Public Properties

	#Region "Friend Properties/Methods"
	Friend ReadOnly Property Grid As UltraGrid
		Get
			Return Me._grid
		End Get
	End Property

	Friend ReadOnly Property UIElement As UltraGridUIElement
		Get
			Return Me._uiElement
		End Get
	End Property

	Friend ReadOnly Property ActiveCellInternal As UltraGridCell
		Get
			Return Me._activeCell
		End Get
	End Property

	Friend ReadOnly Property ActiveRowInternal As UltraGridRow
		Get
			Return Me._activeRow
		End Get
	End Property

	Friend ReadOnly Property CellInEditMode As UltraGridCell
		Get
			Return Me._cellInEditMode
		End Get
	End Property

	' Draws the Image values of cells whose editor is not an image renderer.
	Friend ReadOnly Property ImageRenderer As EmbeddableImageRenderer
		Get
			If Me._imageRenderer Is Nothing Then Me._imageRenderer = New EmbeddableImageRenderer
			Return Me._imageRenderer
		End Get
	End Property

	' A header line and a line of a row are one line of text high.
	Friend ReadOnly Property RowHeight As Integer
		Get
			Return Me._grid.Font.Height + 6
		End Get
	End Property

	' The number of rows that fit whole in a data area of the given height, under the headers.
	Friend Function GetRowsInView(ByVal height As Integer) As Integer
		If Me._bands.Count = 0 Then Return 0
		Dim band As UltraGridBand = Me._bands(0)
		Dim rowStep As Integer = band.GetRowHeight(Me.RowHeight) - band.CellBorderOverlap
		Return Math.Max(0, (height - band.GetHeadersHeight(Me.RowHeight) - band.CellBorderOverlap) \ rowStep)
	End Function

	' Two adjacent borders can be drawn as one line when both styles allow it. The grid has no
	' flat mode, so inset and raised borders never merge.
	Friend Function CanMergeAdjacentBorders(ByVal borderStyle1 As UIElementBorderStyle, ByVal borderStyle2 As UIElementBorderStyle) As Boolean
		If Not Me.CanMergeAdjacentBorders(borderStyle1) Then Return False
		If borderStyle1 = borderStyle2 Then Return True
		Return Me.CanMergeAdjacentBorders(borderStyle2)
	End Function

	Private Function CanMergeAdjacentBorders(ByVal borderStyle As UIElementBorderStyle) As Boolean
		Select Case borderStyle
			Case UIElementBorderStyle.Solid, UIElementBorderStyle.Default, UIElementBorderStyle.Dotted, UIElementBorderStyle.Dashed
				Return True
			Case Else
				Return False
		End Select
	End Function

	Friend Sub AddBand(ByVal band As UltraGridBand)
		Me._bands.Add(band)
	End Sub

	Friend Sub ClearBands()
		Me._bands.Clear()
	End Sub

	' A click on a cell makes it the active cell and the only selected one.
	Friend Sub ActivateAndSelectCell(ByVal cell As UltraGridCell)
		For Each row As UltraGridRow In Me._grid.Rows
			row.ClearSelection()
		Next
		cell.Selected = True
		Me.ActiveCell = cell
	End Sub

	' The cell becomes the active cell and the one in edit mode.
	Friend Sub EnterEditMode(ByVal cell As UltraGridCell)
		Me.ActiveCell = cell
		Me._cellInEditMode = cell
	End Sub

	' Lays the data area out again at the next paint.
	Friend Sub DirtyDataArea()
		If Me._uiElement.DataArea IsNot Nothing Then Me._uiElement.DataArea.DirtyChildElements()
		Me._grid.Invalidate()
	End Sub
	#End Region 'Friend Properties/Methods
End Class
