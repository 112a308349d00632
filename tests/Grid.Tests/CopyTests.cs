/*
 * Exercises UltraGridLayout.CopyFrom and the column copy methods behind it. A stand-alone layout
 * built by StandAlone receives clones of the source columns, while a grid's display layout keeps
 * the binding of its own columns. Each test fixes one rule: how appearances are copied, how value
 * lists are handled by category, that clone data blocks a second Clone, and when the Level
 * notification fires. Clones must not keep CloneData once the copy is done.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Infragistics.Win;
using Infragistics.Win.UltraWinGrid;
using Xunit;
using static Grid.Tests.BindingTests;

namespace Grid.Tests
{
	public class CopyTests
	{
		/// <summary>
		/// Builds a layout with one band and one unbound column per key, created on its own rather
		/// than taken from a grid's DisplayLayout.
		/// </summary>
		internal static UltraGridLayout StandAlone( params string[] keys )
		{
			UltraGridLayout layout = new UltraGridLayout();
			layout.Bands.Add( new UltraGridBand( layout ) );
			foreach ( string key in keys )
				layout.Bands[0].Columns.Add( key );
			return layout;
		}

		[Fact]
		public void EveryColumnArrivesInAStandAloneLayoutAsAPositionedClone()
		{
			UltraGrid grid = Bind( Items() );
			ColumnsCollection source = grid.DisplayLayout.Bands[0].Columns;
			source.Add( "Note" );
			source["Since"].Width = 90;
			source["Since"].Format = "d";
			// These non-default settings are checked after the copy, to show that they travel with
			// the clone.
			source["Since"].Header.VisiblePosition = 3;

			UltraGridLayout layout = new UltraGridLayout();
			layout.CopyFrom( grid.DisplayLayout, PropertyCategories.All );
			ColumnsCollection copied = layout.Bands[0].Columns;

			Assert.Equal( source.Select( c => c.Key ), copied.Select( c => c.Key ) );
			foreach ( UltraGridColumn column in copied )
			{
				UltraGridColumn original = source[column.Key];
				Assert.NotSame( original, column );
				Assert.Same( layout.Bands[0], column.Band );
				Assert.NotSame( original.Header, column.Header );
				Assert.Same( column, column.Header.Column );
				// A finished copy keeps no clone data. A column that still holds clone data cannot
				// be cloned again, as AColumnThatStillHoldsCloneDataCannotBeClonedAgain shows.
				Assert.Null( column.CloneData );
				Assert.Equal( new object[] { original.IsBound, original.DataType, original.Width, original.Format, original.Header.VisiblePosition },
					new object[] { column.IsBound, column.DataType, column.Width, column.Format, column.Header.VisiblePosition } );
			}
			Assert.Equal( new object[] { 90, "d", 3 }, new object[] { copied["Since"].Width, copied["Since"].Format, copied["Since"].Header.VisiblePosition } );
		}

		[Fact]
		public void ADisplayLayoutKeepsItsColumnsBindingAndTypeWhileAStandAloneLayoutTakesTheSources()
		{
			UltraGrid grid = Bind( Items() );
			// Copying into a bound grid's display layout keeps its Since column bound and typed
			// DateTime, although the source column is unbound.
			grid.DisplayLayout.CopyFrom( StandAlone( "Since" ), PropertyCategories.All );
			UltraGridColumn kept = grid.DisplayLayout.Bands[0].Columns["Since"];
			Assert.Equal( new object[] { true, typeof( DateTime ) }, new object[] { kept.IsBound, kept.DataType } );

			UltraGridLayout layout = StandAlone( "Since" );
			// In the other direction, the stand-alone layout's unbound Since column takes the
			// source's binding and DateTime type.
			layout.CopyFrom( grid.DisplayLayout, PropertyCategories.All );
			UltraGridColumn taken = layout.Bands[0].Columns["Since"];
			Assert.Equal( new object[] { true, typeof( DateTime ) }, new object[] { taken.IsBound, taken.DataType } );
		}

		[Fact]
		public void AppearancesOfTheSourceAreCopiedAndOnesItLacksAreReset()
		{
			UltraGridLayout source = StandAlone( "Name" ), target = StandAlone( "Name" );
			source.Bands[0].Columns["Name"].CellAppearance.BackColor = Color.Red;
			// Only the target has a button appearance, so the copy must clear it rather than leave
			// it in place.
			target.Bands[0].Columns["Name"].CellButtonAppearance.BackColor = Color.Blue;

			target.CopyFrom( source, PropertyCategories.All );

			Assert.Equal( Color.Red, target.Bands[0].Columns["Name"].CellAppearance.BackColor );
			// The cleared appearance reads back as Color.Empty, the default value of a new Color.
			Assert.Equal( Color.Empty, target.Bands[0].Columns["Name"].CellButtonAppearance.BackColor );
		}

		[Fact]
		public void ValueListsAreSharedClonedOrKeptByCategory()
		{
			ValueList shared = new ValueList(), other = new ValueList(), own = new ValueList();
			UltraDropDown dropDown = new UltraDropDown();
			UltraGridLayout source = StandAlone( "Shared", "Other", "DropDown" ), target = StandAlone( "Shared", "Other", "DropDown" );
			// Shared is registered in the target's ValueLists, Other only in the source's, and the
			// drop-down in neither.
			target.ValueLists.Add( shared );
			source.ValueLists.Add( other );
			source.Bands[0].Columns["Shared"].ValueList = shared;
			source.Bands[0].Columns["Other"].ValueList = other;
			source.Bands[0].Columns["DropDown"].ValueList = dropDown;
			target.Bands[0].Columns["Other"].ValueList = own;

			// When ValueLists is left out of the categories, the target's own list on Other is
			// left as it is.
			target.CopyFrom( source, PropertyCategories.All & ~PropertyCategories.ValueLists );
			Assert.Same( own, target.Bands[0].Columns["Other"].ValueList );

			// With only ValueLists, a list the target already holds is reused, a list only the
			// source holds is cloned, and a drop-down control is referenced as it is.
			target.CopyFrom( source, PropertyCategories.ValueLists );
			ColumnsCollection copied = target.Bands[0].Columns;
			Assert.Same( shared, copied["Shared"].ValueList );
			Assert.IsType<ValueList>( copied["Other"].ValueList );
			Assert.NotSame( other, copied["Other"].ValueList );
			Assert.NotSame( own, copied["Other"].ValueList );
			Assert.Same( dropDown, copied["DropDown"].ValueList );
		}

		[Fact]
		public void AColumnThatStillHoldsCloneDataCannotBeClonedAgain()
		{
			// Clone's result is cast back to a column, and it still holds its clone data.
			UltraGridColumn clone = (UltraGridColumn)StandAlone( "Name" ).Bands[0].Columns["Name"].Clone();

			InvalidOperationException error = Assert.Throws<InvalidOperationException>( () => clone.Clone() );
			Assert.Contains( "already holds clone data", error.Message );
		}

		[Fact]
		public void CopyingRaisesTheLevelNotificationOnlyWhenTheLevelDiffers()
		{
			UltraGridColumn target = StandAlone( "Name" ).Bands[0].Columns["Name"];
			List<string> changes = new List<string>();
			target.PropertyChanged += ( sender, e ) => changes.Add( e.PropertyName );
			// A column built from a single saved Level entry of 2.
			SavedColumn levelTwo = SavedColumn.Read( "Level", 2 );

			target.InitializeFrom( StandAlone( "Name" ).Bands[0].Columns["Name"], PropertyCategories.All );
			target.InitializeFrom( levelTwo, PropertyCategories.All );
			// The first copy (default to default) and the repeated copy at level 2 raise nothing.
			// Only the change to 2 raises Level, and it does so once.
			target.InitializeFrom( levelTwo, PropertyCategories.All );

			Assert.Equal( new[] { "Level" }, changes );
			Assert.Equal( 2, target.Level );
		}
	}
}
