/*
 * Builds an UltraTree's column settings, column sets and columns, and checks how they behave. The
 * tests cover change notifications and resets, and index references that resolve once their items
 * exist. They also cover settings that fall back from column to set to tree, round trips through
 * the binary and SOAP formatters, design-time converters and editors, resource-backed
 * descriptions, sets built from a data source, and editor controls and value lists found again by
 * name. The helpers read resource strings, record raised changes, serialize a graph and read it
 * back, and stand in for controls and the property grid. Each test makes its own objects, so no
 * state is shared between tests.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Data;
using System.Drawing;
using System.Drawing.Design;
using System.IO;
using System.Resources;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Runtime.Serialization.Formatters.Soap;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using Infragistics.Shared;
using Infragistics.Win;
using Infragistics.Win.Layout;
using Infragistics.Win.UltraWinTree;
using Infragistics.Win.UltraWinTree.Design;
using Xunit;

namespace TreeTests
{
	// The column model and the rules it rests on.
	public class ColumnModelTests
	{
		#region Helpers

		/// <summary>
		/// Assert.IsType fails the test when the key is missing, because GetString then gives null,
		/// so messages are never compared against null.
		/// </summary>
		static string TreeString( string key )
		{
			return Assert.IsType<string>( new ResourceManager( "Infragistics.Win.UltraWinTree.Strings", typeof( UltraTree ).Assembly ).GetString( key ) );
		}

		/// <summary>
		/// Reads the same way from the shared table in the assembly that holds SubObjectBase.
		/// </summary>
		static string SharedString( string key )
		{
			return Assert.IsType<string>( new ResourceManager( "Infragistics.SharedStrings", typeof( SubObjectBase ).Assembly ).GetString( key ) );
		}

		/// <summary>
		/// Each raised change is added to the list in the order it was raised. The handler is never
		/// removed, so the list keeps filling for as long as the source lives.
		/// </summary>
		static List<PropChangeInfo> Listen( SubObjectBase source )
		{
			List<PropChangeInfo> changes = new List<PropChangeInfo>();
			source.SubObjectPropChanged += changes.Add;
			return changes;
		}

		/// <summary>
		/// The position is reset to 0 because Serialize leaves the stream at its end, where
		/// Deserialize would find nothing to read.
		/// </summary>
		static T RoundTrip<T>( IFormatter formatter, T graph )
		{
			using ( MemoryStream stream = new MemoryStream() )
			{
				formatter.Serialize( stream, graph );
				stream.Position = 0;
				return (T)formatter.Deserialize( stream );
			}
		}

		/// <summary>
		/// Hands out one CheckEditor instance. A column whose EditorResolved is that same instance
		/// got its editor from this control and not from its data type.
		/// </summary>
		class EditorBox : TextBox, IProvidesEmbeddableEditor
		{
			private EmbeddableEditorBase editor = new CheckEditor();
			public EmbeddableEditorBase Editor { get { return this.editor; } }
		}

		/// <summary>
		/// Exists only so that it can be assigned to ValueList and found again by its Name after
		/// deserialization.
		/// </summary>
		class ValueListBox : ListBox, IValueList
		{
		}

		// Stands in for the property grid: the property's context and the drop-down service,
		// which picks the item at PickIndex.
		class GridDouble : ITypeDescriptorContext, IWindowsFormsEditorService
		{
			/// <summary>
			/// The object whose property is being edited, as the editor sees it through the
			/// context.
			/// </summary>
			public object Instance { get; set; }
			/// <summary>
			/// The row DropDownControl selects: 1 picks the second entry.
			/// </summary>
			public int PickIndex;
			public IContainer Container { get { return null; } }
			public PropertyDescriptor PropertyDescriptor { get { return null; } }
			public bool OnComponentChanging() { return true; }
			public void OnComponentChanged() { }
			/// <summary>
			/// Answers only for the editor service. A request for any other service gets null.
			/// </summary>
			public object GetService( Type serviceType ) { return serviceType == typeof( IWindowsFormsEditorService ) ? this : null; }
			public void CloseDropDown() { }
			/// <summary>
			/// Instead of showing the drop-down, selects the PickIndex row at once. The cast
			/// assumes the editor drops down a ListBox.
			/// </summary>
			public void DropDownControl( Control control ) { ( (ListBox)control ).SelectedIndex = this.PickIndex; }
			public DialogResult ShowDialog( Form dialog ) { return DialogResult.Cancel; }
		}

		/// <summary>
		/// Opens up the protected item type, CreateInstance and SetItems so the test can call them
		/// without a property grid.
		/// </summary>
		class SetsEditorProbe : TreeColumnSetsCollectionEditor
		{
			public SetsEditorProbe() : base( typeof( ColumnSetsCollection ) ) { }
			public Type ItemType { get { return this.CollectionItemType; } }
			public object NewItem() { return this.CreateInstance( this.CollectionItemType ); }
			public object Commit( object collection, object[] items ) { return this.SetItems( collection, items ); }
		}

		#endregion Helpers

		#region Column settings

		// Each settable property: a non-default value, raised under the PropertyIds of the same name.
		public static IEnumerable<object[]> SettingsValues()
		{
			// Each name must match both a property and a PropertyIds member, since the theory
			// parses the name into PropertyIds. Each value must also differ from the default so
			// that setting it counts as a change.
			yield return new object[] { "AllowCellSizing", LayoutSizing.Vertical };
			yield return new object[] { "AllowCellSpanSizing", GridBagLayoutAllowSpanSizing.AllowAll };
			yield return new object[] { "AllowColMoving", GridBagLayoutAllowMoving.AllowAll };
			yield return new object[] { "AllowLabelSizing", LayoutSizing.None };
			yield return new object[] { "AllowLabelSpanSizing", GridBagLayoutAllowSpanSizing.None };
			yield return new object[] { "AllowSorting", DefaultableBoolean.False };
			yield return new object[] { "AutoFitColumns", AutoFitColumns.ResizeAllColumns };
			yield return new object[] { "AutoGenerateColumnSets", false };
			yield return new object[] { "BorderStyleCell", UIElementBorderStyle.Dashed };
			yield return new object[] { "BorderStyleColumnHeader", UIElementBorderStyle.Solid };
			yield return new object[] { "CellWrapText", DefaultableBoolean.True };
			yield return new object[] { "ColumnAutoSizeMode", ColumnAutoSizeMode.AllNodes };
			yield return new object[] { "ColumnHeaderImageSize", new Size( 24, 20 ) };
			yield return new object[] { "ColumnHeaderWrapText", DefaultableBoolean.True };
			yield return new object[] { "HeaderStyle", HeaderStyle.Standard };
			yield return new object[] { "LabelPosition", NodeLayoutLabelPosition.Right };
			yield return new object[] { "LabelStyle", NodeLayoutLabelStyle.Separate };
			// A combined modifier is accepted. A key without a modifier throws, as a later test
			// shows.
			yield return new object[] { "MultiSortModifierKey", Keys.Control | Keys.Alt };
			yield return new object[] { "NullText", "(null)" };
			yield return new object[] { "ShowBandNodes", ShowBandNodes.Always };
			yield return new object[] { "ShowSortIndicators", DefaultableBoolean.False };
		}

		/// <summary>
		/// Setting the same value a second time must raise nothing, so a single change is expected
		/// after two sets. ResetValue raises one more change.
		/// </summary>
		[Theory]
		[MemberData( nameof( SettingsValues ) )]
		public void SettingsPropertySetsRaisesResetsAndReportsShouldSerialize( string name, object value )
		{
			UltraTreeColumnSettings settings = new UltraTree().ColumnSettings;
			PropertyDescriptor prop = TypeDescriptor.GetProperties( settings )[ name ];
			object defaultValue = prop.GetValue( settings );
			List<PropChangeInfo> changes = Listen( settings );

			Assert.False( prop.ShouldSerializeValue( settings ) );
			prop.SetValue( settings, value );
			prop.SetValue( settings, value );

			Assert.Equal( value, prop.GetValue( settings ) );
			Assert.True( prop.ShouldSerializeValue( settings ) );
			Assert.True( settings.ShouldSerialize() );
			Assert.Single( changes );
			Assert.Same( settings, changes[ 0 ].Source );
			// Enum.Parse throws when PropertyIds has no member with this name, which fails that
			// case.
			Assert.Equal( Enum.Parse( typeof( PropertyIds ), name ), changes[ 0 ].PropId );

			prop.ResetValue( settings );
			Assert.Equal( defaultValue, prop.GetValue( settings ) );
			Assert.False( prop.ShouldSerializeValue( settings ) );
			// One change from the set and one from the reset.
			Assert.Equal( 2, changes.Count );
		}

		/// <summary>
		/// Changes to the appearances are raised under the settings' own ids, with the appearance's
		/// change as Trigger. Setting Tag raises nothing, so three ids are expected, not four.
		/// </summary>
		[Fact]
		public void SettingsAppearanceAndResetOfEverything()
		{
			UltraTreeColumnSettings settings = new UltraTree().ColumnSettings;
			List<PropChangeInfo> changes = Listen( settings );

			settings.CellAppearance.BackColor = Color.Red;
			settings.ColumnHeaderAppearance.ForeColor = Color.Blue;
			settings.NullText = "-";
			settings.Tag = "tag";

			Assert.Equal( new object[] { PropertyIds.CellAppearance, PropertyIds.ColumnHeaderAppearance, PropertyIds.NullText },
				changes.ConvertAll( c => c.PropId ).ToArray() );
			Assert.Same( settings.CellAppearance, changes[ 0 ].Trigger.Source );
			Assert.True( settings.HasCellAppearance );

			// Reset empties both appearances, sets NullText back to "" and Tag back to null, and
			// leaves nothing to serialize.
			settings.Reset();

			Assert.False( settings.HasCellAppearance || settings.HasColumnHeaderAppearance );
			Assert.Equal( "", settings.NullText );
			Assert.Null( settings.Tag );
			Assert.False( settings.ShouldSerialize() );
		}

		[Fact]
		public void MultiSortModifierKeyWithoutModifierThrowsResourceMessage()
		{
			UltraTreeColumnSettings settings = new UltraTree().ColumnSettings;

			// Keys.A has no modifier. The expected result is an ArgumentException with the
			// resource message and the value left at Shift, the value a new tree has.
			ArgumentException e = Assert.Throws<ArgumentException>( () => settings.MultiSortModifierKey = Keys.A );

			Assert.Equal( TreeString( "LD_Exception_UltraTreeNodeColumnSettings_MultiSortModifierKey" ), e.Message );
			Assert.Equal( Keys.Shift, settings.MultiSortModifierKey );
		}

		#endregion Column settings

		#region Column sets and columns

		[Fact]
		public void ColumnSetsColumnsAndNodeTextColumn()
		{
			UltraTree tree = new UltraTree();
			UltraTreeColumnSettings settings = tree.ColumnSettings;
			List<PropChangeInfo> changes = Listen( settings );

			// Each Add, and the RootColumnSet assignment, is reported to the settings under the
			// settings' own ids.
			UltraTreeColumnSet a = settings.ColumnSets.Add( "A" );
			UltraTreeColumnSet b = settings.ColumnSets.Add( "B" );
			settings.RootColumnSet = b;

			Assert.Equal( 1, settings.RootColumnSetIndex );
			Assert.Same( tree, b.Control );
			// ToString gives Key: "B" in quotes, and "" for a set without a key.
			Assert.Equal( "Key: \"B\"", b.ToString() );
			Assert.Equal( "", new UltraTreeColumnSet().ToString() );

			UltraTreeNodeColumn c1 = a.Columns.Add( "c1" );
			UltraTreeNodeColumn c2 = a.Columns.Add( "c2" );
			// This set is not in the tree, so adding to it is not among the five recorded changes.
			// Its column serves as a column from another set.
			UltraTreeNodeColumn other = new UltraTreeColumnSet().Columns.Add( "x" );

			Assert.Equal( new object[] { PropertyIds.ColumnSets, PropertyIds.ColumnSets, PropertyIds.RootColumnSet,
				PropertyIds.Columns, PropertyIds.Columns },
				changes.ConvertAll( c => c.PropId ).ToArray() );
			Assert.Equal( 1, c2.Index );
			Assert.Same( tree, c2.Control );
			// TextResolved falls back to the key until Text is set.
			Assert.Equal( "c2", c2.TextResolved );
			c2.Text = "Two";
			Assert.Equal( "Two", c2.TextResolved );

			a.NodeTextColumn = c2;
			Assert.Equal( 1, a.NodeTextColumnIndex );

			// Assigning a column of a different set throws a plain Exception and keeps the earlier
			// NodeTextColumn.
			Exception e = Assert.Throws<Exception>( () => a.NodeTextColumn = other );
			Assert.Equal( TreeString( "LD_Exception_UltraTreeNodeColumnSet_NodeTextColumn" ), e.Message );
			Assert.Same( c2, a.NodeTextColumn );

			// Removing c1 moves c2 from index 1 to 0.
			a.Columns.Remove( c1 );
			Assert.Equal( 0, c2.Index );
			Assert.False( a.Columns.Contains( c1 ) );
		}

		/// <summary>
		/// The expected ExpansionIndicatorColumn is the first column that is Visible and whose
		/// CanShowExpansionIndicator is not False. It follows each change: hiding c1 gives c2,
		/// turning c2 off gives c3, showing c1 again gives c1, and an empty set gives null.
		/// </summary>
		[Fact]
		public void ExpansionIndicatorColumnFollowsVisibilityAndCanShowExpansionIndicator()
		{
			UltraTreeColumnSet set = new UltraTree().ColumnSettings.ColumnSets.Add( "A" );
			UltraTreeNodeColumn c1 = set.Columns.Add( "c1" );
			UltraTreeNodeColumn c2 = set.Columns.Add( "c2" );
			UltraTreeNodeColumn c3 = set.Columns.Add( "c3" );

			Assert.Same( c1, set.ExpansionIndicatorColumn );

			c1.Visible = false;
			Assert.Same( c2, set.ExpansionIndicatorColumn );

			c2.CanShowExpansionIndicator = DefaultableBoolean.False;
			Assert.Same( c3, set.ExpansionIndicatorColumn );

			c1.Visible = true;
			Assert.Same( c1, set.ExpansionIndicatorColumn );

			set.Columns.Clear();
			Assert.Null( set.ExpansionIndicatorColumn );
		}

		/// <summary>
		/// Indices set before their items exist are kept as given. NodeTextColumnIndex reads 1
		/// while NodeTextColumn is still null, and both indices resolve once two items have been
		/// added. Later, an index with no item behind it (5) is ignored: the column stays c2 and
		/// the index stays 1.
		/// </summary>
		[Fact]
		public void PendingRootColumnSetIndexAndNodeTextColumnIndexResolveOnceTheItemsExist()
		{
			UltraTreeColumnSettings settings = new UltraTree().ColumnSettings;
			settings.RootColumnSetIndex = 1;
			UltraTreeColumnSet set = new UltraTreeColumnSet();
			set.NodeTextColumnIndex = 1;

			Assert.Null( set.NodeTextColumn );
			Assert.Equal( 1, set.NodeTextColumnIndex );

			set.Columns.Add( "c1" );
			UltraTreeNodeColumn c2 = set.Columns.Add( "c2" );
			settings.ColumnSets.Add( "A" );
			settings.ColumnSets.Add( "B" );

			Assert.Same( c2, set.NodeTextColumn );
			Assert.Same( settings.ColumnSets[ 1 ], settings.RootColumnSet );

			set.NodeTextColumnIndex = 5;
			Assert.Same( c2, set.NodeTextColumn );
			Assert.Equal( 1, set.NodeTextColumnIndex );
		}

		/// <summary>
		/// Each level wraps the change below it as Trigger. Following Trigger from the top gives
		/// settings, their ColumnSets, the set, its Columns, the column and the appearance. The
		/// outermost change carries the column's property id, CellAppearance.
		/// </summary>
		[Fact]
		public void ChangeInsideAColumnReachesTheSettingsAsOneChain()
		{
			UltraTreeColumnSettings settings = new UltraTree().ColumnSettings;
			UltraTreeColumnSet set = settings.ColumnSets.Add( "A" );
			UltraTreeNodeColumn column = set.Columns.Add( "c" );
			AppearanceBase appearance = column.CellAppearance;
			List<PropChangeInfo> changes = Listen( settings );

			appearance.BackColor = Color.Green;

			PropChangeInfo change = Assert.Single( changes );
			List<object> sources = new List<object>();
			for ( PropChangeInfo info = change; null != info; info = info.Trigger )
				sources.Add( info.Source );

			Assert.Equal( new object[] { settings, settings.ColumnSets, set, set.Columns, column, appearance }, sources.ToArray() );
			Assert.Same( appearance, change.FindTrigger( null ).Source );
			Assert.Equal( PropertyIds.CellAppearance, change.PropId );

			// A LayoutInfo change travels the same chain, with LayoutInfo itself as the deepest
			// source.
			column.LayoutInfo.OriginX = 3;

			Assert.Equal( PropertyIds.LayoutInfo, changes[ 1 ].PropId );
			Assert.Same( column.LayoutInfo, changes[ 1 ].FindTrigger( null ).Source );

			// The reset raises the third change. The old appearance is no longer hooked, so
			// changing it afterwards adds nothing and the count stays 3.
			column.ResetCellAppearance();
			appearance.BackColor = Color.Blue;
			Assert.Equal( 3, changes.Count );
		}

		[Fact]
		public void ResolvedSettingsFallFromColumnToColumnSetToTreeSettings()
		{
			UltraTreeColumnSettings settings = new UltraTree().ColumnSettings;
			UltraTreeColumnSet set = settings.ColumnSets.Add( "A" );
			UltraTreeNodeColumn column = set.Columns.Add( "c" );
			ISelectableItem item = column;
			IAdjustableLayoutItem adjustable = column;

			// A column set's own default for moving is None, which decides.
			settings.AllowColMoving = GridBagLayoutAllowMoving.AllowAll;
			// The tree-wide AllowAll has no effect while the set's None stands. Setting the set to
			// Default lets AllowAll through.
			Assert.False( item.IsDraggable );
			set.AllowColMoving = GridBagLayoutAllowMoving.Default;
			Assert.True( item.IsDraggable );
			column.AllowMoving = GridBagLayoutAllowMoving.None;
			// A column set to None is neither draggable nor selectable.
			Assert.False( item.IsSelectable );

			// With header true, the label sizing decides. All defaults allow left-right.
			Assert.True( adjustable.SupportsLeftRightAdjustmentsFromPoint( Point.Empty, true ) );
			// Vertical at tree level allows up-down only. The set's Horizontal then overrides it
			// the other way.
			settings.AllowLabelSizing = LayoutSizing.Vertical;
			Assert.False( adjustable.SupportsLeftRightAdjustmentsFromPoint( Point.Empty, true ) );
			Assert.True( adjustable.SupportsUpDownAdjustmentsFromPoint( Point.Empty, true ) );
			set.AllowLabelSizing = LayoutSizing.Horizontal;
			Assert.True( adjustable.SupportsLeftRightAdjustmentsFromPoint( Point.Empty, true ) );
			Assert.False( adjustable.SupportsUpDownAdjustmentsFromPoint( Point.Empty, true ) );
			// With header false, the cell sizing decides, and it was never changed, so up-down is
			// still allowed.
			Assert.True( adjustable.SupportsUpDownAdjustmentsFromPoint( Point.Empty, false ) );
		}

		#endregion Column sets and columns

		#region Persistence

		/// <summary>
		/// The two formatters handle values differently: per its stub, SOAP hands primitive values
		/// back as text. That is why the enum, the int Tag and the Type below are checked under
		/// both.
		/// </summary>
		public static IEnumerable<object[]> Formatters()
		{
			yield return new object[] { new BinaryFormatter() };
			yield return new object[] { new SoapFormatter() };
		}

		[Theory]
		[MemberData( nameof( Formatters ) )]
		public void SettingsSurviveAFormatterRoundTrip( IFormatter formatter )
		{
			UltraTree tree = new UltraTree();
			UltraTreeColumnSettings settings = tree.ColumnSettings;
			settings.NullText = "none";
			settings.MultiSortModifierKey = Keys.Control;
			settings.CellAppearance.BackColor = Color.Red;
			settings.Tag = "settings tag";
			UltraTreeColumnSet a = settings.ColumnSets.Add( "A" );
			UltraTreeColumnSet b = settings.ColumnSets.Add( "B" );
			settings.RootColumnSet = b;
			a.AllowColMoving = GridBagLayoutAllowMoving.AllowAll;
			a.ColumnHeaderAppearance = tree.Appearances.Add( "shared" );
			a.ColumnHeaderAppearance.ForeColor = Color.Blue;
			UltraTreeNodeColumn name = a.Columns.Add( "Name" );
			UltraTreeNodeColumn kids = a.Columns.Add( "Kids" );
			name.DataType = typeof( string );
			name.Text = "Name text";
			name.HeaderAppearance.BorderColor = Color.Yellow;
			name.LayoutInfo.SpanX = 2;
			// An int tag must come back as an int from both formatters, or Assert.Equal( 42, … )
			// fails.
			name.Tag = 42;
			kids.IsChaptered = true;
			kids.Visible = false;
			a.NodeTextColumn = name;
			// Set after NodeTextColumn. The copy is expected to list this column first in
			// SortedColumns, under its key "Name".
			name.SortType = SortType.Descending;

			UltraTreeColumnSettings copy = RoundTrip( formatter, settings );

			Assert.Equal( "none", copy.NullText );
			Assert.Equal( Keys.Control, copy.MultiSortModifierKey );
			Assert.Equal( Color.Red, copy.CellAppearance.BackColor );
			Assert.Equal( "settings tag", copy.Tag );
			Assert.Equal( 2, copy.ColumnSets.Count );
			UltraTreeColumnSet a2 = copy.ColumnSets[ 0 ];
			// RootColumnSet must come back as a reference into the copied collection, not as a
			// separate object.
			Assert.Same( copy.ColumnSets[ 1 ], copy.RootColumnSet );
			Assert.Equal( "A", a2.Key );
			Assert.Equal( GridBagLayoutAllowMoving.AllowAll, a2.AllowColMoving );
			UltraTreeNodeColumn name2 = a2.Columns[ 0 ], kids2 = a2.Columns[ 1 ];
			Assert.Same( name2, a2.NodeTextColumn );
			Assert.Same( a2, name2.ColumnSet );
			Assert.Equal( typeof( string ), name2.DataType );
			Assert.Equal( "Name text", name2.Text );
			Assert.Equal( Color.Yellow, name2.HeaderAppearance.BorderColor );
			Assert.Equal( 2, name2.LayoutInfo.SpanX );
			Assert.Equal( 42, name2.Tag );
			Assert.True( kids2.IsChaptered );
			Assert.False( kids2.Visible );
			Assert.Equal( SortType.Descending, a2.SortedColumns[ 0 ].SortType );
			Assert.Equal( "Name", a2.SortedColumns[ 0 ].Key );

			// The restored objects are hooked again: a change deep inside reaches the settings.
			List<PropChangeInfo> changes = Listen( copy );
			name2.LayoutInfo.SpanY = 3;
			copy.CellAppearance.ForeColor = Color.Black;
			Assert.Contains( changes, c => PropertyIds.LayoutInfo.Equals( c.PropId ) );
			Assert.Contains( changes, c => PropertyIds.CellAppearance.Equals( c.PropId ) );

			// The header appearance taken from the tree's Appearances was written by key and is
			// found again in the Appearances of the tree the set joins.
			UltraTree tree2 = new UltraTree();
			AppearanceBase shared2 = tree2.Appearances.Add( "shared" );
			( (IList)tree2.ColumnSettings.ColumnSets ).Add( a2 );
			Assert.Same( shared2, a2.ColumnHeaderAppearance );
		}

		#endregion Persistence

		#region Design time

		[Fact]
		public void TypeConvertersGiveInstanceDescriptors()
		{
			UltraTreeColumnSet set = new UltraTreeColumnSet();
			UltraTreeNodeColumn column = set.Columns.Add( "c" );

			// Each converter gives an InstanceDescriptor whose Invoke builds a new object of the
			// same type.
			foreach ( object value in new object[] { set, column } )
			{
				TypeConverter converter = TypeDescriptor.GetConverter( value );
				Assert.True( converter.CanConvertTo( typeof( InstanceDescriptor ) ) );
				InstanceDescriptor descriptor = (InstanceDescriptor)converter.ConvertTo( value, typeof( InstanceDescriptor ) );
				Assert.IsType( value.GetType(), descriptor.Invoke() );
			}

			// A null destination type throws ArgumentNullException. Its ParamName is a resource
			// string: from the tree table for a set, and from the shared table for a column.
			Assert.Equal( TreeString( "LE_ArgumentNullException_17" ),
				Assert.Throws<ArgumentNullException>( () => TypeDescriptor.GetConverter( set ).ConvertTo( set, null ) ).ParamName );
			Assert.Equal( SharedString( "LE_ArgumentNullException_17" ),
				Assert.Throws<ArgumentNullException>( () => TypeDescriptor.GetConverter( column ).ConvertTo( column, null ) ).ParamName );
		}

		[Fact]
		public void DropDownEditorsPickRootColumnSetAndNodeTextColumn()
		{
			UltraTreeColumnSettings settings = new UltraTree().ColumnSettings;
			settings.ColumnSets.Add( "A" );
			UltraTreeColumnSet b = settings.ColumnSets.Add( "B" );
			b.Columns.Add( "c1" );
			UltraTreeNodeColumn c2 = b.Columns.Add( "c2" );

			UITypeEditor rootEditor = (UITypeEditor)TypeDescriptor.GetProperties( settings )[ "RootColumnSet" ].GetEditor( typeof( UITypeEditor ) );
			UITypeEditor textEditor = (UITypeEditor)TypeDescriptor.GetProperties( b )[ "NodeTextColumn" ].GetEditor( typeof( UITypeEditor ) );

			// The editor is a drop-down. A null context still gives that style.
			Assert.Equal( UITypeEditorEditStyle.DropDown, rootEditor.GetEditStyle( null ) );
			GridDouble grid = new GridDouble { Instance = settings, PickIndex = 1 };
			// The grid serves as both context and provider, and PickIndex 1 selects the second
			// set, b. The passed value is null, so the result comes from the pick alone.
			Assert.Same( b, rootEditor.EditValue( grid, grid, null ) );

			grid = new GridDouble { Instance = b, PickIndex = 1 };
			// Row 1 of b's columns is c2.
			Assert.Same( c2, textEditor.EditValue( grid, grid, null ) );
		}

		[Fact]
		public void ColumnSetsCollectionEditorAddsNewSetsToTheTree()
		{
			UltraTree tree = new UltraTree();
			ColumnSetsCollection sets = tree.ColumnSettings.ColumnSets;
			UltraTreeColumnSet a = sets.Add( "A" );

			// The ColumnSets property of the settings names this editor.
			Assert.IsType<TreeColumnSetsCollectionEditor>( TypeDescriptor.GetProperties( tree.ColumnSettings )[ "ColumnSets" ].GetEditor( typeof( UITypeEditor ) ) );

			SetsEditorProbe editor = new SetsEditorProbe();
			Assert.Equal( typeof( UltraTreeColumnSet ), editor.ItemType );
			UltraTreeColumnSet added = (UltraTreeColumnSet)editor.NewItem();
			// SetItems returns the same collection and fills it in the order given, added before
			// a. The new set joins the tree: its Control is that tree.
			Assert.Same( sets, editor.Commit( sets, new object[] { added, a } ) );

			Assert.Equal( 2, sets.Count );
			Assert.Same( added, sets[ 0 ] );
			Assert.Same( tree, added.Control );
		}

		[Fact]
		public void DescriptionsAndCategoriesComeFromTheResources()
		{
			int described = 0;

			foreach ( Type type in new Type[] { typeof( UltraTreeColumnSettings ), typeof( UltraTreeColumnSet ), typeof( UltraTreeNodeColumn ) } )
			{
				// No description or category may still show a raw resource key (the LD_ or LC_
				// prefix).
				foreach ( PropertyDescriptor prop in TypeDescriptor.GetProperties( type ) )
				{
					Assert.DoesNotContain( "LD_", prop.Description );
					Assert.DoesNotContain( "LC_", prop.Category );
					if ( prop.Description.Length > 0 )
						described++;
				}
			}

			// A fixed count of non-empty descriptions across the three types. Adding or removing a
			// described property changes it.
			Assert.Equal( 71, described );
			PropertyDescriptor nullText = TypeDescriptor.GetProperties( typeof( UltraTreeColumnSettings ) )[ "NullText" ];
			Assert.Equal( TreeString( "LD_P_UltraTreeColumnSettings_NullText" ), nullText.Description );
			Assert.Equal( "Appearance", TypeDescriptor.GetProperties( typeof( UltraTreeNodeColumn ) )[ "CellAppearance" ].Category );
		}

		#endregion Design time

		#region FromDataSource

		/// <summary>
		/// Each public property is expected to become one column, in declaration order: Name, then
		/// Age.
		/// </summary>
		public class Person
		{
			public string Name { get; set; }
			public int Age { get; set; }
		}

		[Fact]
		public void FromDataSourceGivesOneColumnPerField()
		{
			DataTable table = new DataTable();
			table.Columns.Add( "Id", typeof( int ) );
			table.Columns.Add( "Done", typeof( bool ) );

			// A table gives one column per DataColumn, keyed by its name and typed by its
			// DataType.
			UltraTreeColumnSet fromTable = UltraTreeColumnSet.FromDataSource( table );
			UltraTreeColumnSet fromList = UltraTreeColumnSet.FromDataSource( new List<Person> { new Person() } );

			Assert.Equal( new[] { "Id", "Done" }, new[] { fromTable.Columns[ 0 ].Key, fromTable.Columns[ 1 ].Key } );
			Assert.Equal( typeof( bool ), fromTable.Columns[ 1 ].DataType );
			// With no editor control set, the editor follows DataType: bool gives a CheckEditor,
			// int a TextEditor.
			Assert.IsType<CheckEditor>( fromTable.Columns[ 1 ].EditorResolved );
			Assert.IsType<TextEditor>( fromTable.Columns[ 0 ].EditorResolved );
			Assert.Equal( 2, fromList.Columns.Count );
			Assert.Equal( typeof( int ), fromList.Columns[ 1 ].DataType );
		}

		#endregion FromDataSource

		#region Editor control and value list by name

		[Fact]
		public void DeserializedColumnFindsEditorControlAndValueListByNameOnceTheTreeIsInitialized()
		{
			using ( Form form = new Form() )
			{
				UltraTree tree = new UltraTree();
				EditorBox editorBox = new EditorBox { Name = "editorBox" };
				ValueListBox valueList = new ValueListBox { Name = "valueList" };
				Panel panel = new Panel();
				// Kept inside a panel, so the name lookup has to search below the form's top-level
				// controls.
				panel.Controls.Add( editorBox );
				form.Controls.Add( panel );
				form.Controls.Add( valueList );
				form.Controls.Add( tree );

				UltraTreeColumnSet set = tree.ColumnSettings.ColumnSets.Add( "A" );
				UltraTreeNodeColumn column = set.Columns.Add( "c" );
				column.EditorControl = editorBox;
				column.ValueList = valueList;
				Assert.Same( editorBox.Editor, column.EditorResolved );

				// After the binary round trip the column holds only the names of its editor
				// control and value list.
				UltraTreeColumnSet copy = RoundTrip( new BinaryFormatter(), set );
				UltraTreeNodeColumn column2 = copy.Columns[ 0 ];

				// Between BeginInit and EndInit the names stay unresolved. EndInit finds both
				// controls, and the editor then comes from the found control again.
				tree.BeginInit();
				( (IList)tree.ColumnSettings.ColumnSets ).Add( copy );
				Assert.Null( column2.EditorControl );
				Assert.Null( column2.ValueList );
				tree.EndInit();

				Assert.Same( editorBox, column2.EditorControl );
				Assert.Same( valueList, column2.ValueList );
				Assert.Same( editorBox.Editor, column2.EditorResolved );
			}
		}

		[Fact]
		public void EditorControlMustProvideAnEditor()
		{
			using ( Form form = new Form() )
			{
				UltraTree tree = new UltraTree();
				Button button = new Button { Name = "button" };
				form.Controls.Add( button );
				form.Controls.Add( tree );
				UltraTreeNodeColumn column = tree.ColumnSettings.ColumnSets.Add( "A" ).Columns.Add( "c" );
				column.DataType = typeof( bool );

				// A Button provides no editor. The assignment throws with the shared message.
				ArgumentException e = Assert.Throws<ArgumentException>( () => column.EditorControl = button );
				Assert.Equal( SharedString( "LER_Exception_ControlMustImplementIProvidesEmbeddableEditor" ), e.Message );

				// A name that leads to such a control after deserialization is dropped.
				column.EditorControl = new EditorBox { Name = "button" };
				// The copy keeps only the name "button", and on this form that name leads to the
				// Button.
				UltraTreeColumnSet copy = RoundTrip( new BinaryFormatter(), column.ColumnSet );
				( (IList)tree.ColumnSettings.ColumnSets ).Add( copy );

				Assert.Null( copy.Columns[ 0 ].EditorControl );
				// With the control dropped, the editor again follows DataType bool.
				Assert.IsType<CheckEditor>( copy.Columns[ 0 ].EditorResolved );
			}
		}

		#endregion Editor control and value list by name
	}
}
