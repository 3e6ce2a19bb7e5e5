using System;
using System.Runtime.Serialization;

namespace Infragistics.Win.UltraWinTree
{
	#region ColumnSetsCollection

	/// <summary>
	/// The column sets of an UltraTree's ColumnSettings.
	/// </summary>
	[Serializable]
	public class ColumnSetsCollection : TreeSubObjectsCollectionBase
	{
		private UltraTree control;

		internal ColumnSetsCollection( UltraTree control )
		{
			this.control = control;
		}

		/// <summary>
		/// Constructor used for deserialization.
		/// </summary>
		protected ColumnSetsCollection( SerializationInfo info, StreamingContext context )
			: base( info, context )
		{
		}

		internal override PropertyIds CollectionPropId
		{
			get { return PropertyIds.ColumnSets; }
		}

		public UltraTreeColumnSet this[ int index ]
		{
			get { return (UltraTreeColumnSet)this.GetItem( index ); }
		}

		public bool Contains( UltraTreeColumnSet columnSet )
		{
			return this.IndexOf( columnSet ) >= 0;
		}

		public int IndexOf( UltraTreeColumnSet columnSet )
		{
			return this.IndexOfItem( columnSet );
		}

		// Creates a column set with the key, adds it at the end and returns it.
		public UltraTreeColumnSet Add( string key )
		{
			UltraTreeColumnSet columnSet = new UltraTreeColumnSet( this.control, key );
			this.InsertItem( this.Count, columnSet, true );
			return columnSet;
		}

		internal override void InitItem( object item )
		{
			( (UltraTreeColumnSet)item ).InitControl( this.control );
		}

		// Passes the control to the collection and every set in it.
		internal void InitControl( UltraTree control )
		{
			this.control = control;

			foreach ( UltraTreeColumnSet columnSet in this )
				columnSet.InitControl( control );
		}
	}

	#endregion ColumnSetsCollection
}
