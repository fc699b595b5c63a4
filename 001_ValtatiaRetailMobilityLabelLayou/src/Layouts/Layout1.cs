/*
 * Renders a label with an optional vertical barcode along the left edge, a bottom row of stock
 * code, condition code, print date and flags, and above that row the price right-aligned and
 * vertically centred, with the description filling the space to its left. The bottom row runs left
 * to right in slots sized by measuring runs of "M" in the code font, so the columns stay put
 * whatever the actual text; the price is then built right to left from the label edge. Each piece
 * is drawn through TextDraw, which clips it to its rectangle.
 */
using System;
using SkiaSharp;

namespace Valtatia.RetailMobility.LabelLayout.Layouts
{
	internal class Layout1 : LayoutBase
	{
		public Layout1(LabelParams lpParams)
			: base(lpParams)
		{
		}

		public override SKBitmap RenderBitmap()
		{
			// Left edge of all text; stays 0 when no barcode is printed, so text then starts at
			// the bitmap edge.
			Single sngBarcodeHorizPos = 0;
			Single sngHorizPos = 0;

			// Row 1
			Single sngRow1Height;
			Single sngRow1Top = 0;

			// Row 2
			Single sngRow2Area;
			// Stays 0, so the area above the bottom row starts at the top of the bitmap.
			Single sngRow2Bottom = 0;
			Single sngRow2Height;

			Single sngColumnWidth = Params.LabelWidthDots;
			Single sngRemainingHeight = Params.LabelHeightDots;

			SKBitmap bResult = new SKBitmap(Params.LabelWidthDots, Params.LabelHeightDots);
			PriceDetails cPrice = new PriceDetails(Params.Price);

			SKRect rDisplayRect;
			SKSize szSize;
			using (SKCanvas bCanvas = new SKCanvas(bResult))
			using (Font fCodeFont = new Font(Params.LabelCodeFontSize))
			using (Font fDescriptionFont = new Font(Params.LabelDescriptionFontSize))
			using (Font fPriceFont = new Font(Params.LabelPriceFontSize, true))
			using (Font fPriceSmallerFont = new Font(Params.LabelPriceFontSize * 0.5f, true))
			{
				bCanvas.Clear(Params.BackColor);
				if (Params.IsPrintBarcode)
				{
					using (SKBitmap bBarcodeImage = BarcodeCODE128.CompileBarcodeBitmapVertical(Params.StockCode, Params.LabelBarcodeSize, Params.LabelHeightDots, Params.BackColor, Params.ForeColor))
					{
						// Centres the barcode vertically with integer division, e.g. label height
						// 200 and barcode height 181 gives y = 9.
						bCanvas.DrawBitmap(bBarcodeImage, 0, (Params.LabelHeightDots - bBarcodeImage.Height) / 2);
					}
					// Text columns start after the barcode plus the margin, e.g. 60 + 8 = 68 dots.
					sngBarcodeHorizPos = Params.LabelBarcodeSize + Params.LabelBarcodeMargin;
				}

				// RowString1

				szSize = TextDraw.MeasureString("M", fCodeFont);
				sngColumnWidth = Params.LabelWidthDots - sngBarcodeHorizPos;
				// Row height is the code font's line spacing, which is the same for any text in
				// that font, so measuring "M" is enough.
				sngRow1Height = szSize.Height;
				sngHorizPos = sngBarcodeHorizPos;
				// Places the bottom row flush against the bottom edge of the label.
				sngRow1Top = Params.LabelHeightDots - sngRow1Height;

				// The stock code slot is six "M" wide whatever the code; longer codes are clipped
				// to this rectangle when drawn.
				szSize = TextDraw.MeasureString("MMMMMM", fCodeFont);
				if (Params.IsPrintPlu && !String.IsNullOrEmpty(Params.StockCode))
				{
					rDisplayRect = new SKRect(sngHorizPos, sngRow1Top, sngHorizPos + szSize.Width, sngRow1Top + sngRow1Height);
					TextDraw.DrawString(bCanvas, Params.StockCode, fCodeFont, rDisplayRect, Params.ForeColor, Params.EnableDebugBounds, Alignment.Near, Alignment.Far);
				}

				// The slot width is truncated to whole dots before the separator is added, e.g.
				// 71.6 + 20 advances 91; the advance happens even when the field is not printed,
				// so later columns keep their place.
				sngHorizPos += (Int32) szSize.Width + Params.StockLineSeparatorWidth;
				sngColumnWidth = Params.LabelWidthDots - sngHorizPos;

				szSize = TextDraw.MeasureString("M", fCodeFont);
				if (Params.IsPrintCond && !String.IsNullOrEmpty(Params.ConditionCode))
				{
					rDisplayRect = new SKRect(sngHorizPos, sngRow1Top, sngHorizPos + szSize.Width, sngRow1Top + sngRow1Height);
					TextDraw.DrawString(bCanvas, Params.ConditionCode, fCodeFont, rDisplayRect, Params.ForeColor, Params.EnableDebugBounds, Alignment.Near, Alignment.Far);
				}

				sngHorizPos += (Int32) szSize.Width + Params.StockLineSeparatorWidth;
				sngColumnWidth = Params.LabelWidthDots - sngHorizPos;

				// Eight "M" wide to fit the eight characters of a yyyyMMdd date.
				szSize = TextDraw.MeasureString("MMMMMMMM", fCodeFont);
				if (Params.IsPrintDate)
				{
					rDisplayRect = new SKRect(sngHorizPos, sngRow1Top, sngHorizPos + szSize.Width, sngRow1Top + sngRow1Height);
					TextDraw.DrawString(bCanvas, Params.PrintDate.ToString("yyyyMMdd"), fCodeFont, rDisplayRect, Params.ForeColor, Params.EnableDebugBounds, Alignment.Near, Alignment.Far);
				}

				sngHorizPos += (Int32) szSize.Width + Params.StockLineSeparatorWidth;
				sngColumnWidth = Params.LabelWidthDots - sngHorizPos;
				if (Params.IsPrintFlags && !String.IsNullOrEmpty(Params.InfoFlags))
				{
					// Flags take all the width left to the label edge and are right-aligned within
					// it.
					rDisplayRect = new SKRect(sngHorizPos, sngRow1Top, sngHorizPos + sngColumnWidth, sngRow1Top + sngRow1Height);
					TextDraw.DrawString(bCanvas, Params.InfoFlags, fCodeFont, rDisplayRect, Params.ForeColor, Params.EnableDebugBounds, Alignment.Far, Alignment.Far);
				}

				sngRemainingHeight -= sngRow1Height;

				// RowString2
				// Remaining height shared by description and price

				sngColumnWidth = Params.LabelWidthDots - sngBarcodeHorizPos;
				// Height of the area above the bottom row that the price and description share.
				sngRow2Area = sngRemainingHeight - sngRow2Bottom;
				// The price is laid out from the right edge leftward: cents, then dollars, then
				// "$".
				sngHorizPos = Params.LabelWidthDots;

				// Every price piece uses this top, (area - height) / 2, e.g. an area of 150 with a
				// height of 60 gives a top of 45; with Near vertical alignment the half-size cents
				// and "$" sit level with the top of the dollars.
				sngRow2Height = TextDraw.MeasureString("#", fPriceFont).Height;

				// Cents are drawn only when nonzero: 12.50 draws "12." and "50", while 12.00 draws
				// just "12".
				if (cPrice.CentsText.Length > 0)
				{
					szSize = TextDraw.MeasureString(cPrice.CentsText, fPriceSmallerFont);
					rDisplayRect = new SKRect(sngHorizPos - szSize.Width, (sngRow2Area - sngRow2Height) / 2, sngHorizPos, ((sngRow2Area - sngRow2Height) / 2) + szSize.Height);
					TextDraw.DrawString(bCanvas, cPrice.CentsText, fPriceSmallerFont, rDisplayRect, Params.ForeColor, Params.EnableDebugBounds, Alignment.Near, Alignment.Near);
					sngHorizPos -= szSize.Width;
					sngColumnWidth -= szSize.Width;
				}

				szSize = TextDraw.MeasureString(cPrice.DollarsText, fPriceFont);
				rDisplayRect = new SKRect(sngHorizPos - szSize.Width, (sngRow2Area - sngRow2Height) / 2, sngHorizPos, ((sngRow2Area - sngRow2Height) / 2) + szSize.Height);
				TextDraw.DrawString(bCanvas, cPrice.DollarsText, fPriceFont, rDisplayRect, Params.ForeColor, Params.EnableDebugBounds, Alignment.Near, Alignment.Near);
				sngHorizPos -= szSize.Width;
				sngColumnWidth -= szSize.Width;

				szSize = TextDraw.MeasureString("$", fPriceSmallerFont);
				rDisplayRect = new SKRect(sngHorizPos - szSize.Width, (sngRow2Area - sngRow2Height) / 2, sngHorizPos, ((sngRow2Area - sngRow2Height) / 2) + szSize.Height);
				TextDraw.DrawString(bCanvas, "$", fPriceSmallerFont, rDisplayRect, Params.ForeColor, Params.EnableDebugBounds, Alignment.Near, Alignment.Near);
				sngHorizPos -= szSize.Width;
				sngColumnWidth -= szSize.Width;

				// After subtracting the three price widths, this holds the space left of the
				// price, capped at the configured description width.
				if (sngColumnWidth > Params.LabelDescriptionWidth)
				{
					sngColumnWidth = Params.LabelDescriptionWidth;
				}
				sngColumnWidth -= 10;	// 10dots - room for cursive character overspill

				sngHorizPos = sngBarcodeHorizPos;

				if (Params.IsPrintDesc && !String.IsNullOrEmpty(Params.Description))
				{
					szSize = TextDraw.MeasureStringWrapped(Params.Description, fDescriptionFont, sngColumnWidth);
					// The description box covers the whole area height, and TextDraw wraps the
					// text to the column width and centres it both ways.
					rDisplayRect = new SKRect(sngHorizPos, sngRow2Bottom, sngHorizPos + sngColumnWidth, sngRow2Bottom + sngRow2Area);
					TextDraw.DrawString(bCanvas, Params.Description, fDescriptionFont, rDisplayRect, Params.ForeColor, Params.EnableDebugBounds, Alignment.Center, Alignment.Center);
				}
			}
			// The canvas and fonts are disposed by the using blocks; the bitmap is returned to the
			// caller.
			return bResult;
		}
	}
}
