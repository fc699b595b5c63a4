Public Class SyncClient
 Implements IDisposable

 Private Enum SyncCommand As Byte
  ' Stockmanager
  StockManagerPrepareUploadProducts = &H1
  StockManagerBatchUploadProducts = &H2
  StockManagerPrepareUploadBarcodes = &H3
  StockManagerBatchUploadBarcodes = &H4
  StockManagerDownloadConfiguration = &H5
  StockManagerUploadConfiguration = &H6
  StockManagerGetProductDataTimestamp = &H7
  StockManagerSetProductDataTimestamp = &H8
  StockManagerDownloadDatabase = &H9
  StockManagerUploadDatabase = &HA

  ' Stocktake scanner
  StocktakeGetStocktakeID = &H1
  StocktakeSetStocktakeID = &H2
  StocktakePrepareUploadStockItems = &H3
  StocktakeUploadStockItems = &H4
  StocktakePrepareUploadStockCodes = &H5
  StocktakeUploadStockCodes = &H6
  StocktakeGetStockScanCount = &H7
  StocktakePrepareDownloadStockLevels = &H8
  StocktakeDownloadStockLevels = &H9
  StocktakeClearStockLevels = &HA
  StocktakeDownloadDatabase = &HB
  StocktakeUploadDatabase = &HC
  StocktakeExitSyncStocktake = &HD

  ' Combined
  CombinedGetStocktakeID = &H1
  CombinedSetStocktakeID = &H2
  CombinedPrepareUploadStockItems = &H3
  CombinedUploadStockItems = &H4
  CombinedPrepareUploadStockCodes = &H5
  CombinedUploadStockCodes = &H6
  CombinedGetStockScanCount = &H7
  CombinedPrepareDownloadStockLevels = &H8
  CombinedDownloadStockLevels = &H9
  CombinedClearStockLevels = &HA
  CombinedDownloadDatabase = &HB
  CombinedUploadDatabase = &HC
  CombinedExitSync = &HD
  CombinedPrepareUploadProducts = &HE
  CombinedBatchUploadProducts = &HF
  CombinedPrepareUploadBarcodes = &H10
  CombinedBatchUploadBarcodes = &H11
  CombinedDownloadConfiguration = &H12
  CombinedUploadConfiguration = &H13
  CombinedGetProductDataTimestamp = &H14
  CombinedSetProductDataTimestamp = &H15

  ' General
  Ping = &H0
  KillApplication = &HFE
  ExitSync = &HFF
 End Enum

#Region " Private Properties "
 Private m_ieEndpoint As System.Net.IPEndPoint
 Private m_tcClient As System.Net.Sockets.TcpClient
 Private m_nsStream As System.Net.Sockets.NetworkStream
 Private m_dtDeviceType As DeviceType
 Private m_blnDisposed As Boolean
#End Region

#Region " Public Properties "
 Public Property UseDataCompression As Boolean = False
#End Region

#Region " Public Methods (Constructors) "
 ''' <summary>
 ''' This constructor is used to open a connection between the client and the server
 ''' </summary>
 ''' <param name="ieEndpoint">The enpoint location of the server</param>
 Public Sub New(ieEndpoint As System.Net.IPEndPoint, dtDeviceType As DeviceType)
  m_ieEndpoint = ieEndpoint
  m_dtDeviceType = dtDeviceType

  ' Connect to the server; a client that fails to connect is closed
  m_tcClient = New System.Net.Sockets.TcpClient
  Try
   m_tcClient.Connect(m_ieEndpoint)
  Catch
   m_tcClient.Close()
   Throw
  End Try

  m_nsStream = m_tcClient.GetStream
 End Sub

 ''' <summary>
 ''' This constructor is used to establish the client when the connection is already made
 ''' </summary>
 ''' <param name="nsStream">The network stream used for communication</param>
 Public Sub New(nsStream As System.Net.Sockets.NetworkStream, dtDeviceType As DeviceType)
  m_nsStream = nsStream
  m_dtDeviceType = dtDeviceType
 End Sub
#End Region

