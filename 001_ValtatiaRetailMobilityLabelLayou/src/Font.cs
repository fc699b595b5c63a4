using System;
using SkiaSharp;

namespace Valtatia.RetailMobility.LabelLayout
{
	/// <summary>
	/// A typeface and a size in dots for TextDraw. The family is named because the default typeface
	/// can be empty on Linux; a bold font takes the bold weight of the same family.
	/// </summary>
	internal class Font : IDisposable
	{
		public SKTypeface Typeface { get; }
		public Single Size { get; }

		public Font(Single sngSize)
			: this(sngSize, false)
		{
		}

		public Font(Single sngSize, Boolean blnBold)
		{
			this.Size = sngSize;
			this.Typeface = SKTypeface.FromFamilyName("DejaVu Sans", blnBold ? SKFontStyle.Bold : SKFontStyle.Normal);
		}

		public void Dispose()
		{
			this.Typeface.Dispose();
		}
	}
}
