using System;
using System.ComponentModel;

namespace Infragistics.Win.UltraWinTree
{
	#region TreeUtils

	internal static class TreeUtils
	{
		// A new column set with one column per property: Key = the property's name, DataType =
		// its type.
		internal static UltraTreeColumnSet GenerateColumnSet( PropertyDescriptorCollection props )
		{
			UltraTreeColumnSet columnSet = new UltraTreeColumnSet();

			foreach ( PropertyDescriptor prop in props )
				columnSet.Columns.Add( prop.Name ).DataType = prop.PropertyType;

			return columnSet;
		}
	}

	#endregion TreeUtils
}
