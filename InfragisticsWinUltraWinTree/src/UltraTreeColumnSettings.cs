using System;
using System.Windows.Forms;
using System.Drawing;
using Infragistics.Shared;
using Infragistics.Shared.Serialization;
using Infragistics.Win;
using Infragistics.Win.UltraWinTree;
using Infragistics.Win.UltraWinTree.Design;
using Infragistics.Win.Layout;
using System.Drawing.Design;
using System.Runtime.Serialization;
using System.ComponentModel;

namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
	/// Settings for Column and ColumnSets.
	/// </summary>
	[System.ComponentModel.TypeConverter( typeof(ExpandableObjectConverter)), Serializable()]
	public class UltraTreeColumnSettings : SubObjectBase, ISerializable, IDeserializationCallback
	{
		private const NodeLayoutLabelStyle  defaultLabelStyle = NodeLayoutLabelStyle.Separate;
		private const ShowBandNodes         defaultShowBandNodes = ShowBandNodes.OnlyForSiblingBands;
		private const bool                  defaultAutoGenerateColumnSets = true;
		private const Keys                  defaultMultiSortModifierKey = Keys.Shift;

		#region Member Variables

		private UltraTree owningControl = null;

		private DefaultableBoolean              allowSorting                          = DefaultableBoolean.Default;
		private GridBagLayoutAllowMoving        allowColMoving                        = GridBagLayoutAllowMoving.Default;
		private LayoutSizing                    allowCellSizing                       = LayoutSizing.Default;
		private LayoutSizing                    allowLabelSizing                      = LayoutSizing.Default;

		private AppearanceHolder                cellAppearanceHolder                  = null;

		private DefaultableBoolean              cellWrapText                          = DefaultableBoolean.Default;

		private AppearanceHolder                columnHeaderAppearanceHolder          = null;

		private DefaultableBoolean              columnHeaderWrapText                  = DefaultableBoolean.Default;
		private NodeLayoutLabelPosition         labelPosition                         = NodeLayoutLabelPosition.Default;
		private NodeLayoutLabelStyle            labelStyle                            = NodeLayoutLabelStyle.Default;
		private UltraTreeColumnSet              rootColumnSet                         = null;
		private int                             rootColumnSetIndex                    = -1;
		private ShowBandNodes                   showBandNodes                         = ShowBandNodes.OnlyForSiblingBands;
		private DefaultableBoolean              showSortIndicators                    = DefaultableBoolean.Default;
		private ColumnSetsCollection            columnSets                            = null;
		private AutoFitColumns                  autoFitColumns                        = AutoFitColumns.None;
		private String                          nullText                              = String.Empty;

		private System.Drawing.Size             columnHeaderImageSize                 = ColumnSettingsUltimateDefaults.ColumnHeaderImageSize;

		private UIElementBorderStyle            borderStyleCell                       = UIElementBorderStyle.Default;
		private UIElementBorderStyle            borderStyleColumnHeader               = UIElementBorderStyle.Default;
		private GridBagLayoutAllowSpanSizing    allowCellSpanSizing                   = GridBagLayoutAllowSpanSizing.Default;
		private GridBagLayoutAllowSpanSizing    allowLabelSpanSizing                  = GridBagLayoutAllowSpanSizing.Default;
		private bool                            autoGenerateColumnSets                = defaultAutoGenerateColumnSets;
		private ColumnSettingsSettingsResolved	settingsResolved                      = null;
		private Keys                            multiSortModifierKey                  = defaultMultiSortModifierKey;
		private HeaderStyle                     headerStyle                           = HeaderStyle.Default;
		private ColumnAutoSizeMode              columnAutoSizeMode                    = ColumnAutoSizeMode.Default;


		#endregion Member Variables 

		#region Constructors

		/// <summary>
		/// Public Constructor.
		/// </summary>
		public UltraTreeColumnSettings()
			: base()
		{
		}
		#endregion Constructors

		#region Constructor for Internal Use

		internal UltraTreeColumnSettings( UltraTree owningControl )
			: base()
		{
			this.owningControl = owningControl;
		}

		#endregion Constructor for Internal Use 

		#region Public Properties

            #region AllowCellSizing


		/// <summary>
		/// Returns or sets the event handling for the width of the cells in the Label area.
		/// </summary>
		/// <remarks>
		/// <p class="body">Use the AllowCellSizing property to return or set the end-user's ability to change the widths of the
		/// cells in the Label area of the control.</p>
		/// </remarks>
		[ LocalizedDescription("LD_P_UltraTreeColumnSettings_AllowCellSizing") ]
		[ LocalizedCategory("LC_Behavior") ]
		public LayoutSizing AllowCellSizing 
		{
			get
			{
				return this.allowCellSizing;
			}

			set
			{
				if ( value != this.allowCellSizing )
				{
					this.allowCellSizing = value;
					this.NotifyPropChange( PropertyIds.AllowCellSizing );
				}
			}
		}
		
		/// <summary>
		/// Called to determine whether to persist allowCellSizing     
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		protected bool ShouldSerializeAllowCellSizing()
		{
			return LayoutSizing.Default != this.allowCellSizing;
		}

		/// <summary>
		/// Called to reset AllowCellSizing to its default value
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		public void ResetAllowCellSizing()
		{
			this.AllowCellSizing = LayoutSizing.Default;
		}

		#endregion AllowCellSizing		

            #region AllowCellSpanSizing

		/// <summary>
		/// Returns or sets the event handling for the spanning of the cells in the Label area.
		/// </summary>
		/// <remarks>
		/// <p class="body">Use the AllowCellSpanSizing property to return or set the end-user's ability to change the spanning of the
		/// cells in the Label area of the control.</p>
		/// </remarks>

		[ LocalizedDescription("LD_P_UltraTreeColumnSettings_AllowCellSpanSizing") ]
		[ LocalizedCategory("LC_Behavior") ]
		public GridBagLayoutAllowSpanSizing AllowCellSpanSizing 
		{
			get
			{
				return this.allowCellSpanSizing;
			}

			set
			{
				if ( value != this.allowCellSpanSizing )
				{
					this.allowCellSpanSizing = value;
					this.NotifyPropChange( PropertyIds.AllowCellSpanSizing );
				}
			}
		}
		
		/// <summary>
		/// Called to determine whether to persist allowCellSpanSizing     
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		protected bool ShouldSerializeAllowCellSpanSizing()
		{
			return GridBagLayoutAllowSpanSizing.Default != this.allowCellSpanSizing;
		}

		/// <summary>
		/// Called to reset AllowCellSpanSizing to its default value
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		public void ResetAllowCellSpanSizing()
		{
			this.AllowCellSpanSizing = GridBagLayoutAllowSpanSizing.Default;
		}

		#endregion AllowCellSpanSizing		

            #region AllowColMoving

		/// <summary>
		/// Returns or sets the event handling for the movement of the Cells.
		/// </summary>
		/// <remarks>
		/// <p class="body">Use the AllowColMoving property to return or set the end-user's ability to change the position of the
		/// cells in the Label area of the control.</p>
		/// </remarks>
		[ LocalizedDescription("LD_P_UltraTreeColumnSettings_AllowColMoving") ]
		[ LocalizedCategory("LC_Behavior") ]
		public GridBagLayoutAllowMoving AllowColMoving 
		{
			get
			{
				return this.allowColMoving;
			}

			set
			{
				if ( value != this.allowColMoving )
				{
					this.allowColMoving = value;
					this.NotifyPropChange( PropertyIds.AllowColMoving );
				}
			}
		}
		
		/// <summary>
		/// Called to determine whether to persist allowColMoving     
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		protected bool ShouldSerializeAllowColMoving()
		{
			return GridBagLayoutAllowMoving.Default != this.allowColMoving;
		}

		/// <summary>
		/// Called to reset AllowColMoving to its default value
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		public void ResetAllowColMoving()
		{
			this.AllowColMoving = GridBagLayoutAllowMoving.Default;
		}

		#endregion AllowColMoving		

            #region AllowLabelSizing

		/// <summary>
		/// Returns or sets whether the user can change the size of the Label area.
		/// </summary>
		/// <remarks>
		/// <p class="body">Use the AllowLabelSizing property to return or set the end-user's ability to change the width of the
		/// Label area of the control.</p>
		/// </remarks>
		[ LocalizedCategory("LC_Behavior") ]
		[ LocalizedDescription("LD_P_UltraTreeColumnSettings_AllowLabelSizing") ]
		public LayoutSizing AllowLabelSizing 
		{
			get
			{
				return this.allowLabelSizing;
			}

			set
			{
				if ( value != this.allowLabelSizing )
				{
					this.allowLabelSizing = value;
					this.NotifyPropChange( PropertyIds.AllowLabelSizing );
				}
			}
		}
		
		/// <summary>
		/// Called to determine whether to persist allowLabelSizing     
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		protected bool ShouldSerializeAllowLabelSizing()
		{
			return LayoutSizing.Default != this.allowLabelSizing;
		}

		/// <summary>
		/// Called to reset AllowLabelSizing to its default value
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		public void ResetAllowLabelSizing()
		{
			this.AllowLabelSizing = LayoutSizing.Default;
		}

		#endregion AllowLabelSizing

            #region AllowLabelSpanSizing

		/// <summary>
		/// Returns or sets whether the user can change the span of the Label area.
		/// </summary>
		/// <remarks>
		/// <p class="body">Use the AllowLabelSpanSizing property to return or set the end-user's ability to change the spanning of the
		/// Label area of the control.</p>
		/// </remarks>
		[ LocalizedCategory("LC_Behavior") ]
		[ LocalizedDescription("LD_P_UltraTreeColumnSettings_AllowLabelSpanSizing") ]
		public GridBagLayoutAllowSpanSizing AllowLabelSpanSizing 
		{
			get
			{
				return this.allowLabelSpanSizing;
			}

			set
			{
				if ( value != this.allowLabelSpanSizing )
				{
					this.allowLabelSpanSizing = value;
					this.NotifyPropChange( PropertyIds.AllowLabelSpanSizing );
				}
			}
		}
		
		/// <summary>
		/// Called to determine whether to persist allowLabelSpanSizing     
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		protected bool ShouldSerializeAllowLabelSpanSizing()
		{
			return GridBagLayoutAllowSpanSizing.Default != this.allowLabelSpanSizing;
		}

		/// <summary>
		/// Called to reset AllowLabelSpanSizing to its default value
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		public void ResetAllowLabelSpanSizing()
		{
			this.AllowLabelSpanSizing = GridBagLayoutAllowSpanSizing.Default;
		}

		#endregion AllowLabelSpanSizing

            #region AllowSorting


		/// <summary>
		/// Returns or sets whether the cells can be sorted.
		/// </summary>
		/// <remarks>
		/// <p class="body">Use the AllowSorting property to return or set the end-user's ability to sort the cells in the
		/// Label area of the control.</p>
		/// </remarks>
		[ LocalizedCategory("LC_Behavior") ]
		[ LocalizedDescription("LD_P_UltraTreeColumnSettings_AllowSorting") ]
		public DefaultableBoolean AllowSorting 
		{
			get
			{
				return this.allowSorting;
			}

			set
			{
				if ( value != this.allowSorting )
				{
					this.allowSorting = value;
					this.NotifyPropChange( PropertyIds.AllowSorting );
				}
			}
		}
		
		/// <summary>
		/// Called to determine whether to persist allowSorting     
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		protected bool ShouldSerializeAllowSorting()
		{
			return DefaultableBoolean.Default != this.allowSorting;
		}

		/// <summary>
		/// Called to reset AllowSorting to its default value
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		public void ResetAllowSorting()
		{
			this.AllowSorting = DefaultableBoolean.Default;
		}

		#endregion AllowSorting    

            #region AutoFitColumns

		/// <summary>
		/// Returns or sets whether the columns are automatically sized to fit the control.
		/// </summary>
		 
		[ LocalizedCategory("LC_Behavior") ]
		[ LocalizedDescription("LD_P_UltraTreeColumnSettings_AutoFitColumns") ]
		public AutoFitColumns AutoFitColumns 
		{
			get
			{
				return this.autoFitColumns;
			}

			set
			{
				if ( value != this.autoFitColumns )
				{
					this.autoFitColumns = value;
					this.NotifyPropChange( PropertyIds.AutoFitColumns );
				}
			}
		}
		
		/// <summary>
		/// Called to determine whether to persist autoFitColumns     
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		protected bool ShouldSerializeAutoFitColumns()
		{
			return AutoFitColumns.None != this.autoFitColumns;
		}

		/// <summary>
		/// Called to reset AutoFitColumns to its default value
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		public void ResetAutoFitColumns()
		{
			this.AutoFitColumns = AutoFitColumns.None;
		}

		#endregion AutoFitColumns		





            #region AutoGenerateColumnSets

		/// <summary>
		/// Returns or sets whether column sets are automatically generated when ColumnSets is empty upon binding.
		/// </summary>
		 
		[ LocalizedCategory("LC_Behavior") ]
		[ LocalizedDescription("LD_P_UltraTreeColumnSettings_AutoGenerateColumnSets") ]
		[ DesignerSerializationVisibility( DesignerSerializationVisibility.Visible ) ]
		public bool AutoGenerateColumnSets 
		{
			get
			{
				return this.autoGenerateColumnSets;
			}

			set
			{
				if ( value != this.autoGenerateColumnSets )
				{
					this.autoGenerateColumnSets = value;
					this.NotifyPropChange( PropertyIds.AutoGenerateColumnSets );
				}
			}
		}

		/// <summary>
		/// Called to determine whether to persist autoGenerateColumnSets.
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		public  bool ShouldSerializeAutoGenerateColumnSets()
		{
			return defaultAutoGenerateColumnSets != this.autoGenerateColumnSets;
		}

		/// <summary>
		/// Called to reset AutoGenerateColumnSets to its default value.
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		public void ResetAutoGenerateColumnSets()
		{
			this.AutoGenerateColumnSets = true;
		}

		#endregion AutoGenerateColumnSets






            #region BorderStyleCell


		/// <summary>
		/// Returns or sets the border style of cells.
		/// </summary>
		 
		[ LocalizedCategory("LC_Behavior") ]
		[ LocalizedDescription("LD_P_UltraTreeColumnSettings_BorderStyleCell") ]
		public UIElementBorderStyle BorderStyleCell 
		{
			get
			{
				return this.borderStyleCell;
			}

			set
			{
				if ( value != this.borderStyleCell )
				{
					this.borderStyleCell = value;
					this.NotifyPropChange( PropertyIds.BorderStyleCell );
				}
			}
		}
		
		/// <summary>
		/// Called to determine whether to persist borderStyleCell     
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		protected bool ShouldSerializeBorderStyleCell()
		{
			return UIElementBorderStyle.Default != this.borderStyleCell;
		}

		/// <summary>
		/// Called to reset BorderStyleCell to its default value
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		public void ResetBorderStyleCell()
		{
			this.BorderStyleCell = UIElementBorderStyle.Default;
		}

		#endregion BorderStyleCell    

            #region BorderStyleColumnHeader


		/// <summary>
		/// Returns or sets the border style of column headers.
		/// </summary>
		 
		[ LocalizedCategory("LC_Behavior") ]
		[ LocalizedDescription("LD_P_UltraTreeColumnSettings_BorderStyleColumnHeader") ]
		public UIElementBorderStyle BorderStyleColumnHeader 
		{
			get
			{
				return this.borderStyleColumnHeader;
			}

			set
			{
				if ( value != this.borderStyleColumnHeader )
				{
					this.borderStyleColumnHeader = value;
					this.NotifyPropChange( PropertyIds.BorderStyleColumnHeader );
				}
			}
		}
		
		/// <summary>
		/// Called to determine whether to persist borderStyleColumnHeader     
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		protected bool ShouldSerializeBorderStyleColumnHeader()
		{
			return UIElementBorderStyle.Default != this.borderStyleColumnHeader;
		}

		/// <summary>
		/// Called to reset BorderStyleColumnHeader to its default value
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		public void ResetBorderStyleColumnHeader()
		{
			this.BorderStyleColumnHeader = UIElementBorderStyle.Default;
		}

		#endregion BorderStyleColumnHeader  	

		#region CellAppearance
	
		/// <summary>
		/// Returns or sets the AppearanceBase object used when displaying the Cells of the control.
		/// </summary>
		/// <remarks>
		/// <p class="body">Use the CellAppearance property to return or set the AppearanceBase used when Displaying the Cells
		/// in the Label area of the control.</p>
		/// </remarks>
		[ LocalizedCategory("LC_Appearance") ]
		[ LocalizedDescription("LD_P_UltraTreeColumnSettings_CellAppearance") ]
		public AppearanceBase CellAppearance 
		{
			// The holder is created on first use and hooked so that changes made inside the
			// appearance come back through OnSubObjectPropChanged. This means the getter never
			// returns without a holder.
			get
			{
				// Holder was null.  Create a default one.
				if ( this.cellAppearanceHolder == null )
				{
					this.cellAppearanceHolder = new AppearanceHolder();
					this.cellAppearanceHolder.SubObjectPropChanged +=new PropChangeEventHandler(this.SubObjectPropChangeHandler);
				}

				// Check to see if we can resolve the appearance to the owning control's Appearances collection.
				if ( this.cellAppearanceHolder.Collection == null && this.owningControl != null )
				{
					this.cellAppearanceHolder.Collection = this.owningControl.Appearances;
				}

				return this.cellAppearanceHolder.Appearance;
			}

			set
			{
				// Holder was null.  Create a default one.
				if ( this.cellAppearanceHolder == null )
				{
					this.cellAppearanceHolder = new AppearanceHolder();
					this.cellAppearanceHolder.SubObjectPropChanged +=new PropChangeEventHandler(this.SubObjectPropChangeHandler);
				}

				// The setter does not bind the holder to the owner's collection. That happens on
				// the next read of the getter.
				if ( value != this.cellAppearanceHolder.Appearance )
				{
					this.cellAppearanceHolder.Appearance = value;

					// Notify the appearance has changed.
					this.NotifyPropChange( PropertyIds.CellAppearance );
				}
			}
		}
		
		/// <summary>
		/// Indicates whether the cells have a Appearance.
		/// </summary>
		[Browsable( false )]
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden ) ]
		public bool HasCellAppearance 
		{
			// This checks the holder without creating it. Use it instead of the getter wherever
			// reading must not allocate a holder.
			get { return null != this.cellAppearanceHolder && this.cellAppearanceHolder.HasAppearance; }
		}


		/// <summary>
		/// Called to determine whether to persist cellAppearance     
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		protected bool ShouldSerializeCellAppearance()
		{
			// HasCellAppearance is tested first so that the holder is known to be non-null before
			// ShouldSerialize is called on it.
			return this.HasCellAppearance && this.cellAppearanceHolder.ShouldSerialize();
		}		

		/// <summary>
		/// Called to reset CellAppearance to its default value
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		public void ResetCellAppearance()
		{
			// Reset the appearance in the holder back to its default.
			if ( this.HasCellAppearance )
			{
				this.cellAppearanceHolder.Reset();

				NotifyPropChange( PropertyIds.CellAppearance );
			}
		}

		#endregion CellAppearance    		
  
		#region CellWrapText


		/// <summary>
		/// Returns or sets whether text is wrapped within the Cells.
		/// </summary>
		 
		[ LocalizedCategory("LC_Behavior") ]
		[ LocalizedDescription("LD_P_UltraTreeColumnSettings_CellWrapText") ]
		public DefaultableBoolean CellWrapText 
		{
			get
			{
				return this.cellWrapText;
			}

			set
			{
				if ( value != this.cellWrapText )
				{
					this.cellWrapText = value;
					this.NotifyPropChange( PropertyIds.CellWrapText );
				}
			}
		}
		
		/// <summary>
		/// Called to determine whether to persist cellWrapText     
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		protected bool ShouldSerializeCellWrapText()
		{
			return DefaultableBoolean.Default != this.cellWrapText;
		}

		/// <summary>
		/// Called to reset CellWrapText to its default value
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		public void ResetCellWrapText()
		{
			this.CellWrapText = DefaultableBoolean.Default;
		}

		#endregion CellWrapText    

            #region ColumnAutoSizeMode


		/// <summary>
		/// Returns or sets whether column auto sizing occurs automatically when appropriate.
		/// </summary>
		/// <remarks>
		/// <p class="body">Use the ColumnAutoSizeMode property to specify how column sizing is to apply to sibling tree nodes.</p>
		/// </remarks>
		[ LocalizedCategory("LC_Behavior") ]
		[ LocalizedDescription("LD_P_UltraTreeColumnSettings_ColumnAutoSizeMode") ]
		public ColumnAutoSizeMode ColumnAutoSizeMode
		{
			get
			{
				return this.columnAutoSizeMode;
			}

			set
			{
				if ( value != this.columnAutoSizeMode )
				{
					this.columnAutoSizeMode = value;
					this.NotifyPropChange( PropertyIds.ColumnAutoSizeMode );
				}
			}
		}
		
		/// <summary>
		/// Called to determine whether to persist columnAutoSizeMode     
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		protected bool ShouldSerializeColumnAutoSizeMode()
		{
			return ColumnAutoSizeMode.Default != this.columnAutoSizeMode;
		}

		/// <summary>
		/// Called to reset ColumnAutoSizeMode to its default value
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		public void ResetColumnAutoSizeMode()
		{
			this.ColumnAutoSizeMode = ColumnAutoSizeMode.Default;
		}

		#endregion ColumnAutoSizeMode


		#region ColumnHeaderAppearance
	
		/// <summary>
		/// Returns or sets the AppearanceBase object used when displaying the column headers of the control.
		/// </summary>
		/// <remarks>
		/// <p class="body">Use the ColumnHeaderAppearance property to return or set the AppearanceBase used when displaying the column headers of the control.</p>
		/// </remarks>
		[ LocalizedCategory("LC_Appearance") ]
		[ LocalizedDescription("LD_P_UltraTreeColumnSettings_ColumnHeaderAppearance") ]
		public AppearanceBase ColumnHeaderAppearance
		{
			// The same lazy creation and binding to the owner's collection as for CellAppearance
			// applies here.
			get
			{
				// Holder was null.  Create a default one.
				if ( this.columnHeaderAppearanceHolder == null )
				{
					this.columnHeaderAppearanceHolder = new AppearanceHolder();
					this.columnHeaderAppearanceHolder.SubObjectPropChanged +=new PropChangeEventHandler(this.SubObjectPropChangeHandler);
				}

				// Check to see if we can resolve the appearance to the owning control's Appearances collection.
				if ( this.columnHeaderAppearanceHolder.Collection == null && this.owningControl != null )
				{
					this.columnHeaderAppearanceHolder.Collection = this.owningControl.Appearances;
				}

				return this.columnHeaderAppearanceHolder.Appearance;
			}

			set
			{
				// Holder was null.  Create a default one.
				if ( this.columnHeaderAppearanceHolder == null )
				{
					this.columnHeaderAppearanceHolder = new AppearanceHolder();
					this.columnHeaderAppearanceHolder.SubObjectPropChanged +=new PropChangeEventHandler(this.SubObjectPropChangeHandler);
				}

				if ( value != this.columnHeaderAppearanceHolder.Appearance )
				{
					this.columnHeaderAppearanceHolder.Appearance = value;

					// Notify the appearance has changed.
					this.NotifyPropChange( PropertyIds.ColumnHeaderAppearance );
				}
			}
		}
		
		/// <summary>
		/// Indicates whether the column headers have a Appearance.
		/// </summary>
		[DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden ) ]
		[Browsable( false )]
		public bool HasColumnHeaderAppearance 
		{
			// This checks the holder without creating it, as HasCellAppearance does.
			get { return null != this.columnHeaderAppearanceHolder && this.columnHeaderAppearanceHolder.HasAppearance; }
		}
        

		/// <summary>
		/// Called to determine whether to persist ColumnHeaderAppearance     
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		protected bool ShouldSerializeColumnHeaderAppearance()
		{
			return this.HasColumnHeaderAppearance && this.columnHeaderAppearanceHolder.ShouldSerialize();
		}		

		/// <summary>
		/// Called to reset ColumnHeaderAppearance to its default value
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		public void ResetColumnHeaderAppearance()
		{
			// Reset the appearance in the holder back to its default.
			if ( this.HasColumnHeaderAppearance )
			{
				this.columnHeaderAppearanceHolder.Reset();

				NotifyPropChange( PropertyIds.ColumnHeaderAppearance );
			}
		}

		#endregion ColumnHeaderAppearance    		
  		

            #region ColumnHeaderImageSize

		/// <summary>
		/// Sets/Gets the size to be used in rendering the Column Headers Images.
		/// </summary>
		[ LocalizedCategory("LC_Behavior") ]
		[ LocalizedDescription("LD_P_UltraTreeColumnSettings_ColumnHeaderImageSize") ]
		public Size ColumnHeaderImageSize 
		{
			get
			{
				return this.columnHeaderImageSize;
			}

			set
			{
				if ( value != this.columnHeaderImageSize )
				{
					this.columnHeaderImageSize = value;

					this.NotifyPropChange( PropertyIds.ColumnHeaderImageSize );
				}
			}
		}
		
		/// <summary>
		/// Called to determine whether to persist columnHeaderImageSize     
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		protected bool ShouldSerializeColumnHeaderImageSize()
		{
			return ColumnSettingsUltimateDefaults.ColumnHeaderImageSize != this.columnHeaderImageSize;
		}

		/// <summary>
		/// Called to reset ColumnHeaderImageSize to its default value
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		public void ResetColumnHeaderImageSize()
		{
			this.ColumnHeaderImageSize = ColumnSettingsUltimateDefaults.ColumnHeaderImageSize;
		}

		#endregion ColumnHeaderImageSize

            #region ColumnHeaderWrapText


		/// <summary>
		/// Returns or sets whether Column Headers can wrap Text to more than one line.
		/// </summary>
		 
		[ LocalizedCategory("LC_Behavior") ]
		[ LocalizedDescription("LD_P_UltraTreeColumnSettings_ColumnHeaderWrapText") ]
		public DefaultableBoolean ColumnHeaderWrapText 
		{
			get
			{
				return this.columnHeaderWrapText;
			}

			set
			{
				if ( value != this.columnHeaderWrapText )
				{
					this.columnHeaderWrapText = value;
					this.NotifyPropChange( PropertyIds.ColumnHeaderWrapText );
				}
			}
		}
		
		/// <summary>
		/// Called to determine whether to persist columnHeaderWrapText     
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		protected bool ShouldSerializeColumnHeaderWrapText()
		{
			return DefaultableBoolean.Default != this.columnHeaderWrapText;
		}

		/// <summary>
		/// Called to reset ColumnHeaderWrapText to its default value
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		public void ResetColumnHeaderWrapText()
		{
			this.ColumnHeaderWrapText = DefaultableBoolean.Default;
		}

		#endregion ColumnHeaderWrapText    

            #region ColumnSets


		/// <summary>
		/// Returns the ColumnSetsCollection that contains the column sets used in the control.
		/// </summary>
		/// <remarks>
		/// <p class="body">Use the ColumnSets collection to add or remove column sets used by the control. 
		/// Note you can add or remove the ColumnSets to the collection at design time or at runtime. </p>
		/// </remarks>

		[DesignerSerializationVisibility( DesignerSerializationVisibility.Content )]
		[ LocalizedCategory("LC_Behavior") ]
		[ LocalizedDescription("LD_P_UltraTreeColumnSettings_ColumnSets") ]
		[Editor(typeof(TreeColumnSetsCollectionEditor), typeof(UITypeEditor))]
		public ColumnSetsCollection ColumnSets
		{
			get
			{
				// The collection is created lazily and bound to whatever control is known at that
				// moment. A collection created before the owner is known gets the control later
				// through InitControl.
				if ( null == this.columnSets )
				{
					this.columnSets = new ColumnSetsCollection( this.Control );
					this.columnSets.SubObjectPropChanged += this.SubObjectPropChangeHandler;

				}
				return this.columnSets;
			}
		}

		/// <summary>
		/// Called to determine whether to persist columns.
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		public bool ShouldSerializeColumnSets()
		{
			// The null check keeps a query for persistence from creating an empty collection.
			return this.columnSets != null && this.columnSets.ShouldSerialize(); 
		}

		/// <summary>
		/// Called to reset columns to its default value.
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		public void ResetColumnSets()
		{
			if  (this.columnSets != null )
			{
				// The collection object is kept and only emptied. Handlers hooked on it stay in
				// place.
				this.columnSets.Clear();
				this.NotifyPropChange( PropertyIds.ColumnSets );
			}	
		}

		internal bool HasColumnSets
		{
			// This is true only when the collection exists and has something to persist. The
			// RootColumnSet getter relies on this to avoid creating the collection while resolving
			// an index.
			get { return null != this.columnSets && this.columnSets.ShouldSerialize(); }
		}

		/// <summary>
		/// Returns the UltraTree instance the UltraTreeColumnSettings object is associated with.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden )] 
		public UltraTree Control
		{
			get {	return this.owningControl; }
		}
        

		#endregion ColumnSets

            #region HeaderStyle


		/// <summary>
		/// Returns or sets the header style.
		/// </summary>
		 
		[ LocalizedCategory("LC_Behavior") ]
		[ LocalizedDescription("LD_P_UltraTreeColumnSettings_HeaderStyle") ]
		public HeaderStyle HeaderStyle 
		{
			get
			{
				return this.headerStyle;
			}

			set
			{
				if ( value != this.headerStyle )
				{
					this.headerStyle = value;
					this.NotifyPropChange( PropertyIds.HeaderStyle );
				}
			}
		}
		
		/// <summary>
		/// Called to determine whether to persist headerStyle     
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		protected bool ShouldSerializeHeaderStyle()
		{
			return HeaderStyle.Default != this.headerStyle;
		}

		/// <summary>
		/// Called to reset HeaderStyle to its default value
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		public void ResetHeaderStyle()
		{
			this.HeaderStyle = HeaderStyle.Default;
		}

		#endregion HeaderStyle		

            #region LabelPosition

		/// <summary>
		/// Returns or sets the position of the Label area.
		/// </summary>
		/// <remarks>
		/// <p class="body">Use the LabelPosition property to return or set the position of the Label area in relation to the Tree.
		/// The position available management, Left or Right.</p>
		/// </remarks>

		[ LocalizedCategory("LC_Behavior") ]
		[ LocalizedDescription("LD_P_UltraTreeColumnSettings_LabelPosition") ]
		public NodeLayoutLabelPosition LabelPosition 
		{
			get
			{
				return this.labelPosition;
			}

			set
			{
				if ( value != this.labelPosition )
				{
					this.labelPosition = value;
					this.NotifyPropChange( PropertyIds.LabelPosition );
				}
			}
		}
		
		/// <summary>
		/// Called to determine whether to persist labelPosition     
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		protected bool ShouldSerializeLabelPosition()
		{
			return NodeLayoutLabelPosition.Default != this.labelPosition;
		}

		/// <summary>
		/// Called to reset LabelPosition to its default value
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		public void ResetLabelPosition()
		{
			this.LabelPosition = NodeLayoutLabelPosition.Default;
		}

		#endregion LabelPosition		

            #region LabelStyle


		/// <summary>
		/// Returns or sets the style of the Label area.
		/// </summary>
		/// <remarks>
		/// <p class="body">Use the LabelStyle property to return or set the style management of the Label area in relation to the Tree.
		/// The Style available management, Integrated or Separate.</p>
		/// </remarks>
		[ LocalizedCategory("LC_Behavior") ]
		[ LocalizedDescription("LD_P_UltraTreeColumnSettings_LabelStyle") ]
		public NodeLayoutLabelStyle LabelStyle 
		{
			get
			{
				return this.labelStyle;
			}

			set
			{
				if ( value != this.labelStyle )
				{
					this.labelStyle = value;
					this.NotifyPropChange( PropertyIds.LabelStyle );
				}
			}
		}
		
		/// <summary>
		/// Called to determine whether to persist labelStyle     
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		protected bool ShouldSerializeLabelStyle()
		{
			return NodeLayoutLabelStyle.Default != this.labelStyle;
		}

		/// <summary>
		/// Called to reset LabelStyle to its default value
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		public void ResetLabelStyle()
		{
			this.LabelStyle = NodeLayoutLabelStyle.Default;
		}

		#endregion LabelStyle    

		#region MultiSortModifierKey

		/// <summary>
		/// Returns or sets a value indicating the Keys modifier to use when multi-column sorting.
		/// </summary>
		/// <remarks>
		/// <p class="body">The MultiSortModifierKey property is used to indicate the Keys modifier to use when multi-column sorting.
		/// When sorting and holding down the specified Keys modifier, the new sort will be appended to the existing sort. In addition, the 
		/// modifier can also be used when toggling the sorting of a column.</p>
		/// <p class="body">When sorting in a multi-column manner, the control will display a number next to the sort indicator to indicate the
		/// sort order.</p>
		/// <p class="note"><b>Note:</b> A value without a modifier key is not valid for this property and will result in an exception being thrown if specified.</p>
		/// </remarks>
		/// <value>
		/// <p class="body">The value must contain a modifier key of the Keys enumeration.</p>
		/// <p class="body">The default value is Keys.Shift.</p>
		/// </value>
		[ LocalizedCategory("LC_Behavior") ]
		[ LocalizedDescription("LD_P_UltraTreeColumnSettings_MultiSortModifierKey") ]
		[ DesignerSerializationVisibility( DesignerSerializationVisibility.Hidden ) ]
		[ Browsable( false ) ]
		public Keys MultiSortModifierKey 
		{
			get
			{
				return this.multiSortModifierKey;

			}

			set
			{
				if ( value != this.multiSortModifierKey )
				{

					// The value must carry at least one of the Shift, Control or Alt modifier
					// bits, checked with the Keys.Modifiers mask. Keys.Control | Keys.A passes,
					// while Keys.A alone throws. The check runs only when the value differs from
					// the current one, so reassigning the current value never throws.
					if ( ((int)value & (int)Keys.Modifiers) == 0 )
						throw new ArgumentException(SR.GetString("LD_Exception_UltraTreeNodeColumnSettings_MultiSortModifierKey"));

					this.multiSortModifierKey = value;
					this.NotifyPropChange( PropertyIds.MultiSortModifierKey );
				}
			}
		}
			
		/// <summary>
		/// Called to determine whether to persist multiSortModifierKey     
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		protected bool ShouldSerializeMultiSortModifierKey()
		{
			return defaultMultiSortModifierKey != this.multiSortModifierKey;
		}

		/// <summary>
		/// Called to reset MultiSortModifierKey to its default value
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		public void ResetMultiSortModifierKey()
		{
			// Resetting goes through the setter. Keys.Shift holds a modifier bit, so this never
			// throws.
			this.MultiSortModifierKey = defaultMultiSortModifierKey;
		}

		#endregion // MultiSortModifierKey
        

            #region NullText

		/// <summary>
		/// Returns or sets the text used to represent a null value in ColumnSet.
		/// </summary>
		/// <remarks>
		/// <p class="body">Use the NullText property to specify the text that will display to represent cells with null values in the ColumnSet.</p>
		/// </remarks>
		[ LocalizedCategory("LC_Behavior") ]
		[ LocalizedDescription("LD_P_UltraTreeColumnSettings_NullText") ]
		public String NullText 
		{
			get
			{
				// A null stored through the setter or by ResetNullText is reported as an empty
				// string. Callers therefore never see null.
				if ( this.nullText == null )
					this.nullText = String.Empty;

				return this.nullText; 
			}

			set
			{
				// Null and empty are different values here. Setting "" after null raises a change
				// even though the getter returns the same text.
				if ( value != this.nullText )
				{
					this.nullText = value;
					this.NotifyPropChange( PropertyIds.NullText );
				}
			}
		}
        
		/// <summary>
		/// Called to determine whether to persist nullText.
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		protected bool ShouldSerializeNullText()
		{
			// Null and empty both count as default, so only text of at least one character is
			// persisted.
			return ( this.nullText != null && this.nullText.Length > 0 );
		}

		/// <summary>
		/// Called to reset NullText to its default value.
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		public void ResetNullText()
		{
			// Null is used as the reset value. The getter turns it into an empty string on the
			// next read.
			this.NullText = null;
		}

		#endregion NullText    
    
		#region RootColumnSet


		/// <summary>
		/// Returns or sets the root ColumnSet
		/// </summary>
		[ LocalizedCategory("LC_Behavior") ]
		[ LocalizedDescription("LD_P_UltraTreeColumnSettings_RootColumnSet") ]
		[Editor(typeof(UltraTreeColumnSetTypeEditor), typeof(UITypeEditor))]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public UltraTreeColumnSet RootColumnSet 
		{
			get
			{
				// On deserialization, etc, we may have the index saved off which we
				// were unable to resolve due to the order of construction. So at this
				// point try to resolve it.
				//
				if ( this.rootColumnSetIndex != -1 )
				{
					// A root index set before the column sets exist, for example during designer
					// load where RootColumnSetIndex is assigned before ColumnSets is filled, is
					// kept here and resolved on the first read. HasColumnSets is checked first so
					// that a pending index does not force an empty collection into being.
					ColumnSetsCollection columnSets = this.HasColumnSets ? this.ColumnSets : null;

					if ( columnSets != null )
					{
						// An index outside 0..Count-1 is dropped, not thrown. With three sets, an
						// index of 1 picks the second set and an index of 5 leaves rootColumnSet
						// as it was.
						if ( this.rootColumnSetIndex >= 0 && this.rootColumnSetIndex < columnSets.Count )
							this.rootColumnSet = columnSets[ this.rootColumnSetIndex ];

						// The index is cleared only once a collection was there to check it
						// against. When no column sets exist yet it stays pending, so a later read
						// can still resolve it.
						this.rootColumnSetIndex = -1;
					}
				}

				// The getter never returns null. Without an assigned or resolved set it creates an
				// empty one and hooks its change events, so changes made through it still reach
				// this object's owner.
				if ( this.rootColumnSet == null )
				{
					this.rootColumnSet = new UltraTreeColumnSet(this.Control);

					// Hook up the events for the new columnset
					this.rootColumnSet.SubObjectPropChanged += this.SubObjectPropChangeHandler;
				}

				// A set that was created or deserialized before the owner was known gets the
				// control here. Reading the property after InitControl therefore attaches it.
				if (this.rootColumnSet.Control == null)
					this.rootColumnSet.InitControl(this.Control);

				// Return the RootColumnSet
				return this.rootColumnSet; 
			}

			set
			{
				// The old set is unhooked before the new one is hooked. Otherwise a replaced set
				// would keep raising changes through this object.
				if ( value != this.rootColumnSet )
				{
					// if this is actually being replaced, then
					// Unhook the old events from the column set
					if ( this.rootColumnSet != null )
					{
						this.rootColumnSet.SubObjectPropChanged -= this.SubObjectPropChangeHandler;
					}

					this.rootColumnSet = value;

					// Hook up the new events to the new column set
					if ( this.rootColumnSet != null )
					{
						this.rootColumnSet.SubObjectPropChanged += this.SubObjectPropChangeHandler;
					}

					// Assigning a set directly overrides any index still waiting to be resolved.
					this.rootColumnSetIndex = -1;

					// Notify the root column set has changed.
					this.NotifyPropChange( PropertyIds.RootColumnSet );
				}
			}
		}

		/// <summary>
		/// Called to determine whether to persist rootColumnSet     
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		protected bool ShouldSerializeRootColumnSet()
		{
			// if the columnsets contains the rootcolumnset, then don't persist root columnset
			//
			if ( this.HasColumnSets && this.ColumnSets.Count > 0 && this.ColumnSets.Contains( this.RootColumnSet ) )
				return false;

			// otherwise, serialize it if there is one
			//
			return null != this.rootColumnSet;
		}

		/// <summary>
		/// Called to reset rootColumnSet to its default value
		/// </summary>
		public void ResetRootColumnSet()
		{
			// Reset the root ColumnSet's contents, keeping the object.
			if ( this.rootColumnSet != null )
			{
				this.rootColumnSet.Reset();
			}
			
			this.NotifyPropChange( PropertyIds.RootColumnSet );
		}

		/// <summary>
		/// Gets or sets index of the root column set
		/// </summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), EditorBrowsable(EditorBrowsableState.Advanced)]
		public int RootColumnSetIndex
		{
			get
			{
				// This reports the root's position in ColumnSets when a root object exists, and -1
				// when the root is not a member. Only when no object is held does it report the
				// stored pending index. Reading it creates ColumnSets if it was null.
				return this.rootColumnSet != null 
					? this.ColumnSets.IndexOf(rootColumnSet)
					: this.rootColumnSetIndex;
			}
			set 
			{ 
				// This only stores the index. It is resolved lazily by the RootColumnSet getter,
				// and it is not range-checked here.
				this.rootColumnSetIndex = value;
			}
		}

		/// <summary>
		/// Called to determine whether to persist rootColumnSetIndex. Not intended to be called manually (i.e. not public).
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Advanced ), Browsable(false)]
		protected bool ShouldSerializeRootColumnSetIndex()
		{
			// This pairs with ShouldSerializeRootColumnSet. When the root is a member of
			// ColumnSets only its index is persisted, not the set itself. With three sets and the
			// root at position 1, "1" is written and the set is not written twice.
			return this.RootColumnSetIndex >= 0;
		}

		#endregion RootColumnSet 
        
            #region ShowBandNodes


		/// <summary>
		/// Returns or sets whether the Band node is displayed in the top-level band for complex state.
		/// </summary>
		 
		[ LocalizedCategory("LC_Behavior") ]
		[ LocalizedDescription("LD_P_UltraTreeColumnSettings_ShowBandNodes") ]
		public ShowBandNodes ShowBandNodes 
		{
			get
			{
				return this.showBandNodes;
			}

			set
			{
				if ( value != this.showBandNodes )
				{
					this.showBandNodes = value;
					this.NotifyPropChange( PropertyIds.ShowBandNodes );
				}
			}
		}	

		/// <summary>
		/// Called to determine whether to persist showBandNodes.
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		protected bool ShouldSerializeShowBandNodes()
		{
			return ShowBandNodes.OnlyForSiblingBands != this.showBandNodes;
		}

		/// <summary>
		/// Called to reset ShowBandNodes to its default value.
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		public void ResetShowBandNodes()
		{
			this.ShowBandNodes = ShowBandNodes.OnlyForSiblingBands;
		}

		#endregion ShowBandNodes 

            #region ShowSortIndicators

		/// <summary>
		/// Returns or sets whether Sort Indicators are displayed.
		/// </summary>
		 
		[ LocalizedCategory("LC_Behavior") ]
		[ LocalizedDescription("LD_P_UltraTreeColumnSettings_ShowSortIndicators") ]
		public DefaultableBoolean ShowSortIndicators 
		{
			get
			{
				return this.showSortIndicators;
			}

			set
			{
				if ( value != this.showSortIndicators )
				{
					this.showSortIndicators = value;
					this.NotifyPropChange( PropertyIds.ShowSortIndicators );
				}
			}
		}
		
		/// <summary>
		/// Called to determine whether to persist showSortIndicators     
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		protected bool ShouldSerializeShowSortIndicators()
		{
			return DefaultableBoolean.Default != this.showSortIndicators;
		}

		/// <summary>
		/// Called to reset ShowSortIndicators to its default value
		/// </summary>
		[EditorBrowsable( EditorBrowsableState.Never )]
		public void ResetShowSortIndicators()
		{
			this.ShowSortIndicators = DefaultableBoolean.Default;
		}

		#endregion ShowSortIndicators  
  
		#endregion Public Properties 

		#region Private/Internal Properties 

		internal bool DesignMode 
		{
			get
			{
				// Without an owning control the object is treated as being outside design mode.
				if ( null == this.owningControl )
					return false;

				return this.owningControl.IsDesignMode;
			}
		}

		internal ColumnSettingsSettingsResolved SettingsResolved 
		{
			get 
			{
				// The resolved-settings wrapper is created once and reused for the life of this
				// object.
				if ( null == this.settingsResolved )
					this.settingsResolved = new ColumnSettingsSettingsResolved( this );

				return this.settingsResolved;
			}
		}

		internal UltraTreeColumnSet OutlookExpressDisplayColumnSet
		{
			get
			{
				// Outside the Outlook Express view style the raw field is returned. It may be null
				// and does not create a set, unlike RootColumnSet.
				if ( null == this.owningControl || !this.owningControl.IsViewStyleOutlookExpress )
					return this.rootColumnSet;

				// first check RootColumnSet on this instance
				//
				UltraTreeColumnSet rootColumnSet = this.RootColumnSet;
				if ( null != rootColumnSet && rootColumnSet.HasColumns )
					return rootColumnSet;

				// if its not defined, try the root node
				//
				UltraTreeColumnSet outlookExpressSet = this.owningControl.Nodes.ColumnSetResolved;

				if ( null != outlookExpressSet && outlookExpressSet.HasColumns )
					return outlookExpressSet;

				// fall back on the old way of doing things
				//
				return rootColumnSet;
			}
		}
		#endregion Private/Internal Properties

		#region Methods

		/// <summary>
		/// Restores the settings to their default values.
		/// </summary>
		public void Reset()
		{
			// Each reset goes through its property setter or raises its own change, so the owner
			// receives one notification for each property that actually changed.
			this.ResetAllowCellSizing();
			this.ResetAllowCellSpanSizing();
			this.ResetAllowColMoving();
			this.ResetAllowLabelSizing();
			this.ResetAllowLabelSpanSizing();
			this.ResetAllowSorting();
			this.ResetAutoFitColumns();
			this.ResetAutoGenerateColumnSets();
			this.ResetBorderStyleCell();
			this.ResetBorderStyleColumnHeader();

			this.ResetCellAppearance();

			this.ResetCellWrapText();
			this.ResetColumnAutoSizeMode();

			this.ResetColumnHeaderAppearance();

			this.ResetColumnHeaderImageSize();
			this.ResetColumnHeaderWrapText();
			this.ResetColumnSets();
			this.ResetHeaderStyle();
			this.ResetLabelPosition();
			this.ResetLabelStyle();
			this.ResetMultiSortModifierKey();
			this.ResetNullText();
			// ResetRootColumnSet clears the existing set's contents but keeps the object. It
			// raises a change even when there was no set.
			this.ResetRootColumnSet();
			this.ResetShowBandNodes();
			this.ResetShowSortIndicators();
			this.ResetTag();
		}

		/// <summary>
		/// Returns True of any of its properties are set to a value other than their default value.
		/// </summary>
		public bool ShouldSerialize()
		{
			// This is true if any single property differs from its default. The tag is included,
			// so a tag alone is enough to persist the object.
			return this.ShouldSerializeAllowCellSizing()
				|| this.ShouldSerializeAllowCellSpanSizing()
				|| this.ShouldSerializeAllowColMoving()
				|| this.ShouldSerializeAllowLabelSizing()
				|| this.ShouldSerializeAllowLabelSpanSizing()
				|| this.ShouldSerializeAllowSorting()
				|| this.ShouldSerializeAutoFitColumns()
				|| this.ShouldSerializeAutoGenerateColumnSets()
				|| this.ShouldSerializeBorderStyleCell()
				|| this.ShouldSerializeBorderStyleColumnHeader()

				||this.ShouldSerializeCellAppearance()

				||this.ShouldSerializeCellWrapText()
				||this.ShouldSerializeColumnAutoSizeMode()

				|| this.ShouldSerializeColumnHeaderAppearance()

				||this.ShouldSerializeColumnHeaderImageSize()
				||this.ShouldSerializeColumnHeaderWrapText()
				||this.ShouldSerializeColumnSets()
				||this.ShouldSerializeHeaderStyle()
				||this.ShouldSerializeLabelPosition()
				||this.ShouldSerializeLabelStyle()
				||this.ShouldSerializeMultiSortModifierKey()
				||this.ShouldSerializeNullText()
				||this.ShouldSerializeRootColumnSet()
				||this.ShouldSerializeShowBandNodes()
				||this.ShouldSerializeShowSortIndicators()
				||this.ShouldSerializeTag();
		}

		/// <summary>
		/// Returns an empty string.
		/// </summary>
		public override string ToString()
		{
			// An empty string keeps the expandable property grid row from showing a type name next
			// to this object.
			return String.Empty;
		}

		internal void InitControl( UltraTree owningControl )
		{
			// The control is passed on to an existing ColumnSets collection. A collection created
			// later gets the control from the Control property when it is created.
			this.owningControl = owningControl;

			if ( this.columnSets != null )
				this.columnSets.InitControl( owningControl );
		}

		#endregion Methods

		#region Base Class Overrides

		/// <summary>
		/// Called when a change is made to a sub object.
		/// </summary>
		/// <param name="propChange">PropChangeInfo object describing the change</param>
		protected override void OnSubObjectPropChanged( PropChangeInfo propChange )
		{
			PropertyIds propId = PropertyIds.Uninitialized;

			// Changes inside the two appearances are reported under the property that holds them,
			// so listeners see CellAppearance or ColumnHeaderAppearance and not a generic
			// appearance change. The Has checks keep this from creating holders.
			if ( propChange.Source is AppearanceBase && this.HasCellAppearance && propChange.Source == this.cellAppearanceHolder.RootAppearance )
			{
				propId = PropertyIds.CellAppearance;
			}
			else if ( propChange.Source is AppearanceBase && this.HasColumnHeaderAppearance && propChange.Source == this.columnHeaderAppearanceHolder.RootAppearance )
			{
				propId = PropertyIds.ColumnHeaderAppearance;
			}
			//  If one of the collections was passed as the source, just
			//  pass back the propId as it was a native enum.
			//
			else if ( propChange.PropId is PropertyIds )
			{
				propId = (PropertyIds)propChange.PropId;
			}

			// if propId is not defined, just pass it on, otherwise notify of the change
			//
			if ( PropertyIds.Uninitialized != propId )
				this.NotifyPropChange( propId, propChange );

			// The base class is always called, whether or not a change was raised above.
			base.OnSubObjectPropChanged(propChange);
		}

		/// <summary>
		/// Public method to gets the contents of a serialized object
		/// </summary>
		/// <param name="info">SerializationInfo object</param>
		/// <param name="context">StreamingContext object</param>
		void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
		{
			  // Only properties that differ from their default are written. Deserialization starts
			  // from the defaults, so a missing entry restores the default value.
			  if(this.ShouldSerializeAllowCellSizing())
				 Infragistics.Shared.Serialization.Utils.SerializeProperty( info, "AllowCellSizing", this.AllowCellSizing );
      
			  if(this.ShouldSerializeAllowCellSpanSizing())
				 Infragistics.Shared.Serialization.Utils.SerializeProperty( info, "AllowCellSpanSizing", this.AllowCellSpanSizing );
      
			  if(this.ShouldSerializeAllowColMoving())
				 Infragistics.Shared.Serialization.Utils.SerializeProperty( info, "AllowColMoving", this.AllowColMoving );
      
			  if(this.ShouldSerializeAllowLabelSizing())
				 Infragistics.Shared.Serialization.Utils.SerializeProperty( info, "AllowLabelSizing", this.AllowLabelSizing );
      
			  if(this.ShouldSerializeAllowLabelSpanSizing())
				 Infragistics.Shared.Serialization.Utils.SerializeProperty( info, "AllowLabelSpanSizing", this.AllowLabelSpanSizing );
	 
			  if(this.ShouldSerializeAllowSorting())
				 Infragistics.Shared.Serialization.Utils.SerializeProperty( info, "AllowSorting", this.AllowSorting );
      
			  if(this.ShouldSerializeAutoFitColumns())
				 Infragistics.Shared.Serialization.Utils.SerializeProperty( info, "AutoFitColumns", this.AutoFitColumns );
      
			  if(this.ShouldSerializeAutoGenerateColumnSets())
				 Infragistics.Shared.Serialization.Utils.SerializeProperty( info, "AutoGenerateColumnSets", this.AutoGenerateColumnSets );
      
			  if(this.ShouldSerializeBorderStyleCell())
				 Infragistics.Shared.Serialization.Utils.SerializeProperty( info, "BorderStyleCell", this.borderStyleCell );
      
			  if(this.ShouldSerializeBorderStyleColumnHeader())
				 Infragistics.Shared.Serialization.Utils.SerializeProperty( info, "BorderStyleColumnHeader", this.borderStyleColumnHeader );
      
			if ( this.ShouldSerializeCellAppearance() )
				Infragistics.Shared.Serialization.Utils.SerializeProperty( info, "CellAppearance", this.cellAppearanceHolder );

			if(this.ShouldSerializeCellWrapText())
				 Infragistics.Shared.Serialization.Utils.SerializeProperty( info, "CellWrapText", this.CellWrapText );
      
			  if(this.ShouldSerializeColumnAutoSizeMode())
				 Infragistics.Shared.Serialization.Utils.SerializeProperty( info, "ColumnAutoSizeMode", this.columnAutoSizeMode );
      
			if ( this.ShouldSerializeColumnHeaderAppearance() )
				Infragistics.Shared.Serialization.Utils.SerializeProperty( info, "ColumnHeaderAppearance", this.columnHeaderAppearanceHolder );

			if(this.ShouldSerializeColumnHeaderImageSize())
				 Infragistics.Shared.Serialization.Utils.SerializeProperty( info, "ColumnHeaderImageSize", this.ColumnHeaderImageSize );
      
			  if(this.ShouldSerializeColumnHeaderWrapText())
				 Infragistics.Shared.Serialization.Utils.SerializeProperty( info, "ColumnHeaderWrapText", this.ColumnHeaderWrapText );
      
			if(this.ShouldSerializeColumnSets())
				 Infragistics.Shared.Serialization.Utils.SerializeProperty( info, "ColumnSets", this.columnSets );
      
			  if(this.ShouldSerializeHeaderStyle())
				 Infragistics.Shared.Serialization.Utils.SerializeProperty( info, "HeaderStyle", this.HeaderStyle );
      
			  if(this.ShouldSerializeLabelPosition())
				 Infragistics.Shared.Serialization.Utils.SerializeProperty( info, "LabelPosition", this.LabelPosition );
      
			  if(this.ShouldSerializeLabelStyle())
				 Infragistics.Shared.Serialization.Utils.SerializeProperty( info, "LabelStyle", this.LabelStyle );
    	      
			if( this.ShouldSerializeMultiSortModifierKey() )
				Infragistics.Shared.Serialization.Utils.SerializeProperty( info, "MultiSortModifierKey", this.MultiSortModifierKey );

			if(this.ShouldSerializeNullText())
				 Infragistics.Shared.Serialization.Utils.SerializeProperty( info, "NullText", this.NullText );
      
			// The root set is written whole only when it is not a member of ColumnSets. A member
			// root is written as its RootColumnSetIndex.
			if(this.ShouldSerializeRootColumnSet())
				 Infragistics.Shared.Serialization.Utils.SerializeProperty( info, "RootColumnSet", this.RootColumnSet );

			if(this.ShouldSerializeRootColumnSetIndex())
				 Infragistics.Shared.Serialization.Utils.SerializeProperty( info, "RootColumnSetIndex", this.RootColumnSetIndex );
      
			  if(this.ShouldSerializeShowBandNodes())
				 Infragistics.Shared.Serialization.Utils.SerializeProperty( info, "ShowBandNodes", this.ShowBandNodes );
      
			  if(this.ShouldSerializeShowSortIndicators())
				 Infragistics.Shared.Serialization.Utils.SerializeProperty( info, "ShowSortIndicators", this.ShowSortIndicators );
      

            if (this.ShouldSerializeTag())          
				this.SerializeTag( info, "Tag" );

			// This runs after all base entries are written. A derived class adds its own entries
			// here without overriding the explicit interface member.
			this.GetObjectData(info, context);
		}

		/// <summary>
		/// Protected method to deserialize the object from the SerializationInfo object provided
		/// </summary>
		/// <param name="info">SerializationInfo object</param>
		/// <param name="context">StreamingContext object</param>
		protected UltraTreeColumnSettings(SerializationInfo info, StreamingContext context)
		{
			// The owner is unknown while deserializing. It is supplied later through InitControl,
			// which also passes it to ColumnSets.
			this.owningControl = null;

			// Fields are set explicitly: every entry that is absent from the stream must find the
			// default already in place.
			allowSorting = DefaultableBoolean.Default;
			allowColMoving = GridBagLayoutAllowMoving.Default;
			allowCellSizing = LayoutSizing.Default;
			allowLabelSizing = LayoutSizing.Default;

			cellAppearanceHolder = null;

			cellWrapText = DefaultableBoolean.Default;

			columnHeaderAppearanceHolder = null;

			columnHeaderWrapText = DefaultableBoolean.Default;
			labelPosition = NodeLayoutLabelPosition.Default;
			labelStyle = NodeLayoutLabelStyle.Default;
			rootColumnSet = null;
			rootColumnSetIndex = -1;
			showBandNodes = Infragistics.Win.UltraWinTree.ShowBandNodes.OnlyForSiblingBands;
			showSortIndicators = DefaultableBoolean.Default;
			columnSets = null;
			this.autoFitColumns = Infragistics.Win.UltraWinTree.AutoFitColumns.None;
			this.nullText = String.Empty;

			this.columnHeaderImageSize = ColumnSettingsUltimateDefaults.ColumnHeaderImageSize;

			this.borderStyleCell = UIElementBorderStyle.Default;
			this.borderStyleColumnHeader = UIElementBorderStyle.Default;
			this.allowCellSpanSizing = GridBagLayoutAllowSpanSizing.Default;
			this.allowLabelSpanSizing = GridBagLayoutAllowSpanSizing.Default;
			this.autoGenerateColumnSets = defaultAutoGenerateColumnSets;
			this.settingsResolved = null;
			this.multiSortModifierKey = defaultMultiSortModifierKey;
			this.headerStyle = HeaderStyle.Default;
			this.columnAutoSizeMode = Infragistics.Win.UltraWinTree.ColumnAutoSizeMode.Default;

			// Reset runs before the entries are read, so the loop below overwrites defaults and
			// not the other way round. Its change notifications reach no owner at this point.
			this.Reset();

			// Iterate through all of the name/value pairs and assign the value
			// or entry based on the name that we stored off when we serialized
			foreach(SerializationEntry entry in info)
			{
				// Entries are matched by name, so their order in the stream does not matter. Names
				// that are not recognized are skipped, which lets older or newer streams still
				// load.
				switch(entry.Name)
				{
				case "AllowCellSizing":
					this.allowCellSizing = (LayoutSizing)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof(LayoutSizing), this.allowCellSizing );
					break;
				case "AllowCellSpanSizing":
					this.allowCellSpanSizing = (GridBagLayoutAllowSpanSizing)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof(GridBagLayoutAllowSpanSizing), this.allowCellSpanSizing );
					break;
				case "AllowSorting":
					this.allowSorting = (DefaultableBoolean)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof(DefaultableBoolean), this.allowSorting );
					break;
				case "AllowColMoving":
					this.allowColMoving = (GridBagLayoutAllowMoving)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof(GridBagLayoutAllowMoving), this.allowColMoving );
					break;
				case "AllowLabelSizing":
					this.allowLabelSizing = (LayoutSizing)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof(LayoutSizing), this.allowLabelSizing );
					break;
				case "AllowLabelSpanSizing":
					this.allowLabelSpanSizing = (GridBagLayoutAllowSpanSizing)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof(GridBagLayoutAllowSpanSizing), this.allowLabelSpanSizing );
					break;
				case "AutoFitColumns":
					this.autoFitColumns = (AutoFitColumns)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof(AutoFitColumns), this.autoFitColumns );
					break;
				case "AutoGenerateColumnSets":
					this.autoGenerateColumnSets = (bool)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof(bool), this.autoGenerateColumnSets );
					break;
				case "BorderStyleCell":
					this.borderStyleCell = (UIElementBorderStyle)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof( UIElementBorderStyle), this.borderStyleCell);
					break;
				case "BorderStyleColumnHeader":
					this.borderStyleColumnHeader = (UIElementBorderStyle)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof( UIElementBorderStyle), this.borderStyleColumnHeader);
					break;

				case "CellAppearance":
					// A restored holder is not hooked for change events here. The hookup is done
					// in OnDeserialization once the object graph is complete.
					this.cellAppearanceHolder = (AppearanceHolder)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof( AppearanceHolder ), null );
					break;

				case "CellWrapText":
					this.cellWrapText = (DefaultableBoolean)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof(DefaultableBoolean), this.cellWrapText);
					break;
				case "ColumnAutoSizeMode":
					this.columnAutoSizeMode = (ColumnAutoSizeMode)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof(ColumnAutoSizeMode), this.columnAutoSizeMode );
					break;

				case "ColumnHeaderAppearance":
					this.columnHeaderAppearanceHolder = (AppearanceHolder)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof( AppearanceHolder ), this.columnHeaderAppearanceHolder );
					break;

				case "ColumnHeaderImageSize":
					this.columnHeaderImageSize = (Size)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof(Size), this.columnHeaderImageSize );
					break;
				case "ColumnHeaderWrapText":
					this.columnHeaderWrapText = (DefaultableBoolean)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof(DefaultableBoolean), this.columnHeaderWrapText );
					break;
				case "ColumnSets":
					this.columnSets = (ColumnSetsCollection)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof(ColumnSetsCollection), this.columnSets );
					break;
				case "HeaderStyle":
					this.headerStyle = (HeaderStyle)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof(HeaderStyle), HeaderStyle.Default );
					break;
				case "LabelPosition":
					this.labelPosition = (NodeLayoutLabelPosition)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof(NodeLayoutLabelPosition), this.labelPosition );
					break;
				case "LabelStyle":
					this.labelStyle = (NodeLayoutLabelStyle)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof(NodeLayoutLabelStyle), this.labelStyle);
					break;
				case "MultiSortModifierKey":
					this.multiSortModifierKey = (Keys)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof(Keys), this.multiSortModifierKey );
					break;
				case "NullText":
					this.nullText = (String)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof(String), this.nullText );
					break;

				case "RootColumnSet":
					// A restored root set is hooked for events and given a control only after
					// deserialization completes. The control is given through the RootColumnSet
					// getter.
					this.rootColumnSet = (UltraTreeColumnSet)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof(UltraTreeColumnSet), this.rootColumnSet );
					break;
				case "RootColumnSetIndex":
					this.rootColumnSetIndex = (int)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof(int), this.rootColumnSetIndex );
					break;
				case "ShowBandNodes":
					this.showBandNodes = (ShowBandNodes)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof(ShowBandNodes), this.showBandNodes);
					break;
				case "ShowSortIndicators":
					this.showSortIndicators = (DefaultableBoolean)Infragistics.Shared.Serialization.Utils.DeserializeProperty( entry, typeof(DefaultableBoolean), this.showSortIndicators);
					break;
				case "Tag":
					// The tag is read through the helper by name, from the whole info object and
					// not from the entry.
					this.DeserializeTag( info, "Tag" );
					break;
				}
			}
		}

	
		/// <summary>
		/// Called to serialize data of objects derived from UltraTreeColumnSettings
		/// </summary>
		/// <param name="info">SerializationInfo object</param>
		/// <param name="context">StreamingContext object</param>
		protected virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
		}

		void IDeserializationCallback.OnDeserialization(Object sender)
		{
			// Event subscriptions are not part of the serialized data. Every restored child must
			// be hooked again here, or its changes would never reach the owner.
			if (null != this.cellAppearanceHolder)
				this.cellAppearanceHolder.SubObjectPropChanged += this.SubObjectPropChangeHandler;

			if (null != this.columnHeaderAppearanceHolder)
				this.columnHeaderAppearanceHolder.SubObjectPropChanged += this.SubObjectPropChangeHandler;
        
			// reinit the rootcolumnset
			//
			if ( this.rootColumnSet != null )
				this.rootColumnSet.SubObjectPropChanged += this.SubObjectPropChangeHandler;
   
			if(this.columnSets != null)
			{
				// The collection gets whatever owner is known at this point, which is normally
				// none. InitControl passes the real control on later.
				this.columnSets.InitControl( this.owningControl );
				this.columnSets.SubObjectPropChanged += this.SubObjectPropChangeHandler;
			}
			
			// Also call a virtual method which derived classes can override to perform
			// special deserialization processing.
			//
			this.OnDeserialization( );
		}

		/// <summary>
		/// Called when the object has been deserialized from a file.
		/// </summary>
		protected virtual void OnDeserialization( )
		{
		}

		/// <summary>
		/// Called when object is being disposed.
		/// </summary>
		
		protected override void OnDispose()
		{
			// Each child is unhooked before the reference is dropped. Otherwise a child that is
			// still in use elsewhere would keep calling into this disposed object.
			if (null != this.cellAppearanceHolder )
			{
				this.cellAppearanceHolder.SubObjectPropChanged -= this.SubObjectPropChangeHandler;
				this.cellAppearanceHolder = null;
			}
			
			if (null != this.columnHeaderAppearanceHolder )
			{
				this.columnHeaderAppearanceHolder.SubObjectPropChanged -= this.SubObjectPropChangeHandler;
				this.columnHeaderAppearanceHolder = null;
			}
	    
			// The collection is only detached, not disposed or cleared. Its sets keep their
			// contents.
			if ( null != this.columnSets )
			{
				this.columnSets.SubObjectPropChanged -= this.SubObjectPropChangeHandler;
				this.columnSets = null;
			}
            
			if ( null != this.rootColumnSet )
			{
				this.rootColumnSet.SubObjectPropChanged -= this.SubObjectPropChangeHandler;
				this.rootColumnSet = null;
			}
		}
		#endregion Base Class Overrides 
	}
}
