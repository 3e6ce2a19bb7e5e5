using System;
using System.Collections;
using System.Runtime.Serialization;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinTree
{
	#region TreeSubObjectsCollectionBase

	/// <summary>
	/// Base of the tree's collections of sub objects (columns, column sets, sorted columns).
	/// </summary>
	// Each item's change is passed on with the item's own PropId as id and the item's change as
	// trigger; adding, removing and clearing raise CollectionPropId. Items are serialized one by
	// one (no generic type reaches the formatter, so SOAP can write it too).
	[Serializable]
	public abstract class TreeSubObjectsCollectionBase : SubObjectBase, IList, ISerializable, IDeserializationCallback
	{
		private ArrayList list = new ArrayList();

		internal TreeSubObjectsCollectionBase()
		{
		}

		internal TreeSubObjectsCollectionBase( SerializationInfo info, StreamingContext context )
		{
			int count = info.GetInt32( "Count" );

			for ( int i = 0; i < count; i++ )
				this.list.Add( info.GetValue( "Item" + i, typeof( object ) ) );
		}

		// The id raised when items are added, removed or cleared.
		internal abstract PropertyIds CollectionPropId { get; }

		// Binds an item added through IList (e.g. by a collection editor) to the owner.
		internal abstract void InitItem( object item );

		public int Count
		{
			get { return this.list.Count; }
		}

		public bool ShouldSerialize()
		{
			return this.list.Count > 0;
		}

		public void Clear()
		{
			if ( 0 == this.list.Count )
				return;

			this.ClearItems();
			this.NotifyPropChange( this.CollectionPropId );
		}

		public IEnumerator GetEnumerator()
		{
			return this.list.GetEnumerator();
		}

		internal object GetItem( int index )
		{
			return this.list[ index ];
		}

		internal int IndexOfItem( object item )
		{
			return this.list.IndexOf( item );
		}

		internal void InsertItem( int index, SubObjectBase item, bool notify )
		{
			this.list.Insert( index, item );
			item.SubObjectPropChanged += this.SubObjectPropChangeHandler;

			if ( notify )
				this.NotifyPropChange( this.CollectionPropId );
		}

		internal void RemoveItem( object item )
		{
			int index = this.list.IndexOf( item );

			if ( index < 0 )
				return;

			( (SubObjectBase)item ).SubObjectPropChanged -= this.SubObjectPropChangeHandler;
			this.list.RemoveAt( index );
			this.NotifyPropChange( this.CollectionPropId );
		}

		// Empties the list without raising a change.
		internal void ClearItems()
		{
			foreach ( SubObjectBase item in this.list )
				item.SubObjectPropChanged -= this.SubObjectPropChangeHandler;

			this.list.Clear();
		}

		protected override void OnSubObjectPropChanged( PropChangeInfo propChange )
		{
			if ( propChange.PropId is Enum )
				this.NotifyPropChange( (Enum)propChange.PropId, propChange );
		}

		#region ISerializable, IDeserializationCallback

		void ISerializable.GetObjectData( SerializationInfo info, StreamingContext context )
		{
			info.AddValue( "Count", this.list.Count );

			for ( int i = 0; i < this.list.Count; i++ )
				info.AddValue( "Item" + i, this.list[ i ] );
		}

		void IDeserializationCallback.OnDeserialization( object sender )
		{
			foreach ( SubObjectBase item in this.list )
				item.SubObjectPropChanged += this.SubObjectPropChangeHandler;
		}

		#endregion ISerializable, IDeserializationCallback

		#region IList

		int IList.Add( object value )
		{
			( (IList)this ).Insert( this.list.Count, value );
			return this.list.Count - 1;
		}

		void IList.Insert( int index, object value )
		{
			this.InitItem( value );
			this.InsertItem( index, (SubObjectBase)value, true );
		}

		void IList.Remove( object value )
		{
			this.RemoveItem( value );
		}

		void IList.RemoveAt( int index )
		{
			this.RemoveItem( this.list[ index ] );
		}

		bool IList.Contains( object value )
		{
			return this.list.Contains( value );
		}

		int IList.IndexOf( object value )
		{
			return this.list.IndexOf( value );
		}

		object IList.this[ int index ]
		{
			get { return this.list[ index ]; }
			set
			{
				( (IList)this ).RemoveAt( index );
				( (IList)this ).Insert( index, value );
			}
		}

		bool IList.IsReadOnly
		{
			get { return false; }
		}

		bool IList.IsFixedSize
		{
			get { return false; }
		}

		void ICollection.CopyTo( Array array, int index )
		{
			this.list.CopyTo( array, index );
		}

		bool ICollection.IsSynchronized
		{
			get { return false; }
		}

		object ICollection.SyncRoot
		{
			get { return this; }
		}

		#endregion IList
	}

	#endregion TreeSubObjectsCollectionBase
}
