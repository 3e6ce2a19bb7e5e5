using System.ComponentModel;

namespace Infragistics.Win.UltraWinTree
{
	public partial class UltraTreeNodeColumn
	{
		#region IsChaptered

		// IsChaptered is persisted when true (false is its default).
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		protected bool ShouldSerializeIsChaptered()
		{
			return this.isChaptered;
		}

		#endregion IsChaptered
	}
}
