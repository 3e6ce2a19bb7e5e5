using System;
using System.Runtime.Serialization;

namespace Infragistics.Win.UltraWinTree
{
	#region TreeColumnsCollection

	/// <summary>
	/// The columns of an UltraTreeColumnSet.
	/// </summary>
	[Serializable]
	public class TreeColumnsCollection : TreeSubObjectsCollectionBase
	{
		private UltraTreeColumnSet columnSet;

		internal TreeColumnsCollection( UltraTreeColumnSet columnSet )
		{
			this.columnSet = columnSet;
		}

		/// <summary>
		/// Constructor used for deserialization.
		/// </summary>
		protected TreeColumnsCollection( SerializationInfo info, StreamingContext context )
			: base( info, context )
		{
		}

		internal override PropertyIds CollectionPropId
		{
			get { return PropertyIds.Columns; }
		}

		public UltraTreeNodeColumn this[ int index ]
		{
			get { return (UltraTreeNodeColumn)this.GetItem( index ); }
		}

		public bool Contains( UltraTreeNodeColumn column )
		{
			return this.IndexOf( column ) >= 0;
		}

		public int IndexOf( UltraTreeNodeColumn column )
		{
			return this.IndexOfItem( column );
		}

		// Creates a column with the key, adds it at the end and returns it.
		public UltraTreeNodeColumn Add( string key )
		{
			UltraTreeNodeColumn column = new UltraTreeNodeColumn( this.columnSet, key );
			this.InsertItem( this.Count, column, true );
			return column;
		}

		public void Remove( UltraTreeNodeColumn column )
		{
			this.RemoveItem( column );
		}

		internal override void InitItem( object item )
		{
			( (UltraTreeNodeColumn)item ).InitColumnSet( this.columnSet );
		}

		// Re-binds the collection and its columns to the set (after deserialization).
		internal void InitColumnSet( UltraTreeColumnSet columnSet )
		{
			this.columnSet = columnSet;

			foreach ( UltraTreeNodeColumn column in this )
				column.InitColumnSet( columnSet );
		}
	}

	#endregion TreeColumnsCollection
}
