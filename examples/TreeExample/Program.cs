/*
 * Builds an unbound tree with Name, Kind and Size columns, fills two levels of file nodes and
 * prints them after each sort change, including one that a BeforeSortChange handler cancels. It
 * then drives Kind's resize interface by hand: first a plain cell resize on a parentless element,
 * then a span resize with the tree shown in a form. After that it round-trips the column settings
 * through BinaryFormatter and binds the same tree to a DataTable. Every step works on the one
 * tree, so each sees the sort and sizes the earlier steps left.
 */
using System;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.Serialization.Formatters.Binary;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Win.Layout;
using Infragistics.Win.UltraWinTree;

namespace TreeExample
{
	// A console program using the tree's column model: sorting, auto-size, resizing,
	// persistence and binding, printing what each step gives.
	internal static class Program
	{
		/// <summary>
		/// One left-button press at (0, 0), passed as the mouse state to both CanStartAdjustment
		/// calls; the points where the drags start are given separately to GetAdjustmentRange.
		/// </summary>
		private static readonly MouseEventArgs LeftButton = new MouseEventArgs( MouseButtons.Left, 1, 0, 0, 0 );

		/// <summary>
		/// Windows Forms expects its controls on a single-threaded apartment thread, and this
		/// thread creates and shows a Form below.
		/// </summary>
		[STAThread]
		private static void Main()
		{
			// This 600 by 300 size later becomes the form's client size, so the tree fills the
			// form during the span resize.
			UltraTree tree = new UltraTree { Bounds = new Rectangle( 0, 0, 600, 300 ) };
			UltraTreeColumnSettings settings = tree.ColumnSettings;
			settings.NullText = "(none)";
			settings.AllowCellSizing = LayoutSizing.Both;
			settings.Tag = "files view";

			UltraTreeColumnSet files = settings.RootColumnSet;
			UltraTreeNodeColumn name = files.Columns.Add( "Name" );
			UltraTreeNodeColumn kind = files.Columns.Add( "Kind" );
			UltraTreeNodeColumn size = files.Columns.Add( "Size" );
			size.DataType = typeof( int );
			// AddNode sets cells only for columns 1 and 2, so the Name column is left to show the
			// node text, which this assignment ties to it.
			files.NodeTextColumn = name;

			UltraTreeNode docs = AddNode( tree.Nodes, "docs", "folder", 0 );
			docs.Expanded = true;
			AddNode( docs.Nodes, "guide.md", "text", 1200 );
			AddNode( docs.Nodes, "logo.png", "image", 5400 );
			UltraTreeNode src = AddNode( tree.Nodes, "src", "folder", 0 );
			AddNode( src.Nodes, "a_rather_long_file_name_nobody_sees.cs", "code", 800 );
			AddNode( tree.Nodes, "readme.txt", "text", 300 );
			AddNode( tree.Nodes, "notes.txt", "text", 2000 );
			// Passes null for Size; Print writes "null" for any cell whose value comes back null.
			AddNode( tree.Nodes, "build.sh", "code", null );
			AddNode( tree.Nodes, "setup.cs", "code", 700 );
			Print( "Nodes as added", tree );

			// A one-shot flag: the handler clears it when it cancels, so only the next sort change
			// is refused and later ones go through.
			bool cancelNext = false;
			tree.BeforeSortChange += ( sender, e ) =>
			{
				if ( cancelNext )
				{
					cancelNext = false;
					e.Cancel = true;
					Console.WriteLine( "BeforeSortChange cancelled the change to: " + Describe( e.SortedColumns ) );
				}
			};

			kind.SortType = SortType.Ascending;
			Print( "Sorted by Kind", tree );
			size.SortType = SortType.Descending;
			Print( "Sorted by Kind, then Size descending", tree );

			cancelNext = true;
			// This tries to change Size from Descending to Ascending while cancelNext is set; the
			// next line shows what SortType and SortedColumns hold once the handler has cancelled
			// it.
			size.SortType = SortType.Ascending;
			Console.WriteLine( "Size.SortType after the cancel: {0}; sorted columns: {1}", size.SortType, Describe( files.SortedColumns ) );
			Print( "Order after the cancel", tree );

			// Only the expanded nodes count: the collapsed "src" hides its long child name.
			name.PerformAutoResize();
			Console.WriteLine( "PerformAutoResize on Name: width {0} (was not set: 100 by default)", name.LayoutInfo.PreferredCellSize.Width );
			Console.WriteLine();

			// A drag of Kind's right cell edge 25 pixels to the right, as the adjustable element makes it.
			IAdjustableLayoutItem kindItem = kind;
			// Kind's cell starts where Name's new preferred width ends. With a width of 150 it
			// spans x 150 to 249, and the press at Right - 1 = 249 is its last pixel column, the
			// edge being dragged.
			Rectangle kindRect = new Rectangle( name.LayoutInfo.PreferredCellSize.Width, 20, 100, 20 );
			// Built with no parent element, holding Kind and given kindRect, as the cell the
			// adjustment calls below act on.
			UltraTreeNodeCellUIElement kindCell = new UltraTreeNodeCellUIElement( null, kind ) { Rect = kindRect };
			UIElementAdjustmentRangeParams range;
			Console.WriteLine( "Resize Kind: CanStartAdjustment {0}", kindItem.CanStartAdjustment( LeftButton, false, Orientation.Horizontal, kindCell ) );
			kindItem.GetAdjustmentRange( new Point( kindRect.Right - 1, 30 ), out range, kindCell, LayoutItemResizeDirection.LeftRight );
			Console.WriteLine( "Resize Kind: adjustment bar {0}", range.leftRightAdjustmentBar );
			// The calls follow a drag in order: the range at the press, the delta as the mouse
			// moves, then the same 25-pixel offset applied at release.
			kindItem.OnNewDeltaX( 25, kindCell );
			kindItem.ApplyAdjustment( new Point( 25, 0 ), kindCell );
			Console.WriteLine( "Resize Kind: cell size {0}", kind.LayoutInfo.PreferredCellSize );
			Console.WriteLine();

			// The span resize follows the mouse, so the tree is shown and the mouse moved over Size.
			using ( Form form = new Form { StartPosition = FormStartPosition.Manual, Location = Point.Empty, ClientSize = tree.Size } )
			{
				form.Controls.Add( tree );
				form.Show();
				settings.AllowCellSpanSizing = GridBagLayoutAllowSpanSizing.AllowAll;
				files.AllowCellSpanSizing = GridBagLayoutAllowSpanSizing.AllowAll;

				// The width is now Kind's preferred width after the first resize, so the span drag
				// starts from Kind's current right edge.
				kindCell.Rect = kindRect = new Rectangle( kindRect.X, 20, kind.LayoutInfo.PreferredCellSize.Width, 20 );
				Console.WriteLine( "Span resize Kind: CanStartAdjustment {0}, SpanX {1}", kindItem.CanStartAdjustment( LeftButton, true, Orientation.Horizontal, kindCell ), kind.LayoutInfo.SpanX );
				kindItem.GetAdjustmentRange( new Point( kindRect.Right - 1, 30 ), out range, kindCell, LayoutItemResizeDirection.LeftRight );
				// The cursor is placed 40 pixels past Kind's edge, and DoEvents processes the
				// pending messages before the matching 40-pixel delta is given.
				Cursor.Position = tree.PointToScreen( new Point( kindRect.Right + 40, 30 ) );
				Application.DoEvents();
				kindItem.OnNewDeltaX( 40, kindCell );
				kindItem.ApplyAdjustment( new Point( 40, 0 ), kindCell );
				Console.WriteLine( "Span resize Kind: SpanX {0}, cell size {1}", kind.LayoutInfo.SpanX, kind.LayoutInfo.PreferredCellSize );
				// The tree is taken off the form before the using block disposes it, because
				// disposing a form disposes its child controls and the tree is used again below.
				form.Controls.Remove( tree );
			}
			Console.WriteLine();

			UltraTreeColumnSettings copy;
			using ( MemoryStream stream = new MemoryStream() )
			{
				BinaryFormatter formatter = new BinaryFormatter();
				formatter.Serialize( stream, settings );
				Console.WriteLine( "BinaryFormatter: {0} bytes", stream.Length );
				// Rewound because Deserialize reads from the current position, which Serialize
				// left at the end of the stream.
				stream.Position = 0;
				copy = (UltraTreeColumnSettings)formatter.Deserialize( stream );
			}
			UltraTreeColumnSet copySet = copy.RootColumnSet;
			Console.WriteLine( "Restored: NullText \"{0}\", Tag \"{1}\", AllowCellSizing {2}, AllowCellSpanSizing {3}", copy.NullText, copy.Tag, copy.AllowCellSizing, copy.AllowCellSpanSizing );
			foreach ( UltraTreeNodeColumn column in copySet.Columns )
				Console.WriteLine( "  {0}: DataType {1}, SortType {2}, cell size {3}, SpanX {4}", column.Key, column.DataType.Name, column.SortType, column.LayoutInfo.PreferredCellSize, column.LayoutInfo.SpanX );
			Console.WriteLine( "  NodeTextColumn {0}; sorted columns: {1}", copySet.NodeTextColumn.Key, Describe( copySet.SortedColumns ) );
			Console.WriteLine();

			DataTable table = new DataTable( "Files" );
			table.Columns.Add( "Name", typeof( string ) );
			table.Columns.Add( "Kind", typeof( string ) );
			table.Columns.Add( "Size", typeof( int ) );
			table.Rows.Add( "notes.txt", "text", 90 );
			table.Rows.Add( "main.cs", "code", 2100 );
			table.Rows.Add( "empty.txt", "text", DBNull.Value );
			table.Rows.Add( "util.cs", "code", 450 );

			// A separate column set built from the table's columns; it is only printed and is
			// never given to the tree.
			UltraTreeColumnSet fromTable = UltraTreeColumnSet.FromDataSource( table );
			Console.WriteLine( "FromDataSource: " + string.Join( ", ", fromTable.Columns.Cast<UltraTreeNodeColumn>().Select( c => c.Key + " (" + c.DataType.Name + ")" ) ) );
			Console.WriteLine();

			// The root column set has the table's field names, so the nodes fill its columns (still sorted).
			tree.DataSource = table;
			Console.WriteLine( "Bound: IsBound {0}, {1} nodes", tree.Nodes.IsBound, tree.Nodes.Count );
			Print( "Bound nodes", tree );
		}

