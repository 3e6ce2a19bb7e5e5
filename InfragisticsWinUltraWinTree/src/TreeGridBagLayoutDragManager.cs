#region Using directives
using System;
using System.Drawing;
using Infragistics.Win.Layout;
#endregion Using directives

namespace Infragistics.Win.UltraWinTree
{
	#region TreeGridBagLayoutDragManager

	// Span-resizes a column: the dragged edge of its header or cell is dropped over the columns
	// after it, and the number of columns it reaches becomes its span.
	internal class TreeGridBagLayoutDragManager
	{
		#region Member Variables

		private UltraTree				tree;
		private UltraTreeNodeColumn		spanColumn			= null;
		private bool					spanHorizontal		= false;
		// The span the last move reached.
		private int						span				= 0;

		#endregion Member Variables

		#region Constructor

		internal TreeGridBagLayoutDragManager( UltraTree tree )
		{
			this.tree = tree;
		}

		#endregion Constructor

		#region Internal Properties

		// Span sizing is allowed when the tree's settings allow it for cells or labels; their
		// Default means not allowed, as a column set's default None does.
		internal bool IsInSpanResizeMode
		{
			get
			{
				UltraTreeColumnSettings settings = this.tree.ColumnSettings;

				return TreeGridBagLayoutDragManager.IsSpanSizingAllowed( settings.AllowCellSpanSizing )
					|| TreeGridBagLayoutDragManager.IsSpanSizingAllowed( settings.AllowLabelSpanSizing );
			}
		}

		#endregion Internal Properties

		#region Internal Methods

		internal void ColumnSpanResizeDragStart( UltraTreeNodeColumn column, bool horizontal, UIElement element )
		{
			this.spanColumn = column;
			this.spanHorizontal = horizontal;
			this.span = 0;
		}

		internal void ColumnSpanResizeDragMove( Point point, UIElement element, HeaderLayoutItem headerItem, CellLayoutItem cellItem )
		{
			if ( null != this.spanColumn )
				this.span = this.GetSpan( point, element );
		}

		internal void ColumnSpanResizeDragEnd( Point point, UIElement element, HeaderLayoutItem headerItem, CellLayoutItem cellItem )
		{
			if ( null == this.spanColumn )
				return;

			this.ColumnSpanResizeDragMove( point, element, headerItem, cellItem );

			if ( this.spanHorizontal )
				this.spanColumn.LayoutInfo.SpanX = this.span;
			else
				this.spanColumn.LayoutInfo.SpanY = this.span;

			this.ColumnSpanResizeDragAbort( );
		}

		internal void ColumnSpanResizeDragAbort( )
		{
			this.spanColumn = null;
			this.span = 0;
		}

		#endregion Internal Methods

		#region Private Methods

		private static bool IsSpanSizingAllowed( GridBagLayoutAllowSpanSizing allowSpanSizing )
		{
			return GridBagLayoutAllowSpanSizing.None != allowSpanSizing
				&& GridBagLayoutAllowSpanSizing.Default != allowSpanSizing;
		}

		// The visible columns from the dragged one on are laid out from the element's left edge
		// by their widths (top edge by their heights when vertical); the span is the number of
		// them that start before the point, at least 1.
		private int GetSpan( Point point, UIElement element )
		{
			VisibleColumnsCollection columns = this.spanColumn.ColumnSet.VisibleColumns;
			int edge = this.spanHorizontal ? element.Rect.Left : element.Rect.Top;
			int target = this.spanHorizontal ? point.X : point.Y;
			int newSpan = 0;
			int i = 0;

			while ( i < columns.Count && columns[ i ] != this.spanColumn )
				i++;

			for ( ; i < columns.Count && edge < target; i++ )
			{
				ColumnLayoutItemBase item = ColumnSetLayoutManager.GetLayoutItem( columns[ i ], element );
				Size size = ColumnSetLayoutManager.GetPreferredSize( item );

				edge += this.spanHorizontal ? size.Width : size.Height;
				newSpan++;
			}

			return Math.Max( 1, newSpan );
		}

		#endregion Private Methods
	}

	#endregion TreeGridBagLayoutDragManager
}
