/*
 * Checks how a column picks one of its layout's editors. By default the pick follows the data
 * type, and an explicit Style overrides it. Without a style, a formula comes before a value list
 * and a value list before a mask. Columns binds one Look item and stores its display layout, so
 * the tests can compare against that layout's editor instances.
 */
using System.Drawing;
using Infragistics.Win;
using Infragistics.Win.UltraWinGrid;
using Xunit;
using static Grid.Tests.BindingTests;
using ColumnStyle = Infragistics.Win.UltraWinGrid.ColumnStyle;

namespace Grid.Tests
{
	public class Look : Item
	{
		public Color Tint { get; set; }
		public Image Picture { get; set; }
	}

	public class EditorTests
	{
		/// <summary>
		/// Set by each call to Columns. xUnit creates a new instance for every test, so it never
		/// carries over between tests.
		/// </summary>
		private UltraGridLayout layout;

		private ColumnsCollection Columns()
		{
			layout = Bind( new Look() ).DisplayLayout;
			return layout.Bands[0].Columns;
		}

		[Fact]
		public void EachColumnGetsTheEditorOfItsDataType()
		{
			ColumnsCollection columns = Columns();

			Assert.Same( layout.EditorWithText, columns["Name"].Editor );
			Assert.Same( layout.CheckEditor, columns["Active"].Editor );
			Assert.Same( layout.DateTimeEditor, columns["Since"].Editor );
			Assert.Same( layout.ColorPickerEditor, columns["Tint"].Editor );
			Assert.Same( layout.ImageRenderer, columns["Picture"].Editor );
		}

		[Fact]
		public void AnExplicitStyleWins()
		{
			UltraGridColumn column = Columns()["Name"];

			column.Style = ColumnStyle.CheckBox;
			Assert.Same( layout.CheckEditor, column.Editor );
			column.Style = ColumnStyle.TriStateCheckBox;
			Assert.Same( layout.CheckEditorTriState, column.Editor );
			column.Style = ColumnStyle.DropDownCalendar;
			Assert.Same( layout.DateTimeEditor, column.Editor );
			column.Style = ColumnStyle.Edit;
			column.MaskInput = "&&&";
			Assert.Same( layout.EditorWithMask, column.Editor );
			// Turning on multi-line switches the masked editor back to the plain text editor, even
			// though a mask is still set.
			column.CellMultiLine = DefaultableBoolean.True;
			Assert.Same( layout.EditorWithText, column.Editor );
		}

		[Fact]
		public void WithoutAStyleAFormulaComesBeforeAValueListAndAValueListBeforeAMask()
		{
			ColumnsCollection columns = Columns();
			UltraGridColumn active = columns["Active"], since = columns["Since"];

			active.ValueList = new ValueList();
			EmbeddableEditorBase combo = active.Editor;
			Assert.IsType<EditorWithCombo>( combo );
			// Replacing the value list keeps the same combo editor instance rather than making a
			// new one.
			active.ValueList = new ValueList();
			Assert.Same( combo, active.Editor );
			// A formula takes precedence over the value list and yields the plain text editor.
			active.Formula = "[Since]";
			Assert.Same( layout.EditorWithText, active.Editor );

			since.MaskInput = "##/##/####";
			Assert.Same( layout.EditorWithMask, since.Editor );
		}

		[Fact]
		public void ChangingTheStyleRefreshesTheEditorAndTheCellElements()
		{
			UltraGridColumn column = Columns()["Name"];
			Assert.Same( layout.EditorWithText, column.Editor );
			// The version is compared after the style change, which must raise it.
			int version = layout.CellChildElementsCacheVersion;

			column.Style = ColumnStyle.CheckBox;

			Assert.Same( layout.CheckEditor, column.Editor );
			Assert.True( layout.CellChildElementsCacheVersion > version );
		}
	}
}
