// Stand-in for outside code: the design-time editors and converters of the base library
// (*.Win.Design) that the tree's column classes name in their attributes.
using System;
using System.ComponentModel;
using System.Drawing.Design;

namespace Infragistics.Win.Design
{
	public class DataTypeUITypeEditor : UITypeEditor
	{
	}

	public class FormatProviderEditor : UITypeEditor
	{
	}

	public class ValueListEditor : UITypeEditor
	{
	}

	public class FormatProviderTypeConverter : TypeConverter
	{
	}

	public class IValueListTypeConverter : TypeConverter
	{
	}
}
