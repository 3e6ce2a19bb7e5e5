Public Class UltraGrid
	Inherits Control

	#Region "Member Variables"
	Private _layout As UltraGridLayout
	Private _rows As New List(Of UltraGridRow)
	Private _dataSource As Object = Nothing
	Private _boundList As IBindingList = Nothing
	Private _scrollBar As VScrollBar
	#End Region 'Member Variables

	#Region "Constructor"
	Public Sub New()
		Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
		Me.BackColor = SystemColors.Window

		Me._scrollBar = New VScrollBar
		Me._scrollBar.Dock = DockStyle.Right
		AddHandler Me._scrollBar.ValueChanged, AddressOf Me.OnScrollBarValueChanged
		Me.Controls.Add(Me._scrollBar)

		Me._layout = New UltraGridLayout(Me)
	End Sub
	#End Region 'Constructor

	#Region "Public Properties"
	Public ReadOnly Property DisplayLayout As UltraGridLayout
		Get
			Return Me._layout
		End Get
	End Property

	' The rows of band 0, in the order of the data source's items.
	Public ReadOnly Property Rows As ReadOnlyCollection(Of UltraGridRow)
		Get
			Return Me._rows.AsReadOnly()
		End Get
	End Property

	' An IList, an IListSource (such as a DataTable) or anything else a BindingContext accepts.
	Public Property DataSource As Object
		Get
			Return Me._dataSource
		End Get
		Set(ByVal value As Object)
			Me._dataSource = value
			Me.BindData()
		End Set
	End Property
	#End Region 'Public Properties

	#Region "Friend Properties"
	' The index of the first row shown: the grid scrolls by whole rows.
	Friend ReadOnly Property FirstVisibleRowIndex As Integer
		Get
			Return Me._scrollBar.Value
		End Get
	End Property

	Friend ReadOnly Property ScrollBarWidth As Integer
		Get
			Return Me._scrollBar.Width
		End Get
	End Property
	#End Region 'Friend Properties

	#Region "Binding"
	Private Sub BindData()
		If Me._boundList IsNot Nothing Then RemoveHandler Me._boundList.ListChanged, AddressOf Me.OnListChanged
		Me._boundList = Nothing
		Me._layout.ClearBands()

		If Me._dataSource IsNot Nothing Then
			If Me.BindingContext Is Nothing Then Me.BindingContext = New BindingContext
			Dim manager As CurrencyManager = DirectCast(Me.BindingContext(Me._dataSource), CurrencyManager)

			Dim band As New UltraGridBand(Me._layout)
			For Each descriptor As PropertyDescriptor In manager.GetItemProperties()
				band.AddColumn(New UltraGridColumn(band, descriptor))
			Next
			Me._layout.AddBand(band)

			Me._boundList = TryCast(manager.List, IBindingList)
			If Me._boundList IsNot Nothing Then AddHandler Me._boundList.ListChanged, AddressOf Me.OnListChanged
			Me.LoadRows(manager.List)
		Else
			Me.LoadRows(Nothing)
		End If
	End Sub

	Private Sub LoadRows(ByVal list As IList)
		Me._rows.Clear()
		Me._layout.ActiveRow = Nothing

		If list IsNot Nothing Then
			Dim band As UltraGridBand = Me._layout.Bands(0)
			For i As Integer = 0 To list.Count - 1
				Me._rows.Add(New UltraGridRow(band, list(i), i))
			Next
		End If

		Me.OnDataChanged()
	End Sub

	Private Sub OnListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
		' A changed value keeps the rows; anything else may add, remove or reorder them.
		If e.ListChangedType = ListChangedType.ItemChanged Then
			Me.OnDataChanged()
		Else
			Me.LoadRows(Me._boundList)
		End If
	End Sub

	' Merged runs depend on the rows and their values, so they are rebuilt.
	Private Sub OnDataChanged()
		For Each band As UltraGridBand In Me._layout.Bands
			For Each column As UltraGridColumn In band.Columns
				column.ResetMergedCells()
			Next
		Next
		Me.UpdateScrollBar()
		Me._layout.DirtyDataArea()
	End Sub
	#End Region 'Binding

	#Region "Scrolling"
	' LargeChange is the number of rows that fit whole, so the last page ends with the last row.
	Friend Sub UpdateScrollBar()
		Dim rowsInView As Integer = Math.Max(1, Me._layout.GetRowsInView(Me.ClientSize.Height))
		Me._scrollBar.Maximum = Math.Max(0, Me._rows.Count - 1)
		Me._scrollBar.LargeChange = rowsInView
		Me._scrollBar.Enabled = Me._rows.Count > rowsInView
		Me._scrollBar.Value = Math.Max(0, Math.Min(Me._scrollBar.Value, Me._rows.Count - rowsInView))
	End Sub

	Private Sub OnScrollBarValueChanged(ByVal sender As Object, ByVal e As EventArgs)
		Me._layout.DirtyDataArea()
	End Sub

	Protected Overrides Sub OnResize(ByVal e As EventArgs)
		MyBase.OnResize(e)
		If Me._layout IsNot Nothing Then Me.UpdateScrollBar()
	End Sub
	#End Region 'Scrolling

	#Region "Input"
	Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
		Me.Focus()
		' The root element gets the event through the base and routes it to the elements.
		MyBase.OnMouseDown(e)
	End Sub
	#End Region 'Input
End Class

' The root element of the grid: it holds the data area beside the scroll bar.
Friend Class UltraGridUIElement
	Inherits ControlUIElementBase

	Private _dataArea As DataAreaUIElement = Nothing

	Friend Sub New(ByVal grid As UltraGrid)
		MyBase.New(grid)
	End Sub

	Friend ReadOnly Property DataArea As DataAreaUIElement
		Get
			Return Me._dataArea
		End Get
	End Property

	Protected Overrides Sub PositionChildElements()
		Dim grid As UltraGrid = DirectCast(Me.Control, UltraGrid)
		If Me._dataArea Is Nothing Then
			Me._dataArea = New DataAreaUIElement(Me, grid.DisplayLayout)
			Me.ChildElements.Add(Me._dataArea)
		End If

		Dim r As Rectangle = Me.Rect
		r.Width = Math.Max(0, r.Width - grid.ScrollBarWidth)
		Me._dataArea.Rect = r
	End Sub
End Class
