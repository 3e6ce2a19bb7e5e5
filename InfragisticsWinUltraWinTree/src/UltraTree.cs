/*
 * Defines the tree control along with its sort event ids and arguments. The appearances, column
 * settings, root nodes and drag manager are each created on first access. Setting DataSource or
 * DataMember calls BindNodes, which clears the root nodes and refills them from the data source,
 * but only clears while BeginInit is in effect; EndInit then binds once. Sort events are raised by
 * id through FireEvent. Any change to the column settings repaints the control.
 */
#region Using directives
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;
using Infragistics.Shared;
#endregion Using directives

namespace Infragistics.Win.UltraWinTree
{
	#region TreeEventIds

	/// <summary>
	/// FireEvent maps each id to its event and to the type its arguments must have.
	/// </summary>
	internal enum TreeEventIds
	{
		BeforeSortChange,
		AfterSortChange
	}

	#endregion TreeEventIds

	#region ViewStyle

	public enum ViewStyle
	{
		Standard,
		OutlookExpress
	}

	#endregion ViewStyle

	#region BeforeSortChangeEventArgs

	public class BeforeSortChangeEventArgs : CancelEventArgs
	{
		private SortedColumnsCollection sortedColumns;

		internal BeforeSortChangeEventArgs( SortedColumnsCollection newSortedColumns )
		{
			this.sortedColumns = newSortedColumns;
		}

		// The sorted columns the sort would change to; cancelling keeps the current ones.
		public SortedColumnsCollection SortedColumns
		{
			get { return this.sortedColumns; }
		}
	}

	#endregion BeforeSortChangeEventArgs

	#region AfterSortChangeEventArgs

	public class AfterSortChangeEventArgs : EventArgs
	{
		internal AfterSortChangeEventArgs( SortedColumnsCollection sortedColumns )
		{
		}
	}

	#endregion AfterSortChangeEventArgs

	#region UltraTree

	public class UltraTree : Control, ISupportInitialize
	{
		#region Member Variables

		private AppearancesCollection			appearances			= null;
		private UltraTreeColumnSettings			columnSettings		= null;
		/// <summary>
		/// The root collection, created by Nodes.
		/// </summary>
		private TreeNodesCollection				nodes				= null;
		private TreeGridBagLayoutDragManager	dragManager			= null;
		/// <summary>
		/// True between BeginInit and EndInit; while it is true, BindNodes clears the nodes but
		/// does not fill them.
		/// </summary>
		private bool							initializing		= false;
		private bool							flatMode			= false;
		private ViewStyle						viewStyle			= ViewStyle.Standard;
		private object							dataSource			= null;
		private string							dataMember			= string.Empty;

		#endregion Member Variables

		#region Events

		public event EventHandler<BeforeSortChangeEventArgs> BeforeSortChange;

		public event EventHandler<AfterSortChangeEventArgs> AfterSortChange;

		#endregion Events

		#region Public Properties

		#region Appearances

		public AppearancesCollection Appearances
		{
			get
			{
				if ( null == this.appearances )
					this.appearances = new AppearancesCollection( );

				return this.appearances;
			}
		}

		#endregion Appearances

		#region ColumnSettings

		public UltraTreeColumnSettings ColumnSettings
		{
			get
			{
				if ( null == this.columnSettings )
				{
					this.columnSettings = new UltraTreeColumnSettings( this );
					// Subscribed once, when the settings are created, so every later settings
					// change reaches OnColumnSettingsPropChanged.
					this.columnSettings.SubObjectPropChanged += new PropChangeEventHandler( this.OnColumnSettingsPropChanged );
				}

				return this.columnSettings;
			}
		}

		#endregion ColumnSettings

		#region FlatMode

		public bool FlatMode
		{
			get { return this.flatMode; }
			set
			{
				// Repaints only on a real change.
				if ( value != this.flatMode )
				{
					this.flatMode = value;
					this.Invalidate( );
				}
			}
		}

		#endregion FlatMode

		#region ViewStyle

		public ViewStyle ViewStyle
		{
			get { return this.viewStyle; }
			set
			{
				if ( value != this.viewStyle )
				{
					this.viewStyle = value;
					this.Invalidate( );
				}
			}
		}

		#endregion ViewStyle

