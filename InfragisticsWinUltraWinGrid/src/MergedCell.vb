' A run of two or more consecutive rows whose cells of a column hold equal values.
Public Class MergedCell
	Private _parentCollection As MergedCellsCollection
	Private _startRow As UltraGridRow
	Private _endRow As UltraGridRow

	Friend Sub New(ByVal parentCollection As MergedCellsCollection, ByVal startRow As UltraGridRow, ByVal endRow As UltraGridRow)
		Me._parentCollection = parentCollection
		Me._startRow = startRow
		Me._endRow = endRow
	End Sub

	Public ReadOnly Property StartRow As UltraGridRow
		Get
			Return Me._startRow
		End Get
	End Property

	Public ReadOnly Property EndRow As UltraGridRow
		Get
			Return Me._endRow
		End Get
	End Property

	Public ReadOnly Property Column As UltraGridColumn
		Get
			Return Me._parentCollection.Column
		End Get
	End Property

	Friend ReadOnly Property Band As UltraGridBand
		Get
			Return Me.Column.Band
		End Get
	End Property

	Friend ReadOnly Property ParentCollection As MergedCellsCollection
		Get
			Return Me._parentCollection
		End Get
	End Property

	Friend Sub ResolveAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal selected As Boolean)
		Me.Column.ResolveCellAppearance(appData, requestedProps, selected)
	End Sub
End Class

' The merged runs of one column, found once from the rows; the column drops it when the rows
' or values change.
Friend Class MergedCellsCollection
	Private _column As UltraGridColumn
	' The merge of each row, by row index (Nothing for a cell standing alone).
	Private _mergedCellByRow() As MergedCell

	' MergedCellUIElement keeps the child index where it last found the column's cell element
	' here; any value outside the child range means no hint.
	Friend likelyCellElementIndex As Integer = -1

	Friend Sub New(ByVal column As UltraGridColumn, ByVal rows As IList(Of UltraGridRow))
		Me._column = column
		ReDim Me._mergedCellByRow(rows.Count - 1)

		Dim start As Integer = 0
		For i As Integer = 1 To rows.Count
			' A run ends at the last row or before a row with another value.
			If i = rows.Count OrElse Not Object.Equals(rows(i).GetCellValue(column), rows(start).GetCellValue(column)) Then
				If i - start >= 2 Then
					Dim mergedCell As New MergedCell(Me, rows(start), rows(i - 1))
					For j As Integer = start To i - 1
						Me._mergedCellByRow(j) = mergedCell
					Next
				End If
				start = i
			End If
		Next
	End Sub

	Friend ReadOnly Property Column As UltraGridColumn
		Get
			Return Me._column
		End Get
	End Property

	Friend Function GetMergedCell(ByVal row As UltraGridRow) As MergedCell
		If row.Index < 0 OrElse row.Index >= Me._mergedCellByRow.Length Then Return Nothing
		Return Me._mergedCellByRow(row.Index)
	End Function
End Class
