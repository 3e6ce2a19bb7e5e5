/*
 * Mirrors the UltraTree's nodes in a TreeView and applies every edit to both at once, so the two
 * stay in step without the tree being read again. Each view node's Tag holds the UltraTreeNode it
 * shows; the add-child, delete and text actions all reach the tree through the selected view
 * node's Tag. The constructor lays out and wires the controls, then fills the view and sets which
 * controls are enabled. UpdateButtons runs after each change of selection. Edits go straight into
 * the tree, and the one Close button returns OK however the dialog is closed.
 */
#region Using directives
using System;
using System.Drawing;
using System.Windows.Forms;
#endregion Using directives

namespace Infragistics.Win.UltraWinTree
{
	#region NodePropertyEditor

	// The dialog TreeNodeEditor shows: it edits the tree's nodes in place.
	public class NodePropertyEditor : Form
	{
		#region Member Variables

		/// <summary>
		/// The tree whose Nodes collection is edited directly; nothing is buffered.
		/// </summary>
		private UltraTree	tree;
		private TreeView	nodesView		= new TreeView( );
		private Button		addRootButton	= new Button( );
		private Button		addChildButton	= new Button( );
		private Button		deleteButton	= new Button( );
		private Button		closeButton		= new Button( );
		private Label		textLabel		= new Label( );
		private TextBox		textBox			= new TextBox( );

		#endregion Member Variables

		#region Constructor

		public NodePropertyEditor( UltraTree tree )
		{
			this.tree = tree;

			this.Text = "UltraTree Nodes";
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MinimizeBox = false;
			this.MaximizeBox = false;
			this.ShowInTaskbar = false;
			this.ClientSize = new Size( 420, 300 );

			this.nodesView.Name = "nodesView";
			// Keeps the selected node highlighted while focus is in the text box, so the node
			// being renamed stays visible.
			this.nodesView.HideSelection = false;
			this.nodesView.Bounds = new Rectangle( 8, 8, 250, 284 );
			this.nodesView.AfterSelect += new TreeViewEventHandler( this.OnNodesViewAfterSelect );

			this.InitButton( this.addRootButton, "addRootButton", "Add Root", 8 );
			this.InitButton( this.addChildButton, "addChildButton", "Add Child", 40 );
			this.InitButton( this.deleteButton, "deleteButton", "Delete", 72 );
			this.InitButton( this.closeButton, "closeButton", "Close", 268 );

			this.textLabel.Text = "Text:";
			this.textLabel.Bounds = new Rectangle( 266, 112, 146, 16 );

			this.textBox.Name = "textBox";
			this.textBox.Bounds = new Rectangle( 266, 130, 146, 20 );
			this.textBox.TextChanged += new EventHandler( this.OnTextBoxTextChanged );

			this.addRootButton.Click += new EventHandler( this.OnAddRootClick );
			this.addChildButton.Click += new EventHandler( this.OnAddChildClick );
			this.deleteButton.Click += new EventHandler( this.OnDeleteClick );
			// Close is both the accept and the cancel button, so Enter and Escape both end the
			// dialog with OK.
			this.closeButton.DialogResult = DialogResult.OK;
			this.AcceptButton = this.closeButton;
			this.CancelButton = this.closeButton;

			this.Controls.AddRange( new Control[] { this.nodesView, this.addRootButton, this.addChildButton,
				this.deleteButton, this.textLabel, this.textBox, this.closeButton } );

			// Nothing is selected yet, so UpdateButtons disables Add Child, Delete and the text
			// box; only Add Root and Close start out usable.
			this.FillView( this.nodesView.Nodes, this.tree.Nodes );
			this.UpdateButtons( );
		}

		#endregion Constructor

		#region Private Methods

		/// <summary>
		/// Places every button in the right-hand column at x 266, 146 wide; only the top differs.
		/// </summary>
		private void InitButton( Button button, string name, string text, int top )
		{
			button.Name = name;
			button.Text = text;
			button.Bounds = new Rectangle( 266, top, 146, 24 );
		}

		/// <summary>
		/// Walks the tree depth first and keeps its order, linking each view node to its tree node
		/// through Tag.
		/// </summary>
		private void FillView( TreeNodeCollection viewNodes, TreeNodesCollection nodes )
		{
			foreach ( UltraTreeNode node in nodes )
			{
				TreeNode viewNode = viewNodes.Add( node.Text );
				viewNode.Tag = node;
				this.FillView( viewNode.Nodes, node.Nodes );
			}
		}

		private UltraTreeNode SelectedNode
		{
			get
			{
				TreeNode viewNode = this.nodesView.SelectedNode;

				return null != viewNode ? (UltraTreeNode)viewNode.Tag : null;
			}
		}

		private void UpdateButtons( )
		{
			bool hasSelection = null != this.SelectedNode;

			this.addChildButton.Enabled = hasSelection;
			this.deleteButton.Enabled = hasSelection;
			this.textBox.Enabled = hasSelection;
		}

		private void AddNode( TreeNodeCollection viewNodes, TreeNodesCollection nodes )
		{
			// The default text counts the siblings already there: a collection with 2 nodes gets
			// "Node3". After a delete the count drops, so a name can repeat.
			UltraTreeNode node = nodes.Add( null, "Node" + ( nodes.Count + 1 ) );
			TreeNode viewNode = viewNodes.Add( node.Text );

			viewNode.Tag = node;
			// Selecting the new node raises AfterSelect, which loads its text into the text box
			// and enables the controls.
			this.nodesView.SelectedNode = viewNode;
			this.UpdateButtons( );
		}

		#endregion Private Methods

		#region Event Handlers

		private void OnAddRootClick( object sender, EventArgs e )
		{
			this.AddNode( this.nodesView.Nodes, this.tree.Nodes );
		}

		private void OnAddChildClick( object sender, EventArgs e )
		{
			TreeNode parentViewNode = this.nodesView.SelectedNode;

			if ( null != parentViewNode )
			{
				this.AddNode( parentViewNode.Nodes, ( (UltraTreeNode)parentViewNode.Tag ).Nodes );
				// Expands the parent so the new child can be seen.
				parentViewNode.Expand( );
			}
		}

		private void OnDeleteClick( object sender, EventArgs e )
		{
			TreeNode viewNode = this.nodesView.SelectedNode;

			if ( null != viewNode )
			{
				UltraTreeNode node = (UltraTreeNode)viewNode.Tag;

				// Removes the node from the tree first, then from the view; removing the view node
				// also drops its view children, as the tree node's children go with it.
				node.ParentCollection.Remove( node );
				viewNode.Remove( );
				this.UpdateButtons( );
			}
		}

		private void OnNodesViewAfterSelect( object sender, TreeViewEventArgs e )
		{
			UltraTreeNode node = this.SelectedNode;

			// Setting the text raises TextChanged, which writes the same text back to the selected
			// node and leaves it unchanged.
			this.textBox.Text = null != node ? node.Text : string.Empty;
			this.UpdateButtons( );
		}

		private void OnTextBoxTextChanged( object sender, EventArgs e )
		{
			TreeNode viewNode = this.nodesView.SelectedNode;

			if ( null != viewNode )
			{
				( (UltraTreeNode)viewNode.Tag ).Text = this.textBox.Text;
				// Keeps the view's label the same as the tree node's text.
				viewNode.Text = this.textBox.Text;
			}
		}

		#endregion Event Handlers
	}

	#endregion NodePropertyEditor
}
