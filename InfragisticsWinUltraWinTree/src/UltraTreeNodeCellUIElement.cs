#region Using directives
using System;
#endregion Using directives

namespace Infragistics.Win.UltraWinTree
{
	#region UltraTreeNodeCellUIElement

	// The element a node's cell of a column is drawn in; its context is the column.
	public class UltraTreeNodeCellUIElement : UIElement
	{
		public UltraTreeNodeCellUIElement( UIElement parent, UltraTreeNodeColumn column ) : base( parent )
		{
			this.PrimaryContext = column;
		}
	}

	#endregion UltraTreeNodeCellUIElement
}
