/*
 * Keeps a lazily rebuilt list of one column set's visible columns. The readers never refresh the
 * list themselves, so callers must call VerifyCollection first. Before that first call, Count is 0
 * and First and Last give null. After a build, the list stays as it is until the set's version
 * changes.
 */
using System;
using System.Collections;

namespace Infragistics.Win.UltraWinTree
{
	#region VisibleColumnsCollection

	// The columns of a column set whose VisibleResolved is true, in Columns order. Rebuilt by
	// VerifyCollection when the set's VisibleColumnsVersion has moved since the last build.
	internal class VisibleColumnsCollection
	{
		private UltraTreeColumnSet columnSet;
		private ArrayList list = new ArrayList();
		/// <summary>
		/// Without this flag, a set whose VisibleColumnsVersion is 0 (the starting value of
		/// builtVersion) would skip the first build and leave the list empty.
		/// </summary>
		private bool built;
		private int builtVersion;

		internal VisibleColumnsCollection( UltraTreeColumnSet columnSet )
		{
			this.columnSet = columnSet;
		}

		internal void VerifyCollection()
		{
			if ( this.built && this.builtVersion == this.columnSet.VisibleColumnsVersion )
				return;

			this.list.Clear();

			if ( this.columnSet.HasColumns )
			{
				foreach ( UltraTreeNodeColumn column in this.columnSet.Columns )
				{
					if ( column.VisibleResolved )
						this.list.Add( column );
				}
			}

			this.built = true;
			this.builtVersion = this.columnSet.VisibleColumnsVersion;
		}

		internal int Count
		{
			get { return this.list.Count; }
		}

		internal UltraTreeNodeColumn this[ int index ]
		{
			get { return (UltraTreeNodeColumn)this.list[ index ]; }
		}

		internal UltraTreeNodeColumn First
		{
			get { return this.list.Count > 0 ? this[ 0 ] : null; }
		}

		internal UltraTreeNodeColumn Last
		{
			get { return this.list.Count > 0 ? this[ this.list.Count - 1 ] : null; }
		}
	}

	#endregion VisibleColumnsCollection
}
