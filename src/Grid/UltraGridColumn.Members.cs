/*
 * Holds one grid column's settings and state: an optional binding to a list property, display and
 * edit options, a value list, a header and an editor. Settings that bear on the editor choice
 * store their value and then call DirtyDefaultEditor, and Editor hands back a cached default until
 * then. The header, the row layout info and the appearance holders are made on first read. A clone
 * carries ColumnCloneData until CopyFrom calls PositionAndGroup. GetObjectData writes the settings
 * as named entries for saving.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Infragistics.Win.UltraWinMaskedEdit;

namespace Infragistics.Win.UltraWinGrid
{
	[Serializable]
	public partial class UltraGridColumn
	{
		#region Fields

		private UltraGridBand band;
		private PropertyDescriptor propertyDescriptor;
		/// <summary>
		/// All start at 0; for valueListId, 0 means the column keeps no value list ID, which the
		/// ValueList getter checks.
		/// </summary>
		private int index, width, level, fieldLen, widthDuringDrag, relativeOrigin, maxWidth, minWidth, groupByHierarchyVersion, synchronizedWidth, valueListId,
			unboundRelativePosition, groupId, cachedCellWidthDefault, verifyEditorVersionNumber, cellChildElementsCacheVersion, cellAppearanceCacheSequence,
			selectedCellAppearanceCacheSequence, verifiedGrandVersion_CellDisplayStyle;
		/// <summary>
		/// -1 means the column has no sort position and no place in a group.
		/// </summary>
		private int sortIndex = -1, indexInGroup = -1;
		private short colSpan = 1;
		/// <summary>
		/// bound is set only by the bound constructor, and by Reset through its defaults column.
		/// </summary>
		private bool hasWidthSet, isGroupByColumn, tempIsGroupByColumn, autoEdit, proportionalResize, lockedWidth, vertScrollBar, bound, firstItemInLevel,
			lastItemInLevel, hidden, isSynchronized, cachedIsChaptered, useEditorMaskSettings, inValueListSet;
		/// <summary>
		/// tabStop has no setter in this part; TabStop only reads it.
		/// </summary>
		private bool tabStop = true, defaultEditorDirtyFlag = true, shouldCheckForImageCellValue = true;
		private char promptChar = '_', padChar = ' ';
		private string format, maskInputString, valueListControlName, nullText, editorControlName, formulaHolder;
		/// <summary>
		/// parsedMask is cleared by ClearCachedParsedMask whenever MaskInput changes.
		/// </summary>
		private object groupByEvaluator, parsedMask, minValue, maxValue, formulaErrorValue, cellAppearanceCache, selectedCellAppearanceCache, defaultAddRowCellValue;
		private IComparer comparer, groupByComparer;
		private IFormatProvider formatInfo;
		/// <summary>
		/// An unbound column reports string; the bound constructor replaces this with the
		/// property's type.
		/// </summary>
		private Type dataType = typeof( string );
		private Activation activation;
		private DefaultableBoolean autoSizeEdit, cellMultiLine, hiddenWhenGroupBy, allowGroupBy, allowRowFiltering, showCalculatingText;
		private ButtonDisplayStyle buttonDisplayStyle;
		private Case textcase;
		private MaskMode maskClipMode, maskDataMode, maskDisplayMode;
		private Nullable nullable;
		private ColumnStyle style;
		private SortIndicator sortIndicator;
		private AllowRowSummaries allowRowSummaries;
		private ShowInkButton showInkButton;
		private CellDisplayStyle cellDisplayStyle, cachedColumnCellDisplayStyle;
		private ColumnAutoSizeMode autoSizeMode;
		private Size cachedCardLabelSize;
		private AppearanceHolder cellAppearanceHolder, cellButtonAppearanceHolder, maskLiteralsAppearanceHolder, formulaErrorAppearanceHolder;
		private UltraGridGroup group;
		/// <summary>
		/// The list in use, or null; the ValueList getter may fill it from valueListId or
		/// valueListControlName.
		/// </summary>
		private IValueList valuelist;
		private ColumnHeader header;
		private UltraGridColumn prevLinkedColumn, nextLinkedColumn;
		private EmbeddableEditorOwnerInfo editorOwnerInfo;
		/// <summary>
		/// embeddableEditor is one set on the column and always wins; lastEmbeddableEditor caches
		/// the default one Editor builds.
		/// </summary>
		private EmbeddableEditorBase embeddableEditor, lastEmbeddableEditor;
		private EditorWithCombo defaultEditorWithCombo;
		private Control editorControl;
		private RowLayoutColumnInfo rowLayoutColumnInfo;
		/// <summary>
		/// Non-null only from cloning until PositionAndGroup runs.
		/// </summary>
		private ColumnCloneData cloneData;

		#endregion Fields

		#region Constructors

		/// <summary>
		/// An unbound column.
		/// </summary>
		internal UltraGridColumn( UltraGridBand band, string key )
		{
			// band may be null, as it is for the defaults column that Reset builds.
			this.band = band;
			this.Key = key;
		}

		/// <summary>
		/// A column bound to a property of the band's list items.
		/// </summary>
		internal UltraGridColumn( UltraGridBand band, PropertyDescriptor propertyDescriptor )
			: this( band, propertyDescriptor.Name )
		{
			// The chained constructor has already used the property's name as Key, so a bound
			// column is found in its band by that name.
			this.propertyDescriptor = propertyDescriptor;
			this.dataType = propertyDescriptor.PropertyType;
			this.bound = true;
		}

		#endregion Constructors

		#region Settings

		public Activation CellActivation { get { return this.activation; } set { this.activation = value; } }

		public bool AutoEdit { get { return this.autoEdit; } set { this.autoEdit = value; } }

		public DefaultableBoolean AutoSizeEdit { get { return this.autoSizeEdit; } set { this.autoSizeEdit = value; } }

		public ButtonDisplayStyle ButtonDisplayStyle { get { return this.buttonDisplayStyle; } set { this.buttonDisplayStyle = value; } }

		public Case Case { get { return this.textcase; } set { this.textcase = value; } }

		public DefaultableBoolean CellMultiLine
		{
			get { return this.cellMultiLine; }
			set
			{
				this.cellMultiLine = value;
				// The multi-line choice can change the default editor, so the cached choice is
				// marked stale.
				this.DirtyDefaultEditor();
			}
		}

		public short ColSpan { get { return this.colSpan; } set { this.colSpan = value; } }

		public int FieldLen { get { return this.fieldLen; } set { this.fieldLen = value; } }

		public string Format { get { return this.format; } set { this.format = value; } }

		public string Formula
		{
			get { return this.formulaHolder; }
			set
			{
				this.formulaHolder = value;
				this.DirtyDefaultEditor();
			}
		}

		public bool Hidden { get { return this.hidden; } set { this.hidden = value; } }

		public DefaultableBoolean HiddenWhenGroupBy { get { return this.hiddenWhenGroupBy; } set { this.hiddenWhenGroupBy = value; } }

		public bool LockedWidth { get { return this.lockedWidth; } set { this.lockedWidth = value; } }

		public MaskMode MaskClipMode { get { return this.maskClipMode; } set { this.maskClipMode = value; } }

		public MaskMode MaskDataMode { get { return this.maskDataMode; } set { this.maskDataMode = value; } }

		public MaskMode MaskDisplayMode { get { return this.maskDisplayMode; } set { this.maskDisplayMode = value; } }

		public string MaskInput
		{
			get { return this.maskInputString; }
			set
			{
				this.maskInputString = value;
				// The parsed mask is cleared before the editor is marked stale, so nothing parses
				// the old mask again.
				this.ClearCachedParsedMask();
				this.DirtyDefaultEditor();
			}
		}

		public int MaxWidth { get { return this.maxWidth; } set { this.maxWidth = value; } }

		public int MinWidth { get { return this.minWidth; } set { this.minWidth = value; } }

		public Nullable Nullable { get { return this.nullable; } set { this.nullable = value; } }

		public char PadChar { get { return this.padChar; } set { this.padChar = value; } }

		public char PromptChar { get { return this.promptChar; } set { this.promptChar = value; } }

		public bool ProportionalResize { get { return this.proportionalResize; } set { this.proportionalResize = value; } }

		public DefaultableBoolean ShowCalculatingText { get { return this.showCalculatingText; } set { this.showCalculatingText = value; } }

		public ShowInkButton ShowInkButton { get { return this.showInkButton; } set { this.showInkButton = value; } }

		public ColumnStyle Style
		{
			get { return this.style; }
			set
			{
				this.style = value;
				this.DirtyDefaultEditor();
			}
		}

		/// <summary>
		/// The list set on the column. A list kept only by its ID or its control's name, as a
		/// saved or copied column keeps it, is looked up on first use and then kept.
		/// </summary>
		public IValueList ValueList
		{
			get
			{
				// The ID is tried first, and only when the column has a layout; if it has none, a
				// kept control name is tried instead. A lookup that finds nothing leaves the field
				// null, so the next read tries again. For example, a column kept with valueListId
				// 0 and the name States goes straight to FindDropDownFromName.
				if ( null == this.valuelist && 0 != this.valueListId && null != this.Layout )
					this.valuelist = this.Layout.ValueLists.GetValueListFromID( this.valueListId );
				else if ( null == this.valuelist && null != this.valueListControlName )
					this.valuelist = this.FindDropDownFromName( this.valueListControlName );

				return this.valuelist;
			}
			set
			{
				// Setting null leaves any kept ID or name in place, so the getter can look the
				// list up again.
				this.valuelist = value;
				this.DirtyDefaultEditor();
			}
		}

		public bool VertScrollBar { get { return this.vertScrollBar; } set { this.vertScrollBar = value; } }

		public int Width
		{
			get { return this.width; }
			set
			{
				this.width = value;
				// The flag is set even when the value equals the current width; PositionAndGroup
				// writes the field directly and leaves the flag as it was.
				this.hasWidthSet = true;
			}
		}

		public AppearanceBase CellAppearance { get { return GetAppearance( ref this.cellAppearanceHolder ); } }

		public AppearanceBase CellButtonAppearance { get { return GetAppearance( ref this.cellButtonAppearanceHolder ); } }

		public AppearanceBase MaskLiteralsAppearance { get { return GetAppearance( ref this.maskLiteralsAppearanceHolder ); } }

		public AppearanceBase FormulaErrorAppearance { get { return GetAppearance( ref this.formulaErrorAppearanceHolder ); } }

		/// <summary>
		/// The holder is passed by ref, so the first read stores a new holder in the column's own
		/// field and later reads reach the same Appearance; until then GetObjectData writes null
		/// for it.
		/// </summary>
		private static AppearanceBase GetAppearance( ref AppearanceHolder holder )
		{
			if ( null == holder )
				holder = new AppearanceHolder();

			return holder.Appearance;
		}

		public ColumnHeader Header
		{
			get
			{
				// A new header is pointed back at this column, since ColumnHeader's column link is
				// not saved with it.
				if ( null == this.header )
				{
					this.header = new ColumnHeader();
					this.header.InitColumn( this );
				}

				return this.header;
			}
		}

		public RowLayoutColumnInfo RowLayoutColumnInfo { get { return this.rowLayoutColumnInfo ?? ( this.rowLayoutColumnInfo = new RowLayoutColumnInfo() ); } }

		/// <summary>
		/// The editor set on the column, else the default editor for its settings, which is kept
		/// until a setting that changes the choice marks it stale.
		/// </summary>
		public EmbeddableEditorBase Editor
		{
			get
			{
				// An editor set on the column wins outright.
				if ( null != this.embeddableEditor )
					return this.embeddableEditor;

				// GetDefaultEditor is given no row, so the cached default is chosen from the
				// column's settings alone.
				if ( null == this.lastEmbeddableEditor )
					this.lastEmbeddableEditor = this.GetDefaultEditor( null );

				return this.lastEmbeddableEditor;
			}
		}

		#endregion Settings

		#region State

		public UltraGridBand Band { get { return this.band; } internal set { this.band = value; } }

		public UltraGridLayout Layout { get { return null == this.band ? null : this.band.Layout; } }

		/// <summary>
		/// IndexOf searches the band's columns one by one; a column with no band, like Reset's
		/// defaults, throws NullReferenceException here.
		/// </summary>
		public int Index { get { return this.band.Columns.IndexOf( this ); } }

		public bool IsBound { get { return this.bound; } }

		public Type DataType { get { return this.dataType; } }

		public int Level { get { return this.level; } }

		public UltraGridGroup Group { get { return this.group; } }

		public SortIndicator SortIndicator { get { return this.sortIndicator; } }

		public bool TabStop { get { return this.tabStop; } }

		internal PropertyDescriptor PropertyDescriptor { get { return this.propertyDescriptor; } }

		internal bool HasWidthSet { get { return this.hasWidthSet; } }

		internal int RelativeOrigin { get { return this.relativeOrigin; } }

		internal bool HasMask { get { return !string.IsNullOrEmpty( this.maskInputString ); } }

		/// <summary>
		/// Only True counts; Default and False both give false.
		/// </summary>
		internal bool IsCellMultiLine { get { return DefaultableBoolean.True == this.cellMultiLine; } }

		internal bool HasActiveFormula { get { return !string.IsNullOrEmpty( this.formulaHolder ); } }

		internal ColumnStyle GetStyleResolved( UltraGridRow row )
		{
			// The row is not used. Default resolves to Edit and every other style is returned as
			// set; for example, Default gives Edit and CheckBox stays CheckBox.
			return ColumnStyle.Default == this.style ? ColumnStyle.Edit : this.style;
		}

		internal IValueList GetValueList( UltraGridRow row )
		{
			// The row is not used, so this goes through the same lookup as ValueList.
			return this.ValueList;
		}

		internal void ClearCachedParsedMask()
		{
			this.parsedMask = null;
		}

		internal void InternalSetEditorControl( Control control )
		{
			this.editorControl = control;
		}

		internal void InternalSetSortIndicator( SortIndicator sortIndicator )
		{
			this.sortIndicator = sortIndicator;
		}

		internal void InternalSetIsGroupByColumn( bool isGroupByColumn )
		{
			this.isGroupByColumn = isGroupByColumn;
		}

		internal void BumpGroupByHierarchyVersion()
		{
			this.groupByHierarchyVersion++;
		}

		/// <summary>
		/// Restores the column's settings to those of a new column; its binding and data type stay.
		/// </summary>
		public void Reset()
		{
			// defaults is a new column in no band with the same key; copying bound and dataType
			// into it means InitializeFrom brings back this column's own binding and type.
			UltraGridColumn defaults = new UltraGridColumn( null, this.Key );
			defaults.bound = this.bound;
			defaults.dataType = this.dataType;
			this.InitializeFrom( defaults, PropertyCategories.All );
		}

		#endregion State

		#region Clone data

		/// <summary>
		/// What a clone keeps of the column it was cloned from, until it is positioned.
		/// </summary>
		internal class ColumnCloneData
		{
			internal UltraGridColumn clonedFromCol;
			internal int width, visiblePosition, level;
			internal UltraGridGroup group;
		}

		internal ColumnCloneData CloneData { get { return this.cloneData; } }

		/// <summary>
		/// Gives a clone the position, width, level and group of the column it was cloned from,
		/// then clears its clone data so it can be cloned again.
		/// </summary>
		internal void PositionAndGroup()
		{
			// cloneData must be set; CopyFrom calls this only when CloneData is non-null. Reading
			// Header makes the header if the clone has none yet.
			this.Header.VisiblePosition = this.cloneData.visiblePosition;
			this.width = this.cloneData.width;
			this.level = this.cloneData.level;
			this.group = this.cloneData.group;
			// Once the data is cleared, CopyFrom's positioning loop skips this column on any later
			// copy.
			this.cloneData = null;
		}

		#endregion Clone data

		#region GetObjectData

		/// <summary>
		/// Writes the entries that the serialization constructor reads. IsBound comes before
		/// DataType2, so that a bound column keeps its data source's type when it is read.
		/// </summary>
		public void GetObjectData( SerializationInfo info, StreamingContext context )
		{
			// Entry keys are matched exactly when read, so every string here, spelling included,
			// must stay as the serialization constructor expects.
			info.AddValue( "Key", this.Key );
			info.AddValue( "IsBound", this.bound );
			info.AddValue( "DataType2", this.dataType );
			info.AddValue( "UnboundRelativePosition", this.UnboundRelativePosition );
			info.AddValue( "SortIndicator", this.sortIndicator );
			// Holders whose appearance was never read are still null and are written as null.
			info.AddValue( "CellAppearanceHolder", this.cellAppearanceHolder );
			info.AddValue( "CellButtonAppearanceHolder", this.cellButtonAppearanceHolder );
			info.AddValue( "MaskListeralsAppearanceHolder", this.maskLiteralsAppearanceHolder );
			info.AddValue( "FormulaErrorAppearance", this.formulaErrorAppearanceHolder );
			info.AddValue( "Format", this.format );
			info.AddValue( "CellActivation", this.activation );
			info.AddValue( "AutoEdit", this.autoEdit );
			info.AddValue( "AutoSizeEdit", this.autoSizeEdit );
			info.AddValue( "ButtonDisplayStyle", this.buttonDisplayStyle );
			info.AddValue( "Case", this.textcase );
			info.AddValue( "CellMultiLine", this.cellMultiLine );
			info.AddValue( "ColSpan", this.colSpan );
			info.AddValue( "FieldLen", this.fieldLen );
			info.AddValue( "Header", this.header );
			info.AddValue( "Hidden", this.hidden );
			info.AddValue( "HiddenWhenGroupBy", this.hiddenWhenGroupBy );
			info.AddValue( "Level", this.level );
			info.AddValue( "LockedWidth", this.lockedWidth );
			info.AddValue( "MaskClipMode", this.maskClipMode );
			info.AddValue( "MaskDataMode", this.maskDataMode );
			info.AddValue( "MaskDisplayMode", this.maskDisplayMode );
			info.AddValue( "MaskInput", this.maskInputString );
			info.AddValue( "MinValue", this.minValue );
			info.AddValue( "MaxValue", this.maxValue );
			info.AddValue( "MinWidth", this.minWidth );
			info.AddValue( "MaxWidth", this.maxWidth );
			info.AddValue( "Nullable", this.nullable );
			info.AddValue( "PromptChar", this.promptChar );
			info.AddValue( "PadChar", this.padChar );
			info.AddValue( "ProportionalResize", this.proportionalResize );
			info.AddValue( "Style", this.style );
			info.AddValue( "TabStop", this.tabStop );
			info.AddValue( "VertScrollBar", this.vertScrollBar );
			info.AddValue( "Width", this.width );
			info.AddValue( "AllowGroupBy", this.allowGroupBy );
			info.AddValue( "AllowRowFiltering", this.allowRowFiltering );
			info.AddValue( "AllowRowSummaries", this.allowRowSummaries );
			info.AddValue( "EditorControlName", this.editorControlName );
			info.AddValue( "RowLayoutColumnInfo", this.rowLayoutColumnInfo );
			info.AddValue( "AutoSizeMode", this.autoSizeMode );
			info.AddValue( "NullText", this.nullText );
			info.AddValue( "CellDisplayStyle", this.cellDisplayStyle );
			info.AddValue( "DefaultCellValue", this.defaultAddRowCellValue );
			info.AddValue( "UseEditorMaskSettings", this.useEditorMaskSettings );
			info.AddValue( "ShowInkButton", this.showInkButton );
			info.AddValue( "ShowCalculatingText", this.showCalculatingText );
			info.AddValue( "Formula", this.formulaHolder );
			info.AddValue( "FormulaErrorValue", this.formulaErrorValue );

			// Tag is written only when ShouldSerializeTag allows it, so a reader must handle its
			// absence.
			if ( this.ShouldSerializeTag() )
				info.AddValue( "Tag", this.tagValue );

			// A list of the layout's ValueLists is saved by its ID, another list whole, and a
			// drop-down by its control's name.
			IValueList valueList = this.ValueList;

			// Reading ValueList above first runs its lazy lookup, so a column that kept only an ID
			// or a name still writes its list when the lookup succeeds. An UltraCombo, or any
			// other IValueList that is neither a ValueList nor an UltraDropDown, writes no entry
			// at all. In the example program, the State column's drop-down is written as
			// ValueListControl with the name States.
			if ( valueList is ValueList && null != this.Layout && this.Layout.ValueLists.Contains( (ValueList)valueList ) )
				info.AddValue( "ValueListId", ( (ValueList)valueList ).InternalID );
			else if ( valueList is ValueList )
				info.AddValue( "ValueList", valueList );
			else if ( valueList is UltraDropDown )
				info.AddValue( "ValueListControl", ( (UltraDropDown)valueList ).Name );
		}

		#endregion GetObjectData
	}
}
