/*
 * Shows a modal designer dialog for editing a tree's node collection, or a message box instead
 * when the collection is bound. Every path returns the passed value unchanged, since the dialog is
 * built from the collection's owning control rather than from the value itself.
 */
namespace Infragistics.Win.UltraWinTree
{
	#region Using directives

	using System;
	using System.ComponentModel;
	using System.Windows.Forms.Design;
	using System.ComponentModel.Design;
	using System.Drawing.Design;

	#endregion

	#region TreeNodeEditor

	public class TreeNodeEditor : UITypeEditor
	{
		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			return UITypeEditorEditStyle.Modal;
		}

		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{

			TreeNodesCollection thisCollection = value as TreeNodesCollection;

			if (thisCollection == null)
				return value;
			else if ( thisCollection.IsBound ) 
			{
				// Without a UI service, the collection's control owns the message box.
				IUIService uiService = provider==null ? null : provider.GetService(typeof(IUIService)) as IUIService;

				System.Windows.Forms.MessageBox.Show(
					uiService==null ? thisCollection.Control : uiService.GetDialogOwnerWindow(),
					Shared.SR.GetString("NodesCollectionEditor_CannotModifyNodes"),
					"Infragistics UltraWinTree",
					System.Windows.Forms.MessageBoxButtons.OK );

				return value;
			}

            edSvc = (IWindowsFormsEditorService) provider.GetService(
                typeof(IWindowsFormsEditorService));

			NodePropertyEditor editor = new NodePropertyEditor( thisCollection.Control );

			edSvc.ShowDialog(editor);
			editor.Dispose();

			return value;
		}

		private IWindowsFormsEditorService edSvc = null;
	}
	#endregion
}
