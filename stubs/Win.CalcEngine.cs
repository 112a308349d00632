// Stand-in for the formula engine of the control maker, which can't be had: the interfaces that
// the grid implements. Nothing in this project calls their members, so they carry none.
namespace Infragistics.Win.CalcEngine
{
	public interface IFormulaProvider
	{
	}

	public interface IUltraCalcReferenceCollection
	{
	}
}
