''' <summary>
''' Fixed value sets for app mode and device type; DeviceType is byte-sized, and its default value,
''' zero, is Unknown.
''' </summary>
Public Enum AppModeEnum
    StockManagement = 0
    Stocktake = 1
End Enum

Public Enum DeviceType As Byte
    Unknown = 0
    StocktakeScanner = 1
    PriceCheckKiosk = 2
    ShelfLabelPrinter = 3
    CombinedStocktakeShelfLabel = 4
    ShelfLabelPrinterV2 = 5
    StocktakeScannerV2 = 6
End Enum