		#region Nodes

		[Editor( typeof( TreeNodeEditor ), typeof( UITypeEditor ) )]
		public TreeNodesCollection Nodes
		{
			get
			{
				if ( null == this.nodes )
					this.nodes = new TreeNodesCollection( this, null );

				return this.nodes;
			}
		}

		#endregion Nodes

		#region DataSource

		[DefaultValue( null )]
		[AttributeProvider( typeof( IListSource ) )]
		public object DataSource
		{
			get { return this.dataSource; }
			set
			{
				// Assigning the same object again leaves the nodes as they are.
				if ( value != this.dataSource )
				{
					this.dataSource = value;
					this.BindNodes( );
				}
			}
		}

		#endregion DataSource

		#region DataMember

		[DefaultValue( "" )]
		public string DataMember
		{
			get { return this.dataMember; }
			set
			{
				// Null is stored as the empty string, so setting "" and then null does not rebind.
				if ( null == value )
					value = string.Empty;

				if ( value != this.dataMember )
				{
					this.dataMember = value;
					this.BindNodes( );
				}
			}
		}

		#endregion DataMember

		#endregion Public Properties

		#region Internal Properties

		#region IsDesignMode

		internal bool IsDesignMode
		{
			get { return this.DesignMode; }
		}

		#endregion IsDesignMode

		#region IsViewStyleOutlookExpress

		internal bool IsViewStyleOutlookExpress
		{
			get { return ViewStyle.OutlookExpress == this.viewStyle; }
		}

		#endregion IsViewStyleOutlookExpress

		#region Initializing

		internal bool Initializing
		{
			get { return this.initializing; }
		}

		#endregion Initializing

		#region EditorControlContainer

		// The outermost control holding the tree; editor controls are found by name inside it.
		internal Control EditorControlContainer
		{
			get
			{
				// Climbs Parent to the top-level control, or stops at the tree itself when it has
				// no parent.
				Control container = this;

				while ( null != container.Parent )
					container = container.Parent;

				return container;
			}
		}

		#endregion EditorControlContainer

		#region GridBagLayoutDragManager

		internal TreeGridBagLayoutDragManager GridBagLayoutDragManager
		{
			get
			{
				if ( null == this.dragManager )
					this.dragManager = new TreeGridBagLayoutDragManager( this );

				return this.dragManager;
			}
		}

		#endregion GridBagLayoutDragManager

		#region SpanResizeCursorVert / SpanResizeCursorHorz

		internal Cursor SpanResizeCursorVert
		{
			// Vertical span resizing drags a horizontal edge up or down, hence the horizontal
			// splitter cursor.
			get { return Cursors.HSplit; }
		}

		internal Cursor SpanResizeCursorHorz
		{
			get { return Cursors.VSplit; }
		}

		#endregion SpanResizeCursorVert / SpanResizeCursorHorz

		#endregion Internal Properties

		#region Internal Methods

		#region FireEvent

		internal void FireEvent( TreeEventIds id, EventArgs e )
		{
			// The args are cast to the type that belongs to the id, and only when a handler is
			// attached; the handlers get this control as sender.
			switch ( id )
			{
				case TreeEventIds.BeforeSortChange:
					// A handler may set Cancel, which the caller reads from the same args after
					// this returns.
					if ( null != this.BeforeSortChange )
						this.BeforeSortChange( this, (BeforeSortChangeEventArgs)e );
					break;
				case TreeEventIds.AfterSortChange:
					if ( null != this.AfterSortChange )
						this.AfterSortChange( this, (AfterSortChangeEventArgs)e );
					break;
			}
		}

		#endregion FireEvent

		#region GetAssociatedNodesCollections

		// Adds to list every existing node collection under startCollection (the root when null)
		// whose resolved column set is columnSet, descending into the children when recursive.
		internal void GetAssociatedNodesCollections( ref ArrayList list, TreeNodesCollection startCollection,
			UltraTreeColumnSet columnSet, bool recursive )
		{
			if ( null == startCollection )
				startCollection = this.Nodes;

			// The comparison is by reference on the resolved set, so a collection that inherits
			// the set matches as well.
			if ( startCollection.ColumnSetResolved == columnSet )
				list.Add( startCollection );

			if ( !recursive )
				return;

			// NodesUnsorted avoids sorting every collection just to walk it; the order does not
			// matter for collecting.
			foreach ( UltraTreeNode node in startCollection.NodesUnsorted )
			{
				// Checking HasNodes avoids creating empty child collections through Nodes;
				// collections without nodes are skipped and not listed.
				if ( node.HasNodes )
					this.GetAssociatedNodesCollections( ref list, node.Nodes, columnSet, true );
			}
		}

