' Declares the operations that a concrete device link must provide to sync with a device of a
' given DeviceType. These cover the stocktake ID, clearing and transferring stock levels, items
' and codes, and uploading product data with its timestamp. Derived classes report progress
' through the protected UpdateStatus helper, which raises StatusUpdated with a new StatusEventArgs
' on each call.
Imports DalreLia.Database

Public MustInherit Class SyncDeviceOperations
    Public MustOverride Sub Begin(dtDeviceType As DeviceType)
    Public MustOverride Sub Complete()

    ' Stocktake ID.
    Public MustOverride Function GetStocktakeID() As Guid
    Public MustOverride Sub SetStocktakeID(gStocktakeID As Guid)

    ' Stock scans.
    Public MustOverride Function GetStockScanCount() As Integer
    Public MustOverride Sub ClearStockLevels()
    Public MustOverride Sub ClearStockItems()
    Public MustOverride Sub ClearStockCodes()
    Public MustOverride Function DownloadStockLevels() As List(Of StStockLevel)
    Public MustOverride Sub UploadStockItems(lstStockItemUpload As List(Of StStockItem))

    ' Stragglers.
    Public MustOverride Sub UploadStockCodes(lstStockCodeUpload As List(Of StStockCode))

    ' Product data.
    Public MustOverride Sub UploadProducts(lstProductUpload As List(Of SmProduct))
    Public MustOverride Sub UploadBarcodes(lstBarcodeUpload As List(Of SmBarcode))
    Public MustOverride Sub SetProductDataTimestamp(dtProductDataTimestamp As DateTime)

    ''' <summary>
    ''' Holds one immutable status update; Progress is not checked against ProgressMax.
    ''' </summary>
    Public Class StatusEventArgs
        Public ReadOnly Property StatusText As String
        Public ReadOnly Property Progress As Integer
        Public ReadOnly Property ProgressMax As Integer

        Public Sub New(strStatusText As String, intProgress As Integer, intProgressMax As Integer)
            _StatusText = strStatusText
            _Progress = intProgress
            _ProgressMax = intProgressMax
        End Sub
    End Class
    Public Delegate Sub StatusUpdatedEventHandler(sender As Object, e As StatusEventArgs)
    Public Event StatusUpdated As StatusUpdatedEventHandler
    Protected Sub UpdateStatus(strStatusText As String, intProgress As Integer, intProgressMax As Integer)
        ' RaiseEvent runs handlers synchronously on the caller's thread and does nothing when no
        ' handler is attached.
        RaiseEvent StatusUpdated(Me, New StatusEventArgs(strStatusText, intProgress, intProgressMax))
    End Sub
End Class
