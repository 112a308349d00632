// Stand-in for the layout interfaces of the control maker's base library, which can't be had.
// Nothing in this project calls their members, so they carry none.
namespace Infragistics.Win.Layout
{
	public interface ILayoutItem
	{
	}

	public interface IGridBagConstraint
	{
	}
}
