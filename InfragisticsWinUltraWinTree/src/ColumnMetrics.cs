using System;

namespace Infragistics.Win.UltraWinTree
{
	#region ColumnMetrics

	// The measurements of one column (no member is read yet).
	internal class ColumnMetrics
	{
		private UltraTreeNodeColumn column;

		internal ColumnMetrics( UltraTreeNodeColumn column )
		{
			this.column = column;
		}
	}

	#endregion ColumnMetrics

	#region UltraTreeNodeColumnEditorOwner

	// The owner through which a column's editor reaches its cells (no member is read yet).
	internal class UltraTreeNodeColumnEditorOwner
	{
		private UltraTreeNodeColumn column;

		internal UltraTreeNodeColumnEditorOwner( UltraTreeNodeColumn column )
		{
			this.column = column;
		}
	}

	#endregion UltraTreeNodeColumnEditorOwner
}
