// Stand-in for outside code: the element framework of the base library (*.Win), written from
// its callers (the grid's MergedCellUIElement and elements, the tree's column classes).
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Infragistics.Win
{
	#region Enums

	public enum UIElementBorderStyle
	{
		Default, None, Solid, Inset, Raised, InsetSoft, RaisedSoft, Dotted, Dashed
	}

	public enum UIElementInputType
	{
		MouseDown, MouseUp, MouseMove, MouseEnter, MouseLeave
	}

	// 64 bits wide: callers cast 34-bit masks to it. Only the bits drawing reads are named.
	[Flags]
	public enum AppearancePropFlags : long
	{
		/// <summary>
		/// Only three bits are named in this stub; the library's enum has a bit for each appearance
		/// property it resolves, such as fonts, images and alignment.
		/// </summary>
		BackColor = 1L << 0,
		ForeColor = 1L << 1,
		BorderColor = 1L << 2,
	}

	#endregion Enums

	#region AppearanceData

	public struct AppearanceData
	{
		private Color backColor;
		private Color foreColor;
		private Color borderColor;

		public Color BackColor
		{
			get { return this.backColor; }
			set { this.backColor = value; }
		}

		public Color ForeColor
		{
			get { return this.foreColor; }
			set { this.foreColor = value; }
		}

		public Color BorderColor
		{
			get { return this.borderColor; }
			set { this.borderColor = value; }
		}

		// Copies each requested color that source has and target lacks, and takes its flag out
		// of flags.
		public static void Merge( ref AppearanceData target, AppearanceData source, ref AppearancePropFlags flags )
		{
			MergeColor( ref target.backColor, source.backColor, AppearancePropFlags.BackColor, ref flags );
			MergeColor( ref target.foreColor, source.foreColor, AppearancePropFlags.ForeColor, ref flags );
			MergeColor( ref target.borderColor, source.borderColor, AppearancePropFlags.BorderColor, ref flags );
		}

		private static void MergeColor( ref Color target, Color source, AppearancePropFlags flag, ref AppearancePropFlags flags )
		{
			if ( ( flags & flag ) == 0 || source.IsEmpty || !target.IsEmpty )
				return;

			target = source;
			flags &= ~flag;
		}
	}

	#endregion AppearanceData

	#region UIElementDrawParams

	public struct UIElementDrawParams
	{
		private Graphics graphics;
		private AppearanceData appearanceData;

		internal UIElementDrawParams( Graphics graphics, AppearanceData appearanceData )
		{
			this.graphics = graphics;
			this.appearanceData = appearanceData;
		}

		public Graphics Graphics { get { return this.graphics; } }

		public AppearanceData AppearanceData
		{
			get { return this.appearanceData; }
			set { this.appearanceData = value; }
		}

		public void DrawFocusRectangle( Rectangle rect )
		{
			using ( Pen pen = new Pen( Color.Black ) )
			{
				pen.DashStyle = DashStyle.Dot;
				this.graphics.DrawRectangle( pen, rect.X, rect.Y, rect.Width - 1, rect.Height - 1 );
			}
		}
	}

	#endregion UIElementDrawParams

	#region UIElementsCollection

	public class UIElementsCollection : IEnumerable
	{
		private ArrayList list = new ArrayList();

		public int Count { get { return this.list.Count; } }

		public UIElement this[int index] { get { return (UIElement)this.list[index]; } }

		public int IndexOf( UIElement element )
		{
			return this.list.IndexOf( element );
		}

		public void Add( UIElement element )
		{
			this.list.Add( element );
		}

		// Removes the elements without disposing them, so a caller may add one back.
		public void Clear()
		{
			this.list.Clear();
		}

		internal void Remove( UIElement element )
		{
			this.list.Remove( element );
		}

		internal UIElement[] ToArray()
		{
			return (UIElement[])this.list.ToArray( typeof( UIElement ) );
		}

		public IEnumerator GetEnumerator()
		{
			return this.list.GetEnumerator();
		}
	}

	#endregion UIElementsCollection

	#region UIElement

	public class UIElement
	{
		private UIElement parent;
		private Rectangle rect;
		private object primaryContext;
		private bool disposed;

		protected UIElementsCollection childElementsCollection = new UIElementsCollection();
		protected bool childElementsCollectionDirty = true;

		public UIElement( UIElement parent )
		{
			this.parent = parent;
		}

		#region Properties

		public UIElement Parent { get { return this.parent; } }

		public UIElementsCollection ChildElements { get { return this.childElementsCollection; } }

		// Setting a new rect marks the children for positioning.
		public Rectangle Rect
		{
			get { return this.rect; }
			set
			{
				if ( this.rect == value )
					return;

				this.rect = value;
				this.childElementsCollectionDirty = true;
			}
		}

		// The rect clipped by the ancestors' rects.
		public Rectangle ClipRect
		{
			get { return null != this.parent ? Rectangle.Intersect( this.rect, this.parent.ClipRect ) : this.rect; }
		}

		// The rect less one pixel on each side that has a border.
		public Rectangle RectInsideBorders
		{
			get
			{
				Rectangle r = this.rect;
				if ( UIElementBorderStyle.None == this.BorderStyle )
					return r;

				Border3DSide sides = this.BorderSides;
				if ( ( sides & Border3DSide.Left ) != 0 ) { r.X++; r.Width--; }
				if ( ( sides & Border3DSide.Right ) != 0 ) r.Width--;
				if ( ( sides & Border3DSide.Top ) != 0 ) { r.Y++; r.Height--; }
				if ( ( sides & Border3DSide.Bottom ) != 0 ) r.Height--;
				return r;
			}
		}

		public object PrimaryContext
		{
			get { return this.primaryContext; }
			protected set { this.primaryContext = value; }
		}

		public bool Disposed { get { return this.disposed; } }

		public virtual UIElementBorderStyle BorderStyle { get { return UIElementBorderStyle.None; } }

		public virtual Border3DSide BorderSides { get { return Border3DSide.All; } }

		// Nothing means the element is clipped to its rect only.
		public virtual Region Region { get { return null; } }

		public virtual Region ThemedElementRegion { get { return null; } }

		protected virtual bool ClipSelf { get { return false; } }

		protected virtual bool DrawsFocusRect { get { return false; } }

		#endregion Properties

		#region Contexts and look-up

		public virtual object GetContext( Type type, bool checkParentElementContexts )
		{
			if ( null != this.primaryContext && type.IsInstanceOfType( this.primaryContext ) )
				return this.primaryContext;

			return checkParentElementContexts && null != this.parent ? this.parent.GetContext( type, true ) : null;
		}

		// True when the element is of the given element type.
		protected static bool IsContextOfType( UIElement element, Type type )
		{
			return null != element && type.IsInstanceOfType( element );
		}

		public UIElement GetDescendant( Type type, object context = null )
		{
			return this.GetDescendant( type, null == context ? null : new object[] { context } );
		}

		// Depth-first: this element when it is of the type and has every context (itself or
		// through its parents), else the first match among the children.
		public virtual UIElement GetDescendant( Type type, object[] contexts )
		{
			if ( IsContextOfType( this, type ) && this.HasContexts( contexts ) )
				return this;

			foreach ( UIElement child in this.childElementsCollection.ToArray() )
			{
				UIElement found = child.GetDescendant( type, contexts );
				if ( null != found )
					return found;
			}

			return null;
		}

		private bool HasContexts( object[] contexts )
		{
			if ( null == contexts )
				return true;

			foreach ( object context in contexts )
			{
				if ( null == context || !context.Equals( this.GetContext( context.GetType(), true ) ) )
					return false;
			}

			return true;
		}

		public UIElement GetAncestor( Type type )
		{
			for ( UIElement e = this.parent; null != e; e = e.parent )
			{
				if ( type.IsInstanceOfType( e ) )
					return e;
			}

			return null;
		}

		public virtual bool Contains( Point point, bool ignoreClipping )
		{
			return ( ignoreClipping ? this.rect : this.ClipRect ).Contains( point );
		}

		protected virtual Rectangle IntersectInvalidRect( Rectangle invalidRect )
		{
			return Rectangle.Intersect( invalidRect, this.ClipRect );
		}

		#endregion Contexts and look-up

		#region Layout

		protected virtual void VerifyChildElements( ControlUIElementBase controlElement, bool recursive )
		{
			if ( this.childElementsCollectionDirty )
			{
				this.PositionChildElements();
				this.childElementsCollectionDirty = false;
			}

			if ( !recursive )
				return;

			// A child may dispose itself while it is verified, so a copy is walked.
			foreach ( UIElement child in this.childElementsCollection.ToArray() )
			{
				if ( !child.disposed )
					child.VerifyChildElements( controlElement, true );
			}
		}

		protected virtual void PositionChildElements()
		{
		}

		public virtual void Offset( int deltaX, int deltaY, bool recursive )
		{
			this.rect.Offset( deltaX, deltaY );

			if ( !recursive )
				return;

			foreach ( UIElement child in this.childElementsCollection )
				child.Offset( deltaX, deltaY, true );
		}

		public void Dispose()
		{
			if ( this.disposed )
				return;

			this.disposed = true;
			foreach ( UIElement child in this.childElementsCollection.ToArray() )
				child.Dispose();

			if ( null != this.parent )
				this.parent.childElementsCollection.Remove( this );
		}

		#endregion Layout

		#region Drawing

		internal void Draw( Graphics graphics )
		{
			if ( this.disposed || this.rect.IsEmpty )
				return;

			GraphicsState state = graphics.Save();
			try
			{
				graphics.IntersectClip( this.rect );
				if ( this.ClipSelf )
				{
					using ( Region region = this.Region )
					{
						if ( null != region )
							graphics.IntersectClip( region );
					}
				}

				AppearanceData appData = new AppearanceData();
				AppearancePropFlags props = AppearancePropFlags.BackColor | AppearancePropFlags.ForeColor | AppearancePropFlags.BorderColor;
				this.InitAppearance( ref appData, ref props );

				UIElementDrawParams drawParams = new UIElementDrawParams( graphics, appData );
				this.DrawBackColor( ref drawParams );
				this.DrawImageBackground( ref drawParams );
				this.DrawBorders( ref drawParams );
				this.DrawForeground( ref drawParams );
				this.DrawChildElements( ref drawParams );
				if ( this.DrawsFocusRect )
					this.DrawFocus( ref drawParams );
			}
			finally
			{
				graphics.Restore( state );
			}
		}

		protected virtual void InitAppearance( ref AppearanceData appData, ref AppearancePropFlags requestedProps )
		{
		}

		protected virtual void DrawBackColor( ref UIElementDrawParams drawParams )
		{
			Color color = drawParams.AppearanceData.BackColor;
			if ( color.IsEmpty )
				return;

			using ( SolidBrush brush = new SolidBrush( color ) )
				drawParams.Graphics.FillRectangle( brush, this.rect );
		}

		/// <summary>
		/// Empty in this stub, so this step draws nothing; in the library it draws the appearance's
		/// background image.
		/// </summary>
		protected virtual void DrawImageBackground( ref UIElementDrawParams drawParams )
		{
		}

		// Every style other than None is drawn as a one-pixel line; Dotted and Dashed keep
		// their pattern.
		protected virtual void DrawBorders( ref UIElementDrawParams drawParams )
		{
			// In the library, Inset, Raised and their Soft forms are drawn as 3D edges rather than
			// a single line.
			UIElementBorderStyle style = this.BorderStyle;
			if ( UIElementBorderStyle.None == style || this.rect.Width <= 0 || this.rect.Height <= 0 )
				return;

			Color color = drawParams.AppearanceData.BorderColor;
			using ( Pen pen = new Pen( color.IsEmpty ? SystemColors.ControlDark : color ) )
			{
				if ( UIElementBorderStyle.Dotted == style )
					pen.DashStyle = DashStyle.Dot;
				else if ( UIElementBorderStyle.Dashed == style )
					pen.DashStyle = DashStyle.Dash;

				Graphics g = drawParams.Graphics;
				Rectangle r = this.rect;
				Border3DSide sides = this.BorderSides;
				if ( ( sides & Border3DSide.Left ) != 0 ) g.DrawLine( pen, r.X, r.Y, r.X, r.Bottom - 1 );
				if ( ( sides & Border3DSide.Right ) != 0 ) g.DrawLine( pen, r.Right - 1, r.Y, r.Right - 1, r.Bottom - 1 );
				if ( ( sides & Border3DSide.Top ) != 0 ) g.DrawLine( pen, r.X, r.Y, r.Right - 1, r.Y );
				if ( ( sides & Border3DSide.Bottom ) != 0 ) g.DrawLine( pen, r.X, r.Bottom - 1, r.Right - 1, r.Bottom - 1 );
			}
		}

		// The embeddable elements draw their value here.
		protected virtual void DrawForeground( ref UIElementDrawParams drawParams )
		{
		}

		protected virtual void DrawChildElements( ref UIElementDrawParams drawParams )
		{
			foreach ( UIElement child in this.childElementsCollection.ToArray() )
				child.Draw( drawParams.Graphics );
		}

		protected virtual void DrawFocus( ref UIElementDrawParams drawParams )
		{
			drawParams.DrawFocusRectangle( this.RectInsideBorders );
		}

		#endregion Drawing

		#region Input

		protected virtual bool WantsInputNotification( UIElementInputType inputType, Point point )
		{
			return true;
		}

		// The deepest element under the point that wants the input; children added later lie
		// on top and are tried first.
		internal UIElement ElementFromPoint( Point point, UIElementInputType inputType )
		{
			UIElement[] children = this.childElementsCollection.ToArray();
			for ( int i = children.Length - 1; i >= 0; i-- )
			{
				UIElement child = children[i];
				if ( child.disposed || !child.Contains( point, false ) )
					continue;

				// An element that clips itself to its region is not hit where the region
				// leaves the point out, as it is not drawn there.
				if ( child.ClipSelf )
				{
					using ( Region region = child.Region )
					{
						if ( null != region && !region.IsVisible( point ) )
							continue;
					}
				}

				UIElement found = child.ElementFromPoint( point, inputType );
				if ( null != found )
					return found;
			}

			return this.WantsInputNotification( inputType, point ) ? this : null;
		}

		// Each returns True when it handled the input; otherwise the parent gets it.
		protected virtual bool OnMouseDown( MouseEventArgs e )
		{
			return false;
		}

		protected virtual bool OnMouseUp( MouseEventArgs e )
		{
			return false;
		}

		protected virtual bool OnMouseMove( MouseEventArgs e )
		{
			return false;
		}

		internal void RouteMouse( UIElementInputType inputType, MouseEventArgs e )
		{
			for ( UIElement element = this.ElementFromPoint( e.Location, inputType ); null != element; element = element.parent )
			{
				bool handled;
				switch ( inputType )
				{
					case UIElementInputType.MouseDown: handled = element.OnMouseDown( e ); break;
					case UIElementInputType.MouseUp: handled = element.OnMouseUp( e ); break;
					default: handled = element.OnMouseMove( e ); break;
				}

				if ( handled )
					return;
			}
		}

		#endregion Input
	}

	#endregion UIElement

	#region AdjustableUIElement

	public class AdjustableUIElement : UIElement
	{
		protected bool supportsLeftRightAdjustments;
		protected bool supportsUpDownAdjustments;

		protected AdjustableUIElement( UIElement parent, bool supportsLeftRightAdjustments, bool supportsUpDownAdjustments ) : base( parent )
		{
			this.supportsLeftRightAdjustments = supportsLeftRightAdjustments;
			this.supportsUpDownAdjustments = supportsUpDownAdjustments;
		}
	}

	#endregion AdjustableUIElement

	#region ControlUIElementBase

	// The root element of a control: the control's Paint verifies and draws it, and its mouse
	// events are routed to the elements.
	public class ControlUIElementBase : UIElement
	{
		private Control control;

		public ControlUIElementBase( Control control ) : base( null )
		{
			this.control = control;
			control.Paint += new PaintEventHandler( this.OnControlPaint );
			control.MouseDown += new MouseEventHandler( this.OnControlMouseDown );
			control.MouseUp += new MouseEventHandler( this.OnControlMouseUp );
			control.MouseMove += new MouseEventHandler( this.OnControlMouseMove );
		}

		public Control Control { get { return this.control; } }

		// Sizes the element to the control and positions every element that needs it.
		public void VerifyChildElements()
		{
			this.Rect = this.control.ClientRectangle;
			this.VerifyChildElements( this, true );
		}

		private void OnControlPaint( object sender, PaintEventArgs e )
		{
			this.VerifyChildElements();
			this.Draw( e.Graphics );
		}

		private void OnControlMouseDown( object sender, MouseEventArgs e )
		{
			this.VerifyChildElements();
			this.RouteMouse( UIElementInputType.MouseDown, e );
		}

		private void OnControlMouseUp( object sender, MouseEventArgs e )
		{
			this.VerifyChildElements();
			this.RouteMouse( UIElementInputType.MouseUp, e );
		}

		private void OnControlMouseMove( object sender, MouseEventArgs e )
		{
			this.VerifyChildElements();
			this.RouteMouse( UIElementInputType.MouseMove, e );
		}
	}

	#endregion ControlUIElementBase
}
