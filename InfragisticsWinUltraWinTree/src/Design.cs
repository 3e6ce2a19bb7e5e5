using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace Infragistics.Win.UltraWinTree.Design
{
	#region TreeColumnSetsCollectionEditor

	/// <summary>
	/// Edits the ColumnSets of an UltraTree's ColumnSettings.
	/// </summary>
	public class TreeColumnSetsCollectionEditor : CollectionEditor
	{
		/// <summary>
		/// Constructor.
		/// </summary>
		public TreeColumnSetsCollectionEditor( Type type ) : base( type )
		{
		}
	}

	#endregion TreeColumnSetsCollectionEditor

	#region TreeDropDownListEditor

	/// <summary>
	/// Picks the value from a drop-down list of the items GetItems returns.
	/// </summary>
	public abstract class TreeDropDownListEditor : UITypeEditor
	{
		private IWindowsFormsEditorService editorService;

		/// <summary>
		/// The items to choose from, or null when the context offers none.
		/// </summary>
		protected abstract IList GetItems( ITypeDescriptorContext context );

		public override UITypeEditorEditStyle GetEditStyle( ITypeDescriptorContext context )
		{
			return UITypeEditorEditStyle.DropDown;
		}

		public override object EditValue( ITypeDescriptorContext context, IServiceProvider provider, object value )
		{
			IList items = null != context ? this.GetItems( context ) : null;
			this.editorService = null != provider
				? provider.GetService( typeof( IWindowsFormsEditorService ) ) as IWindowsFormsEditorService
				: null;

			if ( null == items || null == this.editorService )
				return value;

			using ( ListBox listBox = new ListBox() )
			{
				foreach ( object item in items )
					listBox.Items.Add( item );

				listBox.SelectedItem = value;
				listBox.SelectedIndexChanged += new EventHandler( this.OnSelectedIndexChanged );

				this.editorService.DropDownControl( listBox );

				return null != listBox.SelectedItem ? listBox.SelectedItem : value;
			}
		}

		// A pick closes the list.
		private void OnSelectedIndexChanged( object sender, EventArgs e )
		{
			this.editorService.CloseDropDown();
		}
	}

	#endregion TreeDropDownListEditor

	#region UltraTreeColumnSetTypeEditor

	/// <summary>
	/// Picks the RootColumnSet among the ColumnSettings' column sets.
	/// </summary>
	public class UltraTreeColumnSetTypeEditor : TreeDropDownListEditor
	{
		protected override IList GetItems( ITypeDescriptorContext context )
		{
			UltraTreeColumnSettings settings = context.Instance as UltraTreeColumnSettings;

			return null != settings ? settings.ColumnSets : null;
		}
	}

	#endregion UltraTreeColumnSetTypeEditor

	#region UltraTreeNodeTextColumnTypeEditor

	/// <summary>
	/// Picks the NodeTextColumn among the column set's columns.
	/// </summary>
	public class UltraTreeNodeTextColumnTypeEditor : TreeDropDownListEditor
	{
		protected override IList GetItems( ITypeDescriptorContext context )
		{
			UltraTreeColumnSet columnSet = context.Instance as UltraTreeColumnSet;

			return null != columnSet ? columnSet.Columns : null;
		}
	}

	#endregion UltraTreeNodeTextColumnTypeEditor
}
