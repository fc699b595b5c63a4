/*
 * Tests the label renderer by drawing fixed 480x240 labels and sampling pixels. For each layout it
 * checks the bitmap size and where the barcode, stock code, price and description ink falls, and
 * it checks that the bitmap is cached by comparing references. PriceDetails' dollar and cent split
 * is checked as text. The private helpers TextDraw.SplitLines and BarcodeCODE128.GetCode128Symbols
 * are reached through reflection, so renaming them or changing their parameters breaks these tests
 * at run time rather than at compile time.
 */
using System;
using System.Collections;
using System.Globalization;
using System.Linq;
using System.Reflection;
using DalreLia;
using SkiaSharp;
using Valtatia.RetailMobility.LabelLayout;
using Xunit;

public class LabelTests
{
    /// <summary>
    /// Shared fixture: every pixel position asserted below is worked out from these sizes (480x240
    /// label, 48-dot barcode, 10-dot margin), so changing one of them means redoing those numbers.
    /// </summary>
    static Label NewLabel(LayoutSelectionEnum lseLayout) => new Label
    {
        StockCode = "123456", Description = "Cordless drill", Price = 129.95m, LayoutSelection = lseLayout,
        LabelWidthDots = 480, LabelHeightDots = 240, LabelDescriptionWidth = 480, LabelBarcodeSize = 48, LabelBarcodeMargin = 10,
        LabelCodeFontSize = 24, LabelDescriptionFontSize = 26, LabelPriceFontSize = 80,
    };

    /// <summary>
    /// A pixel counts as ink when its red channel is below half; only red is sampled, which is
    /// enough for black on white.
    /// </summary>
    static bool Dark(SKBitmap b, int x, int y) => b.GetPixel(x, y).Red < 128;

    /// <summary>
    /// True if any pixel in the half-open box x0..x1-1 by y0..y1-1 is dark; equal bounds give an
    /// empty range and false, and an upper bound below the lower one throws from Enumerable.Range.
    /// </summary>
    static bool Ink(SKBitmap b, int x0, int y0, int x1, int y1) =>
        Enumerable.Range(x0, x1 - x0).Any(x => Enumerable.Range(y0, y1 - y0).Any(y => Dark(b, x, y)));

    // Light/dark changes along a column (x fixed) or a row (y fixed): a barcode gives dozens.
    static int Edges(SKBitmap b, int? x, int? y, int from, int to) =>
        Enumerable.Range(from, to - from - 1).Count(i => Dark(b, x ?? i, y ?? i) != Dark(b, x ?? i + 1, y ?? i + 1));

    [Fact]
    public void Layout1_BarcodeDownTheLeft_CodeRowBottom_PriceRight()
    {
        using Label l = NewLabel(LayoutSelectionEnum.Layout1);
        SKBitmap b = l.GetLabelBitmap();
        Assert.Equal((480, 240), (b.Width, b.Height));
        // Column 24 is the middle of the 48-dot barcode, and more than 30 light/dark changes down
        // all 240 rows can only come from bars.
        Assert.True(Edges(b, 24, null, 0, 240) > 30);      // vertical barcode, 48 dots wide
        // No change along row 120 across x 0 to 47 means each bar fills the barcode's width, so
        // the barcode is turned sideways.
        Assert.Equal(0, Edges(b, null, 120, 0, 48));        // bars run across its width
        // x 58 is the 48-dot barcode plus the 10-dot margin; the bottom 25 rows hold the code row.
        Assert.True(Ink(b, 58, 215, 200, 240));             // stock code after barcode + margin
        Assert.True(Ink(b, 300, 0, 480, 200));              // price top right
        Assert.True(Ink(b, 58, 0, 240, 200));               // description beside it
    }

    [Fact]
    public void Layout2_BarcodeAboveBottomRight_CodeRowBottom_PriceTopRight()
    {
        using Label l = NewLabel(LayoutSelectionEnum.Layout2);
        SKBitmap b = l.GetLabelBitmap();
        Assert.Equal((480, 240), (b.Width, b.Height));
        // (55 + 13 + 20) * 2 = 176 dots, so the barcode is expected to start at x 304 and reach
        // the right edge exactly.
        int intBarsWidth = (5 * 11 + 13 + 2 * 10) * 2;      // start C,12,34,56,checksum + stop, quiet zones, 2 dots a module
        Assert.True(Edges(b, null, 190, 480 - intBarsWidth, 480) > 30);
        // The first 20 dots of that span (10 modules at 2 dots each) must be blank, which also
        // shows the bars are not shifted left.
        Assert.False(Ink(b, 480 - intBarsWidth, 164, 480 - intBarsWidth + 20, 212)); // left quiet zone
        Assert.True(Ink(b, 0, 215, 100, 240));              // stock code bottom left
        Assert.True(Ink(b, 300, 0, 480, 80));               // price top right
    }

