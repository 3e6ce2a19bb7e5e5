/*
 * Keeps an ordered list of nodes, either a tree's root nodes or one node's children, and sorts it
 * lazily. Add, a change of ColumnSet and DirtyColumnSortVersion (called by a node's SetCellValue)
 * only set a dirty flag. The indexer and GetEnumerator call VerifySort, which reorders the list in
 * place by the resolved column set's sorted columns and clears the flag. NodesUnsorted exposes the
 * list without sorting. ColumnSetResolved walks up through the parent nodes' collections to the
 * tree's root column set.
 */
#region Using directives
using System;
using System.Collections;
#endregion Using directives

namespace Infragistics.Win.UltraWinTree
{
	#region TreeNodesCollection

	// The nodes of the tree (parentNode null) or the child nodes of one node.
	public class TreeNodesCollection : IEnumerable
	{
		#region Member Variables

		/// <summary>
		/// Only the root collection is built with a tree; child collections get null here and reach
		/// the tree through their parent node.
		/// </summary>
		private UltraTree				tree				= null;
		private UltraTreeNode			parentNode			= null;
		private UltraTreeColumnSet		columnSet			= null;
		private ArrayList				list				= new ArrayList( );
		private bool					isBound				= false;
		/// <summary>
		/// Cleared by VerifySort before it checks whether sorting applies.
		/// </summary>
		private bool					sortDirty			= false;

		#endregion Member Variables

		#region Constructor

		internal TreeNodesCollection( UltraTree tree, UltraTreeNode parentNode )
		{
			this.tree = tree;
			this.parentNode = parentNode;
		}

		#endregion Constructor

		#region Public Properties

		public UltraTree Control
		{
			get
			{
				// A child collection asks its parent node, which asks its own collection, up to
				// the root collection's tree.
				return null != this.parentNode ? this.parentNode.Control : this.tree;
			}
		}

		public int Count
		{
			get { return this.list.Count; }
		}

		public UltraTreeNode this[ int index ]
		{
			get
			{
				// Sorting first makes the index refer to the sorted order, so a changed cell value
				// can move a node between two reads.
				this.VerifySort( );
				return (UltraTreeNode)this.list[ index ];
			}
		}

		public bool IsBound
		{
			get { return this.isBound; }
		}

		// The column set of these nodes; when null the nodes use ColumnSetResolved's fallbacks.
		public UltraTreeColumnSet ColumnSet
		{
			get { return this.columnSet; }
			set
			{
				if ( value != this.columnSet )
				{
					UltraTree tree = this.Control;

					// A column set not yet bound to a control is bound to this collection's tree;
					// if the collection is not in a tree yet, the set stays unbound.
					if ( null != value && null == value.Control && null != tree )
						value.InitControl( tree );

					this.columnSet = value;
					// The new set may sort by other columns, so the order is recomputed on the
					// next read.
					this.sortDirty = true;
				}
			}
		}

		public UltraTreeColumnSet ColumnSetResolved
		{
			get
			{
				if ( null != this.columnSet )
					return this.columnSet;

				// Example: a grandchild collection with no set asks the child collection, which
				// asks the root collection, which falls back to the tree's RootColumnSet.
				if ( null != this.parentNode && null != this.parentNode.ParentCollection )
					return this.parentNode.ParentCollection.ColumnSetResolved;

				UltraTree tree = this.Control;

				// Null when no tree is reached, as for the children of a node not in any
				// collection.
				return null != tree ? tree.ColumnSettings.RootColumnSet : null;
			}
		}

		#endregion Public Properties

		#region Internal Properties

		internal UltraTreeNode ParentNode
		{
			get { return this.parentNode; }
		}

		// The nodes in their current order, without sorting first.
		internal ArrayList NodesUnsorted
		{
			get { return this.list; }
		}

		#endregion Internal Properties

		#region Public Methods

		public UltraTreeNode Add( string key, string text )
		{
			UltraTreeNode node = new UltraTreeNode( key );

			// The parent collection is set before the text because the Text setter looks up the
			// text column through it; set the other way round, the text would go to the node's own
			// field instead of the cell.
			node.InitParentCollection( this );
			this.list.Add( node );

			if ( null != text )
				node.Text = text;

			this.sortDirty = true;

			return node;
		}

