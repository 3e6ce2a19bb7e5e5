// Stand-in for outside code: the embeddable editors of the base library (*.Win), written from
// their callers (the grid's MergedCellUIElement and cells, the tree's column classes).
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win
{
	#region EmbeddableEditorOwnerBase

	// What an editor asks of the control whose values it shows; the owner context tells the
	// owner which value (the grid passes the element the editor sits in).
	public abstract class EmbeddableEditorOwnerBase
	{
		public abstract object GetValue( object ownerContext );

		public abstract bool IsReadOnly( object ownerContext );

		public abstract bool IsEnabled( object ownerContext );

		// Stores a value the editor changed.
		public abstract void SetValue( object ownerContext, object value );

		public virtual void ResolveAppearance( object ownerContext, ref AppearanceData appData, ref AppearancePropFlags requestedProps )
		{
		}

		public virtual void OnEditorMouseDown( EmbeddableUIElementBase element, EmbeddableMouseDownEventArgs e )
		{
		}
	}

	#endregion EmbeddableEditorOwnerBase

	#region EmbeddableMouseDownEventArgs

	public class EmbeddableMouseDownEventArgs : EventArgs
	{
		private MouseEventArgs mouseArgs;

		public EmbeddableMouseDownEventArgs( MouseEventArgs mouseArgs )
		{
			this.mouseArgs = mouseArgs;
		}

		public MouseEventArgs MouseArgs { get { return this.mouseArgs; } }
	}

	#endregion EmbeddableMouseDownEventArgs

	#region EmbeddableUIElementBase

	// The element an editor places in its owner's element; it draws the owner's value.
	public class EmbeddableUIElementBase : UIElement
	{
		private EmbeddableEditorBase editor;
		private EmbeddableEditorOwnerBase owner;
		private object ownerContext;
		internal bool isInEditMode;

		internal EmbeddableUIElementBase( UIElement parent, EmbeddableEditorBase editor ) : base( parent )
		{
			this.editor = editor;
		}

		public EmbeddableEditorBase Editor { get { return this.editor; } }

		public EmbeddableEditorOwnerBase Owner { get { return this.owner; } }

		public object OwnerContext { get { return this.ownerContext; } }

		public bool IsInEditMode { get { return this.isInEditMode; } }

		internal void Initialize( EmbeddableEditorOwnerBase owner, object ownerContext )
		{
			this.owner = owner;
			this.ownerContext = ownerContext;
		}

		internal object Value { get { return this.owner.GetValue( this.ownerContext ); } }

		internal Font Font
		{
			get
			{
				ControlUIElementBase root = (ControlUIElementBase)this.GetAncestor( typeof( ControlUIElementBase ) );
				return null != root ? root.Control.Font : Control.DefaultFont;
			}
		}

		protected override void InitAppearance( ref AppearanceData appData, ref AppearancePropFlags requestedProps )
		{
			this.owner.ResolveAppearance( this.ownerContext, ref appData, ref requestedProps );
		}

		protected override void DrawForeground( ref UIElementDrawParams drawParams )
		{
			this.editor.DrawValue( this, ref drawParams );
		}

		protected override bool OnMouseDown( MouseEventArgs e )
		{
			this.owner.OnEditorMouseDown( this, new EmbeddableMouseDownEventArgs( e ) );
			return false;
		}

		// A click on an element in edit mode goes to its editor.
		protected override bool OnMouseUp( MouseEventArgs e )
		{
			return this.isInEditMode && this.editor.OnEditElementClick( this );
		}
	}

	#endregion EmbeddableUIElementBase

	#region EmbeddableEditorBase

	[Serializable]
	public abstract class EmbeddableEditorBase
	{
		// Named in [TypeConverter] on properties that hold an editor control.
		public class EmbeddableEditorControlConverter : TypeConverter
		{
		}

		// Returns previousElement, given the new owner and context, when it is this editor's;
		// otherwise a new element.
		public EmbeddableUIElementBase GetEmbeddableElement( UIElement parent, EmbeddableEditorOwnerBase owner, object ownerContext,
			bool includeEditElements, bool reserveSpaceForEditElements, bool drawOuterBorders, bool isToolTip,
			EmbeddableUIElementBase previousElement )
		{
			EmbeddableUIElementBase element = null != previousElement && this == previousElement.Editor
				? previousElement
				: new EmbeddableUIElementBase( parent, this );
			element.Initialize( owner, ownerContext );
			return element;
		}

		public virtual void EnterEditMode( EmbeddableUIElementBase element )
		{
			element.isInEditMode = true;
		}

		// Returns True when the editor acted on the click.
		protected internal virtual bool OnEditElementClick( EmbeddableUIElementBase element )
		{
			return false;
		}

		protected internal abstract void DrawValue( EmbeddableUIElementBase element, ref UIElementDrawParams drawParams );
	}

	#endregion EmbeddableEditorBase

	#region TextEditor

	// Draws the value as one line of text, vertically centered.
	[Serializable]
	public class TextEditor : EmbeddableEditorBase
	{
		protected internal override void DrawValue( EmbeddableUIElementBase element, ref UIElementDrawParams drawParams )
		{
			string text = Convert.ToString( element.Value );
			if ( string.IsNullOrEmpty( text ) )
				return;

			Rectangle r = element.RectInsideBorders;
			r.Inflate( -2, 0 );
			Color color = drawParams.AppearanceData.ForeColor;
			using ( SolidBrush brush = new SolidBrush( color.IsEmpty ? SystemColors.WindowText : color ) )
			using ( StringFormat format = new StringFormat( StringFormatFlags.NoWrap ) )
			{
				format.LineAlignment = StringAlignment.Center;
				format.Trimming = StringTrimming.EllipsisCharacter;
				drawParams.Graphics.DrawString( text, element.Font, brush, r, format );
			}
		}
	}

	#endregion TextEditor

	#region CheckEditor

	// Draws a check box, checked for the value True, centered in the element.
	[Serializable]
	public class CheckEditor : EmbeddableEditorBase
	{
		private const int BoxSize = 13;

		// Toggles the value (anything other than True becomes True) and stores it.
		protected internal override bool OnEditElementClick( EmbeddableUIElementBase element )
		{
			object value = element.Value;
			element.Owner.SetValue( element.OwnerContext, !( value is bool && (bool)value ) );
			return true;
		}

		protected internal override void DrawValue( EmbeddableUIElementBase element, ref UIElementDrawParams drawParams )
		{
			Rectangle r = element.RectInsideBorders;
			Rectangle box = new Rectangle( r.X + ( r.Width - BoxSize ) / 2, r.Y + ( r.Height - BoxSize ) / 2, BoxSize, BoxSize );
			Graphics g = drawParams.Graphics;

			// The box keeps the window colors whatever the cell's appearance (selected too).
			using ( Pen pen = new Pen( SystemColors.WindowText ) )
			{
				g.FillRectangle( SystemBrushes.Window, box );
				g.DrawRectangle( pen, box.X, box.Y, BoxSize - 1, BoxSize - 1 );

				object value = element.Value;
				if ( value is bool && (bool)value )
				{
					pen.Width = 2;
					g.DrawLines( pen, new Point[] {
						new Point( box.X + 3, box.Y + 6 ), new Point( box.X + 5, box.Y + 9 ), new Point( box.X + 10, box.Y + 3 ) } );
				}
			}
		}
	}

	#endregion CheckEditor

	#region EmbeddableImageRenderer

	// Draws an Image value at its size, centered in the element.
	[Serializable]
	public class EmbeddableImageRenderer : EmbeddableEditorBase
	{
		protected internal override void DrawValue( EmbeddableUIElementBase element, ref UIElementDrawParams drawParams )
		{
			Image image = element.Value as Image;
			if ( null == image )
				return;

			Rectangle r = element.RectInsideBorders;
			drawParams.Graphics.DrawImage( image, r.X + ( r.Width - image.Width ) / 2, r.Y + ( r.Height - image.Height ) / 2, image.Width, image.Height );
		}
	}

	#endregion EmbeddableImageRenderer

	#region IProvidesEmbeddableEditor

	public interface IProvidesEmbeddableEditor
	{
		EmbeddableEditorBase Editor { get; }
	}

	#endregion IProvidesEmbeddableEditor
}