		/// <summary>
		/// Indexes 1 and 2 pick Kind and Size by position, so the resolved set must hold at least
		/// three columns in Main's order; size is typed object so that null can be passed.
		/// </summary>
		private static UltraTreeNode AddNode( TreeNodesCollection nodes, string name, string kind, object size )
		{
			UltraTreeColumnSet set = nodes.ColumnSetResolved;
			UltraTreeNode node = nodes.Add( name, name );
			node.SetCellValue( set.Columns[ 1 ], kind );
			node.SetCellValue( set.Columns[ 2 ], size );
			return node;
		}

		private static void Print( string title, UltraTree tree )
		{
			Console.WriteLine( title + ":" );
			Print( tree.Nodes, "  " );
			Console.WriteLine();
		}

		/// <summary>
		/// Recurses into every node's children whether or not the node is expanded, so collapsed
		/// branches are still printed and only flagged; each level reads the column set its own
		/// collection resolves.
		/// </summary>
		private static void Print( TreeNodesCollection nodes, string indent )
		{
			UltraTreeColumnSet set = nodes.ColumnSetResolved;

			foreach ( UltraTreeNode node in nodes )
			{
				// A null cell prints as "null"; a DBNull from the bound table passes the ?? check,
				// and Convert.ToString turns it into an empty string.
				string cells = string.Join( " | ", set.Columns.Cast<UltraTreeNodeColumn>().Select( c => Convert.ToString( node.GetCellValue( c ) ?? "null" ) ) );
				Console.WriteLine( "{0}{1}{2}", indent, cells, node.Nodes.Count > 0 && !node.Expanded ? "  (collapsed)" : "" );
				Print( node.Nodes, indent + "  " );
			}
		}

		private static string Describe( SortedColumnsCollection sortedColumns )
		{
			// Lists the columns in the order SortedColumns enumerates them, each with its
			// SortType.
			return string.Join( ", ", sortedColumns.Cast<UltraTreeNodeColumn>().Select( c => c.Key + " " + c.SortType ) );
		}
	}
}
