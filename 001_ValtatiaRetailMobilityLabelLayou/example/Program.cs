// Renders one label to a PNG: LabelExample STOCKCODE DESCRIPTION PRICE LAYOUT(1|2) WIDTH HEIGHT OUT.png
using System.Globalization;
using SkiaSharp;
using Valtatia.RetailMobility.LabelLayout;

if (args.Length != 7)
{
    Console.Error.WriteLine("usage: LabelExample STOCKCODE DESCRIPTION PRICE LAYOUT(1|2) WIDTH HEIGHT OUT.png");
    return 2;
}
int intHeight = int.Parse(args[5]);
using var lLabel = new Label
{
    StockCode = args[0],
    Description = args[1],
    Price = decimal.Parse(args[2], CultureInfo.InvariantCulture),
    LayoutSelection = args[3] == "2" ? LayoutSelectionEnum.Layout2 : LayoutSelectionEnum.Layout1,
    LabelWidthDots = int.Parse(args[4]),
    LabelHeightDots = intHeight,
    LabelDescriptionWidth = int.Parse(args[4]),
    // Sizes follow the height so one set of arguments gives a readable label at any size.
    LabelCodeFontSize = intHeight / 10f,
    LabelDescriptionFontSize = intHeight / 9f,
    LabelPriceFontSize = intHeight / 3f,
    LabelBarcodeSize = intHeight / 5,
    LabelBarcodeMargin = 10,
};
using var fsOut = File.Create(args[6]);
lLabel.GetLabelBitmap().Encode(fsOut, SKEncodedImageFormat.Png, 100);
Console.WriteLine($"{args[6]}: {lLabel.LabelWidthDots}x{lLabel.LabelHeightDots}");
return 0;
