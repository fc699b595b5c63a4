/*
 * Measures and draws wrapped text on a SkiaSharp canvas inside a rectangle. DrawString breaks the
 * text into lines with SplitLines, stacks them by each line's measured height, aligns the whole
 * block vertically and each line horizontally with DoAlign, and draws every line clipped to the
 * rectangle. MeasureString returns the ink's right edge as width and the font's line spacing as
 * height; MeasureStringWrapped uses the same line split to report the widest line and the total
 * height. Near means left or top, Far means right or bottom, and Center never starts before the
 * area.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using SkiaSharp;

namespace Valtatia.RetailMobility.LabelLayout
{
	internal enum Alignment
	{
		Near,
		Center,
		Far,
	}

	internal static class TextDraw
	{
		/// <summary>
		/// One output line with its measured width and height; lines with no words carry a size of
		/// zero.
		/// </summary>
		private class Line
		{
			public String Text { get; }
			public Single Width { get; }
			public Single Height { get; }

			public Line(String strText, Single sngWidth, Single sngHeight)
			{
				this.Text = strText;
				this.Width = sngWidth;
				this.Height = sngHeight;
			}
		}

		public static void DrawString(SKCanvas bCanvas, String strText, Font fFont, SKRect rDisplayRect, SKColor cColor, Boolean blnEnableDebugBounds, Alignment aHAlign, Alignment aVAlign)
		{
			if (blnEnableDebugBounds)
			{
				using (SKPaint p = new SKPaint())
				{
					p.Style = SKPaintStyle.Stroke;
					p.Color = new SKColor(0, 255, 0);
					bCanvas.DrawRect(rDisplayRect, p);
				}
			}

			List<Line> cLines = SplitLines(strText, fFont, rDisplayRect.Width);

			Single sngTotalHeight = cLines.Sum(l => l.Height);
			// The block is aligned as a whole, e.g. a rect with top 0 and height 100 holding two
			// lines of 27 centres at y = 23.
			Single sngY = TextDraw.DoAlign(aVAlign, rDisplayRect.Top, rDisplayRect.Height, sngTotalHeight);
			foreach (Line L in cLines)
			{
				// Each line is aligned on its own, so centred text gives ragged lines centred
				// individually.
				Single sngX = TextDraw.DoAlign(aHAlign, rDisplayRect.Left, rDisplayRect.Width, L.Width);
				TextDraw.DrawStringClipped(bCanvas, L.Text, fFont, rDisplayRect, sngX, sngY, cColor);
				sngY += L.Height;
			}
		}

		private static void DrawStringClipped(SKCanvas bCanvas, String strText, Font fFont, SKRect rClipRect, Single sngX, Single sngY, SKColor cColor)
		{
			if (!String.IsNullOrEmpty(strText))
			{
				using (SKPaint p = new SKPaint())
				{
					p.TextAlign = SKTextAlign.Left;
					p.Typeface = fFont.Typeface;
					p.TextSize = fFont.Size;
					p.Color = cColor;
					bCanvas.Save();
					// The save, clip and restore confine this line's drawing to the rectangle
					// without leaving the clip on the canvas; the clip is not antialiased.
					bCanvas.ClipRect(rClipRect, SKClipOperation.Intersect, false);
					// DrawText takes a baseline y, so the font size is added to move from the
					// line's top to roughly its baseline.
					bCanvas.DrawText(strText, sngX, sngY + fFont.Size, p);
					bCanvas.Restore();
				}
			}
		}

		public static SKSize MeasureString(String strText, Font fFont)
		{
			if (String.IsNullOrEmpty(strText))
			{
				return new SKSize(0, 0);
			}

			SKRect rBounds = new SKRect();
			Single sngHeight;
			using (SKPaint p = new SKPaint())
			{
				p.Typeface = fFont.Typeface;
				p.TextSize = fFont.Size;

				p.MeasureText(strText, ref rBounds);
				sngHeight = p.FontSpacing;
			}
			// Width is the ink's right edge from the origin, including the left bearing; height is
			// FontSpacing, which is the same for every string in a font.
			return new SKSize(rBounds.Width + rBounds.Left, sngHeight);
		}
	
		public static SKSize MeasureStringWrapped(String strText, Font fFont, Single sngWidth)
		{
			List<Line> cLines = SplitLines(strText, fFont, sngWidth);

			Single sngMaxWidth = 0;
			Single sngTotalHeight = 0;
			foreach (Line L in cLines)
			{
				// Empty lines add their height but never widen the result.
				if (String.IsNullOrEmpty(L.Text))
				{
					sngTotalHeight += L.Height;
				}
				else
				{
					if (L.Width > sngMaxWidth)
					{
						sngMaxWidth = L.Width;
					}
					sngTotalHeight += L.Height;
				}
			}
			return new SKSize(sngMaxWidth, sngTotalHeight);
		}

		private static List<Line> SplitLines(String strText, Font fFont, Single sngMaxWidth)
		{
			List<Line> cLines = new List<Line>();
			StringBuilder sbCurrLine = new StringBuilder();
			Single sngCurrWidth = 0;
			Single sngCurrHeight = 0;
			Single sngWidth;
			Boolean blnEmpty;
			// Splits only on '\n', so a '\r' stays attached to the last word of a line.
			foreach (String strLine in strText.Split('\n'))
			{
				blnEmpty = true;
				// Runs of spaces produce empty entries, which are skipped, so the spaces collapse
				// to one.
				foreach (String strWord in strLine.Split(new char[] { ' ' }, StringSplitOptions.None))
				{
					if (String.IsNullOrWhiteSpace(strWord))
					{
						continue;
					}
					blnEmpty = false;

					sngWidth = TextDraw.MeasureString(strWord, fFont).Width;
					// The check adds raw word widths without the joining space; the line is
					// remeasured after each append.
					if (sngCurrWidth + sngWidth > sngMaxWidth)
					{
						cLines.Add(new Line(sbCurrLine.ToString(), sngCurrWidth, sngCurrHeight));
						sbCurrLine.Clear();
						sngCurrWidth = 0;
						sngCurrHeight = 0;
					}

					// A word wider than the limit gets a line of its own, unbroken, and is clipped
					// when drawn.
					if (sngWidth > sngMaxWidth)
					{
						if (sbCurrLine.Length > 0)
						{
							cLines.Add(new Line(sbCurrLine.ToString(), sngCurrWidth, sngCurrHeight));
							sbCurrLine.Clear();
							sngCurrWidth = 0;
							sngCurrHeight = 0;
						}

						SKSize szSize = TextDraw.MeasureString(strWord, fFont);
						cLines.Add(new Line(strWord, szSize.Width, szSize.Height));
					}
					else
					{
						if (sbCurrLine.Length > 0)
						{
							sbCurrLine.Append(" " + strWord);
						}
						else
						{
							sbCurrLine.Append(strWord);
						}

						// Remeasures the whole line so its width includes the joining spaces.
						SKSize szSize = TextDraw.MeasureString(sbCurrLine.ToString(), fFont);
						sngCurrWidth = szSize.Width;
						sngCurrHeight = szSize.Height;
					}
				}
				// Flushes at the end of each paragraph; a blank paragraph adds a zero-height line,
				// so it takes no vertical space.
				if (blnEmpty || sbCurrLine.Length > 0)
				{
					cLines.Add(new Line(sbCurrLine.ToString(), sngCurrWidth, sngCurrHeight));
					sbCurrLine.Clear();
					sngCurrWidth = 0;
					sngCurrHeight = 0;
				}
			}
			return cLines;
		}

		/// <summary>
		/// For an area from 10 to 110 and content 40 wide: Near gives 10, Center 40, Far 70; for
		/// content 140 wide, Center clamps to 10 but Far gives -30.
		/// </summary>
		private static Single DoAlign(Alignment aAlign, Single sngAreaStart, Single sngAreaSize, Single sngContentSize)
		{
			Single sngR;
			switch (aAlign)
			{
			case Alignment.Near:
				sngR = sngAreaStart;
				break;
			case Alignment.Center:
				sngR = sngAreaStart + ((sngAreaSize - sngContentSize) / 2);
				if (sngR < sngAreaStart)
				{
					sngR = sngAreaStart;
				}
				break;
			case Alignment.Far:
				sngR = sngAreaStart + (sngAreaSize - sngContentSize);
				break;
			default:
				sngR = sngAreaStart;
				break;
			}
			return sngR;
		}
	}
}
