#region Using directives
using System;
using System.Drawing;
using Infragistics.Win.Layout;
#endregion Using directives

namespace Infragistics.Win.UltraWinTree
{
	#region ColumnLayoutItemBase

	// A column's header or cell as an item of the column set's layout.
	internal abstract class ColumnLayoutItemBase : ILayoutItem
	{
		private UltraTreeNodeColumn column;

		protected ColumnLayoutItemBase( UltraTreeNodeColumn column )
		{
			this.column = column;
		}

		internal UltraTreeNodeColumn Column
		{
			get { return this.column; }
		}

		public abstract Size MinimumSize { get; }

		// The size the layout gives the item; 0 in the LayoutInfo's size means not set.
		internal abstract Size PreferredSize { get; }
	}

	#endregion ColumnLayoutItemBase

	#region HeaderLayoutItem

	internal class HeaderLayoutItem : ColumnLayoutItemBase
	{
		internal HeaderLayoutItem( UltraTreeNodeColumn column ) : base( column )
		{
		}

		// A header is at least as wide as the column's cells must be; its height has no minimum.
		public override Size MinimumSize
		{
			get { return new Size( this.Column.LayoutInfo.MinimumCellSize.Width, 0 ); }
		}

		internal override Size PreferredSize
		{
			get { return this.Column.LayoutInfo.PreferredLabelSize; }
		}
	}

	#endregion HeaderLayoutItem

	#region CellLayoutItem

	internal class CellLayoutItem : ColumnLayoutItemBase
	{
		internal CellLayoutItem( UltraTreeNodeColumn column ) : base( column )
		{
		}

		public override Size MinimumSize
		{
			get { return this.Column.LayoutInfo.MinimumCellSize; }
		}

		internal override Size PreferredSize
		{
			get { return this.Column.LayoutInfo.PreferredCellSize; }
		}
	}

	#endregion CellLayoutItem
}
