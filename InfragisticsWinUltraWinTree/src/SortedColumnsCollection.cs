using System;
using System.Runtime.Serialization;

namespace Infragistics.Win.UltraWinTree
{
	#region SortedColumnsCollection

	/// <summary>
	/// The columns an UltraTreeColumnSet sorts by, in sort order.
	/// </summary>
	// The items are clones of the set's columns (see UltraTreeColumnSet.Sort), each carrying its
	// SortType; ClonedFromColumn leads back to the column itself.
	[Serializable]
	public class SortedColumnsCollection : TreeSubObjectsCollectionBase
	{
		private UltraTreeColumnSet columnSet;

		internal SortedColumnsCollection( UltraTreeColumnSet columnSet )
		{
			this.columnSet = columnSet;
		}

		/// <summary>
		/// Constructor used for deserialization.
		/// </summary>
		protected SortedColumnsCollection( SerializationInfo info, StreamingContext context )
			: base( info, context )
		{
		}

		internal override PropertyIds CollectionPropId
		{
			get { return PropertyIds.SortedColumns; }
		}

		public UltraTreeNodeColumn this[ int index ]
		{
			get { return (UltraTreeNodeColumn)this.GetItem( index ); }
		}

		internal override void InitItem( object item )
		{
			( (UltraTreeNodeColumn)item ).InitColumnSet( this.columnSet );
		}

		// A new collection holding the same column objects.
		internal SortedColumnsCollection Clone()
		{
			SortedColumnsCollection clone = new SortedColumnsCollection( this.columnSet );

			foreach ( UltraTreeNodeColumn column in this )
				clone.InsertItem( clone.Count, column, false );

			return clone;
		}

		internal void Remove( UltraTreeNodeColumn column )
		{
			this.RemoveItem( column );
		}

		internal void InsertHelper( int index, UltraTreeNodeColumn column, bool notify )
		{
			this.InsertItem( index, column, notify );
		}

		// Replaces the contents with those of the source and gives each column of the set the
		// sort type it now has (None when it is no longer sorted).
		internal void InitializeFrom( SortedColumnsCollection source )
		{
			UltraTreeNodeColumn[] oldColumns = new UltraTreeNodeColumn[ this.Count ];
			for ( int i = 0; i < oldColumns.Length; i++ )
				oldColumns[ i ] = this[ i ];

			this.ClearItems();

			foreach ( UltraTreeNodeColumn column in source )
				this.InsertItem( this.Count, column, false );

			foreach ( UltraTreeNodeColumn column in this )
				SortedColumnsCollection.SyncSortType( column.ClonedFromColumn, column.SortType );

			foreach ( UltraTreeNodeColumn column in oldColumns )
			{
				if ( !this.HasCloneOf( column.ClonedFromColumn ) )
					SortedColumnsCollection.SyncSortType( column.ClonedFromColumn, SortType.None );
			}

			this.NotifyPropChange( PropertyIds.SortedColumns );
		}

		private bool HasCloneOf( UltraTreeNodeColumn column )
		{
			foreach ( UltraTreeNodeColumn clone in this )
			{
				if ( clone.ClonedFromColumn == column )
					return true;
			}

			return false;
		}

		private static void SyncSortType( UltraTreeNodeColumn column, SortType sortType )
		{
			if ( null != column && column.SortType != sortType )
				column.SetSortType( sortType, true );
		}

		// Re-binds the collection and its columns to the set (after deserialization). A restored
		// clone no longer knows the column it was cloned from: that is the set's column with its key.
		internal void InitColumnSet( UltraTreeColumnSet columnSet )
		{
			this.columnSet = columnSet;

			foreach ( UltraTreeNodeColumn column in this )
			{
				column.InitColumnSet( columnSet );

				if ( null == column.ClonedFromColumn && columnSet.HasColumns )
				{
					foreach ( UltraTreeNodeColumn setColumn in columnSet.Columns )
					{
						if ( setColumn.Key == column.Key )
						{
							column.SetClonedFromColumn( setColumn );
							break;
						}
					}
				}
			}
		}
	}

	#endregion SortedColumnsCollection
}
