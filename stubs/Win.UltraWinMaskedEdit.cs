// Stand-in for the masked-edit library of the control maker, which can't be had: the mask mode.
namespace Infragistics.Win.UltraWinMaskedEdit
{
	public enum MaskMode { Raw }
}
