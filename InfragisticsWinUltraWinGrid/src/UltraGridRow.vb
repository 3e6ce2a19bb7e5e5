''' <summary>
''' Each row wraps one bound list object and reads and writes its cell values through the column's
''' PropertyDescriptor on that object. Cells are created on first read through Cells and kept one
''' per column, so GetCellIfAllocated can look without creating. Row and cell selection are kept
''' apart, and each change to them dirties the layout's data area so the grid lays out and repaints.
''' ClearSelection unselects the row and only the cells already allocated.
''' </summary>
Public Class UltraGridRow
	#Region "Member Variables"
	Private _band As UltraGridBand
	Private _listObject As Object
	Private _index As Integer
	Private _cells As CellsCollection
	Private _selected As Boolean = False
	#End Region 'Member Variables

	#Region "Constructor"
	Friend Sub New(ByVal band As UltraGridBand, ByVal listObject As Object, ByVal index As Integer)
		Me._band = band
		Me._listObject = listObject
		Me._index = index
		Me._cells = New CellsCollection(Me)
	End Sub
	#End Region 'Constructor

	#Region "Public Properties/Methods"
	Public ReadOnly Property Band As UltraGridBand
		Get
			Return Me._band
		End Get
	End Property

	' The position of the row in the grid's Rows.
	Public ReadOnly Property Index As Integer
		Get
			Return Me._index
		End Get
	End Property

	' Reading a cell allocates it.
	Public ReadOnly Property Cells As CellsCollection
		Get
			Return Me._cells
		End Get
	End Property

	Public Property Selected As Boolean
		Get
			Return Me._selected
		End Get
		Set(ByVal value As Boolean)
			' Setting the same value returns early, so no relayout or repaint is asked for.
			If value = Me._selected Then Return
			Me._selected = value
			Me.Layout.DirtyDataArea()
		End Set
	End Property

	Public Function GetCellValue(ByVal column As UltraGridColumn) As Object
		' The raw value may be DBNull; GridEditorOwnerInfo.GetValue turns that into Nothing for
		' the editors.
		Return column.PropertyDescriptor.GetValue(Me._listObject)
	End Function
	#End Region 'Public Properties/Methods

	#Region "Friend Properties/Methods"
	Friend ReadOnly Property Layout As UltraGridLayout
		Get
			Return Me._band.Layout
		End Get
	End Property

	''' <summary>
	''' Unlike Cells(column), this returns Nothing for a cell never read, so a caller can test a
	''' cell's state without allocating it.
	''' </summary>
	Friend Function GetCellIfAllocated(ByVal column As UltraGridColumn) As UltraGridCell
		Return Me._cells.GetCellIfAllocated(column)
	End Function

	Friend Sub SetCellValue(ByVal column As UltraGridColumn, ByVal value As Object)
		' Only stores the value; GridEditorOwnerInfo.SetValue resets the column's merges and
		' dirties the layout after calling this.
		column.PropertyDescriptor.SetValue(Me._listObject, value)
	End Sub

	' Unselects the row and its cells.
	Friend Sub ClearSelection()
		Me.Selected = False
		' Cells never allocated need nothing here, since a new cell starts unselected.
		Me._cells.ClearSelection()
	End Sub
	#End Region 'Friend Properties/Methods
End Class

Public Class CellsCollection
	Private _row As UltraGridRow
	Private _cells As New Dictionary(Of UltraGridColumn, UltraGridCell)

	Friend Sub New(ByVal row As UltraGridRow)
		Me._row = row
	End Sub

	Default Public ReadOnly Property Item(ByVal column As UltraGridColumn) As UltraGridCell
		Get
			Dim cell As UltraGridCell = Me.GetCellIfAllocated(column)
			' A cell is made once per column and then reused, so later reads return the same
			' instance and reference tests such as IsInEditMode keep matching.
			If cell Is Nothing Then
				cell = New UltraGridCell(Me._row, column)
				Me._cells.Add(column, cell)
			End If
			Return cell
		End Get
	End Property

	Friend Function GetCellIfAllocated(ByVal column As UltraGridColumn) As UltraGridCell
		Dim cell As UltraGridCell = Nothing
		' TryGetValue leaves cell as Nothing when the column has no cell yet.
		Me._cells.TryGetValue(column, cell)
		Return cell
	End Function

	Friend Sub ClearSelection()
		For Each cell As UltraGridCell In Me._cells.Values
			cell.Selected = False
		Next
	End Sub
End Class

Public Class UltraGridCell
	#Region "Member Variables"
	Private _row As UltraGridRow
	Private _column As UltraGridColumn
	Private _selected As Boolean = False
	#End Region 'Member Variables

	#Region "Constructor"
	Friend Sub New(ByVal row As UltraGridRow, ByVal column As UltraGridColumn)
		Me._row = row
		Me._column = column
	End Sub
	#End Region 'Constructor

	#Region "Public Properties"
	Public ReadOnly Property Row As UltraGridRow
		Get
			Return Me._row
		End Get
	End Property

	Public ReadOnly Property Column As UltraGridColumn
		Get
			Return Me._column
		End Get
	End Property

	Public Property Selected As Boolean
		Get
			Return Me._selected
		End Get
		Set(ByVal value As Boolean)
			If value = Me._selected Then Return
			Me._selected = value
			Me._row.Layout.DirtyDataArea()
		End Set
	End Property

	' Only the active cell can be in edit mode; activating another cell ends it.
	Public ReadOnly Property IsInEditMode As Boolean
		Get
			' A reference test against the layout's CellInEditMode, which is set only by
			' EnterEditMode and cleared when another cell or a row is activated.
			Return Me Is Me._row.Layout.CellInEditMode
		End Get
	End Property
	#End Region 'Public Properties
End Class
