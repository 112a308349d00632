/*
 * Checks how a loaded column gets its value list back. A drop-down is found by its Name among the
 * controls of the loading grid's form, including controls nested in a panel. A layout value list
 * is found by its ID in the loading layout.
 */
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Win.UltraWinGrid;
using Xunit;
using static Grid.Tests.BindingTests;
using static Grid.Tests.SaveLoadTests;

namespace Grid.Tests
{
	public class ValueListTests
	{
		[Fact]
		public void ALoadedColumnFindsItsDropDownByNameOnTheGridsForm()
		{
			Form form = new Form();
			Panel panel = new Panel();
			UltraDropDown states = new UltraDropDown { Name = "States" };
			UltraGrid grid = Bind( Items() ), loaded = Bind( Items() );
			panel.Controls.Add( states );
			// The drop-down sits inside the panel, not directly on the form, so the lookup has to
			// search nested controls.
			form.Controls.AddRange( new Control[] { panel, grid, loaded } );
			grid.DisplayLayout.Bands[0].Columns["Name"].ValueList = states;

			SaveAndLoad( grid.DisplayLayout, loaded );

			Assert.Same( states, loaded.DisplayLayout.Bands[0].Columns["Name"].ValueList );
		}

		[Fact]
		public void ADropDownNameOfAGridOnNoFormResolvesToNothing()
		{
			UltraGrid grid = Bind( Items() );
			grid.DisplayLayout.Bands[0].Columns["Name"].ValueList = new UltraDropDown { Name = "States" };

			// The loading grid is on no form, so the saved name finds no drop-down and ValueList
			// stays null.
			Assert.Null( SaveAndLoad( grid.DisplayLayout, Bind( Items() ) ).DisplayLayout.Bands[0].Columns["Name"].ValueList );
		}

		[Fact]
		public void AKeptIdResolvesToTheLayoutsValueListOfThatId()
		{
			UltraGrid grid = Bind( Items() ), loaded = Bind( Items() );
			ValueList saved = new ValueList(), own = new ValueList();
			grid.DisplayLayout.ValueLists.Add( saved );
			grid.DisplayLayout.Bands[0].Columns["Name"].ValueList = saved;
			loaded.DisplayLayout.ValueLists.Add( own );

			// saved and own are each the first list added to their layout, so both get ID 1, and
			// the loaded ID resolves to own.
			Assert.Same( own, SaveAndLoad( grid.DisplayLayout, loaded ).DisplayLayout.Bands[0].Columns["Name"].ValueList );
		}
	}
}
