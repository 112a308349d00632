using System;
using System.Collections.Generic;

namespace Infragistics.Win.UltraWinGrid
{
	public class RowsCollection : List<UltraGridRow>
	{
	}

	/// <summary>
	/// A row for one item of the band's list.
	/// </summary>
	public class UltraGridRow
	{
		private readonly object listObject;
		private readonly CellsCollection cells;

		internal UltraGridRow( object listObject )
		{
			this.listObject = listObject;
			this.cells = new CellsCollection( this );
		}

		public object ListObject { get { return this.listObject; } }

		public CellsCollection Cells { get { return this.cells; } }
	}

	/// <summary>
	/// A row's cells, one for each column, made on first use.
	/// </summary>
	public class CellsCollection
	{
		private readonly UltraGridRow row;
		private readonly Dictionary<UltraGridColumn, UltraGridCell> cells = new Dictionary<UltraGridColumn, UltraGridCell>();

		internal CellsCollection( UltraGridRow row )
		{
			this.row = row;
		}

		public UltraGridCell this[UltraGridColumn column]
		{
			get
			{
				UltraGridCell cell;

				if ( !this.cells.TryGetValue( column, out cell ) )
					this.cells[column] = cell = new UltraGridCell( this.row, column );

				return cell;
			}
		}
	}

	/// <summary>
	/// A bound cell reads and writes its column's property of the row's list item; an unbound
	/// cell keeps its own value.
	/// </summary>
	public class UltraGridCell
	{
		private readonly UltraGridRow row;
		private readonly UltraGridColumn column;
		private object value;

		internal UltraGridCell( UltraGridRow row, UltraGridColumn column )
		{
			this.row = row;
			this.column = column;
		}

		public UltraGridRow Row { get { return this.row; } }

		public UltraGridColumn Column { get { return this.column; } }

		public object Value
		{
			get { return this.column.IsBound ? this.column.PropertyDescriptor.GetValue( this.row.ListObject ) : this.value; }
			set
			{
				if ( this.column.IsBound )
					this.column.PropertyDescriptor.SetValue( this.row.ListObject, value );
				else
					this.value = value;
			}
		}
	}
}
