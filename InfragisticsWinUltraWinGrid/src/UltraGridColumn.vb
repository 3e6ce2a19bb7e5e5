Public Enum MergedCellStyle
	Never
	Always
End Enum

Public Enum MergedCellContentArea
	[Default]
	' The value is placed in the whole merged area, also where it is scrolled out of view.
	VirtualRect
	' The value is placed in the part of the merged area that is in view.
	VisibleRect
End Enum

Public Class UltraGridColumn
	#Region "Member Variables"
	Private _band As UltraGridBand
	Private _descriptor As PropertyDescriptor
	Private _header As ColumnHeader
	Private _group As UltraGridGroup = Nothing
	Private _level As Integer = 0
	Private _width As Integer = 100
	Private _cellAppearance As Infragistics.Win.Appearance = Nothing
	Private _mergedCellStyle As MergedCellStyle = MergedCellStyle.Never
	Private _mergedCellContentArea As MergedCellContentArea = MergedCellContentArea.Default
	Private _cellChildElementsCacheVersion As Integer = 0
	Private _editor As EmbeddableEditorBase
	Private _editorOwnerInfo As GridEditorOwnerInfo
	Private _mergedCells As MergedCellsCollection = Nothing
	#End Region 'Member Variables

	#Region "Constructor"
	Friend Sub New(ByVal band As UltraGridBand, ByVal descriptor As PropertyDescriptor)
		Me._band = band
		Me._descriptor = descriptor
		Me._header = New ColumnHeader(Me)
		Me._editorOwnerInfo = New GridEditorOwnerInfo(Me)
		' A check box for Boolean columns, text otherwise.
		Me._editor = If(GetType(Boolean) Is descriptor.PropertyType, DirectCast(New CheckEditor, EmbeddableEditorBase), New TextEditor)
	End Sub
	#End Region 'Constructor

	#Region "Public Properties"
	Public ReadOnly Property Key As String
		Get
			Return Me._descriptor.Name
		End Get
	End Property

	Public ReadOnly Property Band As UltraGridBand
		Get
			Return Me._band
		End Get
	End Property

	Public ReadOnly Property Header As ColumnHeader
		Get
			Return Me._header
		End Get
	End Property

	' The group the column is shown in; setting it moves the column to the end of its level
	' there.
	Public Property Group As UltraGridGroup
		Get
			Return Me._group
		End Get
		Set(ByVal value As UltraGridGroup)
			If Me._group IsNot Nothing Then Me._group.Columns.Remove(Me)
			Me._group = value
			If value IsNot Nothing Then value.Columns.Add(Me)
			Me._band.Layout.DirtyDataArea()
		End Set
	End Property

	' The column's line in its group, from 0 to the band's LevelCount - 1; setting it moves the
	' column to the end of that level.
	Public Property Level As Integer
		Get
			Return Me._level
		End Get
		Set(ByVal value As Integer)
			Me._level = value
			If Me._group IsNot Nothing Then
				Me._group.Columns.Remove(Me)
				Me._group.Columns.Add(Me)
			End If
			Me._band.Layout.DirtyDataArea()
		End Set
	End Property

	Public ReadOnly Property DataType As Type
		Get
			Return Me._descriptor.PropertyType
		End Get
	End Property

	Public Property Width As Integer
		Get
			Return Me._width
		End Get
		Set(ByVal value As Integer)
			If value = Me._width Then Return
			Me._width = value
			Me._cellChildElementsCacheVersion += 1
			Me._band.Layout.DirtyDataArea()
		End Set
	End Property

	Public ReadOnly Property CellAppearance As Infragistics.Win.Appearance
		Get
			If Me._cellAppearance Is Nothing Then
				Me._cellAppearance = New Infragistics.Win.Appearance
				AddHandler Me._cellAppearance.SubObjectPropChanged, AddressOf Me.OnCellAppearanceChanged
			End If
			Return Me._cellAppearance
		End Get
	End Property

	' Never: each cell stands alone. Always: consecutive rows with equal values show one cell.
	Public Property MergedCellStyle As MergedCellStyle
		Get
			Return Me._mergedCellStyle
		End Get
		Set(ByVal value As MergedCellStyle)
			Me._mergedCellStyle = value
			Me.ResetMergedCells()
			Me._band.Layout.DirtyDataArea()
		End Set
	End Property

	Public Property MergedCellContentArea As MergedCellContentArea
		Get
			Return Me._mergedCellContentArea
		End Get
		Set(ByVal value As MergedCellContentArea)
			Me._mergedCellContentArea = value
			Me._band.Layout.DirtyDataArea()
		End Set
	End Property
	#End Region 'Public Properties

	#Region "Public Methods"
	' The merge holding the row, or Nothing when the row's cell is not merged.
	Public Function GetMergedCell(ByVal row As UltraGridRow) As MergedCell
		If MergedCellStyle.Always <> Me._mergedCellStyle Then Return Nothing
		If Me._mergedCells Is Nothing Then Me._mergedCells = New MergedCellsCollection(Me, Me._band.Layout.Grid.Rows)
		Return Me._mergedCells.GetMergedCell(row)
	End Function

	Public Function AreCellsMerged(ByVal row1 As UltraGridRow, ByVal row2 As UltraGridRow) As Boolean
		Dim mergedCell As MergedCell = Me.GetMergedCell(row1)
		Return mergedCell IsNot Nothing AndAlso mergedCell Is Me.GetMergedCell(row2)
	End Function
	#End Region 'Public Methods

	#Region "Friend Properties/Methods"
	Friend ReadOnly Property PropertyDescriptor As PropertyDescriptor
		Get
			Return Me._descriptor
		End Get
	End Property

	Friend ReadOnly Property MergedCellContentAreaResolved As MergedCellContentArea
		Get
			Return If(MergedCellContentArea.Default = Me._mergedCellContentArea, MergedCellContentArea.VirtualRect, Me._mergedCellContentArea)
		End Get
	End Property

	' Changes when the cells' child elements must be rebuilt (a new width).
	Friend ReadOnly Property CellChildElementsCacheVersion As Integer
		Get
			Return Me._cellChildElementsCacheVersion
		End Get
	End Property

	Friend ReadOnly Property EditorOwnerInfo As GridEditorOwnerInfo
		Get
			Return Me._editorOwnerInfo
		End Get
	End Property

	Friend ReadOnly Property ShouldCheckForImageCellValue As Boolean
		Get
			Return GetType(Object) Is Me.DataType OrElse GetType(Image).IsAssignableFrom(Me.DataType)
		End Get
	End Property

	Friend Function GetEditor(ByVal row As UltraGridRow) As EmbeddableEditorBase
		Return Me._editor
	End Function

	Private Sub OnCellAppearanceChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
		Me._band.Layout.DirtyDataArea()
	End Sub

	Friend Sub ResetMergedCells()
		Me._mergedCells = Nothing
	End Sub

	' Layers in order: the selected colors, the CellAppearance, then the defaults.
	Friend Sub ResolveCellAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal selected As Boolean)
		Dim layer As New AppearanceData
		If selected Then
			layer.BackColor = SystemColors.Highlight
			layer.ForeColor = SystemColors.HighlightText
			AppearanceData.Merge(appData, layer, requestedProps)
		End If

		If Me._cellAppearance IsNot Nothing Then
			layer = New AppearanceData
			layer.BackColor = Me._cellAppearance.BackColor
			layer.ForeColor = Me._cellAppearance.ForeColor
			layer.BorderColor = Me._cellAppearance.BorderColor
			AppearanceData.Merge(appData, layer, requestedProps)
		End If

		layer = New AppearanceData
		layer.BackColor = SystemColors.Window
		layer.ForeColor = SystemColors.WindowText
		layer.BorderColor = SystemColors.ControlDark
		AppearanceData.Merge(appData, layer, requestedProps)
	End Sub
	#End Region 'Friend Properties/Methods
