/*
 * Names the properties that change notifications report; the collections return ColumnSets,
 * Columns and SortedColumns from here as their CollectionPropId.
 */
namespace Infragistics.Win.UltraWinTree
{
	#region PropertyIds

	/// <summary>
	/// Identifies the property that changed in a change notification.
	/// </summary>
	// Uninitialized (0) stands for "no property"; every other member is non-zero.
	public enum PropertyIds
	{
		Uninitialized = 0,
		/// <summary>
		/// Each following member takes the next value in declaration order (AllowCellSizing 1,
		/// AllowCellSpanSizing 2, …). Inserting a member anywhere but the end renumbers every
		/// member after it.
		/// </summary>
		AllowCellSizing,
		AllowCellSpanSizing,
		AllowColMoving,
		AllowLabelSizing,
		AllowLabelSpanSizing,
		AllowMoving,
		AllowSorting,
		AutoFitColumns,
		AutoGenerateColumnSets,
		AutoSizeMode,
		BorderStyleCell,
		BorderStyleColumnHeader,
		CanShowExpansionIndicator,
		CellAppearance,
		CellWrapText,
		ColumnAutoSizeMode,
		ColumnHeaderAppearance,
		ColumnHeaderImageSize,
		ColumnHeaderWrapText,
		ColumnSets,
		Columns,
		DataType,
		Editor,
		EditorControl,
		Format,
		FormatProvider,
		HeaderAppearance,
		HeaderStyle,
		IsChaptered,
		LabelPosition,
		LabelStyle,
		LayoutInfo,
		MapToColumn,
		MultiSortModifierKey,
		NodeTextColumn,
		NullText,
		OriginX,
		OriginY,
		RootColumnSet,
		ShowBandNodes,
		ShowSortIndicators,
		SortComparer,
		SortType,
		SortedColumns,
		Text,
		ValueList,
		Visible,

		// UltraTreeNodeLayoutInfo
		SpanX,
		SpanY,
		PreferredCellSize,
		PreferredLabelSize,
		MinimumCellSize,
	}

	#endregion PropertyIds
}
