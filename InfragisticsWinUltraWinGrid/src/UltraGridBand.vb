Public Class UltraGridBand
	#Region "Member Variables"
	Private Const EmptyGroupWidth As Integer = 100

	Private _layout As UltraGridLayout
	Private _columns As New ColumnsCollection
	Private _groups As GroupsCollection
	Private _levelCount As Integer = 1
	Private _borderStyleCell As UIElementBorderStyle = UIElementBorderStyle.Default
	#End Region 'Member Variables

	#Region "Constructor"
	Friend Sub New(ByVal layout As UltraGridLayout)
		Me._layout = layout
		Me._groups = New GroupsCollection(Me)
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

	' With groups, only the groups' columns are shown.
	Public ReadOnly Property Groups As GroupsCollection
		Get
			Return Me._groups
		End Get
	End Property

	' The header lines of a group, and the lines of each row, when the band has groups.
	Public Property LevelCount As Integer
		Get
			Return Me._levelCount
		End Get
		Set(ByVal value As Integer)
			Me._levelCount = value
			Me._layout.Grid.UpdateScrollBar()
			Me._layout.DirtyDataArea()
		End Set
	End Property

	Public Property BorderStyleCell As UIElementBorderStyle
		Get
			Return Me._borderStyleCell
		End Get
		Set(ByVal value As UIElementBorderStyle)
			Me._borderStyleCell = value
			Me._layout.Grid.UpdateScrollBar()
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

	' One pixel when adjacent cells and rows share their border line, else none.
	Friend ReadOnly Property CellBorderOverlap As Integer
		Get
			Dim style As UIElementBorderStyle = Me.BorderStyleCellResolved
			Return If(Me._layout.CanMergeAdjacentBorders(style, style), 1, 0)
		End Get
	End Property

	' A row is LevelCount lines high when the band has groups, else one line; adjacent lines
	' share their border line as rows do.
	Friend Function GetRowHeight(ByVal lineHeight As Integer) As Integer
		Dim lines As Integer = If(Me._groups.Count = 0, 1, Me._levelCount)
		Return lines * lineHeight - (lines - 1) * Me.CellBorderOverlap
	End Function

	' The height from the top of the headers to the top of the first row: a group header line
	' when the band has groups, then a row's height of column headers, the first row sharing
	' their bottom line.
	Friend Function GetHeadersHeight(ByVal lineHeight As Integer) As Integer
		Dim height As Integer = Me.GetRowHeight(lineHeight) - Me.CellBorderOverlap
		If Me._groups.Count > 0 Then height += lineHeight - Me.CellBorderOverlap
		Return height
	End Function

	' The rects of the columns in column order: without groups side by side from left; with
	' groups on their level's line inside their group's rect, the last of a line reaching the
	' group's right edge, and Empty for a column in no group.
	Friend Function GetColumnRects(ByVal left As Integer, ByVal top As Integer, ByVal height As Integer) As Rectangle()
		Dim rects(Me._columns.Count - 1) As Rectangle
		If Me._groups.Count > 0 Then
			Dim placed As New Dictionary(Of UltraGridColumn, Rectangle)
			Dim groupRects() As Rectangle = Me.GetGroupRects(left, top, height)
			Dim g As Integer = 0
			For Each group As UltraGridGroup In Me._groups
				Dim columns As GroupColumnsCollection = group.Columns
				For i As Integer = 0 To columns.Count - 1
					Dim column As UltraGridColumn = columns(i)
					Dim line As Rectangle = Me.GetLevelRect(groupRects(g), column.Level)
					Dim r As New Rectangle(line.X, line.Y, column.Width, line.Height)
					If i > 0 AndAlso columns(i - 1).Level = column.Level Then r.X = placed(columns(i - 1)).Right - Me.CellBorderOverlap
					If i = columns.Count - 1 OrElse columns(i + 1).Level <> column.Level Then r.Width = line.Right - r.X
					placed.Add(column, r)
				Next
				g += 1
			Next
			For i As Integer = 0 To Me._columns.Count - 1
				placed.TryGetValue(Me._columns(i), rects(i))
			Next
			Return rects
		End If

		Dim x As Integer = left
		For i As Integer = 0 To Me._columns.Count - 1
			rects(i) = New Rectangle(x, top, Me._columns(i).Width, height)
			x += Me._columns(i).Width - Me.CellBorderOverlap
		Next
		Return rects
	End Function

	' The rects of the groups side by side from left. A group is as wide as its widest line,
	' or as a column when it has none.
	Friend Function GetGroupRects(ByVal left As Integer, ByVal top As Integer, ByVal height As Integer) As Rectangle()
		Dim rects(Me._groups.Count - 1) As Rectangle
		Dim x As Integer = left, g As Integer = 0
		For Each group As UltraGridGroup In Me._groups
			Dim columns As GroupColumnsCollection = group.Columns
			Dim width As Integer = 0, lineWidth As Integer = 0
			For i As Integer = 0 To columns.Count - 1
				If i > 0 AndAlso columns(i - 1).Level <> columns(i).Level Then lineWidth = 0
				lineWidth += columns(i).Width - If(lineWidth > 0, Me.CellBorderOverlap, 0)
				width = Math.Max(width, lineWidth)
			Next
			If width = 0 Then width = EmptyGroupWidth
			rects(g) = New Rectangle(x, top, width, height)
			x += width - Me.CellBorderOverlap
			g += 1
		Next
		Return rects
	End Function

	' Line level of the LevelCount lines that fill rect, adjacent lines sharing their border line.
	Friend Function GetLevelRect(ByVal rect As Rectangle, ByVal level As Integer) As Rectangle
		Dim overlap As Integer = Me.CellBorderOverlap
		Dim total As Integer = rect.Height + (Me._levelCount - 1) * overlap
		Dim y As Integer = rect.Y + total * level \ Me._levelCount - level * overlap
		Return New Rectangle(rect.X, y, rect.Width, total * (level + 1) \ Me._levelCount - total * level \ Me._levelCount)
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
