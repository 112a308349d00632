/*
 * Binds two orders to a grid, adds an unbound column, restyles a bound one and gives the unbound
 * one a drop-down as its value list. It then saves that layout to memory, loads it into a second
 * grid and copies it into a stand-alone layout, printing the columns along the way.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;
using ColumnStyle = Infragistics.Win.UltraWinGrid.ColumnStyle;

namespace Example
{
	/// <summary>
	/// Each public property becomes a bound column, keyed by the property's name, when a list of
	/// orders is set as a grid's DataSource.
	/// </summary>
	public class Order
	{
		public string Customer { get; set; }
		public bool Paid { get; set; }
		public DateTime Placed { get; set; }
	}

	public static class Program
	{
		private static void PrintColumns( string title, UltraGridLayout layout )
		{
			Console.WriteLine( title );
			// Reads band 0, so the layout needs at least one band; each line shows key, binding,
			// unbound position and the editor's type name.
			foreach ( UltraGridColumn column in layout.Bands[0].Columns )
				Console.WriteLine( "  {0,-8} bound={1,-5} unbound position={2,2} editor={3}", column.Key, column.IsBound, column.UnboundRelativePosition, column.Editor.GetType().Name );
		}

		public static void Main()
		{
			Form form = new Form();
			Panel panel = new Panel();
			UltraDropDown states = new UltraDropDown { Name = "States" };
			UltraGrid grid = new UltraGrid(), second = new UltraGrid();
			panel.Controls.Add( states );
			// states sits inside panel, so it is not one of the form's direct children.
			form.Controls.AddRange( new Control[] { panel, grid, second } );

			grid.DataSource = new List<Order>
			{
				new Order { Customer = "Ann", Paid = true, Placed = new DateTime( 2026, 3, 1 ) },
				new Order { Customer = "Bob", Paid = false, Placed = new DateTime( 2026, 4, 2 ) },
			};
			ColumnsCollection columns = grid.DisplayLayout.Bands[0].Columns;
			columns.Add( "State" );
			PrintColumns( "Bound two orders and added the unbound column State:", grid.DisplayLayout );

			columns["Customer"].Style = ColumnStyle.CheckBox;
			Console.WriteLine( "Customer's Style set to CheckBox; its editor is now {0}", columns["Customer"].Editor.GetType().Name );

			columns["State"].ValueList = states;
			MemoryStream stream = new MemoryStream();
			grid.DisplayLayout.Save( stream );
			Console.WriteLine( "Saved the layout: {0} bytes", stream.Length );

			// Binding first gives the second grid its own bound columns, which Load then matches
			// by key; State is absent there, so it arrives as a clone of the saved column.
			second.DataSource = new List<Order>();
			stream.Position = 0;
			second.DisplayLayout.Load( stream );
			UltraGridColumn state = second.DisplayLayout.Bands[0].Columns["State"];
			Console.WriteLine( "Loaded it into a second grid; its State column's value list is {0}", state.ValueList == states ? "the drop-down named States" : "not the drop-down" );

			UltraGridLayout copy = new UltraGridLayout();
			copy.CopyFrom( grid.DisplayLayout, PropertyCategories.All );
			PrintColumns( "Copied the layout into a stand-alone layout:", copy );
		}
	}
}
