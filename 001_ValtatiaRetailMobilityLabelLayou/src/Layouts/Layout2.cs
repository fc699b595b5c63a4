/*
 * Renders a label with the price at the top right, the description in a left column between the
 * top and the bottom row, a bottom row of stock code, condition, date and flags, and an optional
 * horizontal barcode at the right just above that row. The price pieces are placed right to left
 * from the label width, shrinking sngColumnWidth, which then bounds the description. The bottom
 * row uses slots sized by runs of "M", summed in intColumnTotalWidth, and the flags get whatever
 * width is left. Unlike Layout1, the price is not centred vertically: every price rectangle runs
 * from the top edge down to the price line height.
 */
using System;
using SkiaSharp;

namespace Valtatia.RetailMobility.LabelLayout.Layouts
{
	internal class Layout2 : LayoutBase
	{
		public Layout2(LabelParams lpParams)
			: base(lpParams)
		{
		}

		public override SKBitmap RenderBitmap()
		{
			SKBitmap bResult = new SKBitmap(Params.LabelWidthDots, Params.LabelHeightDots);
			PriceDetails cPrice = new PriceDetails(Params.Price);

			Single sngColumnWidth = Params.LabelWidthDots;

			Single sngRow1Height;
			Int32 intRow1Top;

			Int32 intColumnArea;
			Int32 intColumnTotalWidth;

			SKRect rDisplayRect;
			SKSize szSize;
			using (SKCanvas bCanvas = new SKCanvas(bResult))
			using (Font fCodeFont = new Font(Params.LabelCodeFontSize))
			using (Font fDescriptionFont = new Font(Params.LabelDescriptionFontSize))
			using (Font fPriceFont = new Font(Params.LabelPriceFontSize, true))
			using (Font fPriceSmallerFont = new Font(Params.LabelPriceFontSize * 0.5f, true))
			{
				// Height of the price rectangles, all of which start at y = 0.
				Single sngRow2Height = TextDraw.MeasureString("#", fPriceFont).Height;

				szSize = TextDraw.MeasureString("M", fCodeFont);
				sngRow1Height = szSize.Height;
				// Truncates the row height before subtracting, e.g. height 200 and a spacing of
				// 27.4 gives a top of 173.
				intRow1Top = Params.LabelHeightDots - (Int32) sngRow1Height;

				intColumnArea = 0;
				intColumnTotalWidth = 0;

				bCanvas.Clear(Params.BackColor);

				// Row 2
				if (cPrice.CentsText.Length > 0)
				{
					szSize = TextDraw.MeasureString(cPrice.CentsText, fPriceSmallerFont);
					// Each price rectangle is exactly as wide as its measured text, so with Near
					// alignment the text ends at the current right edge.
					rDisplayRect = new SKRect(sngColumnWidth - szSize.Width, 0, sngColumnWidth, sngRow2Height);
					TextDraw.DrawString(bCanvas, cPrice.CentsText, fPriceSmallerFont, rDisplayRect, Params.ForeColor, Params.EnableDebugBounds, Alignment.Near, Alignment.Near);
					sngColumnWidth -= szSize.Width;
				}

				szSize = TextDraw.MeasureString(cPrice.DollarsText, fPriceFont);
				rDisplayRect = new SKRect(sngColumnWidth - szSize.Width, 0, sngColumnWidth, sngRow2Height);
				TextDraw.DrawString(bCanvas, cPrice.DollarsText, fPriceFont, rDisplayRect, Params.ForeColor, Params.EnableDebugBounds, Alignment.Near, Alignment.Near);
				sngColumnWidth -= szSize.Width;

				szSize = TextDraw.MeasureString("$", fPriceSmallerFont);
				rDisplayRect = new SKRect(sngColumnWidth - szSize.Width, 0, sngColumnWidth, sngRow2Height);
				TextDraw.DrawString(bCanvas, "$", fPriceSmallerFont, rDisplayRect, Params.ForeColor, Params.EnableDebugBounds, Alignment.Near, Alignment.Near);
				sngColumnWidth -= szSize.Width;

				// Width left of the price, capped at the configured description width.
				if (sngColumnWidth > Params.LabelDescriptionWidth)
				{
					sngColumnWidth = Params.LabelDescriptionWidth;
				}

				if (Params.IsPrintDesc && !String.IsNullOrEmpty(Params.Description))
				{
					szSize = TextDraw.MeasureStringWrapped(Params.Description, fDescriptionFont, sngColumnWidth);
					// The description fills the height from the top of the label down to the
					// bottom row, centred both ways; the barcode is drawn later, so where the two
					// overlap the barcode pixels cover the text.
					rDisplayRect = new SKRect(0, 0, sngColumnWidth, intRow1Top);
					TextDraw.DrawString(bCanvas, Params.Description, fDescriptionFont, rDisplayRect, Params.ForeColor, Params.EnableDebugBounds, Alignment.Center, Alignment.Center);
				}

				// Row 1
				szSize = TextDraw.MeasureString(new String('M', 6), fCodeFont);
				if (Params.IsPrintPlu && !String.IsNullOrEmpty(Params.StockCode))
				{
					rDisplayRect = new SKRect(intColumnTotalWidth, intRow1Top, intColumnTotalWidth + szSize.Width, intRow1Top + szSize.Height);
					TextDraw.DrawString(bCanvas, Params.StockCode, fCodeFont, rDisplayRect, Params.ForeColor, Params.EnableDebugBounds, Alignment.Near, Alignment.Far);
				}

				// The advance is made even when the stock code is hidden, so the later slots keep
				// their place; the width is truncated to whole dots.
				intColumnTotalWidth += (Int32) szSize.Width + Params.StockLineSeparatorWidth;

				szSize = TextDraw.MeasureString(new String('M', 1), fCodeFont);
				if (Params.IsPrintCond && !String.IsNullOrEmpty(Params.ConditionCode))
				{
					rDisplayRect = new SKRect(intColumnTotalWidth, intRow1Top, intColumnTotalWidth + szSize.Width, intRow1Top + szSize.Height);
					TextDraw.DrawString(bCanvas, Params.ConditionCode, fCodeFont, rDisplayRect, Params.ForeColor, Params.EnableDebugBounds, Alignment.Near, Alignment.Far);
				}

				intColumnTotalWidth += (Int32) szSize.Width + Params.StockLineSeparatorWidth;

				szSize = TextDraw.MeasureString(new String('M', 8), fCodeFont);
				if (Params.IsPrintDate)
				{
					rDisplayRect = new SKRect(intColumnTotalWidth, intRow1Top, intColumnTotalWidth + szSize.Width, intRow1Top + szSize.Height);
					TextDraw.DrawString(bCanvas, Params.PrintDate.ToString("yyyyMMdd"), fCodeFont, rDisplayRect, Params.ForeColor, Params.EnableDebugBounds, Alignment.Near, Alignment.Far);
				}

				intColumnTotalWidth += (Int32) szSize.Width + Params.StockLineSeparatorWidth;

				// Width left for the flags after the three fixed slots, taken before the barcode
				// is drawn.
				intColumnArea = Params.LabelWidthDots - intColumnTotalWidth;
				if (Params.IsPrintBarcode)
				{
					using (SKBitmap bBarcodeImage = BarcodeCODE128.CompileBarcodeBitmapHorizontalFixedScale(Params.StockCode, Params.LabelBarcodeSize, 2, Params.BackColor, Params.ForeColor, 10))
					{
						// szSize still holds the date slot measurement, whose height is the code
						// font spacing, so the barcode is right-aligned and sits just above the
						// bottom row; e.g. a 600x200 label, a 300x80 barcode and a spacing of 27
						// give left 300, top 93, bottom 173.
						SKRect rBarcode = new SKRect(Params.LabelWidthDots - bBarcodeImage.Width, Params.LabelHeightDots - bBarcodeImage.Height - szSize.Height, Params.LabelWidthDots, Params.LabelHeightDots - szSize.Height);
						bCanvas.DrawBitmap(bBarcodeImage, rBarcode.Left, rBarcode.Top);

						if (Params.EnableDebugBounds)
						{
							using (SKPaint p = new SKPaint())
							{
								p.Style = SKPaintStyle.Stroke;
								p.Color = new SKColor(0, 255, 0);
								bCanvas.DrawRect(rBarcode, p);
							}
						}
					}
				}

				// Flags are skipped when the fixed slots already fill the label width.
				if (intColumnArea > 0)
				{
					if (Params.IsPrintFlags && !String.IsNullOrEmpty(Params.InfoFlags))
					{
						// Only the height is used: it is the code font's line spacing, whatever
						// the text.
						szSize = TextDraw.MeasureString(new String('M', 20), fCodeFont);
						rDisplayRect = new SKRect(intColumnTotalWidth, intRow1Top, intColumnTotalWidth + intColumnArea, intRow1Top + szSize.Height);
						// Right-aligned against the label's right edge, in the space after the
						// date slot.
						TextDraw.DrawString(bCanvas, Params.InfoFlags, fCodeFont, rDisplayRect, Params.ForeColor, Params.EnableDebugBounds, Alignment.Far, Alignment.Far);
					}
				}
			}
			return bResult;
		}
	}
}
