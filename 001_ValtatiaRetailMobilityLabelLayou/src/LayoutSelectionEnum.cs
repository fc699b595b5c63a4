/*
 * Lists the two label layouts that can be selected.
 */
namespace Valtatia.RetailMobility.LabelLayout
{
	public enum LayoutSelectionEnum
	{
		Layout1,
		Layout2,
	}
}
