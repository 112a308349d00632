using System;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinGrid
{
	/// <summary>
	/// The grid controls' common base: a display layout whose first band shows the data source.
	/// </summary>
	public abstract class UltraGridBase : Control
	{
		private readonly UltraGridLayout displayLayout = new UltraGridLayout();
		private object dataSource;

		protected UltraGridBase()
		{
			this.displayLayout.Grid = this;
		}

		public UltraGridLayout DisplayLayout { get { return this.displayLayout; } }

		/// <summary>
		/// Setting a list, a DataTable or any other source that ListBindingHelper takes makes
		/// the first band anew: a bound column for each item property and a row for each item.
		/// </summary>
		public object DataSource
		{
			get { return this.dataSource; }
			set
			{
				this.dataSource = value;

				IList list = (IList)ListBindingHelper.GetList( value );
				UltraGridBand band = new UltraGridBand( this.displayLayout );

				foreach ( PropertyDescriptor property in ListBindingHelper.GetListItemProperties( list ) )
					band.Columns.Add( new UltraGridColumn( band, property ) );

				foreach ( object item in list )
					band.Rows.Add( new UltraGridRow( item ) );

				if ( 0 == this.displayLayout.Bands.Count )
					this.displayLayout.Bands.Add( band );
				else
					this.displayLayout.Bands[0] = band;
			}
		}

		/// <summary>
		/// The rows of the first band.
		/// </summary>
		public RowsCollection Rows { get { return this.displayLayout.Bands[0].Rows; } }
	}

	public class UltraGrid : UltraGridBase
	{
	}

	public class UltraDropDown : UltraGridBase, IValueList
	{
	}

	public class UltraCombo : UltraGridBase, IValueList
	{
	}
}
