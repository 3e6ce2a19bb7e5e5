/*
 * A tree node holds a key, text, an expanded flag, a child collection created on demand and cell
 * values kept in a hashtable keyed by column. The node reaches its tree, its parent and its text
 * column only through the collection it belongs to, so all three read null while it is detached.
 * Setting a cell marks that collection for sorting again.
 */
#region Using directives
using System;
using System.Collections;
#endregion Using directives

namespace Infragistics.Win.UltraWinTree
{
	#region UltraTreeNode

	public class UltraTreeNode
	{
		#region Member Variables

		private string					key					= null;
		private string					text				= null;
		private bool					expanded			= false;
		private TreeNodesCollection		parentCollection	= null;
		private TreeNodesCollection		nodes				= null;
		private Hashtable				cellValues			= null;

		#endregion Member Variables

		#region Constructor

		internal UltraTreeNode( string key )
		{
			this.key = key;
		}

		#endregion Constructor

		#region Public Properties

		public string Key
		{
			get { return this.key; }
		}

		// The node text is the NodeTextColumn's cell when the node's column set has one.
		public string Text
		{
			get
			{
				UltraTreeNodeColumn textColumn = this.NodeTextColumn;

				// Without a text column the node's own text is used, and null reads as empty.
				if ( null == textColumn )
					return null != this.text ? this.text : string.Empty;

				// Example: if the set's NodeTextColumn holds the number 5 for this node, Text
				// reads "5".
				object value = this.GetCellValue( textColumn );

				return null != value ? value.ToString( ) : string.Empty;
			}
			set
			{
				UltraTreeNodeColumn textColumn = this.NodeTextColumn;

				// Which store is used depends on the column set at the time of the call; text set
				// while detached stays in the field even after the node joins a set that has a
				// text column.
				if ( null == textColumn )
					this.text = value;
				else
					this.SetCellValue( textColumn, value );
			}
		}

		public TreeNodesCollection Nodes
		{
			get
			{
				// Built with no tree; the collection reaches the tree through this node.
				if ( null == this.nodes )
					this.nodes = new TreeNodesCollection( null, this );

				return this.nodes;
			}
		}

		public bool Expanded
		{
			get { return this.expanded; }
			set { this.expanded = value; }
		}

		#endregion Public Properties

		#region Internal Properties

		internal UltraTreeNode Parent
		{
			get { return null != this.parentCollection ? this.parentCollection.ParentNode : null; }
		}

		internal UltraTree Control
		{
			get { return null != this.parentCollection ? this.parentCollection.Control : null; }
		}

		internal TreeNodesCollection ParentCollection
		{
			get { return this.parentCollection; }
		}

		internal bool HasNodes
		{
			// Reads false without creating the child collection.
			get { return null != this.nodes && this.nodes.Count > 0; }
		}

		private UltraTreeNodeColumn NodeTextColumn
		{
			get
			{
				UltraTreeColumnSet columnSet = null != this.parentCollection ? this.parentCollection.ColumnSetResolved : null;

				return null != columnSet ? columnSet.NodeTextColumn : null;
			}
		}

		#endregion Internal Properties

		#region Public Methods

		public object GetCellValue( UltraTreeNodeColumn column )
		{
			if ( null == this.cellValues )
				return null;

			// The Hashtable returns null for a missing key, so a cell that was never set reads
			// like a cell set to null.
			return this.cellValues[ UltraTreeNode.OriginalColumn( column ) ];
		}

		public void SetCellValue( UltraTreeNodeColumn column, object value )
		{
			if ( null == this.cellValues )
				this.cellValues = new Hashtable( );

			// Keyed by the original column, so writing through a clone and reading through the
			// original reach the same entry.
			this.cellValues[ UltraTreeNode.OriginalColumn( column ) ] = value;

			// The next indexed read or enumeration of the owning collection sorts again; a
			// detached node marks nothing.
			if ( null != this.parentCollection )
				this.parentCollection.DirtyColumnSortVersion( );
		}

		#endregion Public Methods

		#region Internal Methods

		internal void InitParentCollection( TreeNodesCollection parentCollection )
		{
			// TreeNodesCollection sets this on Add and clears it on Remove and Clear; it does not
			// touch the collection's list.
			this.parentCollection = parentCollection;
		}

		// The sorted columns are clones of the set's columns; cells are kept by the column itself.
		private static UltraTreeNodeColumn OriginalColumn( UltraTreeNodeColumn column )
		{
			// Follows a chain of clones back to the first column.
			while ( null != column.ClonedFromColumn )
				column = column.ClonedFromColumn;

			return column;
		}

		#endregion Internal Methods
	}

	#endregion UltraTreeNode
}
