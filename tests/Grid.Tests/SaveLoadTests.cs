/*
 * Round-trips layouts through Save and Load, and feeds hand-written serialization entries to a
 * column. SavedColumn exposes the column's serialization constructor and GetObjectData, so a test
 * can build a column from chosen names and values and read back what it would save. The tests
 * cover kept settings and the unbound column, how a saved data type is taken or ignored, and which
 * of two overlapping entries wins.
 */
using System;
using System.Drawing;
using System.IO;
using System.Runtime.Serialization;
using Infragistics.Win.UltraWinGrid;
using Xunit;
using static Grid.Tests.BindingTests;
using ColumnStyle = Infragistics.Win.UltraWinGrid.ColumnStyle;

namespace Grid.Tests
{
	/// <summary>
	/// A column read from entries that a test writes, as a saved layout would hold them.
	/// </summary>
	public class SavedColumn : UltraGridColumn
	{
		private SavedColumn( SerializationInfo info ) : base( info, new StreamingContext() )
		{
		}

		internal static SavedColumn Read( params object[] namesAndValues )
		{
			// Arguments are read in name-then-value pairs, so the count must be even; an odd count
			// fails on index i + 1.
			SerializationInfo info = new SerializationInfo( typeof( UltraGridColumn ), new FormatterConverter() );
			for ( int i = 0; i < namesAndValues.Length; i += 2 )
				info.AddValue( (string)namesAndValues[i], namesAndValues[i + 1] );
			return new SavedColumn( info );
		}

		internal object Saved( string name )
		{
			SerializationInfo info = new SerializationInfo( typeof( UltraGridColumn ), new FormatterConverter() );
			this.GetObjectData( info, new StreamingContext() );
			// Returns the entry of that name as GetObjectData wrote it; SerializationInfo.GetValue
			// throws if there is no such entry.
			return info.GetValue( name, typeof( object ) );
		}
	}

	public class SaveLoadTests
	{
		internal static UltraGrid SaveAndLoad( UltraGridLayout layout, UltraGrid target )
		{
			MemoryStream stream = new MemoryStream();
			layout.Save( stream );
			// Rewinds so that Load reads from the start of what Save wrote.
			stream.Position = 0;
			target.DisplayLayout.Load( stream );
			return target;
		}

		[Fact]
		public void ALoadedLayoutHoldsEveryChangedSettingAndTheUnboundColumn()
		{
			UltraGrid grid = Bind( Items() );
			ColumnsCollection columns = grid.DisplayLayout.Bands[0].Columns;
			UltraGridColumn name = columns["Name"];
			name.Width = 120;
			name.Hidden = true;
			name.MaskInput = "&&&";
			name.Style = ColumnStyle.EditButton;
			name.Format = "N2";
			name.Formula = "[Active]";
			name.CellAppearance.BackColor = Color.Red;
			name.Header.VisiblePosition = 2;
			name.Tag = "tagged";
			columns.Add( "Note" ).Width = 40;

			// Loads into a second grid bound to equal items, so Name is bound there as well.
			ColumnsCollection loaded = SaveAndLoad( grid.DisplayLayout, Bind( Items() ) ).DisplayLayout.Bands[0].Columns;
			UltraGridColumn copy = loaded["Name"];

			Assert.Equal( new object[] { 120, true, "&&&", ColumnStyle.EditButton, "N2", "[Active]", Color.Red, 2, "tagged", true },
				new object[] { copy.Width, copy.Hidden, copy.MaskInput, copy.Style, copy.Format, copy.Formula, copy.CellAppearance.BackColor, copy.Header.VisiblePosition, copy.Tag, copy.IsBound } );
			Assert.Equal( new object[] { false, 40, 0 }, new object[] { loaded["Note"].IsBound, loaded["Note"].Width, loaded["Note"].UnboundRelativePosition } );
		}

		[Fact]
		public void ABoundColumnKeepsItsTypeWhateverTypeWasSaved()
		{
			// With IsBound saved as true, the int in DataType2 is ignored and the type reads as
			// string. Without IsBound, the int is taken.
			Assert.Equal( typeof( string ), SavedColumn.Read( "IsBound", true, "DataType2", typeof( int ) ).DataType );
			Assert.Equal( typeof( int ), SavedColumn.Read( "DataType2", typeof( int ) ).DataType );
		}

		[Fact]
		public void ASavedTypeNameOfColorResolvesAndAnUnknownNameLeavesNoType()
		{
			// DataType may hold a type name as text. A name that resolves gives that type, and an
			// unknown name gives null rather than an error.
			Assert.Equal( typeof( Color ), SavedColumn.Read( "DataType", "System.Drawing.Color" ).DataType );
			Assert.Null( SavedColumn.Read( "DataType", "No.Such.Type" ).DataType );
		}

		[Fact]
		public void OfMaxDateAndMaxValueTheLaterEntryWins()
		{
			DateTime date = new DateTime( 2026, 1, 1 );
			// Both entries are saved under MaxValue, and whichever was read last is the value
			// kept.
			Assert.Equal( 5, SavedColumn.Read( "MaxDate", date, "MaxValue", 5 ).Saved( "MaxValue" ) );
			Assert.Equal( date, SavedColumn.Read( "MaxValue", 5, "MaxDate", date ).Saved( "MaxValue" ) );
		}
	}
}
