#region Using directives
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Globalization;
using System.Resources;
using System.Reflection;
using System.Runtime.Serialization;
using System.Security;
using System.Security.Permissions;
using System.Text;
using System.Windows.Forms;
using System.Collections;
using System.ComponentModel.Design.Serialization;
using System.ComponentModel.Design;
using Infragistics.Shared;
using Infragistics.Shared.Serialization;

using Infragistics.Win.Design;
using Infragistics.Win.Layout;
#endregion Using directives

namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
	/// Used to customize the appearance and behavior of all UltraTreeNode's in the UltraTree when they are in a specific column within a UltraTreeColumnSet. 
	/// </summary>
	[Serializable()]
	[TypeConverter(typeof(Infragistics.Win.UltraWinTree.UltraTreeNodeColumn.UltraTreeNodeColumnTypeConverter))]
	public partial class UltraTreeNodeColumn : KeyedSubObjectBase, 
		ISerializable,
		IDeserializationCallback,
		ISelectableItem,
		IAdjustableLayoutItem,
		IValueListsCollectionProvider
	{
		#region Constants

		// The default value of the Visible property
        //
		private const bool defaultVisible					= true;
		internal const SortType defaultSortType				= SortType.None;

		// The default value of the DataType property
		//
		private static readonly Type defaultDataType		= typeof( object );
		#endregion Constants

		#region Private Variables

		private UltraTreeColumnSet		columnSet			= null;
		private DefaultableBoolean		allowSorting		= DefaultableBoolean.Default;
		private GridBagLayoutAllowMoving allowMoving		= GridBagLayoutAllowMoving.Default;
		private DefaultableBoolean		canShowExpansionIndicator = DefaultableBoolean.Default;
		private AppearanceHolder		cellAppearanceHolder = null;

        private Type					dataType			= UltraTreeNodeColumn.defaultDataType;

		private EmbeddableEditorBase    editor              = null;

		// To conserve memory, the names of the controls are stored instead of the controls
		// themselves until the controls are actually needed.
		private Control					editorControl		= null;

		private string editorControlName					= null;

        private string					format				= string.Empty;

		private IFormatProvider			formatProvider		= null;
		private AppearanceHolder		headerAppearanceHolder = null;

		private IValueList				valueList			= null;

		private bool					visible				= UltraTreeNodeColumn.defaultVisible;
		private DefaultableBoolean		cellWrapText		= DefaultableBoolean.Default;
		private DefaultableBoolean		showSortIndicators  = DefaultableBoolean.Default;
		private IComparer				sortComparer		= null;
		private SortType				sortType			= SortType.None;
		private UltraTreeNodeLayoutInfo	layoutInfo			= null;
		private string					nullText			= string.Empty;
		private ColumnSettingsResolved	settingsResolved	= null;

		private HeaderLayoutItem		headerLayoutItem	= null;
		private CellLayoutItem			cellLayoutItem		= null;
        private string					text				= string.Empty;
		private ColumnMetrics			metrics				= null;
		private UltraTreeNodeColumnEditorOwner editorOwner	= null;
		private UltraTreeNodeColumn		clonedFromColumn	= null;

		private bool					isChaptered			= false;
		private bool					isSpanResizing		= false;

        private string                  mapToColumn			= string.Empty;
		private ColumnAutoSizeMode		autoSizeMode		= Infragistics.Win.UltraWinTree.ColumnAutoSizeMode.Default;
		private string					valueListControlName = null;
		#endregion Private Variables

		#region Constructors
		/// <summary>
		/// Constructor.
		/// </summary>
		public UltraTreeNodeColumn()
		{
		}

		/// <summary>
		/// The column set is attached at construction. The other constructors leave it null until
		/// InitColumnSet is called.
		/// </summary>
		internal UltraTreeNodeColumn( UltraTreeColumnSet columnSet, string key )
			: base( key )
		{
			this.columnSet = columnSet;
		}

		internal UltraTreeNodeColumn( string key )
			: base( key )
		{

		}
		#endregion Constructors

        #region Public Properties

		#region AllowMoving

		/// <summary>
		/// Allows specification of a policy for where this column can be moved in the UltraTree UI.
		/// </summary>
		/// <remarks>
		/// <p class="body">An <b>AllowMoving</b> of UltraTreeNodeColumn allows specification of how the column can be moved in UltraTree.</p>
		/// </remarks>
		/// <seealso cref="Infragistics.Win.Layout.GridBagLayoutAllowMoving"/>
		/// <seealso cref="Infragistics.Win.Layout.GridBagConstraint"/>
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_P_UltraTreeNodeColumn_AllowMoving")]
		public GridBagLayoutAllowMoving AllowMoving
		{
			get
			{
				return this.allowMoving;
			}

			set
			{
				if ( value != this.allowMoving )
				{
					this.allowMoving = value;

					this.NotifyPropChange( PropertyIds.AllowMoving );
				}
			}
		}

		/// <summary>
		/// Returns true if the AllowMoving property should be persisted.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
		protected bool ShouldSerializeAllowMoving()
        {
			return GridBagLayoutAllowMoving.Default != this.allowMoving;
        }

		/// <summary>
		/// Resets the AllowMoving property to its default value.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
		public void ResetAllowMoving()
		{
			this.AllowMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.Default;
		}

		#endregion AllowMoving

		#region AllowSorting

		/// <summary>
		/// Determines if the sorting by this column can be changed in the user interface. Sorting is accomplished by clicking the column header. 
		/// </summary>
		[LocalizedDescription("LD_P_UltraTreeNodeColumn_AllowSorting")]
		[LocalizedCategory("LC_Behavior")]
		public DefaultableBoolean AllowSorting
		{
			get
			{
				return this.allowSorting;
			}

			set
			{
				if( value != this.allowSorting )
				{
					this.allowSorting = value;

					this.NotifyPropChange( PropertyIds.AllowSorting );
				}
			}
		}

		/// <summary>
		/// Returns true if the AllowSorting property should be persisted.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        protected bool ShouldSerializeAllowSorting()
        {
            return DefaultableBoolean.Default != this.allowSorting;
        }

		/// <summary>
		/// Resets the AllowSorting property to its default value.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        public void ResetAllowSorting()
        {
            this.AllowSorting = DefaultableBoolean.Default;
        }

		#endregion AllowSorting

		#region AutoSizeMode

		/// <summary>
		/// Determined how the width of the column will be affected by calls to PerformAutoResize. 
		/// </summary>
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_P_UltraTreeNodeColumn_AutoSizeMode")]
		public ColumnAutoSizeMode AutoSizeMode 
		{
			get
			{
				return this.autoSizeMode;
			}

			set
			{
				if( value != this.autoSizeMode )
				{
					this.autoSizeMode = value;

					this.NotifyPropChange( PropertyIds.AutoSizeMode);
				}
			}
		}

		/// <summary>
		/// Returns true if the AutoSizeMode property should be persisted.
		/// </summary>
		[ EditorBrowsable( EditorBrowsableState.Advanced ) ]
		protected bool ShouldSerializeAutoSizeMode()
		{
			return Infragistics.Win.UltraWinTree.ColumnAutoSizeMode.Default != this.autoSizeMode;
		}

		/// <summary>
		/// Resets the AutoSizeMode property to its default value.
		/// </summary>
		[ EditorBrowsable( EditorBrowsableState.Advanced ) ]
		public void ResetAutoSizeMode()
		{
			this.AutoSizeMode = Infragistics.Win.UltraWinTree.ColumnAutoSizeMode.Default;
		}
		#endregion  AutoSizeMode

		#region CanShowExpansionIndicator

		/// <summary>
		/// Determines whether the expansion indicator(s) (such as +/-) will appear in the specified column when the tree nodes have expandable children.
		/// </summary>
		/// <remarks>
		/// <p class="body">When using columns in UltraTreeNode, the <b>CanShowExpansionIndicator</b> property controls which column will have the expansion indicator(s).</p>
		/// </remarks>
		/// <seealso cref="Infragistics.Win.UltraWinTree.UltraTreeColumnSet.ExpansionIndicatorColumn"/>
		[LocalizedDescription("LD_P_UltraTreeNodeColumn_CanShowExpansionIndicator")]
		[LocalizedCategory("LC_Behavior")]
		public DefaultableBoolean CanShowExpansionIndicator
		{
			get
			{
				return this.canShowExpansionIndicator;
			}

			set
			{
				if( value != this.canShowExpansionIndicator )
				{
					this.canShowExpansionIndicator = value;

					this.NotifyPropChange( PropertyIds.CanShowExpansionIndicator );
				}
			}
		}

		/// <summary>
		/// Returns true if the CanShowExpansionIndicator property should be persisted.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        protected bool ShouldSerializeCanShowExpansionIndicator()
        {
            return DefaultableBoolean.Default != this.canShowExpansionIndicator;
        }

		/// <summary>
		/// Resets the CanShowExpansionIndicator property to its default value.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        public void ResetCanShowExpansionIndicator()
        {
            this.CanShowExpansionIndicator = DefaultableBoolean.Default;
        }

		#endregion CanShowExpansionIndicator

		#region CellAppearance

		/// <summary>
		/// Returns or sets the appearance for the cell of this column.
		/// </summary>
		/// <remarks>
		/// <p class="body">When the property is set the appearance for the cell is specified. When the appearance object is retrieved the current cell appearance will be obtained.</p>
		/// </remarks>
		[LocalizedCategory("LC_Appearance")]
		[LocalizedDescription("LD_P_UltraTreeNodeColumn_CellAppearance")]
		public AppearanceBase CellAppearance
		{
			get
			{
				if ( null == this.cellAppearanceHolder )
				{
					this.cellAppearanceHolder = new AppearanceHolder( );
					this.cellAppearanceHolder.SubObjectPropChanged += new PropChangeEventHandler( this.SubObjectPropChangeHandler );
				}

				// make sure it's wired up
				//
				if ( null == this.cellAppearanceHolder.Collection && null != this.Control )
				{
					this.cellAppearanceHolder.Collection = this.Control.Appearances;
				}

				return this.cellAppearanceHolder.Appearance;
			}
			set
			{
				if ( null == this.cellAppearanceHolder )
				{
					this.cellAppearanceHolder = new AppearanceHolder( );
					this.cellAppearanceHolder.SubObjectPropChanged += new PropChangeEventHandler( this.SubObjectPropChangeHandler );
				}

				// The comparison is by reference, so assigning the same appearance object again
				// raises no notification.
				if ( value != this.cellAppearanceHolder.Appearance )
				{
					// set the specified value
					//
					this.cellAppearanceHolder.Appearance = value;

					this.NotifyPropChange( PropertyIds.CellAppearance );
				}
			}
		}

		/// <summary>
		/// Indicates whether the column has any cell appearance settings.
		/// </summary>
		[ Browsable( false ), DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden ) ]
		public bool HasCellAppearance
		{
			get
			{
				return null != this.cellAppearanceHolder && this.cellAppearanceHolder.HasAppearance;
			}
		}

		/// <summary>
		/// Returns true if the CellAppearance property should be persisted.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        protected bool ShouldSerializeCellAppearance()
        {
			// A holder that exists but holds no appearance is not persisted.
			return this.HasCellAppearance && this.cellAppearanceHolder.ShouldSerialize();
        }

		/// <summary>
		/// Resets the CellAppearance property to its default value.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        public void ResetCellAppearance()
        {
			// Nothing is notified when no cell appearance was ever set.
			if( this.HasCellAppearance )
			{
				this.cellAppearanceHolder.Reset();

				this.NotifyPropChange( PropertyIds.CellAppearance );
			}
        }


		#endregion CellAppearance

		#region CellWrapText

		/// <summary>
		/// This property determines if the text display in cells in the column will wrap or be cut off.
		/// </summary>
		/// <remarks>
		/// <p class="body">When the <b>CellWrapText</b> property of UltraTreeNodeColumns is set to True, it will wrap display text in UltraTreeNode's Cell.</p>
		/// </remarks>
		[LocalizedDescription("LD_P_UltraTreeNodeColumn_CellWrapText")]
		[LocalizedCategory("LC_Behavior")]
		public DefaultableBoolean CellWrapText
		{
			get
			{
				return this.cellWrapText;
			}

			set
			{
				if( value != this.cellWrapText )
				{
					this.cellWrapText = value;

					this.NotifyPropChange( PropertyIds.CellWrapText );
				}
			}
		}

		/// <summary>
		/// Returns true if the CellWrapText property should be persisted.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        protected bool ShouldSerializeCellWrapText()
        {
            return DefaultableBoolean.Default != this.cellWrapText;
        }

		/// <summary>
		/// Resets the CellWrapText property to its default value.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        public void ResetCellWrapText()
        {
            this.CellWrapText = DefaultableBoolean.Default;
        }

		#endregion CellWrapText

		#region ColumnSet

		/// <summary>
		/// The UltraTreeColumnSet object that this UltraTreeNodeColumn is a member of.
		/// </summary>
		[ Browsable( false ), DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden ) ]
		public UltraTreeColumnSet ColumnSet
		{
			get
			{
				return this.columnSet;
			}
		}

		#endregion ColumnSet

		#region Control

		/// <summary>
		/// The UltraTree control that this UltraTreeNodeColumn is associatd with.
		/// </summary>
		[ Browsable( false ), DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden ) ]
		public UltraTree Control
		{
			get
			{
				if ( this.columnSet == null )
					return null;

				return this.columnSet.Control;
			}
		}
		#endregion Control

		#region DataType

		/// <summary>
		/// Returns or sets an object the specifies the type of data that can be assigned as the cell's value, e.g. "System.String"
		/// </summary>
		/// <remarks>
		/// <p class="body">Data type for the column can be specified via the DataType property of this column. If this is not set then it assumes System.Object as the default.</p>
		/// </remarks>
		[LocalizedCategory("LC_Behavior")]
		[Editor(typeof(Infragistics.Win.Design.DataTypeUITypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
		[LocalizedDescription("LD_P_UltraTreeNodeColumn_DataType")]
		public Type DataType
		{
			get
			{
				return this.dataType;
			}

			set
			{
				if( value != this.dataType )
				{
					this.dataType = value;

					this.NotifyPropChange( PropertyIds.DataType );
				}
			}
		}

		/// <summary>
		/// Returns true if the DataType property should be persisted.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        protected bool ShouldSerializeDataType()
        {
			// Types are compared by reference. Only a DataType other than typeof(object) is
			// persisted.
			return UltraTreeNodeColumn.defaultDataType != this.dataType;
        }

		/// <summary>
		/// Resets the DataType property to its default value.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        public void ResetDataType()
        {
            this.DataType = UltraTreeNodeColumn.defaultDataType;
        }

		#endregion
		
		#region Editor

		/// <summary>
		/// The embeddable editor for this column.
		/// </summary>
		/// <remarks>
		/// <p class="body">This property specifies how a user can modify the contents of a UltraTreeNode Cell. Specific rules depend on the EmbeddableEditorBase that is used.</p>
		/// </remarks>
		[Browsable( false ), DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_P_UltraTreeNodeColumn_Editor")]
		public EmbeddableEditorBase Editor 
		{
			get
			{
				return this.editor;
			}

			set
			{
				if( value != this.editor )
				{
					this.editor = value;

					this.NotifyPropChange( PropertyIds.Editor );
				}
			}
		}

		/// <summary>
		/// Returns true if the Editor property should be persisted.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        protected bool ShouldSerializeEditor()
        {
            return null != this.editor;
        }

		/// <summary>
		/// Resets the Editor property to its default value.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        public void ResetEditor()
        {
            this.Editor = null;
        }

		/// <summary>
		/// The embeddable editor for this column.
		/// </summary>
		/// <remarks>
		/// <p class="body">This property returns the resolved EmbeddableEditorBase for the UltraTreeNodeColumn.</p>
		/// </remarks>
		[Browsable( false), DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		public EmbeddableEditorBase EditorResolved 
		{
			get
			{
				return this.SettingsResolved.Editor;
			}
		}

		#endregion Editor

		#region EditorControl

		/// <summary>
		/// Indicates which control from the UltraTreeNodeColumn's ParentTree's EmbeddableEditorControlContainer should be assigned to the Editor property of this UltraTreeNodeColumn. 
		/// </summary>
		/// <remarks>
		/// <p class="body">The control used as the embeddable editor needs to implement the IProvidesEmbeddableEditor interface.</p>
		/// </remarks>
		[LocalizedDescription("LD_P_UltraTreeNodeColumn_EditorControl")]
		[LocalizedCategory("LC_Behavior")]
		[TypeConverter(typeof(EmbeddableEditorBase.EmbeddableEditorControlConverter))]
		public Control EditorControl
		{
			get
			{
				// The control is looked up lazily by its name.
				//
				UltraTree tree = this.Control;

				// The control is looked up by name only once the tree exists and is neither
				// initializing nor being disposed. Looking it up during initialization could miss
				// controls that have not been added to the container yet.
				if ( null == this.editorControl && null != this.editorControlName
					&& null != tree && !tree.Initializing && !tree.Disposing && !tree.IsDisposed )
				{
					try
					{
						// Finding a contained control by name walks the window hierarchy, which
						// needs the all-windows UI permission. A SecurityException is swallowed
						// and the name is kept, so the lookup is tried again on the next read.
						new UIPermission(UIPermissionWindow.AllWindows).Assert();
						
						Control container = tree.EditorControlContainer;
						Control control = null;

						if ( null != container )
							control = Utilities.FindContainedControlByName( container, this.editorControlName );

						// A found control that does not implement IProvidesEmbeddableEditor is
						// ignored, keeping the same rule the setter enforces with an exception.
						if ( control is IProvidesEmbeddableEditor )
							this.editorControl = control;

						// Reset the name now that we have gotten the actual control.
						//
						this.editorControlName = null;
					}
					catch ( SecurityException )
					{
					}
				}

				return this.editorControl;
			}

			set
			{
				if ( value != this.editorControl || null != this.editorControlName )
				{
					// Null is allowed and clears the editor control. Any other control must
					// implement IProvidesEmbeddableEditor.
					if ( null != value && !( value is IProvidesEmbeddableEditor ) )
						throw new ArgumentException( Shared.SR.GetString("LER_Exception_ControlMustImplementIProvidesEmbeddableEditor") );

					this.editorControl = value;

					// An explicit assignment, including null, discards any pending name from
					// deserialization, so the name cannot later override it.
					this.editorControlName = null;

					this.NotifyPropChange( PropertyIds.EditorControl );
				}
			}
		}

		/// <summary>
		/// Returns true if the EditorControl property should be persisted.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        protected bool ShouldSerializeEditorControl()
        {
            // This checks the field, not the getter, so a name that is still unresolved is not
            // reported here. GetObjectData writes that name separately.
            return null != this.editorControl;
        }

		/// <summary>
		/// Resets the EditorControl property to its default value.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        public void ResetEditorControl()
        {
            this.EditorControl = null;
        }
		#endregion EditorControl
	
		#region Format

		/// <summary>
		/// Format string used to determine how the value of cells in this column will display.
		/// </summary>
		[LocalizedDescription("LD_P_UltraTreeNodeColumn_Format")]
		[LocalizedCategory("LC_Behavior")]
		public string Format 
		{
			get
			{
				// A null format is normalized to empty. That is why ResetFormat can pass null, and
				// why the persistence check treats null and empty as the same.
				if ( this.format == null )
					this.format = String.Empty;

				return this.format;
			}

			set
			{
				if( value != this.format )
				{
					this.format = value;

					this.NotifyPropChange( PropertyIds.Format );
				}
			}
		}

		/// <summary>
		/// Returns true if the Format property should be persisted.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        protected bool ShouldSerializeFormat()
        {
			return this.format != null && this.format.Length > 0;
        }

		/// <summary>
		/// Resets the Format property to its default value.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        public void ResetFormat()
        {
            this.Format = null;
        }

		#endregion Format

		#region FormatProvider

		/// <summary>
		/// FormatProvider used to determine how the value of cells in this column will display.
		/// </summary>
		[LocalizedDescription("LD_P_UltraTreeNodeColumn_FormatProvider")]
		[LocalizedCategory("LC_Behavior")]
		[Editor(typeof(FormatProviderEditor), typeof(UITypeEditor))]
		[TypeConverter(typeof(FormatProviderTypeConverter))]
		public IFormatProvider FormatProvider 
		{
			get
			{
				return this.formatProvider;
			}

			set
			{
				if( value != this.formatProvider )
				{
					this.formatProvider = value;

					this.NotifyPropChange( PropertyIds.FormatProvider );
				}
			}
		}

		/// <summary>
		/// Returns true if the FormatProvider property should be persisted.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        protected bool ShouldSerializeFormatProvider()
        {
            return null != this.formatProvider;
        }

		/// <summary>
		/// Resets the FormatProvider property to its default value.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        public void ResetFormatProvider()
        {
            this.FormatProvider = null;
        }
		#endregion // FormatProvider

		#region HeaderAppearance

		/// <summary>
		/// Returns or sets the appearance for the header of this column.
		/// </summary>
		/// <remarks>
		/// <p class="body">When the property is set the appearance for the column header is specified. When the appearance object is retrieved the current column header's header appearance will be obtained.</p>
		/// </remarks>
		[LocalizedDescription("LD_P_UltraTreeNodeColumn_HeaderAppearance")]
		[LocalizedCategory("LC_Appearance")]
		public AppearanceBase HeaderAppearance 
		{
			get
			{
				if ( null == this.headerAppearanceHolder )
				{
					this.headerAppearanceHolder = new AppearanceHolder( );
					this.headerAppearanceHolder.SubObjectPropChanged += new PropChangeEventHandler( this.SubObjectPropChangeHandler );
				}

				// make sure it's wired up
				//
				if ( null == this.headerAppearanceHolder.Collection && null != this.Control )
				{
					// The header holder follows the same rule as the cell appearance holder. It is
					// attached to the tree's appearances collection on the first read after a tree
					// is reachable.
					this.headerAppearanceHolder.Collection = this.Control.Appearances;
				}

				return this.headerAppearanceHolder.Appearance;
			}
			set
			{
				if ( null == this.headerAppearanceHolder )
				{
					this.headerAppearanceHolder = new AppearanceHolder( );
					this.headerAppearanceHolder.SubObjectPropChanged += new PropChangeEventHandler( this.SubObjectPropChangeHandler );
				}

				if ( value != this.headerAppearanceHolder.Appearance )
				{
					// set the specified value
					//
					this.headerAppearanceHolder.Appearance = value;

					this.NotifyPropChange( PropertyIds.HeaderAppearance );
				}
			}
		}

		/// <summary>
		/// Indicates whether the column has any header appearance settings.
		/// </summary>
		[ Browsable( false ), DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden ) ]
		public bool HasHeaderAppearance
		{
			get
			{
				return null != this.headerAppearanceHolder && this.headerAppearanceHolder.HasAppearance;
			}
		}

		/// <summary>
		/// Returns true if the HeaderAppearance property should be persisted.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        protected bool ShouldSerializeHeaderAppearance()
        {
			return this.HasHeaderAppearance && this.headerAppearanceHolder.ShouldSerialize();
        }

		/// <summary>
		/// Resets the HeaderAppearance property to its default value.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        public void ResetHeaderAppearance()
        {
			// Reset notifies only when a header appearance actually existed.
			if( this.HasHeaderAppearance )
			{
				this.headerAppearanceHolder.Reset();

				this.NotifyPropChange( PropertyIds.HeaderAppearance );
			}
        }

		#endregion HeaderAppearance

		#region Index

		/// <summary>
		/// The Index of the UltraTreeNodeColumn within its containing Columns collection.
		/// </summary>
		/// <remarks>
		/// <p class="body">The Index property of UltraTreeNodeColumn contains the index of the UltraTreeNodeColumn within its containing Columns collection, or -1 if it is not in one.</p>
		/// </remarks>
		/// <seealso cref="Infragistics.Win.UltraWinTree.UltraTreeNodeColumn"/>
		/// <seealso cref="Infragistics.Win.UltraWinTree.TreeColumnsCollection"/>
		/// <seealso cref="Infragistics.Win.UltraWinTree.UltraTreeNodeCell"/>
		[ DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden ) ]
		[LocalizedDescription("LD_P_UltraTreeNodeColumn_Index")]
		[LocalizedCategory("LC_Behavior")]
		[MergableProperty( false )]
		public int Index
		{
			get
			{
				// The index is -1 whenever there is no columns collection, including when the
				// column set reports no columns.
				TreeColumnsCollection columns = this.ParentColumnsCollection;

				if ( columns == null )
					return -1;

				return columns.IndexOf( this );
			}
		}
		#endregion Index

		#region IsChaptered 
		/// <summary>
		/// Represents if the column is a chapter column.
		/// </summary>
		/// <seealso cref="Infragistics.Win.UltraWinTree.UltraTreeNodeColumn"/>
		/// <seealso cref="Infragistics.Win.UltraWinTree.TreeColumnsCollection"/>
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_P_UltraTreeNodeColumn_IsChaptered")]
		public bool IsChaptered
		{
			get
			{
				return this.isChaptered;
			}
			set
			{
				if ( this.isChaptered == value )
					return;


				this.isChaptered = value;


				this.NotifyPropChange( PropertyIds.IsChaptered );
			}
		}

		/// <summary>
		/// Resets the IsChaptered property to its default value.
		/// </summary>
		/// <seealso cref="Infragistics.Win.UltraWinTree.UltraTreeNodeColumn.IsChaptered"/>
		/// <seealso cref="Infragistics.Win.UltraWinTree.UltraTreeNodeColumn.Reset"/>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public void ResetIsChaptered()
		{
			this.IsChaptered = false;
		}
		#endregion //IsChaptered

		#region LayoutInfo

		/// <summary>
		/// Indicates the LayoutInfo settings of this UltraTreeNodeColumn.
		/// </summary>
		/// <remarks>
		/// <p class="body">This UltraTreeNodeLayoutInfo object contains properties that control the layout of this instance of UltraTreeNodeColumn. These properties are grouped together into this separate object to keep the primary UltraTreeNodeColumn object less cluttered.</p>
		/// </remarks>
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_P_UltraTreeNodeColumn_LayoutInfo")]
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Content )]
		public UltraTreeNodeLayoutInfo LayoutInfo
		{
			get
			{
				if ( null == this.layoutInfo )
				{
					// LayoutInfo is created on first read and hooked so its changes surface as a
					// LayoutInfo change on this column.
					this.layoutInfo = new UltraTreeNodeLayoutInfo( this );
					this.layoutInfo.SubObjectPropChanged += new PropChangeEventHandler( this.SubObjectPropChangeHandler );
				}

				return this.layoutInfo;
			}
		}

		/// <summary>
		/// Returns true if the LayoutInfo property should be persisted.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
		protected bool ShouldSerializeLayoutInfo()
        {
			// An untouched LayoutInfo that was never read is not created just to answer this
			// check.
			return null != this.layoutInfo && this.layoutInfo.ShouldSerialize();
        }

		/// <summary>
		/// Resets the LayoutInfo property to its default value.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        public void ResetLayoutInfo()
        {
			// LayoutInfo is reset in place rather than replaced, so existing references to it stay
			// valid.
			if( null != this.layoutInfo )
				this.layoutInfo.Reset();
        }

		#endregion LayoutInfo

		#region MapToColumn
		/// <summary>
		/// The application's data field name that this UltraTreeNodeColumn is based upon. 
		/// </summary>
		/// <remarks>
		/// <p class="body"><b>MapToColumn</b> specifies a target data field, the value of which will be displayed by this column.</p>
		/// </remarks>
		[LocalizedDescription("LD_P_UltraTreeNodeColumn_MapToColumn")]
		[MergableProperty( false )]
		[LocalizedCategory("LC_Behavior")]
		public string MapToColumn 
		{
			get
			{
				// MapToColumn uses the same null-to-empty normalization as Format.
				if ( this.mapToColumn == null )
					this.mapToColumn = String.Empty;

				return this.mapToColumn;
			}

			set
			{
				if( value != this.mapToColumn )
				{
					this.mapToColumn = value;

					this.NotifyPropChange( PropertyIds.MapToColumn );
				}
			}
		}

		/// <summary>
		/// Returns true if the MapToColumn property should be persisted.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
		protected bool ShouldSerializeMapToColumn()
        {
			return  this.mapToColumn != null && this.mapToColumn.Length > 0;
        }

		/// <summary>
		/// Resets the MapToColumn property to its default value.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        public void ResetMapToColumn()
        {
			this.MapToColumn = string.Empty;
        }
		#endregion MapToColumn

		#region NullText
		/// <summary>
		/// Indicates the text that will be displayed for cells in this column whose value is null.
		/// </summary>
		/// <value>
		/// <p class="body"><b>NullText</b> property is used to provide a string representation for cells with null values.</p>
		/// </value>
		/// <seealso cref="Text"/>
		[LocalizedDescription("LD_P_UltraTreeNodeColumn_NullText")]
		[LocalizedCategory("LC_Behavior")]
		public string NullText 
		{
			get
			{
				// NullText likewise normalizes null to empty.
				if ( this.nullText == null )
					this.nullText = String.Empty;

				return this.nullText;
			}

			set
			{
				if( value != this.nullText )
				{
					this.nullText = value;

					this.NotifyPropChange( PropertyIds.NullText );
				}
			}
		}

		/// <summary>
		/// Returns true if the NullText property should be persisted.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
		protected bool ShouldSerializeNullText()
        {
			return this.nullText != null && this.nullText.Length > 0;
        }

		/// <summary>
		/// Resets the NullText property to its default value.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        public void ResetNullText()
        {
            this.NullText = String.Empty;
        }
		#endregion NullText

		#region ParentColumnsCollection

		/// <summary>
		/// The TreeColumnsCollection object that this UltraTreeNodeColumn is a member of.
		/// </summary>
		/// <remarks>
		/// <p class="body">An object of the TreeColumnsCollection type is returned by the <b>ParentColumnsCollection</b> property.</p>
		/// <p class="body">A TreeColumnsCollection object holds zero or more UltraTreeNodeColumn objects. The TreeColumnsCollection object can only be accessed through the Columns property of an UltraTreeColumnSet object.</p>
		/// </remarks>
		[ Browsable( false ), DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden ) ]
		public TreeColumnsCollection ParentColumnsCollection
		{
			get
			{
				// This returns null, rather than the set's Columns, when the set reports
				// HasColumns as false.
				if ( null == this.columnSet || !this.columnSet.HasColumns )
					return null;

				return this.columnSet.Columns;
			}
		}

		#endregion ParentColumnsCollection

		#region ShowSortIndicators

		/// <summary>
		/// Specifies if this column will display a arrow indicator when the nodes are sorted by this column. 
		/// </summary>
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_P_UltraTreeNodeColumn_ShowSortIndicators")]
		public DefaultableBoolean ShowSortIndicators
		{
			get
			{
				return this.showSortIndicators;
			}

			set
			{
				if( value != this.showSortIndicators )
				{
					this.showSortIndicators = value;

					this.NotifyPropChange( PropertyIds.ShowSortIndicators );
				}
			}
		}

		/// <summary>
		/// Returns true if the ShowSortIndicators property should be persisted.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        protected bool ShouldSerializeShowSortIndicators()
        {
            return DefaultableBoolean.Default != this.showSortIndicators;
        }

		/// <summary>
		/// Resets the ShowSortIndicators property to its default value.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        public void ResetShowSortIndicators()
        {
            this.ShowSortIndicators = DefaultableBoolean.Default;
        }

		#endregion ShowSortIndicators

		#region SortComparer

		/// <summary>
		/// Object that implements the IComparer interface used to compare values during the sorting of UltraTreeNodes in an UltraTree
		/// </summary>
		[LocalizedCategory("LC_Behavior")]
		[LocalizedDescription("LD_P_UltraTreeNodeColumn_SortComparer")]
		[Browsable( false )]
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden )]
		public IComparer SortComparer
		{
			get
			{
				return this.sortComparer;
			}

			set
			{
				if ( this.sortComparer != value )
				{
					this.sortComparer = value;
					// Unlike the other setters, this passes an explicit null as the second
					// argument to NotifyPropChange.
					this.NotifyPropChange( PropertyIds.SortComparer, null );
				}
			}
		}

		/// <summary>
		/// Returns true if the SortComparer property should be persisted.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        protected bool ShouldSerializeSortComparer()
        {
            return null != this.sortComparer;
        }

		/// <summary>
		/// Resets the SortComparer property to its default value.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        public void ResetSortComparer()
        {
            this.SortComparer = null;
        }

		#endregion SortComparer

		#region SortType

		/// <summary>
		/// Returns or sets how the UltraTreeNodes are sorted by this column.
		/// </summary>
		/// <remarks>
		/// <p class="body">When the column belongs to a column set of an UltraTree, setting this property sorts the nodes by this column.</p>
		/// </remarks>
		/// <seealso cref="Infragistics.Win.UltraWinTree.UltraTreeNodeColumn"/>
		/// <seealso cref="Infragistics.Win.UltraWinTree.UltraTreeNodeColumn.SortComparer"/>
		[LocalizedDescription("LD_P_UltraTreeNodeColumn_SortType")]
		[LocalizedCategory("LC_Behavior")]
		public SortType SortType
		{
			get
			{
				return this.sortType;
			}

			set
			{
				// The set is skipped when the value is unchanged. While the column belongs to a
				// column set, the new sort type is handed to the set's Sort together with its
				// tree, if any, and the field is not written here.
				if ( value != this.sortType )
				{
					if ( null != this.columnSet )
					{
						// Without a tree, Sort only records the new sort in the set's sorted columns.
						UltraTree tree = this.Control;
						this.columnSet.Sort( this, value, tree, false );
					}
					else
						this.SetSortType( value, true );
				}
			}
		}

		/// <summary>
		/// Returns true if the SortType property should be persisted.
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		protected bool ShouldSerializeSortType()
		{
			return SortType.None != this.sortType;
		}

		/// <summary>
		/// Resets the SortType property to its default value.
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Advanced )]
		public void ResetSortType()
		{
			this.SortType = SortType.None;
		}

		// Internal to give the sorting code a chance to sort the nodes before
		// firing the sort change event.
		//
		internal void SetSortType( SortType newValue, bool notify )
		{
			this.sortType = newValue;

			if ( notify )
				this.NotifyPropChange( PropertyIds.SortType );
		}

		#endregion SortType

		#region Text

		/// <summary>
		/// The caption used in the header of the UltraTreeNodeColumn headers. This caption will be shown in Column Headers. 
		/// </summary>
		/// <remarks>
		/// <p class="body">When the <b>Text</b> property of the UltraTreeNodeColumn is set to a non-null string, it determines how the header for the column is displayed.</p>
		/// </remarks>
		[LocalizedDescription("LD_P_UltraTreeNodeColumn_Text")]
		[LocalizedCategory("LC_Behavior")]
		public string Text 
		{
			get
			{
				// Text likewise normalizes null to empty. The resolved header caption comes from
				// SettingsResolved.
				if ( this.text == null )
					this.text = String.Empty;

				return this.text;
			}

			set
			{
				if( value != this.text )
				{
					this.text = value;

					this.NotifyPropChange( PropertyIds.Text );
				}
			}
		}

		/// <summary>
		/// Returns true if the Text property should be persisted.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
		protected bool ShouldSerializeText()
        {
			return this.text != null && this.text.Length > 0;
        }

		/// <summary>
		/// Resets the Text property to its default value.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        public void ResetText()
        {
            this.Text = String.Empty;
        }

		/// <summary>
		/// Returns the resolved value of the Text property.
		/// </summary>
		/// <remarks>
		/// <p class="body">The resolves value defaults to the Key if not set.</p>
		/// </remarks>				
		[ Browsable( false ), DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden ) ]
		public string TextResolved
		{
			get
			{
				return this.SettingsResolved.Text;
			}
		}

		#endregion Text

		#region ValueList

		/// <summary>
		/// The value list used by the cells in this column.
		/// </summary>
		/// <remarks>
		/// <p class="body">UltraTreeNodeColumn valuelists attach specified valuelist to the certain column objects. The <b>ValueList</b> property is used to specify this. The valuelist will be displayed to the end user when a cell from this column type is requested during runtime.</p>
		/// </remarks>
		[LocalizedDescription("LD_P_UltraTreeNodeColumn_ValueList")]
		[LocalizedCategory("LC_Behavior")]
		[TypeConverter( typeof( IValueListTypeConverter ) )]
		[ Editor( typeof( ValueListEditor ), typeof( UITypeEditor ) ) ]
		public IValueList ValueList
		{
			get
			{
				// Only attempt to find the control if the control is fully initialized.
				//
				if ( null == this.valueList && null != this.valueListControlName
					 && null != this.Control && !this.Control.Initializing 
					 && !this.Control.Disposing && !this.Control.IsDisposed )
				{
					try
					{
						// The name lookup needs the all-windows UI permission. If it is denied,
						// the name is kept and retried on a later read.
						new UIPermission( UIPermissionWindow.AllWindows ).Assert( );
						
						Control container = this.Control.EditorControlContainer;
						Control control = null;

						if ( null != container )
						{
							control = Utilities.FindContainedControlByName( container, this.valueListControlName );
						}

						if ( control is IValueList )
						{
							this.valueList = control as IValueList;
						}

						// Reset the name now that we have gotten the actual control.
						//
						this.valueListControlName = null;
					}
					catch ( SecurityException )
					{
					}
				}

				// A value list control that has since been disposed is forgotten, so callers never
				// get a disposed control back.
				if ( this.valueList is Control && ((Control)this.valueList).IsDisposed )
					this.valueList = null;

				return this.valueList;
			}

			set
			{
				// The pending name is cleared even when the new value equals the current one. Any
				// set therefore wins over a deserialized name.
				this.valueListControlName = null;

				if ( value != this.valueList )
				{
					this.valueList = value;

					this.NotifyPropChange( PropertyIds.ValueList );
				}
			}
		}

		/// <summary>
		/// Returns true if the ValueList property should be persisted.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
		protected bool ShouldSerializeValueList()
        {
			return this.HasValueList;
        }

		/// <summary>
		/// Resets the ValueList property to its default value.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        public void ResetValueList()
        {
            this.ValueList = null;
        }


		internal bool HasValueList
		{
			get
			{
				// A pending control name counts as having a value list, so the name is still
				// persisted before it has been resolved.
				return null != this.valueList || null != this.valueListControlName;
			}			
		}
		#endregion ValueList

		#region Visible

		/// <summary>
		/// Returns or sets whether the UltraTreeNodeColumn is visible in the UltraTree.
		/// </summary>
		/// <remarks>
		/// <p class="body">The Visible property of UltraTreeNodeColumn indicates whether this column is visible in the UltraTree.</p>
		/// </remarks>
		/// <seealso cref="Infragistics.Win.UltraWinTree.UltraTreeNodeColumn"/>
		/// <seealso cref="Infragistics.Win.UltraWinTree.TreeColumnsCollection"/>
		/// <seealso cref="Infragistics.Win.UltraWinTree.UltraTreeNodeColumn.VisibleResolved"/>
		[LocalizedDescription("LD_P_UltraTreeNodeColumn_Visible")]
		[LocalizedCategory("LC_Behavior")]
		public bool Visible
		{
			get
			{
				return this.visible;
			}

			set
			{
				if( value != this.visible )
				{
					this.visible = value;

					this.NotifyPropChange( PropertyIds.Visible );
				}
			}
		}

		/// <summary>
		/// Returns true if the Visible property should be persisted.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        protected bool ShouldSerializeVisible()
        {
            return UltraTreeNodeColumn.defaultVisible != this.visible;
        }

		/// <summary>
		/// Resets the Visible property to its default value.
		/// </summary>
        [EditorBrowsable( EditorBrowsableState.Advanced )]
        public void ResetVisible()
        {
            this.Visible = UltraTreeNodeColumn.defaultVisible;
        }

		/// <summary>
		/// Returns the resolved value of the Visible property.
		/// </summary>
		[ Browsable( false ), DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden ) ]
		public bool VisibleResolved
		{
			get
			{
				return this.SettingsResolved.Visible;
			}
		}

		#endregion Visible	

		#endregion Public Properties

		#region Internal Properties

		#region DesignMode
		internal bool DesignMode
		{
			get
			{
				// Without a column set and tree, the column is treated as not in design mode.
				if ( this.columnSet == null || this.columnSet.Control == null )
					return false;

				return this.columnSet.Control.IsDesignMode;
			}
		}
		#endregion DesignMode

		#region SettingsResolved
		internal ColumnSettingsResolved SettingsResolved
		{
			get
			{
				// Resolved settings are created lazily once and then kept for the life of the
				// column.
				if ( this.settingsResolved == null )
					this.settingsResolved = new ColumnSettingsResolved( this );

				return this.settingsResolved;
			}
		}
		#endregion SettingsResolved

		#region HeaderLayoutItem
		internal HeaderLayoutItem HeaderLayoutItem
		{
			get
			{
				// The header layout item, cell layout item, metrics and editor owner are each
				// created lazily with this column as owner.
				if ( this.headerLayoutItem == null )
					this.headerLayoutItem = new HeaderLayoutItem( this );

				return this.headerLayoutItem;
			}
		}
		#endregion HeaderLayoutItem


		#region CellLayoutItem
		internal CellLayoutItem CellLayoutItem
		{
			get
			{
				if ( this.cellLayoutItem == null )
					this.cellLayoutItem = new CellLayoutItem( this );

				return this.cellLayoutItem;
			}
		}
		#endregion CellLayoutItem

		#region Metrics
		internal ColumnMetrics Metrics
		{
			get
			{
				if ( null == this.metrics )
					this.metrics = new ColumnMetrics( this );

				return this.metrics;
			}
		}
		#endregion //Metrics

		#region EditorOwner
		internal UltraTreeNodeColumnEditorOwner EditorOwner
		{
			get
			{
				if ( this.editorOwner == null )
					this.editorOwner = new UltraTreeNodeColumnEditorOwner( this );

				return this.editorOwner;
			}
		}
		#endregion EditorOwner

		#region IsFirstVisibleItem

		internal bool IsFirstVisibleItem
		{
			get
			{
				// A column outside any column set is neither the first nor the last visible item.
				if ( this.ColumnSet == null )
					return false;

				// This is a reference check against the set's visible columns.
				return this.ColumnSet.VisibleColumns.First == this;
			}
		}
		#endregion IsFirstVisibleItem

		#region IsLastVisibleItem

		internal bool IsLastVisibleItem
		{
			get
			{
				if ( this.ColumnSet == null )
					return false;

				return this.ColumnSet.VisibleColumns.Last == this;
			}
		}
		#endregion IsLastVisibleItem

		#region IsExpansionIndicatorColumn
		/// <summary>
		/// Returns true if this column is the expansion indicator column of its column set.
		/// </summary>
		internal bool IsExpansionIndicatorColumn
		{
			get
			{
				return columnSet.ExpansionIndicatorColumn == this;
			}
		}
		#endregion // IsExpansionIndicatorColumn

		#region ClonedFromColumn

		internal UltraTreeNodeColumn ClonedFromColumn
		{
			get
			{
				return this.clonedFromColumn;
			}
		}

		internal void SetClonedFromColumn( UltraTreeNodeColumn column )
		{
            // Even if this column is not in a column set, that doesn't mean
            // we cannot clone it.
            //
                this.clonedFromColumn = column;
		}
		#endregion ClonedFromColumn

		#endregion Internal Properties

		#region Public Methods

		#region Reset

		/// <summary>
		/// Resets all properties of this object to their default values. 
		/// </summary>
		public void Reset()
		{
			// Reset all properties to their defaults.
			//
			this.ResetAllowMoving();
			this.ResetAllowSorting();
			this.ResetAutoSizeMode( );
			this.ResetCanShowExpansionIndicator();
			this.ResetCellAppearance();
			this.ResetCellWrapText();
			this.ResetDataType();
			this.ResetEditor();
			this.ResetEditorControl();
			this.ResetFormat();
			this.ResetFormatProvider();
			this.ResetHeaderAppearance();
			this.ResetIsChaptered( );
			// The key and tag are reset by the base class.
			this.ResetKey(); // part of the base class
			this.ResetLayoutInfo();
			this.ResetMapToColumn( );
			this.ResetNullText();
			this.ResetShowSortIndicators();
			this.ResetSortComparer();
			this.ResetSortType();
			this.ResetText();
			this.ResetValueList();
			this.ResetVisible();
			this.ResetTag();
		}
		#endregion Reset

		#region ShouldSerialize

		/// <summary>
		/// Returns true if at least one property has been set on this object that is different from its default value
		/// </summary>
		public bool ShouldSerialize()
		{
			// This short-circuits on the first property that differs from its default.
			return		 this.ShouldSerializeAllowMoving()
						|| this.ShouldSerializeAllowSorting()
						|| this.ShouldSerializeAutoSizeMode()
						|| this.ShouldSerializeCanShowExpansionIndicator()
						|| this.ShouldSerializeCellAppearance()
						|| this.ShouldSerializeCellWrapText()
						|| this.ShouldSerializeDataType()
						|| this.ShouldSerializeEditor()
						|| this.ShouldSerializeEditorControl()
						|| this.ShouldSerializeFormat()
						|| this.ShouldSerializeFormatProvider()
						|| this.ShouldSerializeHeaderAppearance()
						|| this.ShouldSerializeKey()
						|| this.ShouldSerializeLayoutInfo()
						|| this.ShouldSerializeMapToColumn()
						|| this.ShouldSerializeNullText()
						|| this.ShouldSerializeShowSortIndicators()
						|| this.ShouldSerializeSortComparer()
						|| this.ShouldSerializeSortType()
						|| this.ShouldSerializeText()
						|| this.ShouldSerializeValueList()
						|| this.ShouldSerializeVisible()
						|| this.ShouldSerializeTag();
		}
		#endregion ShouldSerialize

		#region PerformAutoResize

		/// <summary>
		/// Changes the width of the column based on the contents of its visible descendants.
		/// </summary>
		public void PerformAutoResize( ColumnAutoSizeMode autoSizeMode )
		{
			// The column must belong to a column set, because resizing is delegated to the set's
			// layout manager.
			this.columnSet.LayoutManager.PerformAutoResize( this, autoSizeMode );
		}

		/// <summary>
		/// Changes the width of the UltraTreeNodes of column based on the contents of its visible descendants.
		/// </summary>
		public void PerformAutoResize( )
		{
			// The parameterless overload sizes by the resolved AutoSizeMode.
			this.columnSet.LayoutManager.PerformAutoResize( this, ColumnAutoSizeMode.Default );
		}

		#endregion //PerformAutoResize

		/// <summary>
		/// Returns a string that represents the current UltraTreeNodeColumn.
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			StringBuilder sb = new StringBuilder();

			// A column without a key is described by its position. That position is -1 when it is
			// not in a columns collection.
			if ( this.Key == null || this.Key.Length == 0 )
				sb.AppendFormat( "Column #{0}" , this.Index );
			else
				sb.AppendFormat( "Key: \"{0}\"", this.Key );

			return sb.ToString();
		}
		#endregion Public Methods

		#region Internal Methods

		#region InitColumnSet
		// This method is used to give the object a reference to the 
		// collection it resides in
		//
		internal void InitColumnSet( UltraTreeColumnSet columnSet )
		{		
			// The column set is replaced without detaching from any previous set.
			this.columnSet = columnSet;
		}
		#endregion InitColumnSet

		#region OnSubObjectPropChanged

		// SubObjectPropChanged
		//
		/// <summary>
		/// Called by a child object when one of its properties changes.
		/// </summary>
		/// <param name="propChange">Identifies the source object and the property that changed on that object.</param>
		/// <remarks>
		/// <p class="body">Properties of sub objects such as Appearance objects, may need to notify the objects that own them of changes to their properties. This procedure is used as an event handler for the a sub object's SubObjectPropChanged event.</p>
		/// </remarks>
		protected override void OnSubObjectPropChanged( PropChangeInfo propChange )
		{
            // Zero stands for "no matching property". Notification below is raised only when one
            // of the branches identified a property.
            PropertyIds prop = PropertyIds.Uninitialized; 
            
			// The source is compared with each holder's root appearance by reference. The cell
			// holder is checked before the header holder, so if both resolve to the same
			// appearance object, only CellAppearance is reported.
			if (		propChange.Source is AppearanceBase
					 && this.HasCellAppearance
					 && propChange.Source == this.cellAppearanceHolder.RootAppearance )
			{
				prop = PropertyIds.CellAppearance;
			}
            else if ( propChange.Source is AppearanceBase
                && this.HasHeaderAppearance
                && propChange.Source == this.headerAppearanceHolder.RootAppearance )
            {
                prop = PropertyIds.HeaderAppearance;
            }
            else if ( null != this.layoutInfo && propChange.Source == this.layoutInfo )
            {
                prop = PropertyIds.LayoutInfo;
            }
            else if ( propChange.PropId is PropertyIds )
                prop = (PropertyIds)propChange.PropId;

			if ( PropertyIds.Uninitialized != prop )
				this.NotifyPropChange( prop, propChange );
			
			// propagate the notification up the line
			//
			base.OnSubObjectPropChanged( propChange );
		}
		#endregion OnSubObjectPropChanged			

		internal UltraTreeNodeColumn Clone( )
		{
			// MemberwiseClone makes a shallow copy, so the clone shares the original's references.
			// That includes the appearance holders, LayoutInfo, and any lazily created layout
			// items, metrics, editor owner or resolved settings, which were all built with the
			// original column passed to them. The back reference set next lets callers map the
			// clone to its source.
			UltraTreeNodeColumn clonedCol = this.MemberwiseClone( ) as UltraTreeNodeColumn;
			clonedCol.SetClonedFromColumn( this );
			return clonedCol;
		}
		#endregion  Internal Methods

		#region ISerializable Implementation

		void ISerializable.GetObjectData( SerializationInfo info, StreamingContext context )
        {
			// Each property is written only when its ShouldSerialize check passes. The
			// deserialization constructor therefore treats every missing entry as the default
			// value.
			if( this.ShouldSerializeAllowMoving() )
				Utils.SerializeProperty( info, "AllowMoving", this.AllowMoving );

			if( this.ShouldSerializeAllowSorting() )
				Utils.SerializeProperty( info, "AllowSorting", this.AllowSorting );

			if( this.ShouldSerializeAutoSizeMode() )
				Utils.SerializeProperty( info, "AutoSizeMode", this.AutoSizeMode );

			if( this.ShouldSerializeCanShowExpansionIndicator() )
				Utils.SerializeProperty( info, "CanShowExpansionIndicator", this.CanShowExpansionIndicator );

			if( this.ShouldSerializeCellAppearance() )
				Utils.SerializeProperty( info, "CellAppearance", this.cellAppearanceHolder );

			if( this.ShouldSerializeCellWrapText() )
				Utils.SerializeProperty( info, "CellWrapText", this.CellWrapText );

			if( this.ShouldSerializeDataType() )
				Utils.SerializeProperty( info, "DataType", this.DataType );

			if( this.ShouldSerializeEditor() )
				Utils.SerializeProperty( info, "Editor", this.Editor );

			// We just need the name of the control, didn't save the entire control.
			//
			if( this.ShouldSerializeEditorControl() )
				Utils.SerializeProperty( info, "EditorControlName", this.EditorControl.Name );
			else if ( null != this.editorControlName && this.editorControlName.Length > 0 )
				Utils.SerializeProperty( info, "EditorControlName", this.editorControlName );

			if( this.ShouldSerializeFormat() )
				Utils.SerializeProperty( info, "Format", this.Format );

			// A format provider whose runtime type is not marked serializable is skipped, so this
			// column can still be serialized when such a provider is assigned.
			if( this.ShouldSerializeFormatProvider() && this.FormatProvider.GetType().IsSerializable )
				Utils.SerializeProperty( info, "FormatProvider", this.FormatProvider );

			if( this.ShouldSerializeHeaderAppearance() )
				Utils.SerializeProperty( info, "HeaderAppearance", this.headerAppearanceHolder );

			if ( this.ShouldSerializeIsChaptered() )
                Utils.SerializeProperty( info, "IsChaptered", this.IsChaptered );

			if( this.ShouldSerializeKey() )
				Utils.SerializeProperty( info, "Key", this.Key );

			if( this.ShouldSerializeLayoutInfo() )
				Utils.SerializeProperty( info, "LayoutInfo", this.LayoutInfo );

			if ( this.ShouldSerializeMapToColumn() )
				Utils.SerializeProperty( info, "MapToColumn", this.MapToColumn );

			if( this.ShouldSerializeNullText() )
				Utils.SerializeProperty( info, "NullText", this.NullText );

			if( this.ShouldSerializeShowSortIndicators() )
				Utils.SerializeProperty( info, "ShowSortIndicators", this.ShowSortIndicators );

			if( this.ShouldSerializeSortComparer() )
				Utils.SerializeProperty( info, "SortComparer", this.SortComparer );

			if( this.ShouldSerializeSortType() )
				Utils.SerializeProperty( info, "SortType", this.SortType );

			if( this.ShouldSerializeText() )
				Utils.SerializeProperty( info, "Text", this.Text );

			// A value list that is a control is saved by name only, and so is a pending unresolved
			// name. Reading ValueList here can itself resolve the pending name first.
			if( this.ShouldSerializeValueList() )
			{
				// We don't want to save the entire ValueList when it's one of the control.
				//
				if ( this.ValueList is Control )
					Utils.SerializeProperty( info, "ValueListControlName", ((Control)this.ValueList).Name );
				else if ( null != this.valueListControlName )
					Utils.SerializeProperty( info, "ValueListControlName", this.valueListControlName );
			}

			if( this.ShouldSerializeVisible() )
				Utils.SerializeProperty( info, "Visible", this.Visible );

			if( this.ShouldSerializeTag() )
				this.SerializeTag( info, "Tag" );

			// Derived classes add their own entries through this virtual overload after the base
			// entries are written.
			GetObjectData( info, context );
		}
		
		/// <summary>
		/// Deserialization ctor
		/// </summary>
		/// <param name="info"></param>
		/// <param name="context"></param>
		protected UltraTreeNodeColumn( SerializationInfo info, StreamingContext context ) 
		{
			// Every field is set to its default here. Reset below then brings public state to
			// defaults before any saved entries are applied.
			this.columnSet = null;
			this.allowSorting = DefaultableBoolean.Default;
			this.allowMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.Default;
			this.canShowExpansionIndicator = DefaultableBoolean.Default;
			this.cellAppearanceHolder = null;
            this.dataType = UltraTreeNodeColumn.defaultDataType;
			this.editor = null;
			this.editorControl = null;
			this.editorControlName = null;
			this.format = String.Empty;
			this.formatProvider = null;
			this.headerAppearanceHolder = null;
			this.valueList = null;
			this.visible = UltraTreeNodeColumn.defaultVisible;
			this.cellWrapText = DefaultableBoolean.Default;
			this.showSortIndicators = DefaultableBoolean.Default;
			this.sortComparer = null;
			this.sortType = SortType.None;
			this.layoutInfo = null;
			this.nullText = String.Empty;
			this.settingsResolved = null;
			this.headerLayoutItem = null;
			this.cellLayoutItem = null;
            this.text = String.Empty;
			this.metrics = null;
			this.editorOwner = null;
			this.clonedFromColumn = null;

			this.isChaptered = false;
			this.isSpanResizing = false;
			this.mapToColumn = string.Empty;
			this.autoSizeMode = ColumnAutoSizeMode.Default;
			this.valueListControlName = null;

			//	When deserializing, all properties are initialized to default values.
			this.Reset();

			// Enumerate the desrialized state information and update the new 
			// instance accordingly
			//
			foreach( SerializationEntry entry in info )
			{
                switch ( entry.Name )
				{
					case "AllowMoving":
						this.allowMoving = (Infragistics.Win.Layout.GridBagLayoutAllowMoving)Utils.DeserializeProperty( entry, typeof(Infragistics.Win.Layout.GridBagLayoutAllowMoving), this.allowMoving );
						break;

					case "AllowSorting":
						this.allowSorting = (DefaultableBoolean)Utils.DeserializeProperty( entry, typeof(DefaultableBoolean), this.allowSorting );
						break;

					case "AutoSizeMode":
						this.autoSizeMode = (ColumnAutoSizeMode)Utils.DeserializeProperty( entry, typeof(ColumnAutoSizeMode), this.autoSizeMode );
						break;

					case "CanShowExpansionIndicator":
						this.canShowExpansionIndicator = (DefaultableBoolean)Utils.DeserializeProperty( entry, typeof(DefaultableBoolean), this.canShowExpansionIndicator );
						break;

					case "CellAppearance":
						// A saved appearance holder replaces the field with no event handler
						// attached. The SubObjectPropChanged wiring is added in OnDeserialization
						// once the whole graph exists.
						this.cellAppearanceHolder = (AppearanceHolder)Utils.DeserializeProperty( entry, typeof(AppearanceHolder), null );
						break;

					case "CellWrapText":
						this.cellWrapText = (DefaultableBoolean)Utils.DeserializeProperty( entry, typeof(DefaultableBoolean), this.cellWrapText );
						break;

					case "DataType":
                        this.dataType = (Type)Utils.DeserializeProperty( entry, typeof(Type), dataType );
						break;

					case "Editor":
						this.editor = (EmbeddableEditorBase)Utils.DeserializeProperty( entry, typeof(EmbeddableEditorBase), this.editor );
						break;

					case "EditorControlName":
						this.editorControlName = (string)Utils.DeserializeProperty( entry, typeof(string), this.editorControlName );
						break;

					case "Format":
						this.format = (String)Utils.DeserializeProperty( entry, typeof(String), this.format );
						break;

					case "FormatProvider":
						this.formatProvider = (IFormatProvider)Utils.DeserializeProperty( entry, typeof(IFormatProvider), this.formatProvider );
						break;

					case "HeaderAppearance":
						this.headerAppearanceHolder = (AppearanceHolder)Utils.DeserializeProperty( entry, typeof(AppearanceHolder), null );
						break;

					case "IsChaptered":
						this.isChaptered = (bool)Utils.DeserializeProperty( entry, typeof( bool ), false );
						break;

					case "Key":
						// Key goes through the base property, unlike the other entries, which are
						// assigned to fields.
						this.Key = (String) Utils.DeserializeProperty( entry, typeof(String), this.Key );
						break;

					case "LayoutInfo":
						this.layoutInfo = (UltraTreeNodeLayoutInfo)Utils.DeserializeProperty( entry, typeof(UltraTreeNodeLayoutInfo), this.layoutInfo );
						break;

					case "MapToColumn":
						this.mapToColumn = (string)Utils.DeserializeProperty( entry, typeof(string), this.mapToColumn );
						break;

					case "NullText":
						this.nullText = (String)Utils.DeserializeProperty( entry, typeof(String), this.nullText );
						break;

					case "ShowSortIndicators":
						this.showSortIndicators = (DefaultableBoolean)Utils.DeserializeProperty( entry, typeof(DefaultableBoolean), this.showSortIndicators );
						break;

					case "SortComparer":
						this.sortComparer = (IComparer)Utils.DeserializeProperty( entry, typeof(IComparer), this.sortComparer );
						break;

					case "SortType":
						this.sortType = (SortType)Utils.DeserializeProperty( entry, typeof(SortType), this.sortType );
						break;

					case "Text":
						this.text = (String)Utils.DeserializeProperty( entry, typeof(String), this.text );
						break;

					case "ValueListControlName":
						// A value list is only ever restored as a control name. It is resolved to
						// the actual control on the first ValueList read after the tree finishes
						// initializing.
						this.valueListControlName = (string)Utils.DeserializeProperty( entry, typeof(string), null );
						break;

					case "Visible":
						this.visible = (bool)Utils.DeserializeProperty( entry, typeof(bool), this.visible );
						break;

					case "Tag":
						// The tag is read from the SerializationInfo by name rather than from this
						// entry's value.
						this.DeserializeTag( info, "Tag" );
						break;
				}
			}
		}

        /// <summary>
        /// Called when the UltraTreeNodeColumn is serialized.
		/// </summary>
		/// <param name="info"></param>
		/// <param name="context"></param>
		protected virtual void GetObjectData( SerializationInfo info, StreamingContext context ) 
		{
		}
		#endregion ISerializable Implementation

		#region IDeserializationCallback Implementation

		void IDeserializationCallback.OnDeserialization( object sender )
		{
            // LayoutInfo is deserialized without its owning column, so the back reference is
            // restored before it is hooked for change notifications.
            if ( null != this.layoutInfo )
            {
                this.layoutInfo.InitColumn( this );
                this.layoutInfo.SubObjectPropChanged += new PropChangeEventHandler( this.SubObjectPropChangeHandler );
            }

			if ( null != this.cellAppearanceHolder )
				this.cellAppearanceHolder.SubObjectPropChanged += new PropChangeEventHandler( this.SubObjectPropChangeHandler );

			if ( null != this.headerAppearanceHolder )
				this.headerAppearanceHolder.SubObjectPropChanged += new PropChangeEventHandler( this.SubObjectPropChangeHandler );

			// The virtual hook runs last, after all sub-objects are rewired, so derived classes
			// see a fully connected column.
			this.OnDeserialization();
		}

        /// <summary>
        /// Called when the UltraTreeNodeColumn is deserialized.
		/// </summary>
		protected virtual void OnDeserialization()
		{
		}
		#endregion IDeserializationCallback Implementation

		#region ISelectableItem Implementation

		#region (Explicit)IsSelected
		bool ISelectableItem.IsSelected
		{
			get
			{
				// A column reports itself as always selected. Whether it takes part in selection
				// is decided by IsSelectable.
				return true;
			}
		}
		#endregion (Explicit)IsSelected

		#region (Explicit)IsSelectable
		bool ISelectableItem.IsSelectable
		{
			get
			{
				// Selecting and dragging a column header both follow the resolved AllowMoving
				// setting.
				return this.SettingsResolved.AllowMoving;
			}
		}
		#endregion (Explicit)IsSelectable

		#region (Explicit)IsDraggable
		bool ISelectableItem.IsDraggable
		{
			get
			{
				return this.SettingsResolved.AllowMoving;
			}
		}
		#endregion (Explicit)IsDraggable

		#region (Explicit)IsTabStop
		bool ISelectableItem.IsTabStop
		{
			get
			{
				// Columns are never tab stops.
				return false;
			}
		}
		#endregion (Explicit)IsTabStop
		#endregion ISelectableItem Implementation

		#region IAdjustableLayoutItem Implementation

		#region SupportsLeftRightAdjustmentsFromPoint

		bool IAdjustableLayoutItem.SupportsLeftRightAdjustmentsFromPoint( Point point, bool header )
		{
			UltraTree tree = this.Control;

			// Span resize mode uses its own set of resolved flags. Header and cell are checked
			// separately, depending on which was hit.
			if ( null != tree && tree.GridBagLayoutDragManager.IsInSpanResizeMode )
			{
				if ( header && !this.SettingsResolved.CanSpanResizeHeaderHorizontal )
					return false;

				if ( !header && !this.SettingsResolved.CanSpanResizeCellHorizontal )
					return false;
			}
			else
			{
				if ( header && !this.SettingsResolved.CanResizeHeaderHorizontal )
					return false;

				if ( !header && !this.SettingsResolved.CanResizeCellHorizontal )
					return false;
			}

			return true;
		}
		#endregion // SupportsLeftRightAdjustmentsFromPoint

		#region SupportsUpDownAdjustmentsFromPoint

		bool IAdjustableLayoutItem.SupportsUpDownAdjustmentsFromPoint( Point point, bool header )
		{
			UltraTree tree = this.Control;

			// This mirrors the horizontal check, but uses the vertical resolved flags for both
			// span and normal resizing.
			if ( null != tree && tree.GridBagLayoutDragManager.IsInSpanResizeMode )
			{
				if ( header && !this.SettingsResolved.CanSpanResizeHeaderVertical )
					return false;

				if ( !header && !this.SettingsResolved.CanSpanResizeCellVertical )
					return false;
			}
			else
			{
				if ( header && !this.SettingsResolved.CanResizeHeaderVertical )
					return false;

				if ( !header && !this.SettingsResolved.CanResizeCellVertical )
					return false;
			}

			return true;
		}
		#endregion // SupportsUpDownAdjustmentsFromPoint

		#region ApplyAdjustment

		void IAdjustableLayoutItem.ApplyAdjustment( Point delta, UIElement dragElement )
		{
			// A span resize ends here. The flag is cleared first so a later plain resize does not
			// go down this path. The drop uses the current mouse position rather than the
			// accumulated delta.
			if ( this.isSpanResizing )
			{
				this.isSpanResizing = false;

				UltraTree tree = this.Control;

				Point point = tree.PointToClient( System.Windows.Forms.Control.MousePosition );

				tree.GridBagLayoutDragManager.ColumnSpanResizeDragEnd( point, dragElement, 
					this.HeaderLayoutItem, this.CellLayoutItem );
			}
			else 
				this.ColumnSet.LayoutManager.ResizeColumn( dragElement, delta );
		}
		#endregion // ApplyAdjustment


		#region GetAdjustmentRange
		void IAdjustableLayoutItem.GetAdjustmentRange( Point point, out UIElementAdjustmentRangeParams range,
			UIElement element, LayoutItemResizeDirection resizeDirection )
		{
			this.LayoutInfo.GetAdjustmentRange( element, point, resizeDirection, out range );

			// During span resizing the normal adjustment bars are hidden, and only the up-limit
			// computed below constrains the drag.
			if ( this.isSpanResizing )
			{
				// Don't allow the left right adjustment in span resize mode.
				//
				range.leftRightAdjustmentBar = Rectangle.Empty;
				// Don't allow the up down adjustment bar either in span resize mode.
				//
				range.upDownAdjustmentBar     = Rectangle.Empty;

				ILayoutItem spanningLayoutItem = null;
					
				// Cell elements span with the cell layout item, and any other element uses the
				// header layout item.
				if ( ( element is UltraTreeNodeCellUIElement ) )
					spanningLayoutItem = this.CellLayoutItem;
				else
					spanningLayoutItem = this.HeaderLayoutItem;

				// The limit is (top + minimum height) - bottom, capped at 0. For example, top 100,
				// bottom 160 and minimum height 20 give -40, so the edge can move up 40 pixels. An
				// element already at its minimum height gives 0 and cannot shrink.
				if ( null != spanningLayoutItem )
					// Allow the span up down resize if the height of the element is greater than minimum 
					// height we can resize the element to.
					//
					range.maxDeltaUp   = Math.Min( 0, element.Rect.Top + spanningLayoutItem.MinimumSize.Height - element.Rect.Bottom );
			}
		}
		#endregion // GetAdjustmentRange
		
		#region CanStartAdjustment

		bool IAdjustableLayoutItem.CanStartAdjustment( MouseEventArgs e, bool allowSpanResize, System.Windows.Forms.Orientation resizeDirection, UIElement element )
		{
			UltraTree tree = this.Control;

			// Only while the drag manager is in span resize mode does this method do anything.
			// Outside that mode it always allows the adjustment.
			if ( null != tree && tree.GridBagLayoutDragManager.IsInSpanResizeMode )
			{
				if ( allowSpanResize )
				{
					// The flag is set before the drag starts, so the move, apply and abort
					// callbacks route to the span resize logic for this drag.
					this.isSpanResizing = true;

					bool spanHorizontalResizing = System.Windows.Forms.Orientation.Horizontal == resizeDirection;

					this.Control.GridBagLayoutDragManager.ColumnSpanResizeDragStart( this,
						spanHorizontalResizing, element );
				}
				else
					return false;
			}

			return true;
		}
		#endregion CanStartAdjustment

		#region OnNewDeltaX

		void IAdjustableLayoutItem.OnNewDeltaX( int newDeltaX, UIElement element )
		{
			UltraTree tree = this.Control;

			// While span resizing, the drag manager is driven by the current mouse position
			// converted to tree client coordinates, and the delta is not used. Outside span
			// resizing nothing happens here.
			if ( this.isSpanResizing )
			{
				Point point = tree.PointToClient( System.Windows.Forms.Control.MousePosition );

				tree.GridBagLayoutDragManager.ColumnSpanResizeDragMove( point, element, 
					this.HeaderLayoutItem, this.CellLayoutItem );
			}
		}
		#endregion // OnNewDeltaX
		
		#region OnNewDeltaY

		void IAdjustableLayoutItem.OnNewDeltaY( int newDeltaY, UIElement element )
		{
			UltraTree tree = this.Control;

			// This follows the same rule as OnNewDeltaX. The vertical span move is also driven by
			// the mouse position, not by the delta parameter.
			if ( this.isSpanResizing )
			{
				Point point = tree.PointToClient( System.Windows.Forms.Control.MousePosition );

				tree.GridBagLayoutDragManager.ColumnSpanResizeDragMove( point, element, 
					this.HeaderLayoutItem, this.CellLayoutItem );
			}
		}
		#endregion // OnNewDeltaY

		#region GetAdjustableCursor

		System.Windows.Forms.Cursor IAdjustableLayoutItem.GetAdjustableCursor( Point point, bool allowSpanResize, LayoutItemResizeDirection resizeDirection )
		{
			UltraTree tree = this.Control;

			if ( allowSpanResize && null != tree && tree.GridBagLayoutDragManager.IsInSpanResizeMode )
			{
				// Span resizing has no diagonal form, so a null cursor is returned and the
				// caller's default cursor applies.
				if ( LayoutItemResizeDirection.Diagnonal == resizeDirection )
					// The span resize is not supported for the diagnoal spanning situations.
					//
					return null;
				else if ( LayoutItemResizeDirection.UpDown == resizeDirection )
					return tree.SpanResizeCursorVert;
				else
					return tree.SpanResizeCursorHorz;
			}

			// Null is returned whenever span resizing is not in effect, leaving the cursor choice
			// to the caller.
			return null;
		}
		#endregion GetAdjustableCursor

		#region OnElementAdjustmentAborted

		void IAdjustableLayoutItem.OnElementAdjustmentAborted( )
		{
			// An aborted span drag clears the flag and tells the drag manager to abort. Otherwise
			// the next adjustment would be treated as a span drop.
			if ( this.isSpanResizing )
			{
				this.isSpanResizing = false;

				this.Control.GridBagLayoutDragManager.ColumnSpanResizeDragAbort( );
			}
		}
		#endregion OnElementAdjustmentAborted
		#endregion  IAdjustableLayoutItem Implementation

		#region IValueListsCollectionProvider Implementation

		System.Windows.Forms.Control IValueListsCollectionProvider.Control
		{
			get
			{
				// The provider's control is the owning tree, and it is null when the column has no
				// column set.
				return this.Control;
			}
		}

		ValueListsCollection IValueListsCollectionProvider.ValueLists
		{
			get
			{
				// Named value lists are not supported on tree columns.
				return null;
			}
		}

		#endregion // IValueListsCollectionProvider Implementation

		#region Dispose

		/// <summary>
		/// Called when the object is disposed.
		/// </summary>
		protected override void OnDispose()
		{
			// Each handler is removed with a new delegate for the same instance method. Delegate
			// equality makes this detach the handler added in the getters or in OnDeserialization.
			if ( null != this.layoutInfo )
			{
				this.layoutInfo.SubObjectPropChanged -= new PropChangeEventHandler( this.SubObjectPropChangeHandler );
				// LayoutInfo is disposed as well as detached. The appearance holders are only
				// detached and dropped.
				this.layoutInfo.Dispose( );
				this.layoutInfo = null;
			}

			if ( null != this.cellAppearanceHolder )
			{
				this.cellAppearanceHolder.SubObjectPropChanged -= new PropChangeEventHandler( this.SubObjectPropChangeHandler );
				this.cellAppearanceHolder = null;
            }

            if (null != this.headerAppearanceHolder)
            {
                this.headerAppearanceHolder.SubObjectPropChanged -= new PropChangeEventHandler(this.SubObjectPropChangeHandler);
                this.headerAppearanceHolder = null;
            }

		}
		#endregion // Dispose

		#region UltraTreeNodeColumnTypeConverter
		/// <summary>
		/// TypeConverter class for UltraTreeNodeColumn objects.
		/// </summary>
		public sealed class UltraTreeNodeColumnTypeConverter : ExpandableObjectConverter
		{
			/// <summary>
			/// Returns whether this converter can convert the object to the specified type.
			/// </summary>
			/// <param name="context">An ITypeDescriptorContext that provides a format context.</param>
			/// <param name="destinationType">A Type that represents the type you want to convert to.</param>
			/// <returns>true if conversion is possible, otherwise false.</returns>
			public override bool CanConvertTo( ITypeDescriptorContext context, Type destinationType )
			{
				// Offering an InstanceDescriptor conversion lets the designer generate constructor
				// code for columns.
				if ( destinationType == typeof( InstanceDescriptor ) )
					return true;

				return base.CanConvertTo( context, destinationType );
			}
			
			/// <summary>
			/// Converts the given value object to the specified type, using the specified context and culture information.
			/// </summary>
			/// <param name="context">An ITypeDescriptorContext that provides a format context.</param>
			/// <param name="culture">A CultureInfo. If null is passed, the current culture is assumed.</param>
			/// <param name="value">The Object to convert.</param>
			/// <param name="destinationType">The Type to convert the value parameter to.</param>
			/// <returns>An Object that represents the converted value.</returns>
			public override object ConvertTo( ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType )
			{
				if ( null == destinationType )
				{
					throw new ArgumentNullException( Shared.SR.GetString("LE_ArgumentNullException_17") );
				}

				//	This converts the column into a call to its parameterless constructor.
				//	The resulting initialization code will recreate the column
				//	entirely, rather than cloning the one that's been previously 
				//	deserialized.
				//
				if ( destinationType == typeof( InstanceDescriptor ) && value is UltraTreeNodeColumn )
				{
					// The runtime type is used, so a derived column needs its own public
					// parameterless constructor to be emitted as an InstanceDescriptor. Without
					// one, conversion falls through to the base converter.
					Type type = value.GetType();
					ConstructorInfo constructor = type.GetConstructor( new Type[0] );

					if ( null != constructor )
						return new InstanceDescriptor( constructor, new object[0], false );
				}

				return base.ConvertTo( context, culture, value, destinationType );
			}		
		};
		#endregion UltraTreeNodeColumnTypeConverter
	}
}
