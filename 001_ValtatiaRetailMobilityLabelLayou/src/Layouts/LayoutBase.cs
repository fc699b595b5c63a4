/*
 * Base for the label layouts: holds the shared LabelParams and requires each layout to render a
 * bitmap from it.
 */
using SkiaSharp;

namespace Valtatia.RetailMobility.LabelLayout.Layouts
{
	internal abstract class LayoutBase
	{
		protected readonly LabelParams Params;

		public LayoutBase(LabelParams lpParams)
		{
			this.Params = lpParams;
		}

		public abstract SKBitmap RenderBitmap();
	}
}