    /// <summary>
    /// A whole price gives no point and empty cents, and 3.456 shows the third decimal being
    /// rounded into the cents (46).
    /// </summary>
    [Theory]
    [InlineData("12.50", "12.", "50")]
    [InlineData("12.00", "12", "")]
    [InlineData("3.456", "3.", "46")]
    public void PriceDetails_SplitsDollarsAndCents(string strPrice, string strDollars, string strCents)
    {
        // Parsed with the invariant culture so the machine's decimal separator does not change the
        // input.
        var pd = new PriceDetails(decimal.Parse(strPrice, CultureInfo.InvariantCulture));
        Assert.Equal((strDollars, strCents), (pd.DollarsText, pd.CentsText));
    }

    [Fact]
    public void Bitmap_IsCachedUntilAValueOrTheLayoutChanges()
    {
        using Label l = NewLabel(LayoutSelectionEnum.Layout1);
        SKBitmap b = l.GetLabelBitmap();
        // Setting the same price and layout again must keep the cached bitmap; only a changed
        // value replaces it.
        l.Price = 129.95m;
        l.LayoutSelection = LayoutSelectionEnum.Layout1;
        Assert.Same(b, l.GetLabelBitmap());
        l.Price = 5m;
        // The first argument is read before the assignment, so this compares the old and new
        // bitmaps and leaves b holding the new one for the next check.
        Assert.NotSame(b, b = l.GetLabelBitmap());
        l.LayoutSelection = LayoutSelectionEnum.Layout2;
        Assert.NotSame(b, l.GetLabelBitmap());
    }

    /// <summary>
    /// Reflection pulls in the private static SplitLines(string, Font, float) and each result's
    /// Text property; a rename fails here at run time.
    /// </summary>
    static string[] Lines(string strText, float sngWidth)
    {
        using var f = new Font(20);
        var lines = (IList)typeof(TextDraw)
            .GetMethod("SplitLines", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { strText, f, sngWidth });
        return lines.Cast<object>().Select(o => (string)o.GetType().GetProperty("Text").GetValue(o)).ToArray();
    }

    /// <summary>
    /// With 20-dot text and a 100-dot width the 30 b's cannot fit, yet the word is not broken: it
    /// gets a line of its own between aa and cc.
    /// </summary>
    [Fact]
    public void TextDraw_LongWordGetsItsOwnLine() =>
        Assert.Equal(new[] { "aa", new string('b', 30), "cc" }, Lines("aa " + new string('b', 30) + " cc", 100));

    /// <summary>
    /// Two newlines in a row give an empty line instead of being merged.
    /// </summary>
    [Fact]
    public void TextDraw_BlankParagraphIsKept() =>
        Assert.Equal(new[] { "a", "", "b" }, Lines("a\n\nb", 1000));

    /// <summary>
    /// Checksum traced for 123456: 105 + 12*1 + 34*2 + 56*3 = 353, and 353 mod 103 = 44; for 12345
    /// the values sum to 569 and 569 mod 103 = 54; for A1234 they sum to 507, giving 95.
    /// </summary>
    [Theory]
    [InlineData("123456", new[] { 105, 12, 34, 56, 44, 106 })]          // digits: code set C throughout
    [InlineData("12345", new[] { 105, 12, 34, 100, 21, 54, 106 })]      // odd digit: back to B for the last one
    [InlineData("A1234", new[] { 104, 33, 99, 12, 34, 95, 106 })]       // B, then C for a run of digits
    public void Code128_ChoosesCodeSetsAndChecksum(string strData, int[] aintSymbols)
    {
        // The result is cast to List<int>, so changing the helper's return type fails here instead
        // of in the assertion.
        var symbols = typeof(BarcodeCODE128).GetMethod("GetCode128Symbols", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { strData });
        Assert.Equal(aintSymbols, (System.Collections.Generic.List<int>)symbols);
    }
}
