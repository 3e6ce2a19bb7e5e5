/*
 * Holds one column's layout values with their defaults: origins -1, spans 1 and sizes empty. Each
 * setter raises its PropertyIds change only when the value differs. GetObjectData writes only
 * values that differ from the defaults, and ShouldSerialize tests the same conditions. The
 * deserializing constructor reads whichever entries are present and leaves the defaults for the
 * rest. The link to the column is not serialized, so after deserialization it stays null until
 * InitColumn sets it; GetAdjustmentRange needs that link to find the layout item.
 */
#region Using directives
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.Serialization;
using Infragistics.Shared;
using Infragistics.Shared.Serialization;
using Infragistics.Win.Layout;
#endregion Using directives

namespace Infragistics.Win.UltraWinTree
{
	#region UltraTreeNodeLayoutInfo

	// The layout settings of one column: its place and span in the column set's layout and its
	// cell and label sizes.
	[Serializable]
	[TypeConverter( typeof( ExpandableObjectConverter ) )]
	public class UltraTreeNodeLayoutInfo : SubObjectBase, ISerializable
	{
		#region Member Variables

		// An origin of -1 places the column relative to the one before it.
		private const int defaultOrigin = -1;
		private const int defaultSpan = 1;

		// The width of the adjustment bar along an element's right or bottom edge.
		private const int adjustmentBarSize = 4;

		/// <summary>
		/// A deserialized instance has no column until InitColumn is called.
		/// </summary>
		[NonSerialized]
		private UltraTreeNodeColumn column = null;
		private int originX = defaultOrigin;
		private int originY = defaultOrigin;
		private int spanX = defaultSpan;
		private int spanY = defaultSpan;
		private Size preferredCellSize = Size.Empty;
		private Size preferredLabelSize = Size.Empty;
		private Size minimumCellSize = Size.Empty;

		#endregion Member Variables

		#region Constructors

		internal UltraTreeNodeLayoutInfo( UltraTreeNodeColumn column )
		{
			this.column = column;
		}

		/// <summary>
		/// Field initializers run first, so a missing entry keeps its default and an unknown name
		/// is ignored.
		/// </summary>
		protected UltraTreeNodeLayoutInfo( SerializationInfo info, StreamingContext context )
		{
			foreach ( SerializationEntry entry in info )
			{
				switch ( entry.Name )
				{
					case "OriginX":
						this.originX = (int)Utils.DeserializeProperty( entry, typeof( int ), this.originX );
						break;
					case "OriginY":
						this.originY = (int)Utils.DeserializeProperty( entry, typeof( int ), this.originY );
						break;
					case "SpanX":
						this.spanX = (int)Utils.DeserializeProperty( entry, typeof( int ), this.spanX );
						break;
					case "SpanY":
						this.spanY = (int)Utils.DeserializeProperty( entry, typeof( int ), this.spanY );
						break;
					case "PreferredCellSize":
						this.preferredCellSize = (Size)Utils.DeserializeProperty( entry, typeof( Size ), this.preferredCellSize );
						break;
					case "PreferredLabelSize":
						this.preferredLabelSize = (Size)Utils.DeserializeProperty( entry, typeof( Size ), this.preferredLabelSize );
						break;
					case "MinimumCellSize":
						this.minimumCellSize = (Size)Utils.DeserializeProperty( entry, typeof( Size ), this.minimumCellSize );
						break;
					case "Tag":
						// The tag is handled by the base class, reading from info by name.
						this.DeserializeTag( info, "Tag" );
						break;
				}
			}
		}

		#endregion Constructors

		#region Public Properties

		public int OriginX
		{
			get { return this.originX; }
			set
			{
				if ( value != this.originX )
				{
					this.originX = value;
					this.NotifyPropChange( PropertyIds.OriginX );
				}
			}
		}

		public int OriginY
		{
			get { return this.originY; }
			set
			{
				if ( value != this.originY )
				{
					this.originY = value;
					this.NotifyPropChange( PropertyIds.OriginY );
				}
			}
		}

		public int SpanX
		{
			get { return this.spanX; }
			set
			{
				// ColumnSpanResizeDragEnd writes the span reached by a drag here, which is always
				// at least 1; writing the same value raises no change.
				if ( value != this.spanX )
				{
					this.spanX = value;
					this.NotifyPropChange( PropertyIds.SpanX );
				}
			}
		}

		public int SpanY
		{
			get { return this.spanY; }
			set
			{
				if ( value != this.spanY )
				{
					this.spanY = value;
					this.NotifyPropChange( PropertyIds.SpanY );
				}
			}
		}

		// A dimension of 0 is not set: the layout's default applies.
		public Size PreferredCellSize
		{
			get { return this.preferredCellSize; }
			set
			{
				if ( value != this.preferredCellSize )
				{
					this.preferredCellSize = value;
					this.NotifyPropChange( PropertyIds.PreferredCellSize );
				}
			}
		}

