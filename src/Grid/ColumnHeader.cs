using System;
using System.Drawing;

namespace Infragistics.Win.UltraWinGrid
{
	/// <summary>
	/// A column's header. Its column is not saved: each column points its header at itself.
	/// </summary>
	[Serializable]
	public class ColumnHeader
	{
		[NonSerialized]
		private UltraGridColumn column;

		public int VisiblePosition { get; set; }

		public UltraGridColumn Column { get { return this.column; } }

		internal void InitColumn( UltraGridColumn column )
		{
			this.column = column;
		}

		internal ColumnHeader Clone()
		{
			return (ColumnHeader)this.MemberwiseClone();
		}

		internal void InitializeFrom( ColumnHeader source, PropertyCategories categories )
		{
			this.VisiblePosition = source.VisiblePosition;
		}
	}

	/// <summary>
	/// Where a column stands in a row layout: its origin and span in layout cells.
	/// </summary>
	[Serializable]
	public class RowLayoutColumnInfo
	{
		public Point Origin { get; set; }

		public Size Span { get; set; }

		internal void InitializeFrom( RowLayoutColumnInfo source )
		{
			this.Origin = source.Origin;
			this.Span = source.Span;
		}

		internal void Reset()
		{
			this.Origin = Point.Empty;
			this.Span = Size.Empty;
		}
	}

	public class UltraGridGroup
	{
	}

	/// <summary>
	/// What an editor learns of the column whose cells it edits.
	/// </summary>
	public class EmbeddableEditorOwnerInfo
	{
		private readonly UltraGridColumn column;

		internal EmbeddableEditorOwnerInfo( UltraGridColumn column )
		{
			this.column = column;
		}

		public UltraGridColumn Column { get { return this.column; } }
	}
}
