// Stand-in for outside code: the layout types of the base library (*.Win.Layout) named by the
// tree's column classes, written from their callers.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.Layout
{
	public enum GridBagLayoutAllowMoving
	{
		Default,
		None,
		AllowAll
	}

	public enum GridBagLayoutAllowSpanSizing
	{
		Default,
		None,
		AllowAll
	}

	public enum LayoutSizing
	{
		Default,
		None,
		Horizontal,
		Vertical,
		Both
	}

	public enum LayoutItemResizeDirection
	{
		LeftRight,
		UpDown,
		Diagnonal
	}

	public interface ILayoutItem
	{
		Size MinimumSize { get; }
	}

	public struct UIElementAdjustmentRangeParams
	{
		public Rectangle leftRightAdjustmentBar;
		public Rectangle upDownAdjustmentBar;
		public int maxDeltaUp;
	}

	public interface IAdjustableLayoutItem
	{
		bool SupportsLeftRightAdjustmentsFromPoint( Point point, bool header );

		bool SupportsUpDownAdjustmentsFromPoint( Point point, bool header );

		void ApplyAdjustment( Point delta, UIElement dragElement );

		void GetAdjustmentRange( Point point, out UIElementAdjustmentRangeParams range, UIElement element, LayoutItemResizeDirection resizeDirection );

		bool CanStartAdjustment( MouseEventArgs e, bool allowSpanResize, Orientation resizeDirection, UIElement element );

		void OnNewDeltaX( int newDeltaX, UIElement element );

		void OnNewDeltaY( int newDeltaY, UIElement element );

		Cursor GetAdjustableCursor( Point point, bool allowSpanResize, LayoutItemResizeDirection resizeDirection );

		void OnElementAdjustmentAborted();
	}
}
