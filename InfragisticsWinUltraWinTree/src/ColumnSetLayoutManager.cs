#region Using directives
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win.Layout;
#endregion Using directives

namespace Infragistics.Win.UltraWinTree
{
	#region ColumnSetLayoutManager

	// Sizes the columns of one column set.
	internal class ColumnSetLayoutManager
	{
		#region Member Variables

		// The space around a cell's text: borders and margins on both sides.
		internal const int CellPadding = 6;

		// The width of a column whose preferred width is not set.
		internal const int DefaultColumnWidth = 100;

		private UltraTreeColumnSet columnSet;

		#endregion Member Variables

		#region Constructor

		internal ColumnSetLayoutManager( UltraTreeColumnSet columnSet )
		{
			this.columnSet = columnSet;
		}

		#endregion Constructor

		#region Internal Methods

		#region GetLayoutItem

		// A cell element is sized by the column's cell layout item, any other by its header's.
		internal static ColumnLayoutItemBase GetLayoutItem( UltraTreeNodeColumn column, UIElement element )
		{
			if ( element is UltraTreeNodeCellUIElement )
				return column.CellLayoutItem;

			return column.HeaderLayoutItem;
		}

		#endregion GetLayoutItem

		#region GetPreferredSize

		// The item's preferred size with the defaults in place of the dimensions not set.
		internal static Size GetPreferredSize( ColumnLayoutItemBase item )
		{
			Size size = item.PreferredSize;

			if ( size.Width <= 0 )
				size.Width = DefaultColumnWidth;

			if ( size.Height <= 0 )
				size.Height = ColumnSetLayoutManager.GetFont( item.Column ).Height + CellPadding;

			return size;
		}

		#endregion GetPreferredSize

		#region ResizeColumn

		// Changes the preferred size of the dragged cell or header by delta, never below the
		// minimum. A dimension that is not set starts from the dragged element's size.
		internal void ResizeColumn( UIElement dragElement, Point delta )
		{
			UltraTreeNodeColumn column = (UltraTreeNodeColumn)dragElement.GetContext( typeof( UltraTreeNodeColumn ), true );
			ColumnLayoutItemBase item = ColumnSetLayoutManager.GetLayoutItem( column, dragElement );
			Size minimum = item.MinimumSize;
			Size size = item.PreferredSize;

			if ( 0 != delta.X )
				size.Width = Math.Max( minimum.Width, ( size.Width > 0 ? size.Width : dragElement.Rect.Width ) + delta.X );

			if ( 0 != delta.Y )
				size.Height = Math.Max( minimum.Height, ( size.Height > 0 ? size.Height : dragElement.Rect.Height ) + delta.Y );

			if ( item is CellLayoutItem )
				column.LayoutInfo.PreferredCellSize = size;
			else
				column.LayoutInfo.PreferredLabelSize = size;
		}

		#endregion ResizeColumn

		#region PerformAutoResize

		// Sets the column's preferred cell width to fit its header text and the cell texts of
		// the nodes that use this column set (only the visible ones for VisibleNodes).
		internal void PerformAutoResize( UltraTreeNodeColumn column, ColumnAutoSizeMode mode )
		{
			if ( ColumnAutoSizeMode.Default == mode )
				mode = column.AutoSizeMode;

			if ( ColumnAutoSizeMode.Default == mode )
				mode = this.columnSet.ColumnAutoSizeMode;

			UltraTreeColumnSettings settings = this.columnSet.ColumnSettings;

			if ( ColumnAutoSizeMode.Default == mode && null != settings )
				mode = settings.ColumnAutoSizeMode;

			if ( ColumnAutoSizeMode.None == mode )
				return;

			Font font = ColumnSetLayoutManager.GetFont( column );
			int width = TextRenderer.MeasureText( column.TextResolved, font ).Width;
			UltraTree tree = this.columnSet.Control;

			if ( null != tree )
			{
				ArrayList nodesCollections = new ArrayList( );
				tree.GetAssociatedNodesCollections( ref nodesCollections, null, this.columnSet, true );

				foreach ( TreeNodesCollection nodes in nodesCollections )
				{
					if ( ColumnAutoSizeMode.AllNodes != mode && !ColumnSetLayoutManager.AreAncestorsExpanded( nodes ) )
						continue;

					foreach ( UltraTreeNode node in nodes.NodesUnsorted )
					{
						string text = this.GetCellText( column, node.GetCellValue( column ) );
						width = Math.Max( width, TextRenderer.MeasureText( text, font ).Width );
					}
				}
			}

			column.LayoutInfo.PreferredCellSize = new Size( width + CellPadding, column.LayoutInfo.PreferredCellSize.Height );
		}

		#endregion PerformAutoResize

		#endregion Internal Methods

		#region Private Methods

		private static Font GetFont( UltraTreeNodeColumn column )
		{
			UltraTree tree = column.Control;

			return null != tree ? tree.Font : System.Windows.Forms.Control.DefaultFont;
		}

		private static bool AreAncestorsExpanded( TreeNodesCollection nodes )
		{
			for ( UltraTreeNode node = nodes.ParentNode; null != node; node = node.Parent )
			{
				if ( !node.Expanded )
					return false;
			}

			return true;
		}

		// The text a cell shows: NullText for null, else the value with the column's Format and
		// FormatProvider.
		private string GetCellText( UltraTreeNodeColumn column, object value )
		{
			if ( null == value )
			{
				if ( column.NullText.Length > 0 )
					return column.NullText;

				if ( this.columnSet.NullText.Length > 0 || null == this.columnSet.ColumnSettings )
					return this.columnSet.NullText;

				return this.columnSet.ColumnSettings.NullText;
			}

			IFormattable formattable = value as IFormattable;

			if ( null != formattable )
				return formattable.ToString( column.Format.Length > 0 ? column.Format : null, column.FormatProvider );

			return value.ToString( );
		}

		#endregion Private Methods
	}

	#endregion ColumnSetLayoutManager
}
