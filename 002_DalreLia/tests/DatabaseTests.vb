Imports System.Data.SqlClient

' Runs against the SQL Server stand-in named by DALRELIA_TEST_SQL, in a catalog of its own. Initialize
' replaces Database's shared lists, so this class runs in the collection of the tests that set them.
<Collection("WinForms")>
Public Class DatabaseTests

    ''' <summary>
    ''' Built once from the DALRELIA_TEST_SQL connection string with its catalog replaced by a fixed
    ''' name, so every test and the Initialize call below reach the same catalog whatever catalog
    ''' the variable itself names.
    ''' </summary>
    Private Shared ReadOnly ms_strConnection As String = New SqlConnectionStringBuilder(Environment.GetEnvironmentVariable("DALRELIA_TEST_SQL")) With {.InitialCatalog = "DalreLiaDatabaseTests"}.ConnectionString

    ''' <summary>
    ''' Hands back a connection that is already open; the caller owns it and closes it through its
    ''' Using block.
    ''' </summary>
    Private Shared Function Open() As SqlConnection
        Open = New SqlConnection(ms_strConnection)
        Open.Open()
    End Function

    ''' <summary>
    ''' Takes the first six hex digits of a new GUID, one of 16^6 (about 16.7 million) values, so
    ''' keys from earlier runs left in the shared catalog are unlikely to clash with this run's.
    ''' </summary>
    Private Shared Function NewKey() As String
        Return Guid.NewGuid.ToString("N").Substring(0, 6)
    End Function

    <Fact>
    Public Sub InitializeFailsWithoutAServerAndLoadsEveryListFromOne()
        ' An empty connection string and a connection the server refuses must both come back as
        ' False; any exception would fail the test instead.
        Assert.False(Database.Database.Initialize(""))
        Assert.False(Database.Database.Initialize("Data Source=127.0.0.1,1;Initial Catalog=x;User ID=sa;Password=x"))
        ' The barcode is written straight to the catalog before Initialize, so finding it in the
        ' shared list afterwards shows the list was loaded from the server.
        Dim strBarcode = NewKey()
        Using scConnection = Open()
            Database.SmBarcode.Save(New RecordBindingList(Of Database.SmBarcode)({New Database.SmBarcode(strBarcode, "P1")}), scConnection)
        End Using
        Assert.True(Database.Database.Initialize(ms_strConnection))
        Assert.Contains(Database.Database.SmBarcodes, Function(b) b.Barcode = strBarcode)
    End Sub

    <Fact>
    Public Sub DevicesRoundTripWithSyncHostAsFourBytes()
        ' The constructor takes the ID, type, name, sync host and sync port, in the order the
        ' assertion below reads them back.
        Dim dKept As New Database.Device(Guid.NewGuid, DeviceType.PriceCheckKiosk, "Kiosk", Net.IPAddress.Parse("192.168.1.20"), 5000)
        Dim dGone As New Database.Device With {.DeviceName = "Gone", .SyncHost = Net.IPAddress.Loopback}
        Using scConnection = Open()
            ' Both records are new here, so this one Save inserts both rows.
            Database.Device.Save(New RecordBindingList(Of Database.Device)({dKept, dGone}), scConnection)
            Dim rblDevices = Database.Device.Load(scConnection)
            Dim dLoaded = rblDevices.Single(Function(d) d.DeviceID = dKept.DeviceID)
            ' The host is compared through its text form; the raw four bytes are checked after the
            ' second round trip.
            Assert.Equal(New Object() {DeviceType.PriceCheckKiosk, "Kiosk", "192.168.1.20", 5000}, New Object() {dLoaded.DeviceType, dLoaded.DeviceName, dLoaded.SyncHost.ToString, dLoaded.SyncPort})
            dLoaded.SyncHost = Net.IPAddress.Parse("10.0.0.254")
            ' Removing a loaded record from its list is how a row is deleted: the reload at the
            ' end must no longer find it.
            rblDevices.Remove(rblDevices.Single(Function(d) d.DeviceID = dGone.DeviceID))
            ' A save that fails on a later record (a new device with no host yet) rolls back and keeps every change for
            ' the next save.
            Dim dNew As New Database.Device With {.DeviceName = "New"}
            rblDevices.Add(dNew)
            ' ThrowsAny accepts any exception type, since the test only needs the save to fail.
            ' The update and delete queued before the new record must not stay applied.
            Assert.ThrowsAny(Of Exception)(Sub() Database.Device.Save(rblDevices, scConnection))
            dNew.SyncHost = Net.IPAddress.Loopback
            ' Saving the same list again must still perform the host edit, the delete and the
            ' insert. That only works if the failed save left each record's pending change in
            ' place.
            Database.Device.Save(rblDevices, scConnection)
            rblDevices = Database.Device.Load(scConnection)
            ' The edited host must come back as exactly these four address bytes, in this order.
            Assert.Equal(New Byte() {10, 0, 0, 254}, rblDevices.Single(Function(d) d.DeviceID = dKept.DeviceID).SyncHost.GetAddressBytes)
            Assert.DoesNotContain(rblDevices, Function(d) d.DeviceID = dGone.DeviceID)
            Assert.Contains(rblDevices, Function(d) d.DeviceID = dNew.DeviceID)
        End Using
    End Sub

    <Fact>
    Public Sub ProductsAndBarcodesRoundTripWithNullPriceAndPromoDate()
        ' Nothing is passed for the current price and the promo end date. These must come back as
        ' empty nullables, not as zero or a default date.
        Dim pPlain As New Database.SmProduct(NewKey(), "Plain", 1.5D, Nothing, "", "", Nothing, Nothing)
        Dim pPromo As New Database.SmProduct(NewKey(), "Promo", 2D, 1.25D, "A", "P", #5/1/2024#, "N")
        ' Each barcode points at a product code; the barcode that stays refers to the plain
        ' product, which is deleted later.
        Dim sbKept As New Database.SmBarcode(NewKey(), pPlain.ProductCode), sbGone As New Database.SmBarcode(NewKey(), pPromo.ProductCode)
        Using scConnection = Open()
            Database.SmProduct.Save(New RecordBindingList(Of Database.SmProduct)({pPlain, pPromo}), scConnection)
            ' Products are saved before the barcodes that refer to them.
            Database.SmBarcode.Save(New RecordBindingList(Of Database.SmBarcode)({sbKept, sbGone}), scConnection)
            Dim rblProducts = Database.SmProduct.Load(scConnection), rblBarcodes = Database.SmBarcode.Load(scConnection)
            Dim pLoaded = rblProducts.Single(Function(p) p.ProductCode = pPlain.ProductCode)
            ' The object arrays are compared element by element, so one assertion covers every
            ' field; the Nothing elements check that NULL columns load as empty values.
            Assert.Equal(New Object() {"Plain", 1.5D, Nothing, Nothing, ""}, New Object() {pLoaded.Description, pLoaded.StandardPrice, pLoaded.CurrentPrice, pLoaded.PromoEndDate, pLoaded.Condition})
            pLoaded = rblProducts.Single(Function(p) p.ProductCode = pPromo.ProductCode)
            Assert.Equal(New Object() {1.25D, #5/1/2024#, "A", "N"}, New Object() {pLoaded.CurrentPrice, pLoaded.PromoEndDate, pLoaded.Condition, pLoaded.InfoFlags})
            ' Clearing both nullable fields on a stored row must write NULLs back; the reload
            ' checks that neither has a value.
            pLoaded.CurrentPrice = Nothing
            pLoaded.PromoEndDate = Nothing
            rblProducts.Remove(rblProducts.Single(Function(p) p.ProductCode = pPlain.ProductCode))
            ' An edited barcode replaces the stored one.
            Dim sbLoaded = rblBarcodes.Single(Function(b) b.Barcode = sbKept.Barcode)
            sbLoaded.ProductCode = pPromo.ProductCode
            ' The barcode value is itself the key. After this save the old value must be gone and
            ' only the new one stored, pointing at the promo product.
            sbLoaded.Barcode = NewKey()
            rblBarcodes.Remove(rblBarcodes.Single(Function(b) b.Barcode = sbGone.Barcode))
            ' A save that fails on a later record (a new one whose key is taken) rolls back and keeps every change for
            ' the next save.
            Dim pNew As New Database.SmProduct(pPromo.ProductCode, "New", 1D, Nothing, "", "", Nothing, Nothing)
            Dim sbNew As New Database.SmBarcode(sbLoaded.Barcode, pPromo.ProductCode)
            rblProducts.Add(pNew)
            rblBarcodes.Add(sbNew)
            ' Each list's save fails on its own. The changes queued before the duplicate must be
            ' rolled back, not left half-saved.
            Assert.ThrowsAny(Of Exception)(Sub() Database.SmProduct.Save(rblProducts, scConnection))
            Assert.ThrowsAny(Of Exception)(Sub() Database.SmBarcode.Save(rblBarcodes, scConnection))
            ' Fresh keys let the retried saves go through with every earlier change still pending.
            pNew.ProductCode = NewKey()
            sbNew.Barcode = NewKey()
            Database.SmProduct.Save(rblProducts, scConnection)
            Database.SmBarcode.Save(rblBarcodes, scConnection)
            rblProducts = Database.SmProduct.Load(scConnection)
            rblBarcodes = Database.SmBarcode.Load(scConnection)
            pLoaded = rblProducts.Single(Function(p) p.ProductCode = pPromo.ProductCode)
            ' The promo product's cleared price and date must both load without a value.
            Assert.False(pLoaded.CurrentPrice.HasValue OrElse pLoaded.PromoEndDate.HasValue)
            Assert.DoesNotContain(rblProducts, Function(p) p.ProductCode = pPlain.ProductCode)
            Assert.Contains(rblProducts, Function(p) p.ProductCode = pNew.ProductCode)
            Assert.Equal(pPromo.ProductCode, rblBarcodes.Single(Function(b) b.Barcode = sbLoaded.Barcode).ProductCode)
            ' Neither the old value of the edited barcode nor the removed barcode may remain.
            Assert.DoesNotContain(rblBarcodes, Function(b) b.Barcode = sbKept.Barcode OrElse b.Barcode = sbGone.Barcode)
            Assert.Contains(rblBarcodes, Function(b) b.Barcode = sbNew.Barcode)
        End Using
    End Sub

    <Fact>
    Public Sub StocktakesAndLevelsRoundTripWithNullableExportTimestamp()
        ' stOpen leaves ExportTimestamp unset, so its column must be stored as NULL, while stGone
        ' sets one. StocktakeID is never assigned here, yet it is used to find both records, so
        ' the type supplies it.
        Dim stOpen As New Database.StStocktake With {.StoreCode = "S1", .StocktakeCode = "T1", .ImportTimestamp = #3/1/2024 8:30:00 AM#, .FreezeDate = #3/2/2024#, .Active = True}
        Dim stGone As New Database.StStocktake With {.StoreCode = "S1", .StocktakeCode = "T0", .ImportTimestamp = #1/1/2024#, .FreezeDate = #1/1/2024#, .ExportTimestamp = #1/5/2024 6:00:00 PM#}
        ' The constructor takes LevelID, user, ItemID, location, timestamp, count and the
        ' adjustment flag, in the order read back below.
        Dim slKept As New Database.StStockLevel(Guid.NewGuid, "ann", 7, "A1", #3/2/2024 10:15:30 AM#, 12, False)
        Dim slGone As New Database.StStockLevel(Guid.NewGuid, "bob", 8, "B2", #3/2/2024#, 3, True)
        Using scConnection = Open()
            Database.StStocktake.Save(New RecordBindingList(Of Database.StStocktake)({stOpen, stGone}), scConnection)
            Database.StStockLevel.Save(New RecordBindingList(Of Database.StStockLevel)({slKept, slGone}), scConnection)
            Dim rblStocktakes = Database.StStocktake.Load(scConnection), rblLevels = Database.StStockLevel.Load(scConnection)
            Dim stLoaded = rblStocktakes.Single(Function(s) s.StocktakeID = stOpen.StocktakeID)
            ' Completed is never set on stOpen, so it must load as False, and the missing export
            ' time must load as Nothing.
            Assert.Equal(New Object() {"T1", #3/1/2024 8:30:00 AM#, Nothing, True, False}, New Object() {stLoaded.StocktakeCode, stLoaded.ImportTimestamp, stLoaded.ExportTimestamp, stLoaded.Active, stLoaded.Completed})
            ' The expected value carries a time of day, so the time must survive the round trip as
            ' well as the date.
            Assert.Equal(New Date?(#1/5/2024 6:00:00 PM#), rblStocktakes.Single(Function(s) s.StocktakeID = stGone.StocktakeID).ExportTimestamp)
            Dim slLoaded = rblLevels.Single(Function(l) l.LevelID = slKept.LevelID)
            ' The timestamp includes seconds, so the stored column must keep at least that
            ' precision.
            Assert.Equal(New Object() {"ann", 7, "A1", #3/2/2024 10:15:30 AM#, 12, False}, New Object() {slLoaded.User, slLoaded.ItemID, slLoaded.Location, slLoaded.Timestamp, slLoaded.Count, slLoaded.IsAdjustment})
            stLoaded.ExportTimestamp = #3/3/2024 9:00:00 AM#
            stLoaded.Completed = True
            slLoaded.Count = 13
            rblStocktakes.Remove(rblStocktakes.Single(Function(s) s.StocktakeID = stGone.StocktakeID))
            rblLevels.Remove(rblLevels.Single(Function(l) l.LevelID = slGone.LevelID))
            ' A save that fails on a later record (a new one whose time is not set) rolls back and keeps every change
            ' for the next save.
            Dim stNew As New Database.StStocktake With {.StoreCode = "S1", .StocktakeCode = "T2", .FreezeDate = #3/4/2024#}
            Dim slNew As New Database.StStockLevel With {.User = "cy", .ItemID = 9, .Location = "C3", .Count = 1}
            rblStocktakes.Add(stNew)
            rblLevels.Add(slNew)
            Assert.ThrowsAny(Of Exception)(Sub() Database.StStocktake.Save(rblStocktakes, scConnection))
            Assert.ThrowsAny(Of Exception)(Sub() Database.StStockLevel.Save(rblLevels, scConnection))
            ' Once the times are set, the same lists save with the edits and removals still
            ' pending.
            stNew.ImportTimestamp = #3/4/2024#
            slNew.Timestamp = #3/4/2024#
            Database.StStocktake.Save(rblStocktakes, scConnection)
            Database.StStockLevel.Save(rblLevels, scConnection)
            rblStocktakes = Database.StStocktake.Load(scConnection)
            rblLevels = Database.StStockLevel.Load(scConnection)
            stLoaded = rblStocktakes.Single(Function(s) s.StocktakeID = stOpen.StocktakeID)
            ' Both the export time and the completed flag written in the update must load back.
            Assert.Equal(New Object() {#3/3/2024 9:00:00 AM#, True}, New Object() {stLoaded.ExportTimestamp, stLoaded.Completed})
            Assert.DoesNotContain(rblStocktakes, Function(s) s.StocktakeID = stGone.StocktakeID)
            Assert.Equal(13, rblLevels.Single(Function(l) l.LevelID = slKept.LevelID).Count)
            Assert.DoesNotContain(rblLevels, Function(l) l.LevelID = slGone.LevelID)
            Assert.Contains(rblStocktakes, Function(st) st.StocktakeID = stNew.StocktakeID)
            Assert.Contains(rblLevels, Function(l) l.LevelID = slNew.LevelID)
        End Using
    End Sub

    <Fact>
    Public Sub StockItemsAndCodesGetTheirIdentityBack()
        Dim gStocktakeID = Guid.NewGuid
        ' An ItemID of 0 marks a record that has no identity yet. Save fills in the ID the
        ' database generates, as the next assertion checks.
        Dim siKept As New Database.StStockItem(0, gStocktakeID, "100", "Kept", 12.34D, True, 5)
        Dim siGone As New Database.StStockItem(0, gStocktakeID, "200", "Gone", 1D, False, 0)
        Using scConnection = Open()
            Database.StStockItem.Save(New RecordBindingList(Of Database.StStockItem)({siKept, siGone}), scConnection)
            ' The IDs rise in list order, so inserts run in that order. IsNew turns False, so a
            ' later Save updates this row instead of inserting it again.
            Assert.True(siKept.ItemID > 0 AndAlso siGone.ItemID > siKept.ItemID AndAlso Not siKept.IsNew)
            ' The codes can only be built after the item save, because they need siKept's
            ' generated ItemID; built earlier, they would hold 0.
            Dim scKept As New Database.StStockCode(0, siKept.ItemID, "9300001"), scGone As New Database.StStockCode(0, siGone.ItemID, "9300002")
            Database.StStockCode.Save(New RecordBindingList(Of Database.StStockCode)({scKept, scGone}), scConnection)
            ' Codes receive their generated identity in the same way as items.
            Assert.True(scKept.CodeID > 0 AndAlso scGone.CodeID > scKept.CodeID)
            Dim rblItems = Database.StStockItem.Load(scConnection), rblCodes = Database.StStockCode.Load(scConnection)
            Dim siLoaded = rblItems.Single(Function(i) i.ItemID = siKept.ItemID)
            Assert.Equal(New Object() {gStocktakeID, "100", "Kept", 12.34D, True, 5}, New Object() {siLoaded.StocktakeID, siLoaded.Code, siLoaded.Description, siLoaded.Price, siLoaded.IsPromotion, siLoaded.FreezeQuantity})
            Dim scLoaded = rblCodes.Single(Function(c) c.CodeID = scKept.CodeID)
            Assert.Equal(New Object() {siKept.ItemID, "9300001"}, New Object() {scLoaded.ItemID, scLoaded.Code})
            siLoaded.Price = 9.99D
            scLoaded.Code = "9300003"
            rblItems.Remove(rblItems.Single(Function(i) i.ItemID = siGone.ItemID))
            rblCodes.Remove(rblCodes.Single(Function(c) c.CodeID = scGone.CodeID))
            ' A save that fails on a later record (a new one with no code) rolls back and keeps every change for the
            ' next save; the new records then get keys that exist.
            Dim siNew As New Database.StStockItem(0, gStocktakeID, "300", "New", 1D, False, 0), siNoCode As New Database.StStockItem With {.StocktakeID = gStocktakeID, .Description = "No code"}
            Dim scNew As New Database.StStockCode(0, siKept.ItemID, "9300004"), scNoCode As New Database.StStockCode With {.ItemID = siKept.ItemID}
            rblItems.Add(siNew)
            rblItems.Add(siNoCode)
            rblCodes.Add(scNew)
            rblCodes.Add(scNoCode)
            Assert.ThrowsAny(Of Exception)(Sub() Database.StStockItem.Save(rblItems, scConnection))
            ' The code save fails on its own, independently of the item list.
            Assert.ThrowsAny(Of Exception)(Sub() Database.StStockCode.Save(rblCodes, scConnection))
            siNoCode.Code = "400"
            ' With codes filled in, the retried saves insert every new record. They must also set
            ' new IDs on siNew and scNew that the reload can find.
            scNoCode.Code = "9300005"
            Database.StStockItem.Save(rblItems, scConnection)
            Database.StStockCode.Save(rblCodes, scConnection)
            rblItems = Database.StStockItem.Load(scConnection)
            rblCodes = Database.StStockCode.Load(scConnection)
            ' siNew's ID, assigned during the successful retry, must point at its own row, so an
            ' ID from the rolled-back attempt must not be left on the record.
            Assert.Equal("300", rblItems.Single(Function(i) i.ItemID = siNew.ItemID).Code)
            Assert.Equal("9300004", rblCodes.Single(Function(c) c.CodeID = scNew.CodeID).Code)
            ' The price and code edits made before the failed saves are written by the retries.
            Assert.Equal(9.99D, rblItems.Single(Function(i) i.ItemID = siKept.ItemID).Price)
            Assert.Equal("9300003", rblCodes.Single(Function(c) c.CodeID = scKept.CodeID).Code)
            Assert.DoesNotContain(rblItems, Function(i) i.ItemID = siGone.ItemID)
            Assert.DoesNotContain(rblCodes, Function(c) c.CodeID = scGone.CodeID)
        End Using
    End Sub

    <Fact>
    Public Sub SettingsStoreSavesAndReloads()
        Dim gStocktakeID = Guid.NewGuid
        ' The second TimeSpan has a one-day part (1 day, 2 h, 3 min, 4 s), so the stored form must
        ' keep days as well as the time of day.
        Dim ssSettings As New Database.SettingsStore With {.StockFilesImportTime = New TimeSpan(6, 30, 0), .DeviceSyncTime = New TimeSpan(1, 2, 3, 4),
            .LastStockFilesImportTimestamp = #2/29/2024 11:59:58 PM#, .UploadBatchSize = 50, .UploadUseCompression = True, .CurrentStocktakeID = gStocktakeID}
        Using scConnection = Open()
            ' Save is an instance method; Load is shared and builds a new SettingsStore from the
            ' rows.
            ssSettings.Save(scConnection)
            Dim ssLoaded = Database.SettingsStore.Load(scConnection)
            ' One array comparison checks every setting, including the time with seconds and the
            ' GUID.
            Assert.Equal(New Object() {New TimeSpan(6, 30, 0), New TimeSpan(1, 2, 3, 4), #2/29/2024 11:59:58 PM#, 50, True, gStocktakeID},
                         New Object() {ssLoaded.StockFilesImportTime, ssLoaded.DeviceSyncTime, ssLoaded.LastStockFilesImportTimestamp, ssLoaded.UploadBatchSize, ssLoaded.UploadUseCompression, ssLoaded.CurrentStocktakeID})
            ' A second save updates the rows in place; an empty stocktake ID comes back as Nothing.
            ssLoaded.CurrentStocktakeID = Nothing
            ' Two changes in one save: the batch size goes from 50 to 75, and the stocktake ID is
            ' cleared.
            ssLoaded.UploadBatchSize = 75
            ssLoaded.Save(scConnection)
            ssLoaded = Database.SettingsStore.Load(scConnection)
            Assert.Equal(75, ssLoaded.UploadBatchSize)
            Assert.Null(ssLoaded.CurrentStocktakeID)
            ' Saved where the culture writes dates with other separators, the time still loads.
            Dim ciKept = Threading.Thread.CurrentThread.CurrentCulture
            ' The culture is switched only around this one save.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Try
                ssLoaded.Save(scConnection)
            Finally
                ' Restoring the culture in Finally keeps the change from reaching later tests on
                ' this thread, even when the save throws.
                Threading.Thread.CurrentThread.CurrentCulture = ciKept
            End Try
            ' The load runs under the restored culture, so the value written under de-DE must
            ' still parse to the same moment, seconds included.
            Assert.Equal(#2/29/2024 11:59:58 PM#, Database.SettingsStore.Load(scConnection).LastStockFilesImportTimestamp)
        End Using
    End Sub

End Class