		#endregion GetAssociatedNodesCollections

		#endregion Internal Methods

		#region Binding

		// Fills the root nodes from the data source, one node per item with the item's values
		// as cell values.
		private void BindNodes( )
		{
			TreeNodesCollection rootNodes = this.Nodes;

			// This runs on every call, so setting DataSource to null empties the tree and nodes
			// added by hand are removed too.
			rootNodes.Clear( );
			rootNodes.InitIsBound( false );

			// EndInit calls this again once the flag is cleared.
			if ( null == this.dataSource || this.initializing )
				return;

			BindingContext bindingContext = this.BindingContext;

			// A fresh context lets binding run when the control has none; its currency managers
			// are then not shared with other controls.
			if ( null == bindingContext )
				bindingContext = new BindingContext( );

			// The source and member must resolve to a list; a single object yields a
			// PropertyManager, and this cast fails.
			CurrencyManager currencyManager = (CurrencyManager)bindingContext[ this.dataSource, this.dataMember ];
			PropertyDescriptorCollection props = currencyManager.GetItemProperties( );

			// Only the root collection's own set, not the resolved one, decides whether the set
			// was given.
			UltraTreeColumnSet columnSet = rootNodes.ColumnSet;

			// An auto-generated set was made for the previous data source, so it is replaced.
			bool setGiven = null != columnSet ? !columnSet.IsAutoGenerated : this.ColumnSettings.RootColumnSet.HasColumns;

			// Without auto-generation the resolved set is used as it is; only its columns whose
			// Key names a property receive values.
			if ( !setGiven && this.ColumnSettings.AutoGenerateColumnSets )
			{
				if ( null != columnSet )
					( (IList)this.ColumnSettings.ColumnSets ).Remove( columnSet );

				columnSet = TreeUtils.GenerateColumnSet( props );
				columnSet.IsAutoGenerated = true;
				( (IList)this.ColumnSettings.ColumnSets ).Add( columnSet );
				// The ColumnSet setter binds the new set to the tree and marks the nodes for
				// sorting.
				rootNodes.ColumnSet = columnSet;
			}

			// Resolved again so that a given set, or the tree's root set, is used when none was
			// generated.
			columnSet = rootNodes.ColumnSetResolved;

			foreach ( object item in currencyManager.List )
			{
				UltraTreeNode node = rootNodes.Add( null, null );

				for ( int i = 0; i < columnSet.Columns.Count; i++ )
				{
					UltraTreeNodeColumn column = columnSet.Columns[ i ];
					// Find ignores case, so a column keyed "name" matches a property "Name"; a
					// column with a null key or no matching property leaves its cell unset, and
					// that cell reads null.
					PropertyDescriptor prop = null != column.Key ? props.Find( column.Key, true ) : null;

					if ( null != prop )
					{
						object value = prop.GetValue( item );
						// DBNull is stored as null, so Text reads empty and Comparer.Default
						// orders the value first.
						node.SetCellValue( column, value is DBNull ? null : value );
					}
				}
			}

			// Set only after every item has been added; an exception while filling leaves it
			// false.
			rootNodes.InitIsBound( true );
		}

		#endregion Binding

		#region ColumnSettings changes

		private void OnColumnSettingsPropChanged( PropChangeInfo propChange )
		{
			this.Invalidate( );
		}

		#endregion ColumnSettings changes

		#region ISupportInitialize

		public void BeginInit( )
		{
			this.initializing = true;
		}

		public void EndInit( )
		{
			// Cleared first, because BindNodes does nothing but clear while the flag is set.
			this.initializing = false;

			// Binds once for all the DataSource and DataMember settings made during
			// initialization.
			if ( null != this.dataSource )
				this.BindNodes( );
		}

		#endregion ISupportInitialize
	}

	#endregion UltraTree
}