		public void Remove( UltraTreeNode node )
		{
			if ( node.ParentCollection != this )
				return;

			// Removing keeps the relative order of the remaining nodes, so the sort flag is not
			// set.
			this.list.Remove( node );
			node.InitParentCollection( null );
		}

		public IEnumerator GetEnumerator( )
		{
			this.VerifySort( );
			return this.list.GetEnumerator( );
		}

		#endregion Public Methods

		#region Internal Methods

		internal void Clear( )
		{
			// Each node is detached so its Parent and Control read null afterwards.
			foreach ( UltraTreeNode node in this.list )
				node.InitParentCollection( null );

			this.list.Clear( );
		}

		internal void InitIsBound( bool isBound )
		{
			this.isBound = isBound;
		}

		internal void DirtyColumnSortVersion( )
		{
			this.sortDirty = true;
		}

		#endregion Internal Methods

		#region Sorting

		private void VerifySort( )
		{
			if ( !this.sortDirty )
				return;

			// A collection with no sorted columns or fewer than two nodes is not checked again
			// until something dirties it.
			this.sortDirty = false;

			UltraTreeColumnSet columnSet = this.ColumnSetResolved;

			if ( null == columnSet || !columnSet.HasSortedColumns || this.list.Count < 2 )
				return;

			// Sorting positions with the position as last key keeps equal nodes in their order.
			UltraTreeNode[] nodes = (UltraTreeNode[])this.list.ToArray( typeof( UltraTreeNode ) );
			int[] positions = new int[ nodes.Length ];

			for ( int i = 0; i < positions.Length; i++ )
				positions[ i ] = i;

			// Example: nodes A (3), B (1), C (3) sorted ascending on one column turn positions 0,
			// 1, 2 into 1, 0, 2, giving B, A, C; A stays before C because 0 < 2.
			Array.Sort( positions, new NodePositionComparer( nodes, columnSet.SortedColumns ) );

			// Writing back into the same ArrayList keeps the instance that NodesUnsorted returns.
			for ( int i = 0; i < positions.Length; i++ )
				this.list[ i ] = nodes[ positions[ i ] ];
		}

		/// <summary>
		/// Compares positions into the snapshot array, not the nodes themselves, so positions can
		/// serve as the last key.
		/// </summary>
		private class NodePositionComparer : IComparer
		{
			private UltraTreeNode[] nodes;
			private SortedColumnsCollection sortedColumns;

			internal NodePositionComparer( UltraTreeNode[] nodes, SortedColumnsCollection sortedColumns )
			{
				this.nodes = nodes;
				this.sortedColumns = sortedColumns;
			}

			public int Compare( object x, object y )
			{
				int xPosition = (int)x;
				int yPosition = (int)y;
				UltraTreeNode xNode = this.nodes[ xPosition ];
				UltraTreeNode yNode = this.nodes[ yPosition ];

				for ( int i = 0; i < this.sortedColumns.Count; i++ )
				{
					UltraTreeNodeColumn column = this.sortedColumns[ i ];

					// A column in the collection whose SortType is None has no effect on the
					// order.
					if ( SortType.None == column.SortType )
						continue;

					// GetCellValue maps a cloned column to its original, so the sorted columns'
					// clones find the cells.
					object xValue = xNode.GetCellValue( column );
					object yValue = yNode.GetCellValue( column );

					// Comparer.Default puts null before any value.
					int result = null != column.SortComparer
						? column.SortComparer.Compare( xValue, yValue )
						: Comparer.Default.Compare( xValue, yValue );

					// Negating also flips where nulls go: first when ascending, last when
					// descending.
					if ( SortType.Descending == column.SortType )
						result = -result;

					if ( 0 != result )
						return result;
				}

				return xPosition.CompareTo( yPosition );
			}
		}

		#endregion Sorting
	}

	#endregion TreeNodesCollection
}
