' Carries out the device-side steps of a stocktake sync by forwarding each SyncDeviceOperations
' operation to the SyncClient given at construction. Reading or writing the stocktake ID and the
' product timestamp, and each clear, is a single client call, each posted first as a status
' through UpdateStatus. Bulk transfers are split by Settings.SyncBatchSize. Downloads first ask
' the client for a record total and then fetch ranges until that total is reached. Uploads call a
' Prepare method on the client before sending batches. Begin only records the device type, and
' Complete does no work here.
Partial Public Class SyncDeviceOperationsRemote
    Inherits SyncDeviceOperations

    ''' <summary>
    ''' Client that every operation is forwarded to; it is set once in the constructor and not
    ''' replaced afterwards.
    ''' </summary>
    Private m_scClient As SyncClient
    Private m_dtDeviceType As DeviceType

    Public Sub New(scClient As SyncClient)
        m_scClient = scClient
    End Sub

    Public Overrides Sub Begin(dtDeviceType As DeviceType)
        m_dtDeviceType = dtDeviceType
    End Sub

    Public Overrides Sub Complete()

    End Sub

    Public Overrides Function GetStocktakeID() As Guid
        ' Passes 0 and 0 as progress values because this step is one call, not a counted transfer.
        UpdateStatus("Obtaining device stocktake ID...", 0, 0)
        Return m_scClient.GetStocktakeID
    End Function

    Public Overrides Sub SetStocktakeID(gStocktakeID As Guid)
        UpdateStatus("Setting device stocktake ID...", 0, 0)
        m_scClient.SetStocktakeID(gStocktakeID)
    End Sub

    ''' <summary>
    ''' Unlike the other single calls, no status message is posted before the count is requested.
    ''' </summary>
    Public Overrides Function GetStockScanCount() As Integer
        Return m_scClient.GetStockScanCount
    End Function

    Public Overrides Sub ClearStockLevels()
        UpdateStatus("Clearing device stock levels...", 0, 0)
        m_scClient.ClearStockLevels()
    End Sub

    ''' <summary>
    ''' Items are cleared by preparing an upload of zero stock items on the client, so no separate
    ''' clear call is used.
    ''' </summary>
    Public Overrides Sub ClearStockItems()
        UpdateStatus("Clearing device stock items...", 0, 0)
        m_scClient.PrepareUploadStockItems(0)
    End Sub

    ''' <summary>
    ''' Stock codes are cleared the same way, by preparing an upload of zero codes.
    ''' </summary>
    Public Overrides Sub ClearStockCodes()
        UpdateStatus("Clearing device stock codes...", 0, 0)
        m_scClient.PrepareUploadStockCodes(0)
    End Sub

    Public Overrides Function DownloadStockLevels() As List(Of Database.StStockLevel)
        Dim lstStockLevels As New List(Of Database.StStockLevel)
        Dim bllRecord As RecordBindingList(Of Database.StStockLevel)

        UpdateStatus("Preparing to download stock scans...", 0, 0)
        ' The client reports how many stock levels are ready, and that number bounds the loop
        ' below.
        Dim intTotalRecords As Integer = m_scClient.PrepareDownloadStockLevels
        Dim intCurrentRecord As Integer = 0
        Do While intCurrentRecord < intTotalRecords
            UpdateStatus("Downloading stock scans...", intCurrentRecord, intTotalRecords)
            ' Each request asks for at most SyncBatchSize records from the current offset, trimmed
            ' for the last batch; with a batch size of 100 and 250 records, the requests are
            ' (0,100), (100,100) and (200,50).
            bllRecord = m_scClient.DownloadStockLevels(intCurrentRecord, Math.Min(Settings.SyncBatchSize, intTotalRecords - intCurrentRecord))
            lstStockLevels.AddRange(bllRecord)
            ' The offset advances by the number of records actually returned, not by the size
            ' requested.
            intCurrentRecord += bllRecord.Count
        Loop

        ' The final status shows the completed count against the total.
        UpdateStatus("Downloading stock scans...", intCurrentRecord, intTotalRecords)

        Return lstStockLevels
    End Function

    Public Overrides Sub UploadStockItems(lstStockItemUpload As List(Of Database.StStockItem))
        Dim bllCurrentBatch As New RecordBindingList(Of Database.StStockItem)

        UpdateStatus("Preparing to upload stock items...", 0, lstStockItemUpload.Count)
        ' The client is told the full item count before any batch arrives.
        m_scClient.PrepareUploadStockItems(lstStockItemUpload.Count)

        bllCurrentBatch = New RecordBindingList(Of Database.StStockItem)
        ' An unassigned Integer starts at zero; it counts the records already sent, for the
        ' progress display.
        Dim intTotalUploadedRecords As Integer
        ' Records fill the batch until it reaches SyncBatchSize, then the batch is sent and a new
        ' list is started; with a batch size of 100 and 250 items, batches go out after the 100th
        ' and 200th items, and the last 50 are sent after the loop.
        For i As Integer = 0 To lstStockItemUpload.Count - 1
            bllCurrentBatch.Add(lstStockItemUpload(i))

            If bllCurrentBatch.Count >= Settings.SyncBatchSize Then
                UpdateStatus("Uploading stock items...", intTotalUploadedRecords, lstStockItemUpload.Count)
                m_scClient.UploadStockItems(bllCurrentBatch)
                intTotalUploadedRecords += bllCurrentBatch.Count
                bllCurrentBatch = New RecordBindingList(Of Database.StStockItem)
            End If
        Next

        ' Sends the partial batch left over; this is skipped when the count divides evenly by the
        ' batch size or the list is empty.
        If bllCurrentBatch.Count > 0 Then
            UpdateStatus("Uploading stock items...", intTotalUploadedRecords, lstStockItemUpload.Count)
            m_scClient.UploadStockItems(bllCurrentBatch)
            intTotalUploadedRecords += bllCurrentBatch.Count
        End If

        UpdateStatus("Uploading stock items...", intTotalUploadedRecords, lstStockItemUpload.Count)
    End Sub

    Public Overrides Sub UploadStockCodes(lstStockCodeUpload As List(Of Database.StStockCode))
        Dim bllCurrentBatch As RecordBindingList(Of Database.StStockCode)

        Dim intTotalUploadedRecords As Integer
        UpdateStatus("Preparing to upload stock codes...", intTotalUploadedRecords, lstStockCodeUpload.Count)
        ' Same prepare-then-batch pattern as stock items, with the code count given to the client
        ' up front.
        m_scClient.PrepareUploadStockCodes(lstStockCodeUpload.Count)

        bllCurrentBatch = New RecordBindingList(Of Database.StStockCode)
        For i As Integer = 0 To lstStockCodeUpload.Count - 1

            bllCurrentBatch.Add(lstStockCodeUpload(i))

            If bllCurrentBatch.Count >= Settings.SyncBatchSize Then
                UpdateStatus("Uploading stock codes...", intTotalUploadedRecords, lstStockCodeUpload.Count)
                m_scClient.UploadStockCodes(bllCurrentBatch)
                intTotalUploadedRecords += bllCurrentBatch.Count
                bllCurrentBatch = New RecordBindingList(Of Database.StStockCode)
            End If
        Next

        If bllCurrentBatch.Count > 0 Then
            UpdateStatus("Uploading stock codes...", intTotalUploadedRecords, lstStockCodeUpload.Count)
            m_scClient.UploadStockCodes(bllCurrentBatch)
            intTotalUploadedRecords += bllCurrentBatch.Count
        End If

        UpdateStatus("Uploading stock codes...", intTotalUploadedRecords, lstStockCodeUpload.Count)
    End Sub

    Public Overrides Sub UploadProducts(lstProductUpload As List(Of Database.SmProduct))
        Dim bllCurrentBatch As RecordBindingList(Of Database.SmProduct)

        Dim intTotalUploadedRecords As Integer

        UpdateStatus("Preparing to upload products...", intTotalUploadedRecords, lstProductUpload.Count)
        ' Products and barcodes are prepared without a count and are sent through the BatchUpload
        ' calls instead of the Upload calls.
        m_scClient.PrepareUploadProducts()

        bllCurrentBatch = New RecordBindingList(Of Database.SmProduct)
        For i As Integer = 0 To lstProductUpload.Count - 1
            bllCurrentBatch.Add(lstProductUpload(i))

            If bllCurrentBatch.Count >= Settings.SyncBatchSize Then
                UpdateStatus("Uploading products...", intTotalUploadedRecords, lstProductUpload.Count)
                m_scClient.BatchUploadProducts(bllCurrentBatch)
                intTotalUploadedRecords += bllCurrentBatch.Count
                bllCurrentBatch = New RecordBindingList(Of Database.SmProduct)
            End If
        Next

        If bllCurrentBatch.Count > 0 Then
            UpdateStatus("Uploading productss...", intTotalUploadedRecords, lstProductUpload.Count)
            m_scClient.BatchUploadProducts(bllCurrentBatch)
            intTotalUploadedRecords += bllCurrentBatch.Count
        End If

        UpdateStatus("Uploading products...", intTotalUploadedRecords, lstProductUpload.Count)
    End Sub

    Public Overrides Sub UploadBarcodes(lstBarcodeUpload As List(Of Database.SmBarcode))
        Dim bllCurrentBatch As RecordBindingList(Of Database.SmBarcode)

        Dim intTotalUploadedRecords As Integer

        UpdateStatus("Preparing to upload barcodes...", intTotalUploadedRecords, lstBarcodeUpload.Count)
        ' Same batching as products, so a list of 250 with a batch size of 100 is sent as 100, 100
        ' and 50.
        m_scClient.PrepareUploadBarcodes()

        bllCurrentBatch = New RecordBindingList(Of Database.SmBarcode)
        For i As Integer = 0 To lstBarcodeUpload.Count - 1
            bllCurrentBatch.Add(lstBarcodeUpload(i))

            If bllCurrentBatch.Count >= Settings.SyncBatchSize Then
                UpdateStatus("Uploading barcodes...", intTotalUploadedRecords, lstBarcodeUpload.Count)
                m_scClient.BatchUploadBarcodes(bllCurrentBatch)
                intTotalUploadedRecords += bllCurrentBatch.Count
                bllCurrentBatch = New RecordBindingList(Of Database.SmBarcode)
            End If
        Next

        If bllCurrentBatch.Count > 0 Then
            UpdateStatus("Uploading barcodes...", intTotalUploadedRecords, lstBarcodeUpload.Count)
            m_scClient.BatchUploadBarcodes(bllCurrentBatch)
            intTotalUploadedRecords += bllCurrentBatch.Count
        End If

        UpdateStatus("Uploading barcodes...", intTotalUploadedRecords, lstBarcodeUpload.Count)
    End Sub

    Public Overrides Sub SetProductDataTimestamp(dtProductDataTimestamp As Date)
        UpdateStatus("Setting product data timestamp...", 0, 0)
        ' Like the other single calls, this forwards the timestamp unchanged and reports no record
        ' progress.
        m_scClient.SetProductDataTimestamp(dtProductDataTimestamp)
    End Sub

End Class
