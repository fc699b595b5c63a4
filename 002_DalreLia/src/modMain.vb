Imports System.IO
Imports Infragistics.Win
Imports InTheHand.Net.Bluetooth
Imports DalreLia.Database
Imports DalreLia.Sync

''' <summary>
''' Holds the process-wide services as module fields so that forms and event handlers all reach the
''' same instances. Main creates them in a fixed order and disposes them only after the message loop
''' ends.
''' </summary>
Public Module modMain

    ''' <summary>
    ''' Main sets this before any other service is created. The background tasks below read its
    ''' connection string and stock file paths.
    ''' </summary>
    Public Settings As clsSettings

    Public Discovery As DiscoveryManager

    Public WithEvents BackgroundTasks As BackgroundTaskManager

    Public WithEvents TaskScheduler As Scheduler

    Public WithEvents FileMonitor As ImportMonitor

    ''' <summary>
    ''' Single-instance channel. It is created first in Main and kept alive until shutdown, so that
    ''' later launches can find it and raise Signaled here.
    ''' </summary>
    Private WithEvents m_acComms As AppCommunication

    Private WithEvents m_stiTray As StockTrayIcon

    Private WithEvents m_blBluetooth As BluetoothListener

    Private WithEvents m_fConfig As frmSettings

    ''' <summary>
    ''' This is Nothing whenever no main window is open, because the Closed handler resets it. The
    ''' open handlers test it so that at most one window is shown.
    ''' </summary>
    Private WithEvents m_fMain As frmMain

    <STAThread>
    Public Sub Main()

        Application.EnableVisualStyles()

        Try
            ' If another instance already owns the channel, this launch only signals it, which
            ' opens that instance's main window. It then quits without loading settings or
            ' touching the database.
            m_acComms = New AppCommunication()

            If m_acComms.Exists Then
                m_acComms.SignalOtherApp()

                m_acComms.Dispose()
                m_acComms = Nothing
                Exit Sub
            End If

        Catch e As UnauthorizedAccessException
            ' UnauthorizedAccessException is read as the channel being held by another user's
            ' session. Any other failure ends startup with no message.
            MsgBox("Another user already has the Product Manager running.", MsgBoxStyle.Critical, "Access Error")
            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try

        Try
            ' If loading fails, default settings are used and the database dialog is shown.
            ' Cancelling that dialog ends the application before any service starts.
            Settings = clsSettings.LoadSettings()
        Catch e As Exception
            Settings = New clsSettings()

            Using f As New frmSettingsDatabase
                If f.ShowDialog() <> DialogResult.OK Then
                    Exit Sub
                End If
            End Using
        End Try

        ' Each pass retries Initialize with the current Settings.ConnectionString and shows the
        ' database dialog again after a failed attempt. Startup continues only once Initialize
        ' returns True; a cancel ends the application.
        While Not Database.Database.Initialize(Settings.ConnectionString)
            Using f As New frmSettingsDatabase
                If f.ShowDialog() <> DialogResult.OK Then
                    Exit Sub
                End If
            End Using
        End While

        m_stiTray = New StockTrayIcon()

        Discovery = New DiscoveryManager()

        ' BackgroundTasks must exist before StartLoadDatabase runs, because that method enqueues
        ' its work on this manager.
        BackgroundTasks = New BackgroundTaskManager()

        ' The first load runs on the background queue, so the tray icon is usable while records
        ' are still loading. Its follow-up delegate is what enables the scheduler.
        StartLoadDatabase()

        TaskScheduler = New Scheduler()

        FileMonitor = New ImportMonitor()

        ' Accepts incoming Bluetooth connections under a fixed service GUID. Each connection is
        ' handled by m_blBluetooth_ConnectionReceived.
        m_blBluetooth = New BluetoothListener(Guid.Parse("0000ff00-8288-453e-a960-13003f7eff25"))
        m_blBluetooth.StartListening()

        ' Runs a message loop with no main form, so the application lives in the tray until
        ' Application.Exit is called. The shutdown lines below run only after that.
        Application.Run()

        Discovery.Dispose()
        Discovery = Nothing

        m_stiTray.Dispose()
        m_stiTray = Nothing

        BackgroundTasks.Dispose()

        m_blBluetooth.Dispose()
        m_blBluetooth = Nothing

        m_acComms.Dispose()
        m_acComms = Nothing

        ' Settings are saved last, after every service has been disposed.
        Settings.SaveSettings()
    End Sub

    ''' <summary>
    ''' Another launch has signalled this one. Open the main window unless one is already showing.
    ''' </summary>
    Private Sub m_acComms_Signaled(sender As Object, e As EventArgs) Handles m_acComms.Signaled
        If m_fMain Is Nothing Then
            m_fMain = New frmMain()
            m_fMain.Show()
        End If
    End Sub

    Private Sub m_stiTray_OpenClicked(sender As Object, e As EventArgs) Handles m_stiTray.OpenClicked
        If m_fMain Is Nothing Then
            m_fMain = New frmMain()
            m_fMain.Show()
        End If
    End Sub


    Private Sub m_stiTray_ConfigureClicked(sender As Object, e As EventArgs) Handles m_stiTray.ConfigureClicked
        If m_fConfig Is Nothing Then
            m_fConfig = New frmSettings()
            m_fConfig.Show()
        End If
    End Sub

    Private Sub m_stiTray_ImportNowClicked(sender As Object, e As EventArgs) Handles m_stiTray.ImportNowClicked
        StartImportProductData()
    End Sub

    Private Sub m_stiTray_UpdateNowClicked(sender As Object, e As EventArgs) Handles m_stiTray.UpdateNowClicked
        StartSyncingToDevices()
    End Sub

    Private Sub m_stiTray_ExitClicked(sender As Object, e As EventArgs) Handles m_stiTray.ExitClicked
        ' Exiting needs a successful password check. A failed or cancelled check leaves the
        ' application running.
        If frmPassword.Authenticate(Nothing) Then
            Application.Exit()
        End If
    End Sub

    ''' <summary>
    ''' Errors from Dispose are ignored so the field is always cleared. That lets the tray or a
    ''' signal open a fresh window later.
    ''' </summary>
    Private Sub m_fMain_Closed(sender As Object, e As EventArgs) Handles m_fMain.Closed
        Try
            m_fMain.Dispose()
        Catch

        End Try
        m_fMain = Nothing
    End Sub

    Private Sub m_fConfig_Closed(sender As Object, e As EventArgs) Handles m_fConfig.Closed
        Try
            m_fConfig.Dispose()
        Catch

        End Try
        m_fConfig = Nothing
    End Sub

    ''' <summary>
    ''' A scheduled import takes the same path as the tray's Import Now. It does nothing unless both
    ''' a product file and a barcode file are found.
    ''' </summary>
    Private Sub TaskScheduler_ImportTriggered(sender As Object, e As EventArgs) Handles TaskScheduler.ImportTriggered
        StartImportProductData()
    End Sub


    Private Sub TaskScheduler_SyncTriggered(sender As Object, e As EventArgs) Handles TaskScheduler.SyncTriggered
        StartSyncingToDevices()
    End Sub

    ''' <summary>
    ''' The work delegate marks data as unavailable, opens its own connection and loads product
    ''' records and then barcode records. The follow-up delegate enables the scheduler and refreshes
    ''' the product list if the main window is open.
    ''' </summary>
    Public Sub StartLoadDatabase()
        BackgroundTasks.EnqueueTask(
            Sub()
                BackgroundTasks.SetDataAvailable(False)

                BackgroundTasks.SetStatus("Connecting to database...")
                Using db As New SqlClient.SqlConnection(Settings.ConnectionString)
                    db.Open()

                    BackgroundTasks.SetStatus("Loading products records...")
                    Database.Database.LoadSmProductRecords(db)

                    BackgroundTasks.SetStatus("Loading barcode records...")
                    Database.Database.LoadSmBarcodeRecords(db)

                    db.Close()
                End Using


                ' This line is reached only if both loads finish without throwing. An exception
                ' leaves data marked as unavailable.
                BackgroundTasks.SetDataAvailable(True)
            End Sub,
            Sub()
                TaskScheduler.Enabled = True

                If m_fMain IsNot Nothing Then
                    m_fMain.UpdateProductList()
                End If
            End Sub)
    End Sub

    Public Sub StartImportProductData()
        Dim strProductFilePath As String = GetLatestFile(Settings.StockFilesProductPattern)
        Dim strBarcodeFilePath As String = GetLatestFile(Settings.StockFilesBarcodePattern)

        If strProductFilePath IsNot Nothing AndAlso strBarcodeFilePath IsNot Nothing Then
            ' The patterns are passed on so that the completion step can move the processed files
            ' out of the import folder.
            StartImportProductData(strProductFilePath, strBarcodeFilePath, Settings.StockFilesProductPattern, Settings.StockFilesBarcodePattern)
        End If
    End Sub

    ''' <summary>
    ''' For a pattern that contains "*", the eight characters at the wildcard's position in each
    ''' file name must parse as yyyyMMdd, and the file with the latest such date is returned. For
    ''' example, with "P*.csv" the index is 1, so the eight characters after the first letter are
    ''' parsed. Without a wildcard, the first file listed is returned. An error, such as a missing
    ''' folder, yields Nothing.
    ''' </summary>
    Private Function GetLatestFile(strPattern As String) As String
        Dim strFile As String = Nothing

        Try
            Dim aryFiles() As String = Directory.GetFiles(Settings.StockFilesImportPath, strPattern, SearchOption.TopDirectoryOnly)

            If strPattern.Contains("*") Then
                Dim index As Integer = strPattern.IndexOf("*")
                Dim dtDate As DateTime
                ' dtLatestDate starts at DateTime.MinValue, so the first parseable date always
                ' wins its comparison. When dates are equal, the file found earlier is kept.
                Dim dtLatestDate As DateTime

                For Each path In aryFiles
                    Dim name As String = IO.Path.GetFileName(path)
                    ' Names too short to hold eight characters at the wildcard index are skipped,
                    ' so Substring cannot throw.
                    If Not name.Length >= index + 8 Then Continue For

                    If DateTime.TryParseExact(name.Substring(index, 8) _
                                        , "yyyyMMdd" _
                                        , System.Globalization.CultureInfo.InvariantCulture _
                                        , System.Globalization.DateTimeStyles.None _
                                        , dtDate) Then
                        If DateTime.Compare(dtDate, dtLatestDate) > 0 Then
                            strFile = path
                            dtLatestDate = dtDate
                        End If
                    End If
                Next
            ElseIf aryFiles.Length > 0 Then
                strFile = aryFiles(0)
            End If
        Catch ex As Exception
        End Try

        Return strFile
    End Function

    Public Sub StartImportProductData(strProductFilePath As String, strBarcodeFilePath As String, Optional strProductPattern As String = Nothing, Optional strBarcodePattern As String = Nothing)
        ' The scheduler stays disabled while the import is queued and running, so no scheduled
        ' import or sync can start in the middle of it. Both the completion delegate and the error
        ' delegate turn it back on.
        TaskScheduler.Enabled = False
        BackgroundTasks.EnqueueTask(
            Sub()
                BackgroundTasks.SetDataAvailable(False)

                ' Progress is reported as steps 0 to 3 of 4. Products are saved before the barcode
                ' file is read, so a failure on the barcode side leaves the imported products
                ' already saved.
                BackgroundTasks.SetStatus("Reading products file...", 0, 4)
                Dim oProducts As RecordBindingList(Of SmProduct) = LoadProductCsv(strProductFilePath)

                BackgroundTasks.SetStatus("Importing products...", 1, 4)
                Database.Database.ImportProducts(oProducts)

                Using db As New SqlClient.SqlConnection(Settings.ConnectionString)
                    db.Open()

                    Database.Database.Save(db)

                    db.Close()
                End Using

                BackgroundTasks.SetStatus("Reading barcodes file...", 2, 4)
                Dim oBarcodes As RecordBindingList(Of SmBarcode) = LoadBarcodeCsv(strBarcodeFilePath)

                BackgroundTasks.SetStatus("Importing barcodes...", 3, 4)
                Database.Database.ImportBarcodes(oBarcodes)

                Using db As New SqlClient.SqlConnection(Settings.ConnectionString)
                    db.Open()

                    Database.Database.Save(db)

                    db.Close()
                End Using

                BackgroundTasks.SetDataAvailable(True)
            End Sub,
            Sub()
                ' This is recorded only after the work delegate has finished, and
                ' StartSyncingToDevices reads this timestamp.
                Database.Database.Settings.LastStockFilesImportTimestamp = DateTime.Now
                Database.Database.Settings.Save()

                ' The patterns are Nothing when the caller passed explicit paths, and then those
                ' files stay in place. Move errors are ignored so the scheduler is still
                ' re-enabled below.
                If strProductPattern IsNot Nothing Then
                    Try
                        MoveStockImportToComplete(strProductPattern)
                    Catch

                    End Try
                End If

                If strBarcodePattern IsNot Nothing Then
                    Try
                        MoveStockImportToComplete(strBarcodePattern)
                    Catch

                    End Try
                End If

                TaskScheduler.Enabled = True

                If m_fMain IsNot Nothing Then
                    m_fMain.UpdateNotificationState()
                    m_fMain.UpdateProductList()
                End If
            End Sub,
            Sub(ex As Exception)
                TaskScheduler.Enabled = True
            End Sub)
    End Sub


    ''' <summary>
    ''' Moves every file that matches the pattern, not only the one imported, so older dated files
    ''' also leave the import folder. A file that cannot be moved is left in place and the loop goes
    ''' on.
    ''' </summary>
    Private Sub MoveStockImportToComplete(strPattern As String)
        Dim strFileName As String

        For Each strFilePath In Directory.GetFiles(Settings.StockFilesImportPath, strPattern, SearchOption.TopDirectoryOnly)
            strFileName = IO.Path.GetFileName(strFilePath)

            Try
                ' A file of the same name already completed is replaced, or this one would stay
                ' behind and be imported again.
                File.Delete(IO.Path.Combine(Settings.StockFilesCompletedPath, strFileName))
                File.Move(IO.Path.Combine(Settings.StockFilesImportPath, strFileName), IO.Path.Combine(Settings.StockFilesCompletedPath, strFileName))
            Catch

            End Try
        Next
    End Sub

    Public Sub StartSyncingToDevices()
        ' The device list is read when this method is called, so devices discovered later wait for
        ' the next sync.
        Dim aryDevices() As Device = Discovery.GetCurrentDeviceList()

        Dim tsLastChange As DateTime = Database.Database.Settings.LastStockFilesImportTimestamp

        Dim oProducts As New RecordBindingList(Of SmProduct)
        oProducts.AddRange(Database.Database.SmProducts)

        Dim oBarcodes As New RecordBindingList(Of SmBarcode)
        oBarcodes.AddRange(Database.Database.SmBarcodes)

        Dim intBatchSize As Integer = Database.Database.Settings.UploadBatchSize
        Dim blnCompressData As Boolean = Database.Database.Settings.UploadUseCompression

        BackgroundTasks.EnqueueTask(
            Sub()
                For Each oDevice As Device In aryDevices
                    ' Only these four device types receive product data. Every other type,
                    ' including the stocktake scanners, is skipped.
                    If Not oDevice.DeviceType = DeviceType.CombinedStocktakeShelfLabel AndAlso
                        Not oDevice.DeviceType = DeviceType.PriceCheckKiosk AndAlso
                        Not oDevice.DeviceType = DeviceType.ShelfLabelPrinter AndAlso
                        Not oDevice.DeviceType = DeviceType.ShelfLabelPrinterV2 Then Continue For

                    BackgroundTasks.SetStatus("Connecting to " & oDevice.MachineName & "...")

                    Using oClient As New SyncClient(oDevice.SyncEndpoint, oDevice.DeviceType)
                        oClient.UseDataCompression = Settings.SyncUseCompression

                        Dim oSyncManager As New Sync(oClient)

                        AddHandler oSyncManager.StatusUpdated, AddressOf StocktakeSync_StatusUpdated

                        Try
                            ' Among the four types that reach this line, only
                            ' CombinedStocktakeShelfLabel makes this expression True.
                            oSyncManager.UseDatabaseDownload = (oDevice.DeviceType = DeviceType.StocktakeScanner OrElse oDevice.DeviceType = DeviceType.StocktakeScannerV2 OrElse oDevice.DeviceType = DeviceType.CombinedStocktakeShelfLabel)
                            oSyncManager.SyncStocktake = False
                            oSyncManager.SyncProducts = True
                            oSyncManager.StocktakeFinalSync = False

                            oSyncManager.DeviceType = oDevice.DeviceType

                            oSyncManager.Process()
                        Catch ex As Exception

                        Finally
                            RemoveHandler oSyncManager.StatusUpdated, AddressOf StocktakeSync_StatusUpdated
                        End Try
                    End Using
                Next
            End Sub)
    End Sub

    ''' <summary>
    ''' Maps stage and progress onto a 0 to 10000 scale. Completed stages give Stage/StageMax, and
    ''' the current stage's Progress/ProgressMax fills one 1/StageMax slice. For example, Stage 1 of
    ''' 4 with 50 of 100 gives 0.25 + 0.5 × 0.25 = 0.375, which is reported as 3750 of 10000.
    ''' Math.Min keeps the value at or below 10000.
    ''' </summary>
    Private Sub StocktakeSync_StatusUpdated(sender As Object, e As StatusUpdatedEventArgs)
        Dim sngOverallPercent As Single

        If e.StageMax > 0 Then
            sngOverallPercent = CSng(e.Stage) / CSng(e.StageMax)

            Dim sngStageRange As Single = 1.0F / e.StageMax
            If e.ProgressMax > 0 Then
                sngOverallPercent += (CSng(e.Progress) / CSng(e.ProgressMax)) * sngStageRange
            End If
        Else
            ' Without a stage count, the overall progress is shown as 0.
            sngOverallPercent = 0.0F
        End If

        BackgroundTasks.SetStatus(e.StatusText, Math.Min(sngOverallPercent * 10000, 10000), 10000)
    End Sub

    ''' <summary>
    ''' The first integer read from the stream, narrowed to a byte, selects the device type and so
    ''' the sync directions. The scanners and the combined unit upload stocktake. The label
    ''' printers, the kiosk and the combined unit receive products. The scanners, the combined unit
    ''' and ShelfLabelPrinterV2 use database download.
    ''' </summary>
    Private Sub m_blBluetooth_ConnectionReceived(sender As Object, e As BluetoothListener.ConnectionReceivedEventArgs) Handles m_blBluetooth.ConnectionReceived
        Dim dtDeviceType As DeviceType = CType(e.Stream.ReadInteger(), Byte)

        Using oClient As New SyncClient(e.Stream, dtDeviceType)
            oClient.UseDataCompression = Settings.SyncUseCompression

            Dim oSyncManager As New Sync(oClient)

            AddHandler oSyncManager.StatusUpdated, AddressOf StocktakeSync_StatusUpdated

            With oSyncManager
                .UseDatabaseDownload = (dtDeviceType = DeviceType.StocktakeScanner OrElse dtDeviceType = DeviceType.StocktakeScannerV2 OrElse dtDeviceType = DeviceType.CombinedStocktakeShelfLabel OrElse dtDeviceType = DeviceType.ShelfLabelPrinterV2)
                .SyncStocktake = (dtDeviceType = DeviceType.StocktakeScanner OrElse dtDeviceType = DeviceType.StocktakeScannerV2 OrElse dtDeviceType = DeviceType.CombinedStocktakeShelfLabel)
                .SyncProducts = (dtDeviceType = DeviceType.CombinedStocktakeShelfLabel OrElse dtDeviceType = DeviceType.ShelfLabelPrinterV2 OrElse dtDeviceType = DeviceType.PriceCheckKiosk OrElse dtDeviceType = DeviceType.ShelfLabelPrinter)
                .StocktakeFinalSync = False

                .DeviceType = dtDeviceType

                .Process()
            End With

            RemoveHandler oSyncManager.StatusUpdated, AddressOf StocktakeSync_StatusUpdated
        End Using
    End Sub

End Module
