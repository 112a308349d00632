using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;

namespace Infragistics.Win.UltraWinGrid
{
	/// <summary>
	/// The bands, columns and value lists of a grid, and the editors that its cells use. A layout
	/// made with new stands alone; a grid's DisplayLayout belongs to that grid.
	/// </summary>
	[Serializable]
	public class UltraGridLayout
	{
		private readonly List<UltraGridBand> bands = new List<UltraGridBand>();
		private readonly ValueListsCollection valueLists = new ValueListsCollection();

		[NonSerialized]
		private UltraGridBase grid;

		[NonSerialized]
		private EditorWithText editorWithText;
		[NonSerialized]
		private EditorWithMask editorWithMask;
		[NonSerialized]
		private CheckEditor checkEditor, checkEditorTriState;
		[NonSerialized]
		private DateTimeEditor dateTimeEditor;
		[NonSerialized]
		private ColorPickerEditor colorPickerEditor;
		[NonSerialized]
		private EmbeddableImageRenderer imageRenderer;

		public List<UltraGridBand> Bands { get { return this.bands; } }

		public ValueListsCollection ValueLists { get { return this.valueLists; } }

		/// <summary>
		/// The control whose DisplayLayout this is, else null.
		/// </summary>
		public UltraGridBase Grid { get { return this.grid; } internal set { this.grid = value; } }

		internal bool IsDisplayLayout { get { return null != this.grid; } }

		// This library makes no print or export layout, so no layout is one.
		internal bool IsPrintLayout { get { return false; } }

		internal bool IsExportLayout { get { return false; } }

		internal EditorWithText EditorWithText { get { return this.editorWithText ?? ( this.editorWithText = new EditorWithText() ); } }

		internal EditorWithMask EditorWithMask { get { return this.editorWithMask ?? ( this.editorWithMask = new EditorWithMask() ); } }

		internal CheckEditor CheckEditor { get { return this.checkEditor ?? ( this.checkEditor = new CheckEditor() ); } }

		internal CheckEditor CheckEditorTriState { get { return this.checkEditorTriState ?? ( this.checkEditorTriState = new CheckEditor() ); } }

		internal DateTimeEditor DateTimeEditor { get { return this.dateTimeEditor ?? ( this.dateTimeEditor = new DateTimeEditor() ); } }

		internal ColorPickerEditor ColorPickerEditor { get { return this.colorPickerEditor ?? ( this.colorPickerEditor = new ColorPickerEditor() ); } }

		internal EmbeddableImageRenderer ImageRenderer { get { return this.imageRenderer ?? ( this.imageRenderer = new EmbeddableImageRenderer() ); } }

		internal int CellChildElementsCacheVersion { get; private set; }

		internal void BumpCellChildElementsCacheVersion()
		{
			this.CellChildElementsCacheVersion++;
		}

		internal void DirtyGridElement()
		{
			if ( null != this.grid )
				this.grid.Invalidate();
		}

		/// <summary>
		/// Copies the source's bands and columns into this layout. Bands match by position and
		/// columns by key: a matching column takes the source column's settings, a missing one is
		/// cloned from it and then positioned as the source column is.
		/// </summary>
		public void CopyFrom( UltraGridLayout source, PropertyCategories categories )
		{
			for ( int i = 0; i < source.Bands.Count; i++ )
			{
				if ( i == this.bands.Count )
					this.bands.Add( new UltraGridBand( this ) );

				ColumnsCollection columns = this.bands[i].Columns;

				foreach ( UltraGridColumn sourceColumn in source.Bands[i].Columns )
				{
					if ( columns.Contains( sourceColumn.Key ) )
						columns[sourceColumn.Key].InitializeFrom( sourceColumn, categories );
					else
					{
						UltraGridColumn clone = (UltraGridColumn)sourceColumn.Clone();
						clone.Band = this.bands[i];
						columns.Add( clone );
					}
				}

				foreach ( UltraGridColumn column in columns )
				{
					if ( null != column.CloneData )
						column.PositionAndGroup();
				}
			}
		}

		public void Save( Stream stream )
		{
			new BinaryFormatter().Serialize( stream, this );
		}

		/// <summary>
		/// Reads a layout that Save wrote and copies all of it into this one.
		/// </summary>
		public void Load( Stream stream )
		{
			BinaryFormatter formatter = new BinaryFormatter();
			formatter.Binder = new Serialization.Binder();
			this.CopyFrom( (UltraGridLayout)formatter.Deserialize( stream ), PropertyCategories.All );
		}
	}

	[Serializable]
	public class UltraGridBand
	{
		private readonly UltraGridLayout layout;
		private readonly ColumnsCollection columns;

		[NonSerialized]
		private RowsCollection rows = new RowsCollection();

		internal UltraGridBand( UltraGridLayout layout )
		{
			this.layout = layout;
			this.columns = new ColumnsCollection( this );
		}

		public UltraGridLayout Layout { get { return this.layout; } }

		public ColumnsCollection Columns { get { return this.columns; } }

		/// <summary>
		/// A row for each item of the bound list.
		/// </summary>
		public RowsCollection Rows { get { return this.rows; } }
	}

	[Serializable]
	public class ColumnsCollection : KeyedCollection<string, UltraGridColumn>
	{
		private readonly UltraGridBand band;

		internal ColumnsCollection( UltraGridBand band )
		{
			this.band = band;
		}

		protected override string GetKeyForItem( UltraGridColumn column )
		{
			return column.Key;
		}

		/// <summary>
		/// Adds an unbound column with the given key.
		/// </summary>
		public UltraGridColumn Add( string key )
		{
			UltraGridColumn column = new UltraGridColumn( this.band, key );
			this.Add( column );
			return column;
		}

		public int BoundColumnsCount
		{
			get
			{
				int count = 0;

				foreach ( UltraGridColumn column in this )
				{
					if ( column.IsBound )
						count++;
				}

				return count;
			}
		}
	}
}
