using System;
using Infragistics.Win.Layout;

namespace Infragistics.Win.UltraWinTree
{
	#region ColumnSettingsResolved

	// The settings of one column as they apply: the column's own setting, else its column set's,
	// else the tree's ColumnSettings', else the default given with each member.
	internal class ColumnSettingsResolved
	{
		private UltraTreeNodeColumn column;
		private EmbeddableEditorBase defaultEditor;

		internal ColumnSettingsResolved( UltraTreeNodeColumn column )
		{
			this.column = column;
		}

		private UltraTreeColumnSet ColumnSet
		{
			get { return this.column.ColumnSet; }
		}

		private UltraTreeColumnSettings ColumnSettings
		{
			get { return null != this.ColumnSet ? this.ColumnSet.ColumnSettings : null; }
		}

		#region AllowMoving

		// Default: not movable.
		internal bool AllowMoving
		{
			get
			{
				GridBagLayoutAllowMoving value = this.column.AllowMoving;

				if ( GridBagLayoutAllowMoving.Default == value && null != this.ColumnSet )
					value = this.ColumnSet.AllowColMoving;

				if ( GridBagLayoutAllowMoving.Default == value && null != this.ColumnSettings )
					value = this.ColumnSettings.AllowColMoving;

				return GridBagLayoutAllowMoving.AllowAll == value;
			}
		}

		#endregion AllowMoving

		#region CanResize / CanSpanResize

		internal bool CanResizeHeaderHorizontal
		{
			get { return ResolvedSizingAllows( this.Sizing( true ), LayoutSizing.Horizontal ); }
		}

		internal bool CanResizeHeaderVertical
		{
			get { return ResolvedSizingAllows( this.Sizing( true ), LayoutSizing.Vertical ); }
		}

		internal bool CanResizeCellHorizontal
		{
			get { return ResolvedSizingAllows( this.Sizing( false ), LayoutSizing.Horizontal ); }
		}

		internal bool CanResizeCellVertical
		{
			get { return ResolvedSizingAllows( this.Sizing( false ), LayoutSizing.Vertical ); }
		}

		// The span sizing setting allows both directions alike.
		internal bool CanSpanResizeHeaderHorizontal
		{
			get { return this.SpanSizingAllowed( true ); }
		}

		internal bool CanSpanResizeHeaderVertical
		{
			get { return this.SpanSizingAllowed( true ); }
		}

		internal bool CanSpanResizeCellHorizontal
		{
			get { return this.SpanSizingAllowed( false ); }
		}

		internal bool CanSpanResizeCellVertical
		{
			get { return this.SpanSizingAllowed( false ); }
		}

		// AllowLabelSizing (header) or AllowCellSizing (cell), resolved.
		private LayoutSizing Sizing( bool header )
		{
			LayoutSizing value = LayoutSizing.Default;

			if ( null != this.ColumnSet )
				value = header ? this.ColumnSet.AllowLabelSizing : this.ColumnSet.AllowCellSizing;

			if ( LayoutSizing.Default == value && null != this.ColumnSettings )
				value = header ? this.ColumnSettings.AllowLabelSizing : this.ColumnSettings.AllowCellSizing;

			return value;
		}

		// Default: sizable in both directions.
		private static bool ResolvedSizingAllows( LayoutSizing value, LayoutSizing direction )
		{
			return LayoutSizing.Default == value || LayoutSizing.Both == value || direction == value;
		}

		// AllowLabelSpanSizing (header) or AllowCellSpanSizing (cell), resolved. Default: not allowed.
		private bool SpanSizingAllowed( bool header )
		{
			GridBagLayoutAllowSpanSizing value = GridBagLayoutAllowSpanSizing.Default;

			if ( null != this.ColumnSet )
				value = header ? this.ColumnSet.AllowLabelSpanSizing : this.ColumnSet.AllowCellSpanSizing;

			if ( GridBagLayoutAllowSpanSizing.Default == value && null != this.ColumnSettings )
				value = header ? this.ColumnSettings.AllowLabelSpanSizing : this.ColumnSettings.AllowCellSpanSizing;

			return GridBagLayoutAllowSpanSizing.AllowAll == value;
		}

		#endregion CanResize / CanSpanResize

		#region Column-only settings

		// Default: can show it.
		internal bool CanShowExpansionIndicator
		{
			get { return DefaultableBoolean.False != this.column.CanShowExpansionIndicator; }
		}

		// The Key when Text is empty.
		internal string Text
		{
			get { return this.column.Text.Length > 0 ? this.column.Text : ( this.column.Key ?? String.Empty ); }
		}

		internal bool Visible
		{
			get { return this.column.Visible; }
		}

		// The column's Editor, else the editor of its EditorControl, else a default editor for its
		// DataType: a check editor for bool, a text editor otherwise.
		internal EmbeddableEditorBase Editor
		{
			get
			{
				if ( null != this.column.Editor )
					return this.column.Editor;

				IProvidesEmbeddableEditor provider = this.column.EditorControl as IProvidesEmbeddableEditor;

				if ( null != provider && null != provider.Editor )
					return provider.Editor;

				bool isBoolean = typeof( bool ) == this.column.DataType;

				if ( null == this.defaultEditor || isBoolean != ( this.defaultEditor is CheckEditor ) )
					this.defaultEditor = isBoolean ? (EmbeddableEditorBase)new CheckEditor() : new TextEditor();

				return this.defaultEditor;
			}
		}

		#endregion Column-only settings
	}

	#endregion ColumnSettingsResolved

	#region ColumnSetSettingsResolved

	// The resolved settings of a column set (no member is read yet).
	internal class ColumnSetSettingsResolved
	{
		private UltraTreeColumnSet columnSet;

		internal ColumnSetSettingsResolved( UltraTreeColumnSet columnSet )
		{
			this.columnSet = columnSet;
		}
	}

	#endregion ColumnSetSettingsResolved

	#region ColumnSettingsSettingsResolved

	// The resolved settings of the tree's ColumnSettings (no member is read yet).
	internal class ColumnSettingsSettingsResolved
	{
		private UltraTreeColumnSettings settings;

		internal ColumnSettingsSettingsResolved( UltraTreeColumnSettings settings )
		{
			this.settings = settings;
		}
	}

	#endregion ColumnSettingsSettingsResolved
}
