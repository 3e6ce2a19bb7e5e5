Public Class UltraGridBand
	#Region "Member Variables"
	Private _layout As UltraGridLayout
	Private _columns As New ColumnsCollection
	Private _borderStyleCell As UIElementBorderStyle = UIElementBorderStyle.Default
	#End Region 'Member Variables

	#Region "Constructor"
	Friend Sub New(ByVal layout As UltraGridLayout)
		Me._layout = layout
	End Sub
	#End Region 'Constructor

	#Region "Public Properties"
	Public ReadOnly Property Layout As UltraGridLayout
		Get
			Return Me._layout
		End Get
	End Property

	Public ReadOnly Property Columns As ColumnsCollection
		Get
			Return Me._columns
		End Get
	End Property

	Public Property BorderStyleCell As UIElementBorderStyle
		Get
			Return Me._borderStyleCell
		End Get
		Set(ByVal value As UIElementBorderStyle)
			Me._borderStyleCell = value
			Me._layout.DirtyDataArea()
		End Set
	End Property
	#End Region 'Public Properties

	#Region "Friend Properties/Methods"
	Friend ReadOnly Property BorderStyleCellResolved As UIElementBorderStyle
		Get
			Return If(UIElementBorderStyle.Default = Me._borderStyleCell, UIElementBorderStyle.Solid, Me._borderStyleCell)
		End Get
	End Property

	' The grid has no row-layout mode.
	Friend ReadOnly Property UseRowLayoutResolved As Boolean
		Get
			Return False
		End Get
	End Property

	' Header lines per row; the grid has no groups, so there is one.
	Friend ReadOnly Property LevelCount As Integer
		Get
			Return 1
		End Get
	End Property

	' One pixel when adjacent cells and rows share their border line, else none.
	Friend ReadOnly Property CellBorderOverlap As Integer
		Get
			Dim style As UIElementBorderStyle = Me.BorderStyleCellResolved
			Return If(Me._layout.CanMergeAdjacentBorders(style, style), 1, 0)
		End Get
	End Property

	' The rects of the columns side by side from left, in column order.
	Friend Function GetColumnRects(ByVal left As Integer, ByVal top As Integer, ByVal height As Integer) As Rectangle()
		Dim rects(Me._columns.Count - 1) As Rectangle
		Dim x As Integer = left
		For i As Integer = 0 To Me._columns.Count - 1
			rects(i) = New Rectangle(x, top, Me._columns(i).Width, height)
			x += Me._columns(i).Width - Me.CellBorderOverlap
		Next
		Return rects
	End Function

	Friend Sub AddColumn(ByVal column As UltraGridColumn)
		Me._columns.Add(column)
	End Sub
	#End Region 'Friend Properties/Methods
End Class

Public Class ColumnsCollection
	Inherits ReadOnlyCollectionBase

	Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridColumn
		Get
			Return DirectCast(Me.InnerList(index), UltraGridColumn)
		End Get
	End Property

	Default Public ReadOnly Property Item(ByVal key As String) As UltraGridColumn
		Get
			For Each column As UltraGridColumn In Me.InnerList
				If column.Key = key Then Return column
			Next
			Throw New ArgumentException("No column has the key " & key & ".", "key")
		End Get
	End Property

	Friend Sub Add(ByVal column As UltraGridColumn)
		Me.InnerList.Add(column)
	End Sub
End Class
