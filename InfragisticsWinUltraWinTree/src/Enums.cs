namespace Infragistics.Win.UltraWinTree
{
	#region SortType

	/// <summary>
	/// How the nodes are sorted by a column.
	/// </summary>
	public enum SortType
	{
		None,
		Ascending,
		Descending
	}

	#endregion SortType

	#region NodeLayoutLabelPosition

	/// <summary>
	/// Where the labels (column headers) are placed.
	/// </summary>
	public enum NodeLayoutLabelPosition
	{
		Default,
		Right
	}

	#endregion NodeLayoutLabelPosition

	#region NodeLayoutLabelStyle

	/// <summary>
	/// How the labels (column headers) are shown in relation to the cells.
	/// </summary>
	public enum NodeLayoutLabelStyle
	{
		Default,
		Separate
	}

	#endregion NodeLayoutLabelStyle

	#region ShowBandNodes

	/// <summary>
	/// When band nodes are shown.
	/// </summary>
	public enum ShowBandNodes
	{
		OnlyForSiblingBands,
		Always
	}

	#endregion ShowBandNodes

	#region AutoFitColumns

	/// <summary>
	/// Whether the columns are sized to fit the control.
	/// </summary>
	public enum AutoFitColumns
	{
		None,
		ResizeAllColumns
	}

	#endregion AutoFitColumns

	#region HeaderStyle

	/// <summary>
	/// The style of the column headers.
	/// </summary>
	public enum HeaderStyle
	{
		Default,
		Standard
	}

	#endregion HeaderStyle

	#region ColumnAutoSizeMode

	/// <summary>
	/// Which nodes a column's automatic sizing looks at.
	/// </summary>
	public enum ColumnAutoSizeMode
	{
		Default,
		None,
		VisibleNodes,
		AllNodes
	}

	#endregion ColumnAutoSizeMode

	#region ColumnSettingsUltimateDefaults

	// The values used when no level sets a property.
	internal static class ColumnSettingsUltimateDefaults
	{
		internal static System.Drawing.Size ColumnHeaderImageSize
		{
			get { return new System.Drawing.Size( 16, 16 ); }
		}
	}

	#endregion ColumnSettingsUltimateDefaults
}