		public Size PreferredLabelSize
		{
			get { return this.preferredLabelSize; }
			set
			{
				if ( value != this.preferredLabelSize )
				{
					this.preferredLabelSize = value;
					this.NotifyPropChange( PropertyIds.PreferredLabelSize );
				}
			}
		}

		public Size MinimumCellSize
		{
			get { return this.minimumCellSize; }
			set
			{
				if ( value != this.minimumCellSize )
				{
					this.minimumCellSize = value;
					this.NotifyPropChange( PropertyIds.MinimumCellSize );
				}
			}
		}

		#endregion Public Properties

		#region Internal Methods

		internal bool ShouldSerialize( )
		{
			// Size.IsEmpty is true only when both dimensions are 0, so a size of (0, 20) counts as
			// set and gets persisted.
			return defaultOrigin != this.originX
				|| defaultOrigin != this.originY
				|| defaultSpan != this.spanX
				|| defaultSpan != this.spanY
				|| !this.preferredCellSize.IsEmpty
				|| !this.preferredLabelSize.IsEmpty
				|| !this.minimumCellSize.IsEmpty
				|| this.ShouldSerializeTag( );
		}

		internal void Reset( )
		{
			// Going through the properties raises one change for each value that was not already
			// at its default.
			this.OriginX = defaultOrigin;
			this.OriginY = defaultOrigin;
			this.SpanX = defaultSpan;
			this.SpanY = defaultSpan;
			this.PreferredCellSize = Size.Empty;
			this.PreferredLabelSize = Size.Empty;
			this.MinimumCellSize = Size.Empty;
			this.ResetTag( );
		}

		/// <summary>
		/// Restores the column link, which deserialization leaves null.
		/// </summary>
		internal void InitColumn( UltraTreeNodeColumn column )
		{
			this.column = column;
		}

		// The adjustment bars along the element's right edge (LeftRight) and bottom edge
		// (UpDown), both for Diagnonal; maxDeltaUp is how far the bottom edge may move up
		// before the element gets lower than its minimum height.
		internal void GetAdjustmentRange( UIElement element, Point point, LayoutItemResizeDirection resizeDirection,
			out UIElementAdjustmentRangeParams range )
		{
			range = new UIElementAdjustmentRangeParams( );

			Rectangle rect = element.Rect;

			if ( LayoutItemResizeDirection.UpDown != resizeDirection )
				range.leftRightAdjustmentBar = new Rectangle( rect.Right - adjustmentBarSize, rect.Top, adjustmentBarSize, rect.Height );

			if ( LayoutItemResizeDirection.LeftRight != resizeDirection )
			{
				// For the same rect, the up-down bar is (10, 46, 100, 4).
				range.upDownAdjustmentBar = new Rectangle( rect.Left, rect.Bottom - adjustmentBarSize, rect.Width, adjustmentBarSize );

				ILayoutItem layoutItem = ColumnSetLayoutManager.GetLayoutItem( this.column, element );
				// Example: with a minimum height of 18 and a rect height of 30, this gives 18 - 30
				// = -12; with a minimum of 40 it gives 10, which is clamped to 0, so the edge
				// cannot move up at all.
				range.maxDeltaUp = Math.Min( 0, layoutItem.MinimumSize.Height - rect.Height );
			}
		}

		#endregion Internal Methods

		#region ISerializable

		void ISerializable.GetObjectData( SerializationInfo info, StreamingContext context )
		{
			// Any entry left out here is restored to its default by the deserializing constructor.
			if ( defaultOrigin != this.originX )
				Utils.SerializeProperty( info, "OriginX", this.originX );

			if ( defaultOrigin != this.originY )
				Utils.SerializeProperty( info, "OriginY", this.originY );

			if ( defaultSpan != this.spanX )
				Utils.SerializeProperty( info, "SpanX", this.spanX );

			if ( defaultSpan != this.spanY )
				Utils.SerializeProperty( info, "SpanY", this.spanY );

			if ( !this.preferredCellSize.IsEmpty )
				Utils.SerializeProperty( info, "PreferredCellSize", this.preferredCellSize );

			if ( !this.preferredLabelSize.IsEmpty )
				Utils.SerializeProperty( info, "PreferredLabelSize", this.preferredLabelSize );

			if ( !this.minimumCellSize.IsEmpty )
				Utils.SerializeProperty( info, "MinimumCellSize", this.minimumCellSize );

			if ( this.ShouldSerializeTag( ) )
				this.SerializeTag( info, "Tag" );
		}

		#endregion ISerializable
	}

	#endregion UltraTreeNodeLayoutInfo
}