End Class

Public Class ColumnHeader
	Private _column As UltraGridColumn

	Friend Sub New(ByVal column As UltraGridColumn)
		Me._column = column
	End Sub

	Public ReadOnly Property Column As UltraGridColumn
		Get
			Return Me._column
		End Get
	End Property

	Friend ReadOnly Property Group As UltraGridGroup
		Get
			Return Me._column.Group
		End Get
	End Property
End Class

' The editors' owner for a column's cells. The owner context is the element the editor sits
' in: a cell element or a merged cell element.
Friend Class GridEditorOwnerInfo
	Inherits EmbeddableEditorOwnerBase

	Private _column As UltraGridColumn

	Friend Sub New(ByVal column As UltraGridColumn)
		Me._column = column
	End Sub

	' The row of the element: a merged cell element answers with its start row.
	Private Shared Function GetRow(ByVal ownerContext As Object) As UltraGridRow
		Return DirectCast(DirectCast(ownerContext, UIElement).GetContext(GetType(UltraGridRow), True), UltraGridRow)
	End Function

	Public Overrides Function GetValue(ByVal ownerContext As Object) As Object
		Dim value As Object = GetRow(ownerContext).GetCellValue(Me._column)
		Return If(TypeOf value Is DBNull, Nothing, value)
	End Function

	' The check editor stores its toggled value in the row of the cell it sits in.
	Public Overrides Sub SetValue(ByVal ownerContext As Object, ByVal value As Object)
		GetRow(ownerContext).SetCellValue(Me._column, value)
		Me._column.ResetMergedCells()
		Me._column.Band.Layout.DirtyDataArea()
	End Sub

	Public Overrides Function IsReadOnly(ByVal ownerContext As Object) As Boolean
		Return Me._column.PropertyDescriptor.IsReadOnly
	End Function

	Public Overrides Function IsEnabled(ByVal ownerContext As Object) As Boolean
		Return Me._column.Band.Layout.Grid.Enabled
	End Function

	Public Overrides Sub ResolveAppearance(ByVal ownerContext As Object, ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
		If TypeOf ownerContext Is MergedCellUIElement Then
			DirectCast(ownerContext, MergedCellUIElement).ResolveAppearance(appData, requestedProps)
		Else
			DirectCast(ownerContext, CellUIElement).ResolveAppearance(appData, requestedProps)
		End If
	End Sub

	' A mouse down on a merged element may put the check element of the cell under the mouse
	' in edit mode; that cell then becomes the layout's cell in edit mode.
	Public Overrides Sub OnEditorMouseDown(ByVal element As EmbeddableUIElementBase, ByVal e As EmbeddableMouseDownEventArgs)
		Dim mergedElem As MergedCellUIElement = TryCast(element.OwnerContext, MergedCellUIElement)
		If mergedElem Is Nothing Then Return

		mergedElem.OnEmbeddableElementMouseDown(element, e)
		For Each cellElem As CellUIElement In mergedElem.CellElements
			Dim editElem As EmbeddableUIElementBase = cellElem.FindEmbeddableUIElement(False)
			If editElem IsNot Nothing AndAlso editElem.IsInEditMode AndAlso cellElem.Rect.Contains(e.MouseArgs.Location) Then
				Me._column.Band.Layout.EnterEditMode(cellElem.Row.Cells(Me._column))
			End If
		Next
	End Sub
End Class