#Region " Public Methods "
 ''' <summary>
 ''' This function connects a sync client to the server
 ''' </summary>
 Public Sub Connect()
  If m_tcClient IsNot Nothing Then Throw New Exception("Sync client is already connected")

  m_tcClient = New System.Net.Sockets.TcpClient
  Try
   m_tcClient.Connect(m_ieEndpoint)
  Catch
   ' A failed attempt leaves the client unconnected, so Connect can be called again
   m_tcClient.Close()
   m_tcClient = Nothing
   Throw
  End Try

  m_nsStream = m_tcClient.GetStream
 End Sub
 ''' <summary>
 ''' This function closes the connection to the device
 ''' </summary>
 Public Sub Disconnect()
  If m_nsStream IsNot Nothing Then
   Try
    Select Case m_dtDeviceType
     Case DeviceType.StocktakeScanner
      ' Stop the device scanner
      m_nsStream.WriteByte(SyncCommand.StocktakeExitSyncStocktake)
      CheckResponse(SyncCommand.StocktakeExitSyncStocktake)

     Case DeviceType.ShelfLabelPrinter, DeviceType.ShelfLabelPrinterV2,
      DeviceType.StocktakeScannerV2, DeviceType.CombinedStocktakeShelfLabel
      ' Stop the stock manager
      m_nsStream.WriteByte(SyncCommand.ExitSync)
      CheckResponse(SyncCommand.ExitSync)

     Case Else
      ' Do nothing
    End Select
   Catch ex As Exception
    ' Do nothing
   End Try

   Try
    If m_nsStream IsNot Nothing Then m_nsStream.Dispose()
   Catch
    ' Do nothing
   Finally
    m_nsStream = Nothing
   End Try

   Try
    If m_nsStream IsNot Nothing Then
     m_nsStream.Close()
     m_nsStream.Dispose()
     m_nsStream = Nothing
    End If

    If m_tcClient IsNot Nothing Then
     m_tcClient.Close()
     m_tcClient.Dispose()
     m_tcClient = Nothing
    End If
   Catch
    ' Do nothing
   Finally
    m_nsStream = Nothing
    m_tcClient = Nothing
   End Try
  End If
 End Sub

 ''' <summary>
 ''' This function is used to ping the device to test for a connection
 ''' </summary>
 Public Sub Ping()
  ' Check to make sure the client state
  CheckState()

  ' Send the ping command to the device
  m_nsStream.WriteByte(SyncCommand.Ping)
  CheckResponse(SyncCommand.Ping)
 End Sub

 Public Sub PrepareUploadProducts()
  Select Case m_dtDeviceType
   Case DeviceType.PriceCheckKiosk, DeviceType.ShelfLabelPrinter, DeviceType.ShelfLabelPrinterV2
    ' Check to make sure the client state
    CheckState()

    ' Send the prepare upload products command to the stock manager
    m_nsStream.WriteByte(SyncCommand.StockManagerPrepareUploadProducts)
    CheckResponse(SyncCommand.StockManagerPrepareUploadProducts)

   Case DeviceType.CombinedStocktakeShelfLabel
    ' Check to make sure the client state
    CheckState()

    ' Send the prepare upload products command to the stock manager
    m_nsStream.WriteByte(SyncCommand.CombinedPrepareUploadProducts)
    CheckResponse(SyncCommand.CombinedPrepareUploadProducts)

   Case Else
    Throw New Exception("Device does not support this call.")
  End Select
 End Sub
 Public Sub BatchUploadProducts(lstUpload As RecordBindingList(Of Database.SmProduct))
  Dim abytUploadData() As Byte
  Using msStream As New System.IO.MemoryStream
   If UseDataCompression Then
    Using csZipStream As New System.IO.Compression.DeflateStream(msStream, IO.Compression.CompressionMode.Compress)
     For Each smTemp As Database.SmProduct In lstUpload
      smTemp.Export(csZipStream, m_dtDeviceType = DeviceType.ShelfLabelPrinterV2)
     Next
    End Using
   Else
    For Each smTemp As Database.SmProduct In lstUpload
     smTemp.Export(msStream, m_dtDeviceType = DeviceType.ShelfLabelPrinterV2)
    Next
   End If

   ' Get an array from the memory stream
   abytUploadData = msStream.ToArray
  End Using

  Select Case m_dtDeviceType
   Case DeviceType.PriceCheckKiosk, DeviceType.ShelfLabelPrinter, DeviceType.ShelfLabelPrinterV2
    ' Check to make sure the client state
    CheckState()

    ' Send the batch message
    m_nsStream.WriteByte(SyncCommand.StockManagerBatchUploadProducts)

    m_nsStream.WriteBoolean(UseDataCompression)

    ' Write the number of items being uploaded
    m_nsStream.WriteInteger(lstUpload.Count)

    ' Send the size of the byte array that holds the exported products
    m_nsStream.WriteInteger(abytUploadData.Length)

    ' Send the byte array that holds the exported products
    m_nsStream.WriteBytes(abytUploadData)

    ' Check the response
    CheckResponse(SyncCommand.StockManagerBatchUploadProducts)

   Case DeviceType.CombinedStocktakeShelfLabel
    ' Check to make sure the client state
    CheckState()

    ' Send the batch message
    m_nsStream.WriteByte(SyncCommand.CombinedBatchUploadProducts)

    m_nsStream.WriteBoolean(UseDataCompression)

    ' Write the number of items being uploaded
    m_nsStream.WriteInteger(lstUpload.Count)

    ' Send the size of the byte array that holds the exported products
    m_nsStream.WriteInteger(abytUploadData.Length)

    ' Send the byte array that holds the exported products
    m_nsStream.WriteBytes(abytUploadData)

    ' Check the response
    CheckResponse(SyncCommand.CombinedBatchUploadProducts)

   Case Else
    Throw New Exception("Device does not support this call.")
  End Select
 End Sub
 Public Sub PrepareUploadBarcodes()
  Select Case m_dtDeviceType
   Case DeviceType.PriceCheckKiosk, DeviceType.ShelfLabelPrinter, DeviceType.ShelfLabelPrinterV2
    ' Check to make sure the client state
    CheckState()

    ' Send the prepare upload barcodes command to the stock manager
    m_nsStream.WriteByte(SyncCommand.StockManagerPrepareUploadBarcodes)
    CheckResponse(SyncCommand.StockManagerPrepareUploadBarcodes)

   Case DeviceType.CombinedStocktakeShelfLabel
    ' Check to make sure the client state
    CheckState()

    ' Send the prepare upload barcodes command to the stock manager
    m_nsStream.WriteByte(SyncCommand.CombinedPrepareUploadBarcodes)
    CheckResponse(SyncCommand.CombinedPrepareUploadBarcodes)

   Case Else
    Throw New Exception("Device does not support this call.")
  End Select
 End Sub
 Public Sub BatchUploadBarcodes(lstUpload As RecordBindingList(Of Database.SmBarcode))
  Dim abytUploadData() As Byte
  Using msStream As New System.IO.MemoryStream
   If UseDataCompression Then
    Using csZipStream As New System.IO.Compression.DeflateStream(msStream, IO.Compression.CompressionMode.Compress)
     For Each smTemp As Database.SmBarcode In lstUpload
      smTemp.Export(csZipStream)
     Next
    End Using
   Else
    For Each smTemp As Database.SmBarcode In lstUpload
     smTemp.Export(msStream)
    Next
   End If

   ' Get an array from the memory stream
   abytUploadData = msStream.ToArray
  End Using

  Select Case m_dtDeviceType
   Case DeviceType.PriceCheckKiosk, DeviceType.ShelfLabelPrinter, DeviceType.ShelfLabelPrinterV2
    ' Check to make sure the client state
    CheckState()

    ' Send the batch message
    m_nsStream.WriteByte(SyncCommand.StockManagerBatchUploadBarcodes)

    m_nsStream.WriteBoolean(UseDataCompression)

    ' Write the number of items being uploaded
    m_nsStream.WriteInteger(lstUpload.Count)

    ' Send the size of the byte array that holds the exported barcodes
    m_nsStream.WriteInteger(abytUploadData.Length)

    ' Send the byte array that holds the exported barcodes
    m_nsStream.WriteBytes(abytUploadData)

    ' Check the response
    CheckResponse(SyncCommand.StockManagerBatchUploadBarcodes)

   Case DeviceType.CombinedStocktakeShelfLabel
    ' Check to make sure the client state
    CheckState()

    ' Send the batch message
    m_nsStream.WriteByte(SyncCommand.CombinedBatchUploadBarcodes)

    m_nsStream.WriteBoolean(UseDataCompression)

    ' Write the number of items being uploaded
    m_nsStream.WriteInteger(lstUpload.Count)

    ' Send the size of the byte array that holds the exported barcodes
    m_nsStream.WriteInteger(abytUploadData.Length)

    ' Send the byte array that holds the exported barcodes
    m_nsStream.WriteBytes(abytUploadData)

    ' Check the response
    CheckResponse(SyncCommand.CombinedBatchUploadBarcodes)

   Case Else
    Throw New Exception("Device does not support this call.")
  End Select
 End Sub
 Public Function DownloadConfiguration() As String
  Dim strSettings As String
  Select Case m_dtDeviceType
   Case DeviceType.PriceCheckKiosk, DeviceType.ShelfLabelPrinter, DeviceType.ShelfLabelPrinterV2
    ' Check to make sure the client state
    CheckState()

    ' Send the download configuration command to the stock manager
    m_nsStream.WriteByte(SyncCommand.StockManagerDownloadConfiguration)

    ' Get the serialized settings
    strSettings = m_nsStream.ReadString

    ' Check the response of the server to make sure that we are still in sync
    CheckResponse(SyncCommand.StockManagerDownloadConfiguration)

   Case DeviceType.CombinedStocktakeShelfLabel
    ' Check to make sure the client state
    CheckState()

    ' Send the download configuration command to the stock manager
    m_nsStream.WriteByte(SyncCommand.CombinedDownloadConfiguration)

    ' Get the serialized settings
    strSettings = m_nsStream.ReadString

    ' Check the response of the server to make sure that we are still in sync
    CheckResponse(SyncCommand.CombinedDownloadConfiguration)

   Case Else
    Throw New Exception("Device does not support this call.")
  End Select

  Return strSettings
 End Function
 Public Sub UploadConfiguration(strSettings As String)
  Select Case m_dtDeviceType
   Case DeviceType.PriceCheckKiosk, DeviceType.ShelfLabelPrinter, DeviceType.ShelfLabelPrinterV2
    ' Check to make sure the client state
    CheckState()

    ' Send the upload configuration command to the stock manager
    m_nsStream.WriteByte(SyncCommand.StockManagerUploadConfiguration)

    ' Send the serialized settings
    m_nsStream.WriteString(strSettings)

    ' Check the response of the server to make sure that we are still in sync
    CheckResponse(SyncCommand.StockManagerUploadConfiguration)

   Case DeviceType.CombinedStocktakeShelfLabel
    ' Check to make sure the client state
    CheckState()

    ' Send the upload configuration command to the stock manager
    m_nsStream.WriteByte(SyncCommand.CombinedUploadConfiguration)

    ' Send the serialized settings
    m_nsStream.WriteString(strSettings)

    ' Check the response of the server to make sure that we are still in sync
    CheckResponse(SyncCommand.CombinedUploadConfiguration)

   Case Else
    Throw New Exception("Device does not support this call.")
  End Select
 End Sub

 Public Function GetProductDataTimestamp() As Date
  Dim dtProductDataTimestamp As Date
  Select Case m_dtDeviceType
   Case DeviceType.PriceCheckKiosk, DeviceType.ShelfLabelPrinter, DeviceType.ShelfLabelPrinterV2
    ' Check to make sure the client state
    CheckState()

    ' Send the get product data timestamp command to the stock manager
    m_nsStream.WriteByte(SyncCommand.StockManagerGetProductDataTimestamp)

    ' Get the product data timestamp
    dtProductDataTimestamp = m_nsStream.ReadDateTime

    ' Check the response of the server to make sure that we are still in sync
    CheckResponse(SyncCommand.StockManagerGetProductDataTimestamp)

   Case DeviceType.CombinedStocktakeShelfLabel
    ' Check to make sure the client state
    CheckState()

    ' Send the get product data timestamp command to the stock manager
    m_nsStream.WriteByte(SyncCommand.CombinedGetProductDataTimestamp)

    ' Get the product data timestamp
    dtProductDataTimestamp = m_nsStream.ReadDateTime

    ' Check the response of the server to make sure that we are still in sync
    CheckResponse(SyncCommand.CombinedGetProductDataTimestamp)

   Case Else
    Throw New Exception("Device does not support this call.")
  End Select

  Return dtProductDataTimestamp
 End Function
 Public Sub SetProductDataTimestamp(dtProductDataTimestamp As Date)
  Select Case m_dtDeviceType
   Case DeviceType.PriceCheckKiosk, DeviceType.ShelfLabelPrinter, DeviceType.ShelfLabelPrinterV2
    ' Check to make sure the client state
    CheckState()

    ' Send the set product data timestamp command to the stock manager
    m_nsStream.WriteByte(SyncCommand.StockManagerSetProductDataTimestamp)

    ' Write the product data timestamp
    m_nsStream.WriteDateTime(dtProductDataTimestamp)

    ' Check the response of the server to make sure that we are still in sync
    CheckResponse(SyncCommand.StockManagerSetProductDataTimestamp)

   Case DeviceType.CombinedStocktakeShelfLabel
    ' Check to make sure the client state
    CheckState()

    ' Send the set product data timestamp command to the stock manager
    m_nsStream.WriteByte(SyncCommand.CombinedSetProductDataTimestamp)

    ' Write the product data timestamp
    m_nsStream.WriteDateTime(dtProductDataTimestamp)

    ' Check the response of the server to make sure that we are still in sync
    CheckResponse(SyncCommand.CombinedSetProductDataTimestamp)

   Case Else
    Throw New Exception("Device does not support this call.")
  End Select
 End Sub

 Public Sub KillApplication()
  Select Case m_dtDeviceType
   Case DeviceType.ShelfLabelPrinter, DeviceType.ShelfLabelPrinterV2, DeviceType.StocktakeScanner,
    DeviceType.StocktakeScannerV2, DeviceType.CombinedStocktakeShelfLabel

    ' Check to make sure the client state
    CheckState()

    ' Send the kill application command to the device
    m_nsStream.WriteByte(SyncCommand.KillApplication)
    CheckResponse(SyncCommand.KillApplication)

   Case Else
    Throw New Exception("Device does not support this call.")
  End Select
 End Sub

 Public Function GetStocktakeID() As Guid
  Dim gStocktakeID As Guid
  Select Case m_dtDeviceType
   Case DeviceType.StocktakeScanner, DeviceType.StocktakeScannerV2
    ' Check to make sure the client state
    CheckState()

    ' Send the get stocktake ID command to the stocktake scanner
    m_nsStream.WriteByte(SyncCommand.StocktakeGetStocktakeID)

    ' Get the stocktake ID from the stream
    gStocktakeID = m_nsStream.ReadGUID

    ' Check the response from the server
    CheckResponse(SyncCommand.StocktakeGetStocktakeID)

   Case DeviceType.CombinedStocktakeShelfLabel
    ' Check to make sure the client state
    CheckState()

    ' Send the get stocktake ID command to the stocktake scanner
    m_nsStream.WriteByte(SyncCommand.CombinedGetStocktakeID)

    ' Get the stocktake ID from the stream
    gStocktakeID = m_nsStream.ReadGUID

    ' Check the response from the server
    CheckResponse(SyncCommand.CombinedGetStocktakeID)

   Case Else
    Throw New Exception("Device does not support this call.")
  End Select

  Return gStocktakeID
 End Function
 Public Sub SetStocktakeID(gStocktakeID As Guid)
  Select Case m_dtDeviceType
   Case DeviceType.StocktakeScanner, DeviceType.StocktakeScannerV2
    ' Check to make sure the client state
    CheckState()

    ' Send the set stocktake ID command to the stocktake scanner
    m_nsStream.WriteByte(SyncCommand.StocktakeSetStocktakeID)

    ' Write the stocktake ID to the stream
    m_nsStream.WriteGUID(gStocktakeID)

    ' Check the response from the server
    CheckResponse(SyncCommand.StocktakeSetStocktakeID)

   Case DeviceType.CombinedStocktakeShelfLabel
    ' Check to make sure the client state
    CheckState()

    ' Send the set stocktake ID command to the stocktake scanner
    m_nsStream.WriteByte(SyncCommand.CombinedSetStocktakeID)

    ' Write the stocktake ID to the stream
    m_nsStream.WriteGUID(gStocktakeID)

    ' Check the response from the server
    CheckResponse(SyncCommand.CombinedSetStocktakeID)

   Case Else
    Throw New Exception("Device does not support this call.")
  End Select
 End Sub
 ''' <summary>
 ''' This function prepares the server for a stocktake scan upload
 ''' </summary>
 ''' <param name="intNumStockItems"></param>
 Public Sub PrepareUploadStockItems(intNumStockItems As Integer)
  Select Case m_dtDeviceType
   Case DeviceType.StocktakeScanner, DeviceType.StocktakeScannerV2
    ' Check to make sure the client state
    CheckState()

    ' Send the prepare upload stock items command to the stocktake scanner
    m_nsStream.WriteByte(SyncCommand.StocktakePrepareUploadStockItems)

    ' Load the number of items that will be uploaded into the stream
    m_nsStream.WriteInteger(intNumStockItems)

    ' Check the response from the server
    CheckResponse(SyncCommand.StocktakePrepareUploadStockItems)

   Case DeviceType.CombinedStocktakeShelfLabel
    ' Check to make sure the client state
    CheckState()

    ' Send the prepare upload stock items command to the stocktake scanner
    m_nsStream.WriteByte(SyncCommand.CombinedPrepareUploadStockItems)

    ' Load the number of items that will be uploaded into the stream
    m_nsStream.WriteInteger(intNumStockItems)

    ' Check the response from the server
    CheckResponse(SyncCommand.CombinedPrepareUploadStockItems)

   Case Else
    Throw New Exception("Device does not support this call.")
  End Select
 End Sub
 ''' <summary>
 ''' This function uploads a single batch of stocktake scan data
 ''' </summary>
 ''' <param name="lstUpload"></param>
 Public Sub UploadStockItems(lstUpload As RecordBindingList(Of Database.StStockItem))
  Dim abytUploadData() As Byte
  Using msStream As New System.IO.MemoryStream
   If UseDataCompression Then
    Using csZipStream As New System.IO.Compression.DeflateStream(msStream, IO.Compression.CompressionMode.Compress)
     For Each stStockItem As Database.StStockItem In lstUpload
      stStockItem.Export(csZipStream)
     Next
    End Using
   Else
    For Each stStockItem As Database.StStockItem In lstUpload
     stStockItem.Export(msStream)
    Next
   End If

   ' Get the bytes from the memory stream 
   abytUploadData = msStream.ToArray
  End Using
  Select Case m_dtDeviceType
   Case DeviceType.StocktakeScanner, DeviceType.StocktakeScannerV2
    ' Check to make sure the client state
    CheckState()

    ' Send the upload stock items command to the stocktake scanner
    m_nsStream.WriteByte(SyncCommand.StocktakeUploadStockItems)

    m_nsStream.WriteBoolean(UseDataCompression)

    ' Write the number of items being uploaded
    m_nsStream.WriteInteger(lstUpload.Count)

    ' Send the size of the byte array that holds the exported stock items
    m_nsStream.WriteInteger(abytUploadData.Length)

    ' Send the byte array that holds the exported stock items
    m_nsStream.WriteBytes(abytUploadData)

    ' Check the response from the server
    CheckResponse(SyncCommand.StocktakeUploadStockItems)

   Case DeviceType.CombinedStocktakeShelfLabel
    ' Check to make sure the client state
    CheckState()

    ' Send the upload stock items command to the stocktake scanner
    m_nsStream.WriteByte(SyncCommand.CombinedUploadStockItems)

    m_nsStream.WriteBoolean(UseDataCompression)

    ' Write the number of items being uploaded
    m_nsStream.WriteInteger(lstUpload.Count)

    ' Send the size of the byte array that holds the exported stock items
    m_nsStream.WriteInteger(abytUploadData.Length)

    ' Send the byte array that holds the exported stock items
    m_nsStream.WriteBytes(abytUploadData)

    ' Check the response from the server
    CheckResponse(SyncCommand.CombinedUploadStockItems)

   Case Else
    Throw New Exception("Device does not support this call.")
  End Select
 End Sub
 Public Sub PrepareUploadStockCodes(intNumStockCodes As Integer)
  Select Case m_dtDeviceType
   Case DeviceType.StocktakeScanner, DeviceType.StocktakeScannerV2
    ' Check to make sure the client state
    CheckState()

    ' Send the prepare upload stock codes command to the stocktake scanner
    m_nsStream.WriteByte(SyncCommand.StocktakePrepareUploadStockCodes)

    ' Load the number of items that will be uploaded into the stream
    m_nsStream.WriteInteger(intNumStockCodes)

    ' Check the response from the server
    CheckResponse(SyncCommand.StocktakePrepareUploadStockCodes)

   Case DeviceType.CombinedStocktakeShelfLabel
    ' Check to make sure the client state
    CheckState()

    ' Send the prepare upload stock codes command to the stocktake scanner
    m_nsStream.WriteByte(SyncCommand.CombinedPrepareUploadStockCodes)

    ' Load the number of items that will be uploaded into the stream
    m_nsStream.WriteInteger(intNumStockCodes)

    ' Check the response from the server
    CheckResponse(SyncCommand.CombinedPrepareUploadStockCodes)

   Case Else
    Throw New Exception("Device does not support this call.")
  End Select
 End Sub
 Public Sub UploadStockCodes(lstUpload As RecordBindingList(Of Database.StStockCode))
  Dim abytUploadData() As Byte
  Using msStream As New System.IO.MemoryStream
   If UseDataCompression Then
    Using csZipStream As New System.IO.Compression.DeflateStream(msStream, IO.Compression.CompressionMode.Compress)
     For Each StockCode As Database.StStockCode In lstUpload
      StockCode.Export(csZipStream)
     Next
    End Using
   Else
    For Each StockCode As Database.StStockCode In lstUpload
     StockCode.Export(msStream)
    Next
   End If

   ' Get the bytes from the memory stream 
   abytUploadData = msStream.ToArray
  End Using

  Select Case m_dtDeviceType
   Case DeviceType.StocktakeScanner, DeviceType.StocktakeScannerV2
    ' Check to make sure the client state
    CheckState()

    ' Send the upload stock codes command to the stocktake scanner
    m_nsStream.WriteByte(SyncCommand.StocktakeUploadStockCodes)

    m_nsStream.WriteBoolean(UseDataCompression)

    ' Write the number of items being uploaded
    m_nsStream.WriteInteger(lstUpload.Count)

    ' Send the size of the byte array that holds the exported stock codes
    m_nsStream.WriteInteger(abytUploadData.Length)

    ' Send the byte array that holds the exported stock codes
    m_nsStream.WriteBytes(abytUploadData)

    ' Check the response from the server
    CheckResponse(SyncCommand.StocktakeUploadStockCodes)

   Case DeviceType.CombinedStocktakeShelfLabel
    ' Check to make sure the client state
    CheckState()

    ' Send the upload stock codes command to the stocktake scanner
    m_nsStream.WriteByte(SyncCommand.CombinedUploadStockCodes)

    m_nsStream.WriteBoolean(UseDataCompression)

    ' Write the number of items being uploaded
    m_nsStream.WriteInteger(lstUpload.Count)

    ' Send the size of the byte array that holds the exported stock codes
    m_nsStream.WriteInteger(abytUploadData.Length)

    ' Send the byte array that holds the exported stock codes
    m_nsStream.WriteBytes(abytUploadData)

    ' Check the response from the server
    CheckResponse(SyncCommand.CombinedUploadStockCodes)

   Case Else
    Throw New Exception("Device does not support this call.")
  End Select
 End Sub
 Public Function GetStockScanCount() As Integer
  Dim intStockScanCount As Integer
  Select Case m_dtDeviceType
   Case DeviceType.StocktakeScanner, DeviceType.StocktakeScannerV2
    ' Check to make sure the client state
    CheckState()

    ' Send the get stock scan count command to the stocktake scanner
    m_nsStream.WriteByte(SyncCommand.StocktakeGetStockScanCount)

    ' Read the number of scan items that the stocktake scanner is holding
    intStockScanCount = m_nsStream.ReadInteger

    ' Check the response from the server
    CheckResponse(SyncCommand.StocktakeGetStockScanCount)

   Case DeviceType.CombinedStocktakeShelfLabel
    ' Check to make sure the client state
    CheckState()

    ' Send the get stock scan count command to the stocktake scanner
    m_nsStream.WriteByte(SyncCommand.CombinedGetStockScanCount)

    ' Read the number of scan items that the stocktake scanner is holding
    intStockScanCount = m_nsStream.ReadInteger

    ' Check the response from the server
    CheckResponse(SyncCommand.CombinedGetStockScanCount)

   Case Else
    Throw New Exception("Device does not support this call.")
  End Select

  Return intStockScanCount
 End Function
 ''' <summary>
 ''' This function asks the stocktake scanner how many stock levels will be downloaded
 ''' </summary>
 ''' <returns></returns>
 ''' <remarks></remarks>
 Public Function PrepareDownloadStockLevels() As Integer
  Dim intNumStockLevels As Integer
  Select Case m_dtDeviceType
   Case DeviceType.StocktakeScanner, DeviceType.StocktakeScannerV2
    ' Check to make sure the client state
    CheckState()

    ' Send the command to the stocktake scanner
    m_nsStream.WriteByte(SyncCommand.StocktakePrepareDownloadStockLevels)

    ' Read the number of stock levels that will be downloaded
    intNumStockLevels = m_nsStream.ReadInteger

    ' Check the response from the server
    CheckResponse(SyncCommand.StocktakePrepareDownloadStockLevels)

   Case DeviceType.CombinedStocktakeShelfLabel
    ' Check to make sure the client state
    CheckState()

    ' Send the command to the stocktake scanner
    m_nsStream.WriteByte(SyncCommand.CombinedPrepareDownloadStockLevels)

    ' Read the number of stock levels that will be downloaded
    intNumStockLevels = m_nsStream.ReadInteger

    ' Check the response from the server
    CheckResponse(SyncCommand.CombinedPrepareDownloadStockLevels)

   Case Else
    Throw New Exception("Device does not support this call.")
  End Select

  Return intNumStockLevels
 End Function
 Public Function DownloadStockLevels(intOffset As Integer, intCount As Integer) As RecordBindingList(Of Database.StStockLevel)
  Dim lstStockLevel As New RecordBindingList(Of Database.StStockLevel)
  Dim intNumStockLevels As Integer
  Dim intNumBytes As Integer
  Dim abytBuffer() As Byte
  Select Case m_dtDeviceType
   Case DeviceType.StocktakeScanner, DeviceType.StocktakeScannerV2
    ' Check to make sure the client state
    CheckState()

    ' Send the command to the stocktake scanner
    m_nsStream.WriteByte(SyncCommand.StocktakeDownloadStockLevels)

    m_nsStream.WriteBoolean(UseDataCompression)

    ' Tell the stocktake scanner how many and which ones to retrieve
    m_nsStream.WriteInteger(intOffset)
    m_nsStream.WriteInteger(intCount)

    ' Get the number of stock levels that were transmitted
    intNumStockLevels = m_nsStream.ReadInteger

    ' Get the number of bytes that are being sent for the data portion of the stock levels
    intNumBytes = m_nsStream.ReadInteger

    abytBuffer = m_nsStream.ReadBytes(intNumBytes)

    ' Check the response from the server
    CheckResponse(SyncCommand.StocktakeDownloadStockLevels)

   Case DeviceType.CombinedStocktakeShelfLabel
    ' Check to make sure the client state
    CheckState()

    ' Send the command to the stocktake scanner
    m_nsStream.WriteByte(SyncCommand.CombinedDownloadStockLevels)

    m_nsStream.WriteBoolean(UseDataCompression)

    ' Tell the stocktake scanner how many and which ones to retrieve
    m_nsStream.WriteInteger(intOffset)
    m_nsStream.WriteInteger(intCount)

    ' Get the number of stock levels that were transmitted
    intNumStockLevels = m_nsStream.ReadInteger

    ' Get the number of bytes that are being sent for the data portion of the stock levels
    intNumBytes = m_nsStream.ReadInteger

    abytBuffer = m_nsStream.ReadBytes(intNumBytes)

    ' Check the response from the server
    CheckResponse(SyncCommand.CombinedDownloadStockLevels)

   Case Else
    Throw New Exception("Device does not support this call.")
  End Select

  ' Create a new memory stream from the byte array and import the stock levels
  Using msTemp As New System.IO.MemoryStream(abytBuffer)
   If UseDataCompression Then
    Using csZipStream As New System.IO.Compression.DeflateStream(msTemp, IO.Compression.CompressionMode.Decompress)
     For intIndex As Integer = 0 To intNumStockLevels - 1
      lstStockLevel.Add(Database.StStockLevel.Import(csZipStream))
     Next
    End Using
   Else
    For intIndex As Integer = 0 To intNumStockLevels - 1
     lstStockLevel.Add(Database.StStockLevel.Import(msTemp))
    Next
   End If
  End Using

  Return lstStockLevel
 End Function
 Public Sub ClearStockLevels()
  Select Case m_dtDeviceType
   Case DeviceType.StocktakeScanner, DeviceType.StocktakeScannerV2
    ' Check to make sure the client state
    CheckState()

    ' Send the command to the stocktake scanner
    m_nsStream.WriteByte(SyncCommand.StocktakeClearStockLevels)

    ' Check the response from the server
    CheckResponse(SyncCommand.StocktakeClearStockLevels)

   Case DeviceType.CombinedStocktakeShelfLabel
    ' Check to make sure the client state
    CheckState()

    ' Send the command to the stocktake scanner
    m_nsStream.WriteByte(SyncCommand.CombinedClearStockLevels)

    ' Check the response from the server
    CheckResponse(SyncCommand.CombinedClearStockLevels)

   Case Else
    Throw New Exception("Device does not support this call.")
  End Select
 End Sub

 Public Function DownloadDatabase() As Byte()
  Dim abytBuffer() As Byte = New Byte(1023) {}
  Dim abytDatabase() As Byte

  If m_dtDeviceType <> DeviceType.StocktakeScanner AndAlso
   m_dtDeviceType <> DeviceType.StocktakeScannerV2 AndAlso
   m_dtDeviceType <> DeviceType.CombinedStocktakeShelfLabel AndAlso
   m_dtDeviceType <> DeviceType.ShelfLabelPrinterV2 Then
   Throw New Exception("Device does not support this call.")
  End If

  ' Check to make sure the client state
  CheckState()

  ' Send the command to the device
  Select Case m_dtDeviceType
   Case DeviceType.StocktakeScanner, DeviceType.StocktakeScannerV2
    m_nsStream.WriteByte(SyncCommand.StocktakeDownloadDatabase)

   Case DeviceType.ShelfLabelPrinterV2
    m_nsStream.WriteByte(SyncCommand.StockManagerDownloadDatabase)

   Case DeviceType.CombinedStocktakeShelfLabel
    m_nsStream.WriteByte(SyncCommand.CombinedDownloadDatabase)
  End Select

  m_nsStream.WriteBoolean(UseDataCompression)

  ' Read the size of the database
  If UseDataCompression Then
   Dim intReadBytes As Integer
   Dim intNumBytes As Integer
   Dim intNumUncompressedBytes As Integer = m_nsStream.ReadInteger
   Dim intNumCompressedBytes As Integer = m_nsStream.ReadInteger

   Using msUncompressedStream As New System.IO.MemoryStream
    Using msCompressedStream As New System.IO.MemoryStream(m_nsStream.ReadBytes(intNumCompressedBytes))
     Using csZipStream As New System.IO.Compression.DeflateStream(msCompressedStream, IO.Compression.CompressionMode.Decompress, True)
      intReadBytes = intNumUncompressedBytes

      Do While intReadBytes > 0
       intNumBytes = Math.Min(intReadBytes, abytBuffer.Length)

       intNumBytes = csZipStream.Read(abytBuffer, 0, intNumBytes)

       ' Make sure that the compressed data did not end before the expected size was reached
       If intNumBytes <= 0 Then
        Throw New Exception("Invalid response from device. Network stream may be out of sync. Please reconnect to the device.")
       End If

       intReadBytes -= intNumBytes
       msUncompressedStream.Write(abytBuffer, 0, intNumBytes)
      Loop
     End Using
    End Using

    abytDatabase = msUncompressedStream.ToArray
   End Using
  Else
   abytDatabase = m_nsStream.ReadBytes(m_nsStream.ReadInteger)
  End If

  ' Check the response from the server
  Select Case m_dtDeviceType
   Case DeviceType.StocktakeScanner, DeviceType.StocktakeScannerV2
    CheckResponse(SyncCommand.StocktakeDownloadDatabase)

   Case DeviceType.ShelfLabelPrinterV2
    CheckResponse(SyncCommand.StockManagerDownloadDatabase)

   Case DeviceType.CombinedStocktakeShelfLabel
    CheckResponse(SyncCommand.CombinedDownloadDatabase)
  End Select

  Return abytDatabase
 End Function
 Public Sub UploadDatabase(abytDatabase() As Byte)
  If m_dtDeviceType <> DeviceType.StocktakeScanner AndAlso
   m_dtDeviceType <> DeviceType.StocktakeScannerV2 AndAlso
   m_dtDeviceType <> DeviceType.CombinedStocktakeShelfLabel AndAlso
   m_dtDeviceType <> DeviceType.ShelfLabelPrinterV2 Then
   Throw New Exception("Device does not support this call.")
  End If

  ' Check to make sure the client state
  CheckState()

  ' Send the command to the device
  Select Case m_dtDeviceType
   Case DeviceType.StocktakeScanner, DeviceType.StocktakeScannerV2
    m_nsStream.WriteByte(SyncCommand.StocktakeUploadDatabase)

   Case DeviceType.ShelfLabelPrinterV2
    m_nsStream.WriteByte(SyncCommand.StockManagerUploadDatabase)

   Case DeviceType.CombinedStocktakeShelfLabel
    m_nsStream.WriteByte(SyncCommand.CombinedUploadDatabase)
  End Select

  If UseDataCompression Then
   Dim abytCompressedData() As Byte

   ' Compress the data that will be sent to the device
   Using msTemp As New System.IO.MemoryStream
    Using csStream As New System.IO.Compression.DeflateStream(msTemp, IO.Compression.CompressionMode.Compress, True)
     csStream.Write(abytDatabase, 0, abytDatabase.Length)
     csStream.Flush()
    End Using

    abytCompressedData = msTemp.ToArray
   End Using

   m_nsStream.WriteBoolean(True)

   ' Send the uncompressed size of the database
   m_nsStream.WriteInteger(abytDatabase.Length)

   ' Send the size of the compressed database
   m_nsStream.WriteInteger(abytCompressedData.Length)

   ' Send the compressed database
   m_nsStream.WriteBytes(abytCompressedData)
  Else
   ' Send the compression flag (False)
   m_nsStream.WriteBoolean(False)

   ' Send the size of the database
   m_nsStream.WriteInteger(abytDatabase.Length)

   ' Send the database
   m_nsStream.WriteBytes(abytDatabase)
  End If

  ' Check the response from the server
  Select Case m_dtDeviceType
   Case DeviceType.StocktakeScanner, DeviceType.StocktakeScannerV2
    CheckResponse(SyncCommand.StocktakeUploadDatabase)

   Case DeviceType.ShelfLabelPrinterV2
    CheckResponse(SyncCommand.StockManagerUploadDatabase)

   Case DeviceType.CombinedStocktakeShelfLabel
    CheckResponse(SyncCommand.CombinedUploadDatabase)
  End Select
 End Sub
