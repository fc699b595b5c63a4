Imports System.Net
Imports DalreLia.Database

' Sync against the device stand-in. Database's shared lists and frmSyncMismatch: in the collection of the
' tests that use them.
<Collection("WinForms")>
Public Class DeviceSyncTests

    ''' <summary>One sync as frmMain.ProcessSync runs it; a frmSyncMismatch shown meanwhile is answered by aMismatch.</summary>
    Private Shared Function RunSync(dev As DeviceHost, blnDatabaseDownload As Boolean, blnCompress As Boolean, blnStocktake As Boolean, Optional aMismatch As Action(Of frmSyncMismatch) = Nothing) As List(Of String)
        ' Status texts are collected from StatusUpdated in the order the sync raises them. Callers
        ' check them with EndsWith, not equality.
        Dim lstStatus As New List(Of String)
        ' The client is disposed when this sync ends, so each sync opens its own connection.
        Using scClient As New SyncClient(dev.Endpoint, dev.Type) With {.UseDataCompression = blnCompress}
            ' SyncProducts is set to the opposite of SyncStocktake, so each run syncs only one
            ' kind of data.
            Dim sSync As New Sync(scClient) With {.DeviceType = dev.Type, .UseDatabaseDownload = blnDatabaseDownload, .SyncStocktake = blnStocktake, .SyncProducts = Not blnStocktake}
            AddHandler sSync.StatusUpdated, Sub(o, e) lstStatus.Add(e.StatusText)
            Ui.Run(Sub()
                       ' The answer is registered before Process starts, because the mismatch form
                       ' appears while Process is running.
                       If aMismatch IsNot Nothing Then Answer(aMismatch)
                       sSync.Process()
                   End Sub)
        End Using
        Return lstStatus
    End Function

    ''' <summary>
    ''' A separate client is used, so the ID returned is the one the device kept after the sync's
    ''' own client closed.
    ''' </summary>
    Private Shared Function DeviceStocktakeID(dev As DeviceHost) As Guid
        Using scClient As New SyncClient(dev.Endpoint, dev.Type)
            Return scClient.GetStocktakeID()
        End Using
    End Function

    Private Shared Sub SaveDatabase()
        Using scConnection As New SqlClient.SqlConnection(modMain.Settings.ConnectionString)
            scConnection.Open()
            ' Writes the shared lists to the database that modMain.Settings points at.
            Database.Database.Save(scConnection)
        End Using
    End Sub

    ''' <summary>An active stocktake with one item coded strCode and the barcode "93" &amp; strCode, saved.</summary>
    Private Shared Function AddStocktake(strCode As String) As StStocktake
        ' Import time and freeze date are set because the database save rejects an unset Date, and
        ' Active makes this the stocktake the sync picks up.
        Dim stStocktake As New StStocktake With {.StoreCode = "S1", .StocktakeCode = strCode, .ImportTimestamp = Now, .FreezeDate = Today, .Active = True}
        Dim siItem As New StStockItem(0, stStocktake.StocktakeID, strCode, "Item " & strCode, 2.5D, False, 0)
        Database.Database.StStocktakes.Add(stStocktake)
        Database.Database.StStockItems.Add(siItem)
        ' The first save gives siItem its generated ItemID. The code created next needs that ID;
        ' built earlier, it would have held 0.
        SaveDatabase()
        Database.Database.StStockCodes.Add(New StStockCode(0, siItem.ItemID, "93" & strCode))
        SaveDatabase()
        Return stStocktake
    End Function

    <Theory>
    <InlineData(DeviceType.StocktakeScanner, False, False)>
    <InlineData(DeviceType.StocktakeScanner, True, True)>
    <InlineData(DeviceType.StocktakeScannerV2, False, True)>
    <InlineData(DeviceType.CombinedStocktakeShelfLabel, True, False)>
    Public Sub StocktakeSyncTakesEachBranchOfTheStocktakeComparison(dtType As DeviceType, blnDatabaseDownload As Boolean, blnCompress As Boolean)
        ' Each theory case starts from an empty database, so the first step finds no stocktake on
        ' either side.
        UseNewDatabase()
        Using dev As New DeviceHost(dtType)
            ' The device and flags are fixed here, so each step below only passes its answer to
            ' the mismatch form.
            Dim fnSync As Func(Of Action(Of frmSyncMismatch), List(Of String)) = Function(aMismatch) RunSync(dev, blnDatabaseDownload, blnCompress, True, aMismatch)
            ' Selects the "uncomplete" option before clicking Accept; without it, Accept keeps the
            ' form's default choice.
            Dim aUncomplete As Action(Of frmSyncMismatch) = Sub(f)
                                                                f.rbUncomplete.Checked = True
                                                                f.butAccept.PerformClick()
                                                            End Sub

            ' None on either side: the device's stock data is cleared.
            Assert.Contains(fnSync(Nothing), Function(s) s.EndsWith("Clearing device stock codes..."))
            Assert.Equal(Guid.Empty, DeviceStocktakeID(dev))

            ' Only local: the device gets the stocktake's items and codes, then its ID.
            Dim stFirst As StStocktake = AddStocktake("A1")
            fnSync(Nothing)
            Assert.Equal(stFirst.StocktakeID, DeviceStocktakeID(dev))

            ' Same stocktake: a scan by barcode comes into StStockLevels; the next sync overwrites it by LevelID.
            dev.Scan("93A1,5,3")
            fnSync(Nothing)
            Dim slLevel As StStockLevel = Database.Database.StStockLevels.Single()
            ' The level's user is the device's name, and its item is found through the scanned
            ' barcode.
            Assert.Equal((Database.Database.StStockItems(0).ItemID, "5", 3, dev.Name), (slLevel.ItemID, slLevel.Location, slLevel.Count, slLevel.User))
            slLevel.Count = 9
            fnSync(Nothing)
            Assert.Same(slLevel, Database.Database.StStockLevels.Single())
            ' The same object is kept and its Count goes back from 9 to 3. The device's level
            ' replaces the local one by LevelID instead of being added as a second level.
            Assert.Equal(3, slLevel.Count)

            ' Different: the device holds scans of a completed stocktake. frmSyncMismatch's Cancel leaves the device
            ' as it was; "Mark the stocktake as uncompleted" goes on and sends the local stocktake.
            stFirst.Completed = True
            Dim stSecond As StStocktake = AddStocktake("B2")
            ' Accept is clicked without choosing an option, so the default takes effect, which
            ' leaves the first stocktake on the device.
            fnSync(Sub(f) f.butAccept.PerformClick())
            Assert.Equal(stFirst.StocktakeID, DeviceStocktakeID(dev))
            ' Choosing uncomplete lets the sync go on: the second stocktake is sent, and the first
            ' is marked not completed.
            fnSync(aUncomplete)
            Assert.Equal(stSecond.StocktakeID, DeviceStocktakeID(dev))
            Assert.False(stFirst.Completed)

            ' Only on the device: the device's stocktake is marked uncompleted, its scans are taken in, then its
            ' stock data and stocktake ID are cleared.
            dev.Scan("93B2,7,4")
            stFirst.Completed = True
            ' Both local stocktakes are marked completed, so only the device still holds an open
            ' one.
            stSecond.Completed = True
            fnSync(aUncomplete)
            Assert.Equal(Guid.Empty, DeviceStocktakeID(dev))
            Assert.False(stSecond.Completed)
            ' The count 3 from the first scan and 4 from this one both end up locally, sorted for
            ' a stable comparison.
            Assert.Equal({3, 4}, Database.Database.StStockLevels.Select(Function(l) l.Count).OrderBy(Function(c) c))
        End Using
    End Sub

    <Theory>
    <InlineData(DeviceType.ShelfLabelPrinter, False, False, Nothing)>
    <InlineData(DeviceType.PriceCheckKiosk, False, True, Nothing)>
    <InlineData(DeviceType.ShelfLabelPrinterV2, False, True, "PN")>
    <InlineData(DeviceType.ShelfLabelPrinterV2, True, False, "PN")>
    <InlineData(DeviceType.CombinedStocktakeShelfLabel, True, True, "PN")>
    Public Sub ProductSyncSendsProductsBarcodesAndTimestamp(dtType As DeviceType, blnDatabaseDownload As Boolean, blnCompress As Boolean, strInfoFlags As String)
        UseNewDatabase()
        Dim dtImported As New Date(2025, 6, 1, 10, 30, 0)
        Database.Database.SmProducts.Add(New SmProduct("P1", "Milk 1L", 1.99D, 1.49D, "A", "P", New Date(2030, 1, 31), "PN"))
        Database.Database.SmBarcodes.Add(New SmBarcode("9300000000017", "P1"))
        ' The import time set here is what the device must report afterwards as its product data
        ' timestamp.
        Database.Database.Settings.LastStockFilesImportTimestamp = dtImported
        Using dev As New DeviceHost(dtType)
            ' Passing False for the stocktake flag makes this a product sync only.
            RunSync(dev, blnDatabaseDownload, blnCompress, False)
            Using scClient As New SyncClient(dev.Endpoint, dtType)
                Assert.Equal(dtImported, scClient.GetProductDataTimestamp())
            End Using
            ' The device's own tables, as SyncDeviceOperationsLocal names them.
            Dim blnCombined As Boolean = dtType = DeviceType.CombinedStocktakeShelfLabel
            ' The combined device uses its own table names, both for products and for barcodes.
            Dim strProducts As String = If(blnCombined, "DBProduct", "Products")
            Using scDevice As New SQLite.SQLiteConnection(Path.Combine(dev.Folder, "device.db"))
                Assert.Equal("Milk 1L", scDevice.ExecuteScalar(Of String)("SELECT [Description] FROM [" & strProducts & "] WHERE [ProductCode] = 'P1'"))
                Assert.Equal("P1", scDevice.ExecuteScalar(Of String)("SELECT [ProductCode] FROM [" & If(blnCombined, "DBBarcode", "Barcodes") & "] WHERE [Barcode] = '9300000000017'"))
                ' Only some device types have an InfoFlags column. Where it is missing, the
                ' expected value is Nothing, matching the InlineData rows.
                Assert.Equal(strInfoFlags, If(scDevice.GetTableInfo(strProducts).Any(Function(c) c.Name = "InfoFlags"), scDevice.ExecuteScalar(Of String)("SELECT [InfoFlags] FROM [" & strProducts & "]"), Nothing))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub SyncClientConnectsAgainAfterAFailedAttempt()
        ' Port 0 lets the system choose a free port; the endpoint is read back so the same port
        ' can be listened on again.
        Dim tlDevice As New Sockets.TcpListener(IPAddress.Loopback, 0)
        tlDevice.Start()
        Dim iepDevice = CType(tlDevice.LocalEndpoint, IPEndPoint)
        Using scClient As New SyncClient(iepDevice, DeviceType.PriceCheckKiosk)
            scClient.Disconnect()
            tlDevice.Stop()
            ' With the listener stopped, Connect fails with a SocketException. The same client
            ' object must then connect once a listener is back on that port.
            Assert.ThrowsAny(Of Sockets.SocketException)(Sub() scClient.Connect())
            tlDevice = New Sockets.TcpListener(iepDevice)
            tlDevice.Start()
            scClient.Connect()
            ' The pending connection is accepted and closed, so the listener can stop cleanly.
            tlDevice.AcceptTcpClient().Close()
        End Using
        tlDevice.Stop()
    End Sub

    <Fact>
    Public Sub DeviceListShowsEachKnownDeviceOnceAlsoWhenItsHandleIsRecreated()
        ' A discovery manager holding one device, made without its constructor, which would start broadcasting.
        Dim dmDiscovery = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(DiscoveryManager)), DiscoveryManager)
        ' The private device list is set through reflection to hold exactly one device, which the
        ' list box must show.
        GetType(DiscoveryManager).GetField("m_lstDevices", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(dmDiscovery,
            New List(Of Device) From {New Device With {.DeviceID = Guid.NewGuid, .DeviceType = DeviceType.PriceCheckKiosk, .MachineName = "Kiosk", .SyncEndpoint = New IPEndPoint(IPAddress.Loopback, 7100)}})
        Dim aintCounts(1) As Integer
        ' The shared discovery manager is replaced only for this test, and the Finally block sets
        ' it back to Nothing.
        modMain.Discovery = dmDiscovery
        Try
            Ui.Run(Sub()
                       Using frmList As New Form, dlbDevices As New DeviceListBox
                           frmList.Controls.Add(dlbDevices)
                           frmList.Show()
                           aintCounts(0) = dlbDevices.Items.Count
                           ' RecreateHandle is protected, so it is called through reflection. A
                           ' list box that adds items every time its handle is created would count
                           ' 2 here.
                           GetType(Control).GetMethod("RecreateHandle", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dlbDevices, Nothing)
                           aintCounts(1) = dlbDevices.Items.Count
                       End Using
                   End Sub)
        Finally
            modMain.Discovery = Nothing
        End Try
        Assert.Equal({1, 1}, aintCounts)
    End Sub

    <Fact>
    Public Sub DiscoveryRepliesOfEveryDeviceTypeParse()
        Dim gStocktake As Guid = Guid.NewGuid(), dtProducts As New Date(2025, 6, 1, 10, 30, 0)
        For Each dtType As DeviceType In {DeviceType.StocktakeScanner, DeviceType.PriceCheckKiosk, DeviceType.ShelfLabelPrinter, DeviceType.CombinedStocktakeShelfLabel, DeviceType.ShelfLabelPrinterV2, DeviceType.StocktakeScannerV2}
            ' Stocktake IDs are set only on the types that handle stocktakes, and product
            ' timestamps only on the types that hold products.
            Dim blnStocktake As Boolean = dtType = DeviceType.StocktakeScanner OrElse dtType = DeviceType.StocktakeScannerV2 OrElse dtType = DeviceType.CombinedStocktakeShelfLabel
            Dim blnProducts As Boolean = dtType <> DeviceType.StocktakeScanner AndAlso dtType <> DeviceType.StocktakeScannerV2
            Using dev As New DeviceHost(dtType), udpClient As New Sockets.UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
                Using scClient As New SyncClient(dev.Endpoint, dtType)
                    If blnStocktake Then scClient.SetStocktakeID(gStocktake)
                    If blnProducts Then scClient.SetProductDataTimestamp(dtProducts)
                End Using
                ' The probe DiscoveryClient sends, to this device's address only.
                Dim abytRequest() As Byte = New DiscoveryRequest(CType(udpClient.Client.LocalEndPoint, IPEndPoint).Port, "TESTHOST", New Version(1, 2, 3, 4)).Compile()
                ' Receive waits at most 5000 ms and then throws instead of blocking the test.
                udpClient.Client.ReceiveTimeout = 5000
                udpClient.Send(abytRequest, abytRequest.Length, New IPEndPoint(dev.Endpoint.Address, 6789))
                ' The fields read back below include the 7100 sync port and a version of 1.0.0.0.
                Dim drReply As DiscoveryResponse = DiscoveryResponse.Parse(udpClient.Receive(Nothing))
                Assert.Equal((dev.DeviceID, True, dtType, 7100, dev.Name, New Version(1, 0, 0, 0)), (drReply.DeviceID, drReply.Available, drReply.DeviceType, drReply.SyncPort, drReply.MachineName, drReply.Version))
                ' Types without the feature must report Guid.Empty and Date.MinValue instead of
                ' the values set above.
                Assert.Equal((If(blnStocktake, gStocktake, Guid.Empty), If(blnProducts, dtProducts, Date.MinValue)), (drReply.CurrentStocktakeID, drReply.ProductDataTimestamp))
            End Using
        Next
    End Sub

End Class
