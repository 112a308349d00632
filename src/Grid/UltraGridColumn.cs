/*
 * Builds, copies and clones a grid column's settings, and picks the editor its cells use by
 * default. The serialization constructor sets every field to a starting value, calls Reset, and
 * then applies each named entry found in the stream. InitializeFrom has CopyState copy the plain
 * settings, then copies appearances, the header, value lists, mask, editor and row-layout info,
 * and marks the default editor dirty. Clone makes a shallow copy that records the original's
 * width, position, group and level in CloneData. GetDefaultEditor and DirtyDefaultEditor share
 * defaultEditorDirtyFlag, verifyEditorVersionNumber and lastEmbeddableEditor, which tell later
 * code to resolve the editor again.
 */
#region Using directives

using System;
using Infragistics.Shared;
using System.ComponentModel;
using System.Drawing;
using Infragistics.Shared.Serialization;
using System.Reflection;
using System.Runtime.Serialization;
using System.Windows.Forms;
using System.Drawing.Printing;
using System.Security.Permissions;

using Infragistics.Win.UltraWinMaskedEdit;
using Infragistics.Win.CalcEngine;
using Infragistics.Win.Layout;

#endregion Using directives

namespace Infragistics.Win.UltraWinGrid
{
	/// <summary>
	/// A class that represents a column in a DisplayLayout.
	/// </summary>
	public partial class UltraGridColumn
		: Infragistics.Shared.KeyedSubObjectBase, ISerializable, IValueListsCollectionProvider, Infragistics.Win.Layout.ILayoutItem, Infragistics.Win.Layout.IGridBagConstraint, IEditType, IFormulaProvider
	{
		#region Constructor

		/// <summary>
		/// Serialization constructor
		/// </summary>
		/// <param name="info"></param>
		/// <param name="context"></param>
		protected UltraGridColumn( SerializationInfo info, StreamingContext context )
		{
			// Each field gets a known starting value before Reset and the entry loop run, so any
			// setting missing from the stream keeps this value or whatever Reset assigns.
			this.propertyDescriptor = null;
			this.index = 0;
			this.width = 0;
			this.hasWidthSet = false;
			this.level = 0;
			this.comparer = null;
			this.groupByEvaluator = null;
			this.format = null;
			this.formatInfo = null;
			this.activation = Activation.AllowEdit;
			this.autoSizeEdit = DefaultableBoolean.Default;
			this.buttonDisplayStyle = ButtonDisplayStyle.OnMouseEnter;
			this.textcase = Case.Unchanged;
			this.cellMultiLine = DefaultableBoolean.Default;
			this.dataType = typeof(string);
			this.maskClipMode = MaskMode.Raw;
			this.maskDataMode = MaskMode.Raw;
			this.maskDisplayMode = MaskMode.Raw;
			this.parsedMask = null;
			this.nullable = Nullable.Automatic;
			this.hiddenWhenGroupBy = DefaultableBoolean.Default;
			this.style = ColumnStyle.Default;
			this.tabStop = true;
			this.sortIndicator = SortIndicator.None;
			this.isGroupByColumn = false;
			this.tempIsGroupByColumn = false;
			this.groupByHierarchyVersion = 0;
			this.allowGroupBy = DefaultableBoolean.Default;
			this.promptChar = '_';
			this.padChar = ' ';
			this.maxWidth = 0;
			this.minWidth = 0;
			this.colSpan = 1;
			this.fieldLen = 0;
			this.widthDuringDrag = 0;
			this.relativeOrigin = 0;
			this.autoEdit = false;
			this.proportionalResize = false;
			this.lockedWidth = false;
			this.vertScrollBar = false;
			this.bound = false;
			this.firstItemInLevel = false;
			this.lastItemInLevel = false;
			this.cellAppearanceHolder = null;
			this.cellButtonAppearanceHolder = null;
			this.maskLiteralsAppearanceHolder = null;
			this.group = null;
			this.valuelist = null;
			this.hidden = false;
			this.header = null;
			this.prevLinkedColumn = null;
			this.nextLinkedColumn = null;
			this.isSynchronized = false;
			this.synchronizedWidth = 0;
			this.valueListId = 0;
			this.valueListControlName = null;			
			this.unboundRelativePosition = 0;
			this.sortIndex = -1;
			this.groupId = 0;
			this.indexInGroup = -1;
			this.cachedCardLabelSize = Size.Empty;
			this.cachedCellWidthDefault = 0;
			this.nullText = null;
			this.allowRowFiltering = DefaultableBoolean.Default;
			this.allowRowSummaries = AllowRowSummaries.Default;
			this.editorOwnerInfo = null;
			this.embeddableEditor = null;
			this.editorControl = null;
			this.lastEmbeddableEditor = null;
			this.defaultEditorWithCombo = null;
			this.defaultEditorDirtyFlag = true;
			this.verifyEditorVersionNumber = 0;
			this.minValue = null;
			this.maxValue = null;
			this.editorControlName = null;
			this.cellChildElementsCacheVersion = 0;
			this.rowLayoutColumnInfo = null;
			this.shouldCheckForImageCellValue = true;
			this.cachedIsChaptered = false;
			this.useEditorMaskSettings = false;
			this.showInkButton = ShowInkButton.Default;
			this.showCalculatingText = DefaultableBoolean.Default;
			this.formulaHolder = null;
			this.formulaErrorValue = null;
			this.formulaErrorAppearanceHolder = null;
			this.groupByComparer = null;
			this.inValueListSet = false;
			this.cellAppearanceCacheSequence = 0;
			this.selectedCellAppearanceCacheSequence = 0;
			this.cellAppearanceCache = null;
			this.selectedCellAppearanceCache = null;
			this.verifiedGrandVersion_CellDisplayStyle = 0;
			this.cachedColumnCellDisplayStyle = CellDisplayStyle.Default;

			// Reset runs after the explicit defaults and before any entry is applied, so values
			// read from the stream override anything Reset sets.
			this.Reset();

			this.band = null;

			// Entries are matched by name, and names with no case are ignored. Some cases assign
			// through property setters (CellActivation, AutoEdit, Hidden, Width and others), so
			// those setters' side effects run during deserialization. Other cases write fields
			// directly and skip the setters.
			foreach ( SerializationEntry entry in info )
			{
				switch ( entry.Name )
				{
					case "SortIndicator":
						this.sortIndicator = (SortIndicator)Utils.DeserializeProperty( entry, typeof(SortIndicator), this.sortIndicator );
						break;
					case "CellAppearanceHolder":
						this.cellAppearanceHolder = (AppearanceHolder)Utils.DeserializeProperty( entry, typeof(AppearanceHolder), null );
						break;
					case "CellButtonAppearanceHolder":
						this.cellButtonAppearanceHolder = (AppearanceHolder)Utils.DeserializeProperty( entry, typeof(AppearanceHolder), null );
						break;
					case "Format":
						this.format = (string)Utils.DeserializeProperty( entry, typeof(string), this.format );
						break;
					case "CellActivation":
						this.CellActivation = (Activation) Utils.DeserializeProperty( entry, typeof( Activation ), this.CellActivation );
						break;
					case "AutoEdit":
						this.AutoEdit = (bool) Utils.DeserializeProperty( entry, typeof( bool ), this.AutoEdit );
						break;
					case "AutoSizeEdit":
						this.AutoSizeEdit = (DefaultableBoolean) Utils.DeserializeProperty( entry, typeof( DefaultableBoolean ), this.AutoSizeEdit );
						break;
					case "ButtonDisplayStyle":
						this.ButtonDisplayStyle = (ButtonDisplayStyle) Utils.DeserializeProperty( entry, typeof( ButtonDisplayStyle ), this.ButtonDisplayStyle );
						break;
					case "Case":
						this.Case = (Case) Utils.DeserializeProperty( entry, typeof( Case ), this.Case );
						break;
					case "CellMultiLine":
						this.CellMultiLine = (DefaultableBoolean) Utils.DeserializeProperty( entry, typeof( DefaultableBoolean ), this.CellMultiLine );
						break;
					case "ColSpan":
						this.ColSpan = (short) Utils.DeserializeProperty( entry, typeof( short ), this.ColSpan );
						break;
					case "DataType":
					{
						// The stored value is a type name. Type.GetType resolves a name that is
						// not assembly-qualified only from the calling assembly and mscorlib, so
						// three System.Drawing names are mapped by hand. Any other unresolved name
						// leaves dataType null.
						string typeName = (string)Utils.DeserializeProperty( entry, typeof( string ), null );

						if ( typeName != null && false == IsBound ) // dataType is read-only for bound columns
						{
							this.dataType = System.Type.GetType( typeName );

							if ( null == this.dataType )
							{
								if ( "System.Drawing.Color" == typeName )
									this.dataType = typeof( System.Drawing.Color );
								else if ( "System.Drawing.Image" == typeName )
									this.dataType = typeof( System.Drawing.Image );
								else if ( "System.Drawing.Bitmap" == typeName )
									this.dataType = typeof( System.Drawing.Bitmap );
							}
						}

						break;
					}
					case "DataType2":
					{
						// This entry holds a Type object rather than a name. A null result, or a
						// column that reports IsBound, leaves dataType unchanged.
						System.Type dataType = (System.Type)Utils.DeserializeProperty( entry, typeof( System.Type ), this.dataType );

						if ( null != dataType && false == IsBound ) // dataType is read-only for bound columns
							this.dataType = dataType;

						break;
					}
					case "FieldLen":
						this.FieldLen = (int) Utils.DeserializeProperty( entry, typeof( int ), this.FieldLen );
						break;
					case "Header":
						this.header = (ColumnHeader) Utils.DeserializeProperty( entry, typeof( ColumnHeader ), null );
						break;
					case "Hidden":
						this.Hidden = (bool) Utils.DeserializeProperty( entry, typeof( bool ), this.Hidden );
						break;
					case "HiddenWhenGroupBy":
						this.HiddenWhenGroupBy = (DefaultableBoolean) Utils.DeserializeProperty( entry, typeof( DefaultableBoolean ), this.HiddenWhenGroupBy );
						break;
					case "Key":
						this.Key = (string) Utils.DeserializeProperty( entry, typeof( string ), this.Key );
						break;
					case "Level":
						this.level = (int)Utils.DeserializeProperty(entry, typeof(int), this.level);
						break;
					case "LockedWidth":
						this.LockedWidth = (bool) Utils.DeserializeProperty( entry, typeof( bool ), this.LockedWidth );
						break;
					case "MaskClipMode":
						this.MaskClipMode = (MaskMode) Utils.DeserializeProperty( entry, typeof( MaskMode ), this.MaskClipMode );
						break;
					case "MaskDataMode":
						this.MaskDataMode = (MaskMode) Utils.DeserializeProperty( entry, typeof( MaskMode ), this.MaskDataMode );
						break;
					case "MaskDisplayMode":
						this.MaskDisplayMode = (MaskMode) Utils.DeserializeProperty( entry, typeof( MaskMode ), this.MaskDisplayMode );
						break;
					case "MaskInput":
						this.MaskInput = (string) Utils.DeserializeProperty( entry, typeof( string ), this.MaskInput );
						break;
					case "MaxDate":
						// MaxDate and MaxValue both write maxValue, and MinDate and MinValue both
						// write minValue, so whichever entry appears later in the stream wins.
						this.maxValue = Utils.DeserializeObjectProperty( entry );
						break;
					case "MinWidth":
						this.MinWidth = (int) Utils.DeserializeProperty( entry, typeof( int ), this.MinWidth );
						break;
					case "MaxWidth":
						this.MaxWidth = (int) Utils.DeserializeProperty( entry, typeof( int ), this.MaxWidth );
						break;
					case "MinDate":
						this.minValue = Utils.DeserializeObjectProperty( entry );
						break;
					case "Nullable":
						this.Nullable = (Nullable) Utils.DeserializeProperty( entry, typeof( Nullable ), this.Nullable );
						break;
					case "PromptChar":
						this.PromptChar = (char) Utils.DeserializeProperty( entry, typeof( char ), this.PromptChar );
						break;
					case "PadChar":
						this.PadChar = (char) Utils.DeserializeProperty( entry, typeof( char ), this.PadChar);
						break;
					case "ProportionalResize":
						this.ProportionalResize = (bool) Utils.DeserializeProperty( entry, typeof( bool ), this.ProportionalResize );
						break;
					case "Style":
						this.Style = (ColumnStyle) Utils.DeserializeProperty( entry, typeof( ColumnStyle ), this.Style );
						break;
					case "TabStop":
						this.tabStop = (bool) Utils.DeserializeProperty( entry, typeof( bool ), this.tabStop );
						break;
					case "Tag":
						this.DeserializeTag(entry);
						break;
					case "ValueList":
						// The list goes through the ValueList setter, while the ValueListControl
						// and ValueListId entries below only store the control name and id in
						// fields.
						this.ValueList = (ValueList) Utils.DeserializeProperty( entry, typeof( ValueList ), null );
						break;
					case "ValueListControl":
						this.valueListControlName = (string) Utils.DeserializeProperty( entry, typeof( string ), this.valueListControlName );
						break;
					case "ValueListId":
						this.valueListId = (int) Utils.DeserializeProperty( entry, typeof( int ), this.valueListId);
						break;
					case "VertScrollBar":
						this.VertScrollBar = (bool) Utils.DeserializeProperty( entry, typeof( bool ), this.VertScrollBar );
						break;
					case "Width":
						this.Width = (int) Utils.DeserializeProperty( entry, typeof( int ), this.Width );
						break;
					case "AllowGroupBy":
						this.allowGroupBy = (DefaultableBoolean) Utils.DeserializeProperty( entry, typeof( DefaultableBoolean ), this.allowGroupBy );
						break;
					case "UnboundRelativePosition":
						this.unboundRelativePosition = (int) Utils.DeserializeProperty( entry, typeof( int ), this.unboundRelativePosition );
						break;
					case "IsBound":
						this.bound = (bool) Utils.DeserializeProperty( entry, typeof( bool ), this.bound );
						break;
					case "MaskListeralsAppearanceHolder":
						this.maskLiteralsAppearanceHolder = (AppearanceHolder) Utils.DeserializeProperty( entry, typeof( AppearanceHolder ), null );
						break;
					case "MinValue":
						this.minValue = Utils.DeserializeObjectProperty( entry );
						break;
					case "MaxValue":
						this.maxValue = Utils.DeserializeObjectProperty( entry );
						break;
					case "AllowRowFiltering":
						this.allowRowFiltering = (DefaultableBoolean) Utils.DeserializeProperty( entry, typeof( DefaultableBoolean ), this.allowRowFiltering );
						break;
					case "AllowRowSummaries":
						this.allowRowSummaries = (AllowRowSummaries) Utils.DeserializeProperty( entry, typeof( AllowRowSummaries ), this.allowRowSummaries );
						break;
					case "EditorControlName":
						this.editorControlName = (string) Utils.DeserializeProperty( entry, typeof( string ), this.editorControlName );
						break;
					case "RowLayoutColumnInfo":
						this.rowLayoutColumnInfo = (RowLayoutColumnInfo) Utils.DeserializeProperty( entry, typeof( RowLayoutColumnInfo ), null );
						break;
					case "AutoSizeMode":
						this.autoSizeMode = (ColumnAutoSizeMode) Utils.DeserializeProperty( entry, typeof( ColumnAutoSizeMode ), this.autoSizeMode );
						break;
					case "NullText":
						this.nullText = (string) Utils.DeserializeProperty( entry, typeof( string ), this.nullText );
						break;
					case "CellDisplayStyle":
						this.cellDisplayStyle = (CellDisplayStyle) Utils.DeserializeProperty( entry, typeof( CellDisplayStyle ), this.cellDisplayStyle );
						break;
					case "DefaultCellValue":
						this.defaultAddRowCellValue = Utils.DeserializeObjectProperty( entry );
						break;
					case "UseEditorMaskSettings":
						this.useEditorMaskSettings = (bool) Utils.DeserializeProperty( entry, typeof( bool ), this.useEditorMaskSettings );						
						break;
					case "ShowInkButton":
						this.ShowInkButton = (ShowInkButton) Utils.DeserializeProperty(entry, typeof( ShowInkButton ), this.showInkButton);
						break;
					case "ShowCalculatingText":
						this.ShowCalculatingText = (DefaultableBoolean) Utils.DeserializeProperty(entry, typeof( DefaultableBoolean ), this.showCalculatingText);
						break;
					case "FormulaErrorAppearance":
						this.formulaErrorAppearanceHolder = (AppearanceHolder)Utils.DeserializeProperty( entry, typeof(AppearanceHolder), null );
						break;
					case "Formula":
						// Formula is set through its property, while the formula error value and
						// error appearance are assigned straight to their fields.
						this.Formula = (string)Utils.DeserializeProperty(entry, typeof(string), this.Formula);
						break;
					case "FormulaErrorValue":
						this.formulaErrorValue = Utils.DeserializeObjectProperty(entry);
						break;

				}

			}
		}

		#endregion // Constructor

		#region InitializeFrom
		/// <summary>
		/// Copies the source column's settings onto this column. CopyState overwrites bound and
		/// dataType with the source's values, so both are saved here and selectively restored
		/// afterwards.
		/// </summary>
		internal void InitializeFrom( UltraGridColumn source, PropertyCategories propCat )
		{
			// Remember the DataType and Bound status so they can be restored
			// after the state has been copied from the source column.
			Type dataTypeBeforeCopyState = this.dataType;
			bool isBoundBeforeCopyState = this.bound;

			this.CopyState( source );

			// When working with the display, print or export layout the
			// Bound status is restored.
			if ( this.Band != null && this.Band.Layout != null )
			{
				if ( this.Band.Layout.IsDisplayLayout || this.Band.Layout.IsPrintLayout || this.Band.Layout.IsExportLayout )
				{
					// For example, a bound column copied from an unbound source has bound set to
					// false by CopyState, and in a display, print or export layout it is set back
					// to true here.
					this.bound = isBoundBeforeCopyState;
				}
			}

			// Restore the DataType of a bound column
			if ( isBoundBeforeCopyState )
				this.dataType = dataTypeBeforeCopyState;

			this.hasWidthSet = source.HasWidthSet;

			this.width = source.width;

			this.relativeOrigin = source.RelativeOrigin;
			
			this.Format = source.format;
			this.formatInfo = source.formatInfo;

			// Formula properties
			this.Formula = source.Formula;

			this.formulaErrorValue = source.formulaErrorValue;

			// The synchronized width is cleared rather than copied from the source.
			this.synchronizedWidth = 0;
			// Each of the four appearance holders is handled the same way. If the source holds an
			// appearance, reading the property creates this column's holder and then copies into
			// it. If only this column has one, it is reset. If neither has one, nothing happens.
			// The temp variable exists only to trigger the getter.
			if ( source.cellAppearanceHolder != null && 
				source.cellAppearanceHolder.HasAppearance )
			{
				// Lazily create the AppearanceHolder so that the
				// system will know that it is aware of the reference
				AppearanceBase temp = this.CellAppearance;
				this.cellAppearanceHolder.InitializeFrom(source.cellAppearanceHolder);
			}
			else if ( this.cellAppearanceHolder != null &&
				     this.cellAppearanceHolder.HasAppearance )
				this.cellAppearanceHolder.Reset();

			if ( source.cellButtonAppearanceHolder != null && 
				source.cellButtonAppearanceHolder.HasAppearance )
			{
				// Lazily create the AppearanceHolder so that the
				// system will know that it is aware of the reference
				AppearanceBase temp = this.CellButtonAppearance;
				this.cellButtonAppearanceHolder.InitializeFrom(source.cellButtonAppearanceHolder);
			}
			else if ( this.cellButtonAppearanceHolder != null &&
				      this.cellButtonAppearanceHolder.HasAppearance )
				this.cellButtonAppearanceHolder.Reset();

			if ( source.maskLiteralsAppearanceHolder != null && 
				source.maskLiteralsAppearanceHolder.HasAppearance )
			{
				// Lazily create the AppearanceHolder so that the
				// system will know that it is aware of the reference
				AppearanceBase temp = this.MaskLiteralsAppearance;
				this.maskLiteralsAppearanceHolder.InitializeFrom(source.maskLiteralsAppearanceHolder);
			}
			else if ( this.maskLiteralsAppearanceHolder != null &&
				      this.maskLiteralsAppearanceHolder.HasAppearance )
				this.maskLiteralsAppearanceHolder.Reset();

			if ( source.formulaErrorAppearanceHolder != null && 
				 source.formulaErrorAppearanceHolder.HasAppearance )
			{
				// Lazily create the AppearanceHolder so that the
				// system will know that it is aware of the reference
				AppearanceBase temp = this.FormulaErrorAppearance;
				this.formulaErrorAppearanceHolder.InitializeFrom(source.formulaErrorAppearanceHolder);
			}
			else if ( this.formulaErrorAppearanceHolder != null &&
				this.formulaErrorAppearanceHolder.HasAppearance )
				this.formulaErrorAppearanceHolder.Reset();

			// The header is copied with the same property categories passed to this method.
			this.Header.InitializeFrom(source.Header, propCat);

			// With the ValueLists bit clear, valuelist, valueListId and valueListControlName are
			// all left as they are. UltraDropDown and UltraCombo sources are shared by reference
			// and written to the field, bypassing the ValueList setter.
			if ( ( propCat & PropertyCategories.ValueLists ) != 0 )
			{
				// When copying value lists we want to take special care to see if the value
				// list is one of the value lists in the layout's ValueLists.  If it is, then
				// we want to use it because it has a valid ID ( or will get a valid one when
				// it gets added ).  However, if the value list comes from someplace like the
				// editor's ValueList property, then it has no valid ID so we need to clone it
				// and assign it - and recalculate the ID.
				if ( null == source.valuelist )
				{
					// A source with no list object may still name a list by id or control name, so
					// both are carried over and the list reference is cleared.
					this.valueListId = source.valueListId;
					this.valueListControlName = source.valueListControlName;
					this.valuelist = null;
				}
				else if (source.valuelist is UltraDropDown)
				{
					this.valuelist =	source.valuelist;
				}
				else if (source.valuelist is UltraCombo)
				{
					this.valuelist =	source.valuelist;
				}
				else if ( source.valuelist is ValueList )
				{
					// Check to see if the value list is one of our value lists
					ValueList valuelist = (ValueList)source.valuelist;

					// Cloning happens when the list has InternalID 0, when this column has no band
					// or layout, or when the layout's ValueLists lacks it. For example, a list
					// with a nonzero id that is found in this layout is shared, not cloned.
					if ( valuelist.InternalID == 0 ||
						 null == this.band || null == this.band.Layout ||
						 this.band.Layout.ValueLists.Contains( valuelist ) == false )
					{
						try
						{
							// We need to supply a special deserialization binder to the 
							// cloning since the ValueListItems can be of any type. If they
							// are user-defined types, the default binder won't be able to 
							// resolve them. 
							this.ValueList = (ValueList)(Infragistics.Shared.DisposableObject.CloneSerializableObject( valuelist, new Infragistics.Win.UltraWinGrid.Serialization.Binder() ));
						}
						catch ( System.Exception )
						{
							// If cloning throws for any reason, the source's list instance is
							// shared instead of failing the copy.
							this.ValueList = valuelist;
						}
					}
					else
						this.ValueList = valuelist;
				}
			}

			// The mask string goes into the field without using the MaskInput setter, and the
			// cached parsed mask is cleared next so it is not reused for the new string.
			this.maskInputString = source.MaskInput;

			this.ClearCachedParsedMask();

			// The tag is copied only when the source reports a tag worth serializing; otherwise
			// this column keeps its own tag.
			if ( source.ShouldSerializeTag() )
				this.tagValue = source.Tag;
			
			// Set the control internally to avoid associating the column with the editor, 
			// which would happen if we set an value into the Editor property.
			this.embeddableEditor = source.embeddableEditor;
			this.InternalSetEditorControl( source.editorControl );
			
			this.editorControlName = source.editorControlName;
			this.minValue = source.minValue;
			this.maxValue = source.maxValue;
			
			this.defaultAddRowCellValue = source.defaultAddRowCellValue;
			this.useEditorMaskSettings = source.useEditorMaskSettings;

			// Like DirtyDefaultEditor, this sets the dirty flag and bumps the version number. It
			// does not clear lastEmbeddableEditor or notify the layout.
			this.defaultEditorDirtyFlag = true;
			this.verifyEditorVersionNumber++;

			// When the source has no row-layout info, existing info here is reset rather than
			// discarded. When the source has info, the RowLayoutColumnInfo property is used on
			// this side.
			if (source.rowLayoutColumnInfo != null)
				this.RowLayoutColumnInfo.InitializeFrom(source.rowLayoutColumnInfo);
			else if (this.rowLayoutColumnInfo != null)
				this.rowLayoutColumnInfo.Reset();
		}
		#endregion //InitializeFrom

		#region Clone
		/// <summary>
		/// A column produced by Clone carries cloneData, so calling Clone on it again throws unless
		/// that data has been cleared first.
		/// </summary>
		internal object Clone()
		{
			if ( null != this.cloneData )
				throw new System.InvalidOperationException( SR.GetString( "LE_InvalidOperationException_101" ) );
			
			// MemberwiseClone is shallow, so reference fields such as appearance holders, the
			// value list and the editor are shared with the original. Only editorOwnerInfo and the
			// header are replaced below.
			UltraGridColumn target = (UltraGridColumn)this.MemberwiseClone();

			// Cleared so that the clone's EditorOwnerInfo getter builds a new owner-info object
			// tied to the clone instead of to this column.
			target.editorOwnerInfo = null;

			// The header is cloned and pointed at the new column, so the two columns do not share
			// a header.
			target.header = this.Header.Clone();
			target.header.InitColumn( target );
			
			// We need to keep track of these things.
			target.cloneData = new UltraGridColumn.ColumnCloneData();
			// we'll need these later in the PositionAndGroupColumns method
			target.CloneData.clonedFromCol = this;
			// These values are snapshots of the original at cloning time, kept for later
			// positioning and grouping even if the original changes afterwards.
			target.CloneData.width = this.Width;
			target.CloneData.visiblePosition = this.Header.VisiblePosition;
			target.CloneData.group = this.Group;

			// Save the original level so we can restore it if we need to.
			//
			target.CloneData.level = this.Level;


			return target;
		}
		#endregion //Clone

		#region CopyState
		/// <summary>
		/// Copies the plain settings field by field, mostly bypassing property setters. Case and
		/// LockedWidth are the exceptions and go through their setters.
		/// </summary>
		private void CopyState( UltraGridColumn source )
		{
			this.fieldLen = source.fieldLen;

			this.minWidth = source.minWidth;
			this.maxWidth = source.maxWidth;

			// A property-change notification for Level is raised only when the value actually
			// differs.
			if ( this.level != source.Level )
			{
				this.level = source.Level;
				this.NotifyPropChange( PropertyIds.Level );
			}

			this.colSpan = source.ColSpan;
			this.promptChar = source.PromptChar;
			this.padChar = source.PadChar;
			this.dataType = source.DataType;
			this.style = source.Style;
			this.autoSizeEdit = source.AutoSizeEdit;
			this.activation = source.CellActivation;
			this.Case = source.Case;

			this.maskClipMode = source.MaskClipMode;
			this.maskDataMode = source.MaskDataMode;
			this.maskDisplayMode = source.MaskDisplayMode;
			this.nullable = source.Nullable;
			
			this.InternalSetSortIndicator( source.SortIndicator );
			this.tabStop = source.TabStop;
			this.cellMultiLine = source.CellMultiLine;

			if ( this.buttonDisplayStyle != source.ButtonDisplayStyle )
				this.buttonDisplayStyle = source.ButtonDisplayStyle;

			if ( this.autoEdit != source.AutoEdit )
				this.autoEdit = source.AutoEdit;

			if ( this.proportionalResize != source.ProportionalResize )
				this.proportionalResize = source.ProportionalResize;

			this.hidden = source.hidden;

			this.hiddenWhenGroupBy = source.HiddenWhenGroupBy;
			this.LockedWidth = source.LockedWidth;
			this.vertScrollBar = source.VertScrollBar;
			this.bound = source.IsBound;

			// We must always bump the version of the GroupByHierarchy if the IsGroupByColumn property changes.
			if ( this.isGroupByColumn != source.isGroupByColumn && this.Band != null )
				this.BumpGroupByHierarchyVersion();
			
			this.InternalSetIsGroupByColumn( source.isGroupByColumn );

			this.allowGroupBy = source.allowGroupBy;
			this.groupByEvaluator = source.groupByEvaluator;
			this.comparer = source.comparer;
			this.groupByComparer = source.groupByComparer;
			this.nullText = source.nullText;
			this.allowRowFiltering = source.allowRowFiltering;
			this.allowRowSummaries = source.allowRowSummaries;
			this.autoSizeMode = source.autoSizeMode;
			this.cellDisplayStyle = source.cellDisplayStyle;
			this.showInkButton = source.showInkButton;
			this.showCalculatingText = source.showCalculatingText;
		}
		#endregion // CopyState

		#region SearchForDropDownWithName

		/// <summary>
		/// Looks in the grid's form for a drop-down with the given name and returns null on any
		/// failure. If the band, layout or grid is null, or the grid is not on a form (FindForm
		/// returns null), the exception is swallowed.
		/// </summary>
		private UltraDropDown FindDropDownFromName( string ctrlName )
		{
			UltraDropDown dropDown = null;

			try
			{
				System.Windows.Forms.Form frm = this.band.Layout.Grid.FindForm();

				dropDown = this.SearchForDropDownWithName( frm.Controls, ctrlName );
			}
			catch ( System.Exception )
			{
			}

			return dropDown;
		}

		/// <summary>
		/// Searches depth-first in the order controls appear and returns the first match. Name
		/// comparison uses string.Equals, so it is ordinal and case-sensitive.
		/// </summary>
		private UltraDropDown SearchForDropDownWithName( System.Windows.Forms.Control.ControlCollection controls, string name )
		{
			if ( null == controls )
				return null;

			foreach ( System.Windows.Forms.Control control in controls )
			{
				// A control that is an UltraDropDown with a different name is still searched for
				// child controls.
				if ( control is UltraDropDown && control.Name.Equals( name ) )
					return (UltraDropDown)control;
				else if ( control.Controls.Count > 0 )
				{
					UltraDropDown dropDown = this.SearchForDropDownWithName( control.Controls, name );

					if ( null != dropDown )
						return dropDown;
				}
			}

			return null;
		}

		#endregion SearchForDropDownWithName

		#region UnboundRelativePosition

		/// <summary>
		/// Returns the relative position of unbound columns. Indexes of the first unbound column will be 0 and continue on. InternalSerialized for code gen.
		/// </summary>
		internal int UnboundRelativePosition
		{
			get
			{
				// A bound column always reports -1, whatever value is stored in the field.
				if ( this.IsBound )
					return -1;

				if ( null != this.band )
				{
					// For example, with 5 bound columns, an unbound column at Index 6 gets
					// position 1. The result is cached in the field, so a column with no band
					// returns the last cached or deserialized value.
					this.unboundRelativePosition = this.Index - this.band.Columns.BoundColumnsCount;
				}

				return unboundRelativePosition;
			}
		}

		#endregion UnboundRelativePosition

		#region EditorOwnerInfo

		internal EmbeddableEditorOwnerInfo EditorOwnerInfo
		{
			get
			{
				// The owner info is created on first access and reused; Clone clears it so each
				// column gets its own.
				if ( null == this.editorOwnerInfo )
					this.editorOwnerInfo = new EmbeddableEditorOwnerInfo( this );

				return this.editorOwnerInfo;
			}
		}

		#endregion // EditorOwnerInfo

		#region GetDefaultEditorWithCombo

		/// <summary>
		/// Creates one combo editor per column on first call and returns the same instance after
		/// that.
		/// </summary>
		internal EditorWithCombo GetDefaultEditorWithCombo()
		{
			if ( null == this.defaultEditorWithCombo )
				this.defaultEditorWithCombo = new EditorWithCombo( );

			return this.defaultEditorWithCombo;
		}

		#endregion // GetDefaultEditorWithCombo

		#region GetDefaultEditor

		/// <summary>
		/// Picks the editor for the row's cells. An explicit style decides first, then an active
		/// formula, a value list, a mask, and finally the data type.
		/// </summary>
		internal EmbeddableEditorBase GetDefaultEditor( UltraGridRow row )
		{
			System.Type type = this.DataType;

			ColumnStyle columnStyle = this.GetStyleResolved( row );

			// When the column's own style is Default but resolves to Edit, the resolved Edit is
			// ignored so the value-list and data-type checks below still apply. For example, a
			// bool column with no explicit style gets the check editor instead of the text editor.
			if ( ColumnStyle.Default == this.style && ColumnStyle.Edit == columnStyle )
				columnStyle = ColumnStyle.Default;

			EmbeddableEditorBase result = null;

			switch( columnStyle )
			{
				case ColumnStyle.Edit:
				case ColumnStyle.EditButton:
					result = this.HasMask && !this.IsCellMultiLine ?
						this.Layout.EditorWithMask :
						this.Layout.EditorWithText;

					break;

				case ColumnStyle.TriStateCheckBox:
					result = this.Layout.CheckEditorTriState;
					break;

				case ColumnStyle.CheckBox:
					result = this.Layout.CheckEditor;
					break;

				case ColumnStyle.DropDownCalendar:
					result = this.Layout.DateTimeEditor;
					break;

				case ColumnStyle.Default:
					// Default, and any style not listed, leaves result null so the checks below
					// decide.
					break;
			}

			if ( null != result )
				return result;
			
			// A column with an active formula always gets the text editor, even if it has a value
			// list or a non-string type.
			if ( this.HasActiveFormula )
				return this.Layout.EditorWithText;

			if ( null != this.GetValueList( row ) )
				result = this.GetDefaultEditorWithCombo();
			else if ( this.HasMask && !this.IsCellMultiLine )
				result = this.Layout.EditorWithMask;
			else if ( typeof( string ) == type )
				result = this.Layout.EditorWithText;
			else if ( typeof( bool ) == type )
				result = this.Layout.CheckEditor;
			else if ( typeof( DateTime ) == type )
				result = this.Layout.DateTimeEditor;
			else if ( typeof( Color ) == type )
				result = this.Layout.ColorPickerEditor;
			else if ( typeof( System.Drawing.Image ) == type ||
				type.IsSubclassOf( typeof( System.Drawing.Image ) ) )
				return this.Layout.ImageRenderer;
			else
				result = this.Layout.EditorWithText;

			return result;
		}
		#endregion // GetDefaultEditor

		#region DirtyDefaultEditor

		/// <summary>
		/// Marks the default editor for re-resolution by setting the dirty flag, bumping the
		/// version number and clearing the last editor reference. Without a layout, only this
		/// column's state changes.
		/// </summary>
		internal void DirtyDefaultEditor( )
		{
			this.defaultEditorDirtyFlag = true;
			this.verifyEditorVersionNumber++;

			// Null the last editor reference so we will refresh the editor info.
			this.lastEmbeddableEditor = null;

			if ( null != this.Layout )
			{
				// The layout's cell child-element cache version is bumped and the grid element is
				// dirtied, so cells are rebuilt with the new editor.
				this.Layout.BumpCellChildElementsCacheVersion();
				this.Layout.DirtyGridElement( );
			}
		}
		#endregion // DirtyDefaultEditor
	}
}
