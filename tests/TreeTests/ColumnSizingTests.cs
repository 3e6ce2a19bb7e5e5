/*
 * Checks how a tree column sizes itself: auto-resizing to measured node text, drag adjustments
 * through IAdjustableLayoutItem on a cell or header element, span resizing, which adjustments and
 * cursors the tree and column set settings offer, and selectability under the moving settings.
 * Each test builds a fresh tree with TreeWithColumns and picks a column with Column. Cell and
 * HeaderElement stand up parentless elements whose Rect is set by hand, so all adjustment geometry
 * comes from the rectangles the tests pass. Measure gives the bare text width that auto-sized
 * widths are compared against. Only the span test shows a form, because it moves the real cursor.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Win.Layout;
using Infragistics.Win.UltraWinTree;
using Xunit;

namespace TreeTests
{
	public class ColumnSizingTests
	{
		/// <summary>
		/// Left button, one click, at the origin; every CanStartAdjustment call passes it as the
		/// starting mouse event.
		/// </summary>
		private static readonly MouseEventArgs Mouse = new MouseEventArgs( MouseButtons.Left, 1, 0, 0, 0 );

		// A tree whose root column set has the columns A, B and C, each 100 pixels wide.
		private static UltraTree TreeWithColumns()
		{
			UltraTree tree = new UltraTree();

			foreach ( string key in new[] { "A", "B", "C" } )
				tree.ColumnSettings.RootColumnSet.Columns.Add( key ).LayoutInfo.PreferredCellSize = new Size( 100, 0 );

			return tree;
		}

		private static UltraTreeNodeColumn Column( UltraTree tree, int index )
		{
			return tree.ColumnSettings.RootColumnSet.Columns[ index ];
		}

		private static UltraTreeNodeCellUIElement Cell( UltraTreeNodeColumn column, Rectangle rect )
		{
			// The element has no parent and its Rect is assigned directly. For example,
			// Rectangle(0, 20, 100, 20) covers x 0 to 100 and y 20 to 40, and the range and
			// clamping results below are worked from that box.
			return new UltraTreeNodeCellUIElement( null, column ) { Rect = rect };
		}

		private static void AllowSpanSizing( UltraTree tree )
		{
			// Span sizing is switched on at both the tree level and the root column set level,
			// since the settings test shows the tree level alone does not enable it.
			tree.ColumnSettings.AllowCellSpanSizing = GridBagLayoutAllowSpanSizing.AllowAll;
			tree.ColumnSettings.RootColumnSet.AllowCellSpanSizing = GridBagLayoutAllowSpanSizing.AllowAll;
		}

		private static int Measure( UltraTree tree, string text )
		{
			// This is the bare text width with no cell padding, so the tests expect auto-sized
			// widths to be strictly above it rather than equal to it.
			return TextRenderer.MeasureText( text, tree.Font ).Width;
		}

		[Fact]
		public void PerformAutoResizeFitsTheVisibleNodes()
		{
			UltraTree tree = TreeWithColumns();
			UltraTreeNodeColumn column = Column( tree, 0 );
			// Making A the node text column means the node texts are what A measures.
			tree.ColumnSettings.RootColumnSet.NodeTextColumn = column;
			tree.Nodes.Add( "a", "short" );
			UltraTreeNode parent = tree.Nodes.Add( "b", "a somewhat longer text" );
			parent.Nodes.Add( "c", "the child's text is the longest of them all by far" );

			// The parent is still collapsed, so the default mode counts only the two root texts.
			// The width must lie above the longer root text and below the hidden child text.
			column.PerformAutoResize();
			int visibleWidth = column.LayoutInfo.PreferredCellSize.Width;
			Assert.InRange( visibleWidth, Measure( tree, "a somewhat longer text" ) + 1, Measure( tree, "the child's text is the longest of them all by far" ) - 1 );

			column.PerformAutoResize( ColumnAutoSizeMode.AllNodes );
			int allWidth = column.LayoutInfo.PreferredCellSize.Width;
			Assert.True( allWidth > Measure( tree, "the child's text is the longest of them all by far" ) );

			parent.Expanded = true;
			// After the parent is expanded, the default mode reaches the child and matches the
			// AllNodes width. The height of 7 survives, so only the width is rewritten.
			column.LayoutInfo.PreferredCellSize = new Size( 5, 7 );
			column.PerformAutoResize();
			Assert.Equal( new Size( allWidth, 7 ), column.LayoutInfo.PreferredCellSize );
		}

		[Fact]
		public void PerformAutoResizeResolvesTheModeAndMeasuresFormattedAndNullText()
		{
			UltraTree tree = TreeWithColumns();
			UltraTreeNodeColumn column = Column( tree, 1 );
			tree.Nodes.Add( "a", null ).SetCellValue( column, 1234567.5 );
			tree.Nodes.Add( "b", null );

			// With the column's own mode unset, Default falls back to the tree's None, and the
			// width stays at 100.
			tree.ColumnSettings.ColumnAutoSizeMode = ColumnAutoSizeMode.None;
			column.PerformAutoResize( ColumnAutoSizeMode.Default );
			Assert.Equal( 100, column.LayoutInfo.PreferredCellSize.Width );

			column.AutoSizeMode = ColumnAutoSizeMode.AllNodes;
			// N2 with the invariant culture renders 1234567.5 as the measured string, so the width
			// follows the formatted text and not the raw double.
			column.Format = "N2";
			column.FormatProvider = System.Globalization.CultureInfo.InvariantCulture;
			column.PerformAutoResize( ColumnAutoSizeMode.Default );
			int formattedWidth = column.LayoutInfo.PreferredCellSize.Width;
			Assert.True( formattedWidth > Measure( tree, "1,234,567.50" ) );

			// Node b has no value in this column, so its width is measured from NullText.
			tree.ColumnSettings.NullText = "no value was given for this cell at all";
			column.PerformAutoResize( ColumnAutoSizeMode.Default );
			Assert.True( column.LayoutInfo.PreferredCellSize.Width > Measure( tree, tree.ColumnSettings.NullText ) );
		}

		[Fact]
		public void ApplyAdjustmentResizesCellAndHeaderNotBelowTheMinimum()
		{
			UltraTree tree = TreeWithColumns();
			UltraTreeNodeColumn column = Column( tree, 0 );
			IAdjustableLayoutItem item = column;
			column.LayoutInfo.MinimumCellSize = new Size( 30, 12 );
			UltraTreeNodeCellUIElement cell = Cell( column, new Rectangle( 0, 20, 100, 20 ) );
			HeaderElement header = new HeaderElement( column ) { Rect = new Rectangle( 0, 0, 100, 18 ) };

			Assert.True( item.CanStartAdjustment( Mouse, false, Orientation.Horizontal, cell ) );
			UIElementAdjustmentRangeParams range;
			item.GetAdjustmentRange( new Point( 99, 30 ), out range, cell, LayoutItemResizeDirection.Diagnonal );
			// Grabbing at (99, 30) gives a 4-pixel bar at the right edge (x 96 to 100) and one at
			// the bottom (y 36 to 40). maxDeltaUp is -8 because the 20-pixel height can shrink
			// only to the 12-pixel minimum.
			Assert.Equal( new Rectangle( 96, 20, 4, 20 ), range.leftRightAdjustmentBar );
			Assert.Equal( new Rectangle( 0, 36, 100, 4 ), range.upDownAdjustmentBar );
			Assert.Equal( -8, range.maxDeltaUp );

			// The x delta is added to the preferred width, 100 + 25 = 125. The zero y delta leaves
			// the height at 0.
			item.ApplyAdjustment( new Point( 25, 0 ), cell );
			Assert.Equal( new Size( 125, 0 ), column.LayoutInfo.PreferredCellSize );

			// Both dimensions clamp to the minimum, including the height that was 0 before.
			item.ApplyAdjustment( new Point( -500, -500 ), cell );
			Assert.Equal( new Size( 30, 12 ), column.LayoutInfo.PreferredCellSize );

			// On a header element the delta goes to the label size instead: 18 + 6 = 24 for the
			// height, with the label width left at 0. A plain drag keeps the span at 1.
			item.ApplyAdjustment( new Point( 0, 6 ), header );
			Assert.Equal( new Size( 0, 24 ), column.LayoutInfo.PreferredLabelSize );
			Assert.Equal( 1, column.LayoutInfo.SpanX );
		}

		[Fact]
		public void SpanResizeStartMoveEndChangesSpanX()
		{
			using ( Form form = new Form { StartPosition = FormStartPosition.Manual, Location = new Point( 0, 0 ), ClientSize = new Size( 500, 200 ) } )
			{
				UltraTree tree = TreeWithColumns();
				tree.Bounds = new Rectangle( 0, 0, 500, 200 );
				form.Controls.Add( tree );
				form.Show();
				AllowSpanSizing( tree );
				UltraTreeNodeColumn column = Column( tree, 0 );
				IAdjustableLayoutItem item = column;
				UltraTreeNodeCellUIElement cell = Cell( column, new Rectangle( 0, 20, 100, 20 ) );

				// Passing true starts span mode. In that mode the range has no left-right bar.
				Assert.True( item.CanStartAdjustment( Mouse, true, Orientation.Horizontal, cell ) );
				UIElementAdjustmentRangeParams range;
				item.GetAdjustmentRange( new Point( 99, 30 ), out range, cell, LayoutItemResizeDirection.LeftRight );
				Assert.Equal( Rectangle.Empty, range.leftRightAdjustmentBar );

				// The span follows the mouse: past A and B into C is a span of 3.
				Cursor.Position = tree.PointToScreen( new Point( 250, 30 ) );
				Application.DoEvents();
				// The cell edges fall at 100, 200 and 300, so the cursor at x 250 lies in C and
				// gives a span of 3. The 150 delta changes the span, not the preferred width.
				item.OnNewDeltaX( 150, cell );
				item.ApplyAdjustment( new Point( 150, 0 ), cell );

				Assert.Equal( 3, column.LayoutInfo.SpanX );
				Assert.Equal( new Size( 100, 0 ), column.LayoutInfo.PreferredCellSize );

				// A later plain drag in span mode without span resizing is refused.
				Assert.False( item.CanStartAdjustment( Mouse, false, Orientation.Horizontal, cell ) );
			}
		}

		[Fact]
		public void AbortedSpanResizeLeavesSpanAndEndsSpanMode()
		{
			UltraTree tree = TreeWithColumns();
			AllowSpanSizing( tree );
			UltraTreeNodeColumn column = Column( tree, 0 );
			IAdjustableLayoutItem item = column;
			UltraTreeNodeCellUIElement cell = Cell( column, new Rectangle( 0, 20, 100, 20 ) );

			Assert.True( item.CanStartAdjustment( Mouse, true, Orientation.Vertical, cell ) );
			// Aborting ends span mode, so the next ApplyAdjustment treats 10 as an ordinary width
			// delta (100 + 10 = 110), and SpanY stays 1.
			item.OnElementAdjustmentAborted();
			item.ApplyAdjustment( new Point( 10, 0 ), cell );

			Assert.Equal( 1, column.LayoutInfo.SpanY );
			Assert.Equal( new Size( 110, 0 ), column.LayoutInfo.PreferredCellSize );
		}

		[Fact]
		public void SupportsAdjustmentsFollowSizingAndSpanSettings()
		{
			UltraTree tree = TreeWithColumns();
			IAdjustableLayoutItem item = Column( tree, 0 );
			tree.ColumnSettings.AllowCellSizing = LayoutSizing.Horizontal;
			tree.ColumnSettings.AllowLabelSizing = LayoutSizing.None;

			// Horizontal cell sizing with label sizing None offers left-right but not up-down, and
			// span mode is refused while span sizing is off.
			Assert.True( item.SupportsLeftRightAdjustmentsFromPoint( Point.Empty, false ) );
			Assert.False( item.SupportsUpDownAdjustmentsFromPoint( Point.Empty, false ) );
			Assert.False( item.SupportsLeftRightAdjustmentsFromPoint( Point.Empty, true ) );

			// In span mode the span settings decide; the column set's own None wins over the tree's.
			tree.ColumnSettings.AllowCellSpanSizing = GridBagLayoutAllowSpanSizing.AllowAll;
			Assert.False( item.SupportsLeftRightAdjustmentsFromPoint( Point.Empty, false ) );

			tree.ColumnSettings.RootColumnSet.AllowCellSpanSizing = GridBagLayoutAllowSpanSizing.AllowAll;
			Assert.True( item.SupportsUpDownAdjustmentsFromPoint( Point.Empty, false ) );
			Assert.False( item.SupportsUpDownAdjustmentsFromPoint( Point.Empty, true ) );
		}

		[Fact]
		public void GetAdjustableCursorFollowsDirectionInSpanModeOnly()
		{
			UltraTree tree = TreeWithColumns();
			IAdjustableLayoutItem item = Column( tree, 0 );

			// No cursor is offered until both span sizing levels allow it. After that, UpDown maps
			// to HSplit and LeftRight to VSplit, while Diagonal and non-span requests get null.
			Assert.Null( item.GetAdjustableCursor( Point.Empty, true, LayoutItemResizeDirection.UpDown ) );

			AllowSpanSizing( tree );
			Assert.Same( Cursors.HSplit, item.GetAdjustableCursor( Point.Empty, true, LayoutItemResizeDirection.UpDown ) );
			Assert.Same( Cursors.VSplit, item.GetAdjustableCursor( Point.Empty, true, LayoutItemResizeDirection.LeftRight ) );
			Assert.Null( item.GetAdjustableCursor( Point.Empty, true, LayoutItemResizeDirection.Diagnonal ) );
			Assert.Null( item.GetAdjustableCursor( Point.Empty, false, LayoutItemResizeDirection.UpDown ) );
		}

		[Fact]
		public void IsSelectableFollowsAllowMoving()
		{
			UltraTree tree = TreeWithColumns();
			UltraTreeNodeColumn column = Column( tree, 0 );
			ISelectableItem item = column;
			// Not selectable by default. The column set's AllowAll makes it selectable, and the
			// column's own None then overrides the set.
			Assert.False( item.IsSelectable );

			tree.ColumnSettings.RootColumnSet.AllowColMoving = GridBagLayoutAllowMoving.AllowAll;
			Assert.True( item.IsSelectable );

			column.AllowMoving = GridBagLayoutAllowMoving.None;
			Assert.False( item.IsSelectable );
		}

		#region Regressions

		// AutoSizeMode says how calls to PerformAutoResize size the column: None leaves it alone.
		[Fact]
		public void ParameterlessPerformAutoResizeFollowsAutoSizeMode()
		{
			UltraTree tree = TreeWithColumns();
			UltraTreeNodeColumn column = Column( tree, 0 );
			// This text is wider than 100 pixels, so any resize that measured it would change the
			// width.
			tree.Nodes.Add( "a", null ).SetCellValue( column, "a text much wider than the column's header" );

			column.AutoSizeMode = ColumnAutoSizeMode.None;
			column.PerformAutoResize();
			Assert.Equal( 100, column.LayoutInfo.PreferredCellSize.Width );
		}

		// Setting EditorControl to null (ResetEditorControl) drops a deserialized control name.
		[Fact]
		public void ResetEditorControlDropsTheDeserializedControlName()
		{
			using ( Form form = new Form() )
			{
				UltraTree tree = new UltraTree();
				EditorBox box = new EditorBox { Name = "box" };
				form.Controls.Add( box );
				form.Controls.Add( tree );
				// The column sits in a separate set named S, and its editor control is the named
				// box on the same form.
				tree.ColumnSettings.ColumnSets.Add( "S" ).Columns.Add( "c" ).EditorControl = box;

				UltraTreeColumnSet copy;
				using ( System.IO.MemoryStream stream = new System.IO.MemoryStream() )
				{
					// The binary round trip produces a deserialized copy of set S.
					System.Runtime.Serialization.Formatters.Binary.BinaryFormatter formatter = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
					formatter.Serialize( stream, tree.ColumnSettings.ColumnSets[ 0 ] );
					stream.Position = 0;
					copy = (UltraTreeColumnSet)formatter.Deserialize( stream );
				}

				// The reset comes before the copy joins the tree. Even with a control named box on
				// the form, EditorControl stays null afterwards.
				copy.Columns[ 0 ].ResetEditorControl();
				( (System.Collections.IList)tree.ColumnSettings.ColumnSets ).Add( copy );
				Assert.Null( copy.Columns[ 0 ].EditorControl );
			}
		}

		/// <summary>
		/// This is the smallest control that can be assigned as an EditorControl. Its Editor
		/// returns null because no editing happens in these tests.
		/// </summary>
		private class EditorBox : TextBox, IProvidesEmbeddableEditor
		{
			public EmbeddableEditorBase Editor { get { return null; } }
		}

		#endregion Regressions

		// A header element of the base library: a UIElement whose context is the column.
		private class HeaderElement : UIElement
		{
			/// <summary>
			/// There is no parent element. Setting the column as PrimaryContext is what makes
			/// ApplyAdjustment treat the element as the column's label and change
			/// PreferredLabelSize.
			/// </summary>
			public HeaderElement( UltraTreeNodeColumn column ) : base( null )
			{
				this.PrimaryContext = column;
			}
		}
	}
}