#End Region

#Region " Public Methods (IDisposable) "
 Protected Overridable Sub Dispose(blnDisposing As Boolean)
  If m_blnDisposed = False Then
   ' Closes the connection as long as the client is not disposed previously
   If blnDisposing = True Then
    Disconnect()
   End If
  End If
  m_blnDisposed = True
 End Sub

 Public Sub Dispose() Implements IDisposable.Dispose
  Dispose(True)
 End Sub
#End Region

#Region " Private Methods "
 ''' <summary>
 ''' This function checks that the stream is valid for use
 ''' </summary>
 ''' <remarks>The network stream of the client must not be null</remarks>
 Private Sub CheckState()
  If m_nsStream Is Nothing Then
   Throw New Exception("Sync client is not connected")
  End If
 End Sub
 ''' <summary>
 ''' This function is used to check the response code from the sync server
 ''' </summary>
 ''' <param name="scCommand">The sync code that we expect to be returned</param>
 ''' <remarks>
 ''' This function must be called after each command is established and sent to the sync server.
 ''' This makes sure that the read operations will continue to be in sync with the server.
 ''' </remarks>
 Private Sub CheckResponse(scCommand As SyncCommand)
  Dim intResponse As Integer = m_nsStream.ReadByte

  ' Make sure that the read byte command did not fail
  If intResponse < 0 Then
   Throw New Exception("Device unexpectedly disconnected")
  End If

  ' Determines whether the command that was expected was the command that was returned
  If intResponse <> scCommand Then
   Throw New Exception("Invalid response from device. Network stream may be out of sync. Please reconnect to the device.")
  End If
 End Sub
#End Region

End Class
