/*
 * Binding a list to a grid should give one bound column per property of the item type, in
 * declaration order, then any unbound columns in the order they were added, and one row per item
 * whose cells read and write that item. Bind and Items are imported statically by the other test
 * classes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Infragistics.Win.UltraWinGrid;
using Xunit;

namespace Grid.Tests
{
	public class Item
	{
		public string Name { get; set; }
		public bool Active { get; set; }
		public DateTime Since { get; set; }
	}

	public class BindingTests
	{
		internal static UltraGrid Bind<T>( params T[] items )
		{
			// The list is a new copy of the array, but its elements are the same item objects, so
			// each row's ListObject is the item itself.
			return new UltraGrid { DataSource = new List<T>( items ) };
		}

		internal static Item[] Items()
		{
			return new[]
			{
				new Item { Name = "Ann", Active = true, Since = new DateTime( 2020, 1, 2 ) },
				new Item { Name = "Bob", Active = false, Since = new DateTime( 2021, 3, 4 ) },
			};
		}

		[Fact]
		public void BindingMakesABoundColumnPerPropertyARowPerItemAndUnboundColumnsAfterThem()
		{
			Item[] items = Items();
			UltraGrid grid = Bind( items );
			ColumnsCollection columns = grid.DisplayLayout.Bands[0].Columns;
			columns.Add( "Note" );
			UltraGridColumn score = columns.Add( "Score" );

			Assert.Equal( new[] { "Name", "Active", "Since", "Note", "Score" }, columns.Select( c => c.Key ) );
			Assert.Equal( new[] { true, true, true, false, false }, columns.Select( c => c.IsBound ) );
			Assert.Equal( new[] { typeof( string ), typeof( bool ), typeof( DateTime ), typeof( string ) }, columns.Take( 4 ).Select( c => c.DataType ) );
			Assert.Equal( 3, columns.BoundColumnsCount );
			// Bound columns report -1; unbound columns count from zero in the order they were
			// added.
			Assert.Equal( new[] { -1, -1, -1, 0, 1 }, columns.Select( c => c.UnboundRelativePosition ) );

			Assert.Equal( 2, grid.Rows.Count );
			for ( int i = 0; i < items.Length; i++ )
			{
				CellsCollection cells = grid.Rows[i].Cells;
				Assert.Same( items[i], grid.Rows[i].ListObject );
				Assert.Equal( new object[] { items[i].Name, items[i].Active, items[i].Since, null }, columns.Take( 4 ).Select( c => cells[c].Value ) );
				// Unbound cells hold their own values, here 0 and 1, which are read back after the
				// loop.
				cells[score].Value = i;
			}

			grid.Rows[1].Cells[columns["Name"]].Value = "Bea";
			// Writing a bound cell sets the property on the underlying list item.
			Assert.Equal( "Bea", items[1].Name );
			Assert.Equal( new object[] { 0, 1 }, grid.Rows.Select( r => r.Cells[score].Value ) );
		}
	}
}
