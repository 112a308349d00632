/*
 * Enumerations for the grid's column and layout settings; most have a single member.
 */
using System;

namespace Infragistics.Win.UltraWinGrid
{
	public enum Activation { AllowEdit }

	public enum ButtonDisplayStyle { OnMouseEnter }

	public enum Case { Unchanged }

	/// <summary>
	/// How a column stores an empty value.
	/// </summary>
	public enum Nullable { Automatic }

	public enum ColumnStyle { Default, Edit, EditButton, CheckBox, TriStateCheckBox, DropDownCalendar }

	public enum SortIndicator { None }

	public enum AllowRowSummaries { Default, True, False }

	public enum CellDisplayStyle { Default }

	public enum ColumnAutoSizeMode { }

	/// <summary>
	/// All is -1, with every bit set, so a test of All for ValueLists or any other flag succeeds.
	/// </summary>
	[Flags]
	public enum PropertyCategories { ValueLists = 1, All = -1 }

	public enum PropertyIds { Level }
}
