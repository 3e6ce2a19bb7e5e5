// Stand-in for outside code: small types of the base library (*.Win) named by the tree's
// column classes, written from their callers.
using System;
using System.Windows.Forms;

namespace Infragistics.Win
{
	public enum DefaultableBoolean
	{
		Default,
		True,
		False
	}

	public interface IValueList
	{
	}

	public class ValueListsCollection
	{
	}

	public interface IValueListsCollectionProvider
	{
		Control Control { get; }

		ValueListsCollection ValueLists { get; }
	}

	public interface ISelectableItem
	{
		bool IsSelected { get; }

		bool IsSelectable { get; }

		bool IsDraggable { get; }

		bool IsTabStop { get; }
	}

	public static class Utilities
	{
		// Depth-first search of the container's controls (not the container itself) by Name.
		public static Control FindContainedControlByName( Control container, string name )
		{
			foreach ( Control control in container.Controls )
			{
				if ( control.Name == name )
					return control;

				Control found = FindContainedControlByName( control, name );

				if ( null != found )
					return found;
			}

			return null;
		}
	}
}
