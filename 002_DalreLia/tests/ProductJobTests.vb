Imports System.Data.SqlClient
Imports System.Reflection

''' <summary>
''' The product jobs against the SQL Server stand-in (DALRELIA_TEST_SQL, a catalog of their own), each
''' through the menu, dialog or timer code a user's action runs, then the rules under them. Stock files
''' are made in a temp folder that the test's settings name.
''' </summary>
<Collection("WinForms")>
Public Class ProductJobTests
    Implements IDisposable

    ''' <summary>
    ''' The catalog is always set to DalreLiaProductJobs, whatever catalog the DALRELIA_TEST_SQL
    ''' connection string names, so these tests write only to their own catalog.
    ''' </summary>
    Private Shared ReadOnly ms_strConnection As String = New SqlConnectionStringBuilder(Environment.GetEnvironmentVariable("DALRELIA_TEST_SQL")) With {.InitialCatalog = "DalreLiaProductJobs"}.ConnectionString
    ''' <summary>
    ''' This is modMain's non-public shared property m_fMain. ShowMain stores the test's form in it
    ''' so that code reaching the main window through modMain finds that form, and Dispose reads it
    ''' to close the form.
    ''' </summary>
    Private Shared ReadOnly ms_piMainForm As PropertyInfo = GetType(modMain).GetProperty("m_fMain", BindingFlags.NonPublic Or BindingFlags.Static)
    ''' <summary>
    ''' Field initializers run before the constructor body, so this captures the settings in place
    ''' before the constructor replaces them. Dispose puts them back.
    ''' </summary>
    Private ReadOnly m_csKept As clsSettings = modMain.Settings
    ''' <summary>
    ''' Each test instance gets a folder of its own, named with a hyphen-free GUID. Dispose deletes
    ''' it recursively with everything the test wrote.
    ''' </summary>
    Private ReadOnly m_strDir As String = Path.Combine(Path.GetTempPath(), "dlproducts-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly m_strIn As String = Path.Combine(m_strDir, "in")
    Private ReadOnly m_strDone As String = Path.Combine(m_strDir, "done")

    Public Sub New()
        Directory.CreateDirectory(m_strIn)
        Directory.CreateDirectory(m_strDone)
        ' Every path these settings hold lies under m_strDir, so the import jobs read and move
        ' files only inside the test's folder.
        modMain.Settings = New clsSettings With {.ConnectionString = ms_strConnection, .StockFilesImportPath = m_strIn, .StockFilesCompletedPath = m_strDone,
                                                 .ImportPath = Path.Combine(m_strDir, "stake"), .ImportProcessedPath = Path.Combine(m_strDir, "stake")}
        ' The test fails here, in construction, if the database cannot be initialized against the
        ' test catalog.
        Assert.True(Database.Database.Initialize(ms_strConnection))
        Database.Database.SmProducts.Clear()
        Database.Database.SmBarcodes.Clear()
        ' The last-import time is reset so that an earlier test's import does not carry into this
        ' test's checks. SaveAll then writes it together with the emptied product and barcode
        ' lists.
        Database.Database.Settings.LastStockFilesImportTimestamp = Date.MinValue
        SaveAll()
        ' The background task manager and the scheduler are made on the UI thread, the thread that
        ' their completions and timer handler run on in the tests below.
        Ui.Run(Sub()
                   BackgroundTasks = New BackgroundTaskManager()
                   TaskScheduler = New Scheduler()
               End Sub)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The main form is closed and the scheduler disabled first, on the UI thread, so no
        ' refresh or timer tick runs while the background tasks are disposed and the folder is
        ' deleted.
        Ui.Run(Sub()
                   ' The form is closed only if a test registered one through ShowMain.
                   If ms_piMainForm.GetValue(Nothing) IsNot Nothing Then CType(ms_piMainForm.GetValue(Nothing), Form).Close()
                   TaskScheduler.Enabled = False
                   TaskScheduler = Nothing
               End Sub)
        BackgroundTasks.Dispose()
        BackgroundTasks = Nothing
        modMain.Settings = m_csKept
        Directory.Delete(m_strDir, True)
    End Sub

    Private Shared Sub SaveAll()
        ' Each call opens its own connection, which Database.Save writes the in-memory lists
        ' through. The Using block closes the connection whether or not the save throws.
        Using scConnection As New SqlConnection(ms_strConnection)
            scConnection.Open()
            Database.Database.Save(scConnection)
        End Using
    End Sub

    Private Shared Function WriteCsv(strPath As String, ParamArray astrLines As String()) As String
        ' Lines are joined with CRLF and one more CRLF is added. For example, ("P1,501", "")
        ' writes "P1,501" followed by a blank final line, which the barcode test relies on.
        File.WriteAllText(strPath, String.Join(vbCrLf, astrLines) & vbCrLf)
        Return strPath
    End Function

    ''' <summary>Waits until every task queued so far, with its completion on the UI thread, has run.</summary>
    Private Shared Sub Drain()
        Dim mreDone As New Threading.ManualResetEvent(False)
        ' The marker task is queued after every task already queued, so the event is set once they
        ' have run. The 30 s limit turns a stuck queue into a failed assertion instead of a hung
        ' test.
        BackgroundTasks.EnqueueTask(Sub() mreDone.Set())
        Assert.True(mreDone.WaitOne(30000), "background tasks did not finish")
    End Sub

    ''' <summary>The main window as Open shows it, known to modMain so imports refresh it.</summary>
    Private Shared Function ShowMain() As frmMain
        Dim fMain As New frmMain
        ' The form is registered before Show, so code that runs while the form loads can already
        ' reach it through modMain.
        ms_piMainForm.SetValue(Nothing, fMain)
        fMain.Show()
        Return fMain
    End Function

    Private Shared Function MainForm() As frmMain
        Return CType(ms_piMainForm.GetValue(Nothing), frmMain)
    End Function

    ''' <summary>"code:barcode+barcode" per product grid row, sorted.</summary>
    Private Shared Function GridRows(fMain As frmMain) As String()
        ' The members are read late-bound from each grid row. The ordinal sort makes the
        ' comparison independent of the grid's order. A product with no barcodes yields an empty
        ' join, as in "B10:".
        Return CType(fMain.ugProducts.DataSource, IEnumerable).Cast(Of Object).Select(Function(o) CStr(o.ProductCode) & ":" & String.Join("+", CType(o.Barcodes, List(Of String)))).OrderBy(Function(s) s).ToArray()
    End Function

    Private Shared Function DbProducts() As String()
        Using scConnection As New SqlConnection(ms_strConnection)
            scConnection.Open()
            ' Products are read back from the database rather than from memory, so the assertions
            ' check what was saved. Prices are formatted invariantly with two decimals, so 1.2
            ' becomes "1.20".
            Return Database.SmProduct.Load(scConnection).Select(Function(p) p.ProductCode & " " & p.Description & " " & p.StandardPrice.ToString("0.00", Globalization.CultureInfo.InvariantCulture)).OrderBy(Function(s) s).ToArray()
        End Using
    End Function

    ''' <summary>
    ''' Runs aTrigger on the UI thread; while the dialog T it opens is shown, fnStep runs every 50 ms until it
    ''' returns True (the dialog is closed after 15 s so a failing step cannot hang the UI thread).
    ''' </summary>
    Private Shared Sub WithDialog(Of T As Form)(aTrigger As Action, fnStep As Func(Of T, Boolean))
        ' The timer is started before aTrigger, so its ticks can act while aTrigger is still
        ' inside the dialog's message loop. The Using block disposes the timer once aTrigger
        ' returns.
        Ui.Run(Sub()
                   Dim intTicks As Integer
                   Using tTimer As New Windows.Forms.Timer With {.Interval = 50}
                       AddHandler tTimer.Tick, Sub()
                                                   Dim fDialog = Application.OpenForms.OfType(Of T).FirstOrDefault()
                                                   ' Ticks before the dialog appears, or while it is
                                                   ' hidden, do not count toward the timeout.
                                                   If fDialog Is Nothing OrElse Not fDialog.Visible Then Return
                                                   intTicks += 1
                                                   If fnStep(fDialog) Then
                                                       tTimer.Stop()
                                                   ElseIf intTicks > 300 Then
                                                       ' 300 counted ticks at 50 ms make the 15 s limit. A
                                                       ' step that keeps returning False is retried until
                                                       ' then.
                                                       tTimer.Stop()
                                                       fDialog.Close()
                                                   End If
                                               End Sub
                       tTimer.Start()
                       aTrigger()
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub ImportNowTakesTheNewestPairRefreshesTheListAndMovesEveryMatchingFile()
        ' There are two file pairs for the same store, one day apart. Only the newer pair's data
        ' is expected: Milk at 1.20 and barcodes 511 and 512, not Old or 501. All four files are
        ' still expected to move to the done folder.
        WriteCsv(Path.Combine(m_strIn, "stock-S01-20240101.csv"), "P1,Old,1.00,G,N")
        WriteCsv(Path.Combine(m_strIn, "gtin-S01-20240101.csv"), "P1,501")
        WriteCsv(Path.Combine(m_strIn, "stock-S01-20240102.csv"), "P1,Milk,1.20,G,N", "P2,Tea,2.50,G,P")
        WriteCsv(Path.Combine(m_strIn, "gtin-S01-20240102.csv"), "P1,511", "P1,512", "P2,521")
        ' One second of slack below the start lets the stored timestamp fall in range even if it
        ' is kept with less precision.
        Dim dtStart = Date.Now.AddSeconds(-1)
        ' The menu click runs the same handler a user's click does. The window is shown first so
        ' the import has a list to refresh.
        Ui.Run(Sub() ShowMain().mnuFileStockManagementImportNow.PerformClick())
        Drain()
        Assert.Equal({"P1 Milk 1.20", "P2 Tea 2.50"}, DbProducts())
        Ui.Run(Sub() Assert.Equal({"P1:511+512", "P2:521"}, GridRows(MainForm())))
        Assert.Empty(Directory.GetFiles(m_strIn))
        Assert.Equal(4, Directory.GetFiles(m_strDone).Length)
        ' A successful import leaves data available and the scheduler still enabled.
        Assert.True(BackgroundTasks.DataAvailable AndAlso TaskScheduler.Enabled)
        Using scConnection As New SqlConnection(ms_strConnection)
            scConnection.Open()
            ' The timestamp is reloaded through SettingsStore, so this checks that it was saved
            ' and not only set in memory.
            Assert.InRange(Database.SettingsStore.Load(scConnection).LastStockFilesImportTimestamp, dtStart, Date.Now)
        End Using
    End Sub

    <Fact>
    Public Sub ManualImportNeedsBothFilesMovesNothingAndAMissingBarcodeFieldLeavesNoData()
        Dim strProducts = WriteCsv(Path.Combine(m_strIn, "stock-S01-20240101.csv"), "M1,Manual,3.00,G,N")
        Dim strBarcodes = WriteCsv(Path.Combine(m_strIn, "gtin-S01-20240101.csv"), "M1,601")
        ' This file lies outside the import folder. Its second line has a product code but no
        ' barcode field.
        Dim strBadBarcodes = WriteCsv(Path.Combine(m_strDir, "bad.csv"), "M1,602", "M1")
        Dim ablnOk As New List(Of Boolean)
        ' The step records the OK button's state before any file is entered, after the products
        ' file and after both. It returns True, so WithDialog stops after one pass. The list is
        ' shared, but only the first run's three values are asserted.
        Dim fnFill As Func(Of String, Func(Of frmManualImport, Boolean)) = Function(strBarcodeFile) Function(fDialog)
                                                                                                          ablnOk.Add(fDialog.butOk.Enabled)
                                                                                                          fDialog.txtProductsFile.Text = strProducts
                                                                                                          ablnOk.Add(fDialog.butOk.Enabled)
                                                                                                          fDialog.txtBarcodesFile.Text = strBarcodeFile
                                                                                                          ablnOk.Add(fDialog.butOk.Enabled)
                                                                                                          fDialog.butOk.PerformClick()
                                                                                                          Return True
                                                                                                      End Function
        Ui.Run(Sub() ShowMain())
        WithDialog(Sub() MainForm().mnuFileStockManagementManualImport.PerformClick(), fnFill(strBarcodes))
        Drain()
        ' OK is enabled only once both files are named.
        Assert.Equal({False, False, True}, ablnOk)
        Assert.Equal({"M1 Manual 3.00"}, DbProducts())
        Ui.Run(Sub() Assert.Equal({"M1:601"}, GridRows(MainForm())))
        ' A manual import leaves both files in the import folder.
        Assert.Equal(2, Directory.GetFiles(m_strIn).Length)
        Assert.True(MainForm().mnuFileStockManagementProductErrors.Enabled)

        ' The second run names the broken barcodes file.
        WithDialog(Sub() MainForm().mnuFileStockManagementManualImport.PerformClick(), fnFill(strBadBarcodes))
        Drain()
        ' A failed barcode import leaves no data available, and the scheduler remains enabled.
        Assert.False(BackgroundTasks.DataAvailable)
        Assert.True(TaskScheduler.Enabled)
        Ui.Run(Sub() Assert.False(MainForm().mnuFileStockManagementProductErrors.Enabled))
        ' The saved barcodes still hold only 601. The 602 line read before the failure never
        ' reached the database.
        Assert.Equal({"601"}, Database.SmBarcode.Load().Select(Function(b) b.Barcode))
    End Sub

    <Fact>
    Public Sub ProductListFiltersByCodeAndBarcodeCaseSensitivelyAndByDescriptionIgnoringCase()
        ' A10 and A20 differ only in the case of their descriptions. B10 has no barcodes. Barcode
        ' 9999 points at ZZZ, which is not a product, so it appears in no row.
        Database.Database.SmProducts.Add(New Database.SmProduct("A10", "Milk 1L", 1D, Nothing, "", "", Nothing, Nothing))
        Database.Database.SmProducts.Add(New Database.SmProduct("A20", "MILK 2L", 2D, Nothing, "", "", Nothing, Nothing))
        Database.Database.SmProducts.Add(New Database.SmProduct("B10", "Bread", 3D, Nothing, "", "", Nothing, Nothing))
        Database.Database.SmBarcodes.Add(New Database.SmBarcode("5001", "A10"))
        Database.Database.SmBarcodes.Add(New Database.SmBarcode("5002", "A10"))
        Database.Database.SmBarcodes.Add(New Database.SmBarcode("6001", "A20"))
        Database.Database.SmBarcodes.Add(New Database.SmBarcode("9999", "ZZZ"))
        Dim lstSeen As New List(Of String())
        Ui.Run(Sub()
                   ' These products are only in memory and are never saved. Data is marked
                   ' available before the form is shown.
                   BackgroundTasks.SetDataAvailable(True)
                   Dim fMain = ShowMain()
                   ' Each triple is (code, barcode, description). Empty filters show all three
                   ' products. "A" keeps A10 and A20, but "a" keeps none because the code filter
                   ' is case-sensitive. "500" matches 5001 and 5002, so only A10. "milk" matches
                   ' "Milk 1L" and "MILK 2L". All three filters together leave only A20.
                   For Each astrFilter In New String()() {({"", "", ""}), ({"A", "", ""}), ({"a", "", ""}), ({"", "500", ""}), ({"", "", "milk"}), ({"A", "6", "milk"})}
                       fMain.txtFilterProductCode.Text = astrFilter(0)
                       fMain.txtFilterBarcode.Text = astrFilter(1)
                       fMain.txtFilterDescription.Text = astrFilter(2)
                       fMain.butFilterApply.PerformClick()
                       lstSeen.Add(GridRows(fMain))
                   Next
               End Sub)
        Assert.Equal({"A10:5001+5002", "A20:6001", "B10:"}, lstSeen(0))
        Assert.Equal({"A10:5001+5002", "A20:6001"}, lstSeen(1))
        Assert.Empty(lstSeen(2))
        Assert.Equal({"A10:5001+5002"}, lstSeen(3))
        Assert.Equal({"A10:5001+5002", "A20:6001"}, lstSeen(4))
        Assert.Equal({"A20:6001"}, lstSeen(5))
    End Sub

    <Fact>
    Public Sub ProductErrorsCountsTheThreeProblemsAndSavesTheReport()
        ' P2 and P3 have no barcode, making 2. Barcode 599 points at P9, which does not exist,
        ' making 1. "Milk" and "milk" count as one duplicate name, reported in upper case as
        ' "MILK".
        Database.Database.SmProducts.Add(New Database.SmProduct("P1", "Milk", 1D, Nothing, "", "", Nothing, Nothing))
        Database.Database.SmProducts.Add(New Database.SmProduct("P2", "milk", 1D, Nothing, "", "", Nothing, Nothing))
        Database.Database.SmProducts.Add(New Database.SmProduct("P3", "Tea", 1D, Nothing, "", "", Nothing, Nothing))
        Database.Database.SmBarcodes.Add(New Database.SmBarcode("501", "P1"))
        Database.Database.SmBarcodes.Add(New Database.SmBarcode("599", "P9"))
        Dim strReport = Path.Combine(m_strDir, "report.txt")
        Dim astrLabels As String() = Nothing
        Dim blnSave As Boolean
        Ui.Run(Sub()
                   BackgroundTasks.SetDataAvailable(True)
                   ShowMain()
               End Sub)
        WithDialog(Of frmProductCheck)(Sub() MainForm().mnuFileStockManagementProductErrors.PerformClick(),
                                       Function(fCheck)
                                           ' The check is not finished until OK is enabled.
                                           ' Returning False makes WithDialog try again on the
                                           ' next tick.
                                           If Not fCheck.butOk.Enabled Then Return False
                                           astrLabels = {fCheck.lblStatus.Text, fCheck.lblProductsWithoutBarcodes.Text, fCheck.lblBarcodesWithoutProducts.Text, fCheck.lblDuplicateProductNames.Text}
                                           blnSave = fCheck.butSave.Enabled
                                           ' SaveReport is called directly by reflection with a
                                           ' path, so no save-file dialog is needed.
                                           GetType(frmProductCheck).GetMethod("SaveReport", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(fCheck, {strReport})
                                           fCheck.butOk.PerformClick()
                                           Return True
                                       End Function)
        Assert.Equal({"Complete", "There are 2 product(s) without any barcodes.", "There are 1 barcode(s) that have no matching product.", "There are 1 duplicate product name(s)."}, astrLabels)
        Assert.True(blnSave)
        ' The report holds three headings, each followed by its entries indented with a tab.
        Assert.Equal({"Products with no matching barcodes:", vbTab & "P2", vbTab & "P3", "Barcodes with no matching products:", vbTab & "599", "Duplicate product names:", vbTab & "MILK"}, File.ReadAllLines(strReport))
    End Sub

    <Fact>
    Public Sub UpdateAvailableShowsOnceANewerCompletePairIsInTheImportFolder()
        ' Only the stock half of the pair exists at first. Its date, 2024-01-05, is later than the
        ' last import set below.
        Dim strStock = WriteCsv(Path.Combine(m_strIn, "stock-S01-20240105.csv"), "P1,Milk,1.00,G,N")
        Database.Database.Settings.LastStockFilesImportTimestamp = #1/4/2024 10:00:00 PM#
        Dim blnBeforePair, blnAfterPair, blnAfterImport As Boolean
        Ui.Run(Sub()
                   ' The monitor is created on the UI thread. It holds a System.Timers.Timer that
                   ' the Finally block disposes, so the timer stops polling after the test.
                   FileMonitor = New ImportMonitor()
                   ' A stock file without its barcode file does not make a complete pair, so no
                   ' update is shown.
                   blnBeforePair = ShowMain().tsslUpdateAvailable.Available
               End Sub)
        Try
            WriteCsv(Path.Combine(m_strIn, "gtin-S01-20240105.csv"), "P1,501")
            Dim dtUntil = Date.Now.AddSeconds(15)
            ' The monitor notices the new file on its own timer, so the label is polled every 200
            ' ms for up to 15 s.
            Do Until blnAfterPair OrElse Date.Now > dtUntil
                Threading.Thread.Sleep(200)
                Ui.Run(Sub() blnAfterPair = MainForm().tsslUpdateAvailable.Available AndAlso MainForm().tsslUpdateAvailable.Text = "Update Available (Stock List)")
            Loop
            ' The last import is moved past the pair's date. UpdateNotificationState should then
            ' hide the label.
            Database.Database.Settings.LastStockFilesImportTimestamp = #1/5/2024 6:00:00 AM#
            Ui.Run(Sub()
                       MainForm().UpdateNotificationState()
                       blnAfterImport = MainForm().tsslUpdateAvailable.Available
                   End Sub)
        Finally
            CType(GetType(ImportMonitor).GetProperty("m_tTimer", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(FileMonitor), Timers.Timer).Dispose()
            FileMonitor = Nothing
        End Try
        Assert.False(blnBeforePair)
        Assert.True(blnAfterPair)
        Assert.False(blnAfterImport)
    End Sub

    <Fact>
    Public Sub SchedulerImportsOnceAtTheTimeStoredInTheSettingsTable()
        ' Within ten seconds of midnight, tsAt (now plus 3 s) could pass midnight, and Date.Today
        ' + tsAt would be wrong. Sleeping 15 s moves the test into the new day.
        If Date.Now.TimeOfDay > New TimeSpan(23, 59, 50) Then Threading.Thread.Sleep(15000)
        WriteCsv(Path.Combine(m_strIn, "stock-S01-20240101.csv"), "S1,Scheduled,1.00,G,N")
        WriteCsv(Path.Combine(m_strIn, "gtin-S01-20240101.csv"), "S1,701")
        ' The private next-trigger field and the private tick handler let the test check and drive
        ' the schedule without waiting for the real timer.
        Dim fiNext = GetType(Scheduler).GetField("m_dtStockFilesImportNextTrigger", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim miTick = GetType(Scheduler).GetMethod("m_tScheduleTimer_Tick", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim tsAt = Date.Now.TimeOfDay.Add(TimeSpan.FromSeconds(3))
        Dim intImports As Integer
        ' The time is saved to the settings table and reloaded by Initialize, so the new Scheduler
        ' takes it from the stored settings.
        Database.Database.Settings.StockFilesImportTime = tsAt
        Database.Database.Settings.Save()
        Assert.True(Database.Database.Initialize(ms_strConnection))
        Ui.Run(Sub()
                   TaskScheduler = New Scheduler()
                   AddHandler TaskScheduler.ImportTriggered, Sub() intImports += 1
                   ' The time is 3 s ahead, so the first trigger is today.
                   Assert.Equal(Date.Today + tsAt, CDate(fiNext.GetValue(TaskScheduler)))
               End Sub)
        Do While Date.Now < Date.Today + tsAt
            Threading.Thread.Sleep(100)
        Loop
        ' There are two ticks after the trigger time, each drained. Only the first starts an
        ' import, and the next trigger moves to the same time tomorrow.
        Ui.Run(Sub() miTick.Invoke(TaskScheduler, {Nothing, EventArgs.Empty}))
        Drain()
        Ui.Run(Sub() miTick.Invoke(TaskScheduler, {Nothing, EventArgs.Empty}))
        Drain()
        Assert.Equal(1, intImports)
        Assert.Equal(Date.Today.AddDays(1) + tsAt, CDate(fiNext.GetValue(TaskScheduler)))
        ' The import really ran: the product was saved and both files left the import folder.
        Assert.Equal({"S1 Scheduled 1.00"}, DbProducts())
        Assert.Empty(Directory.GetFiles(m_strIn))
    End Sub

    <Fact>
    Public Sub SchedulerTriggerTimeAlreadyPassedTodayIsTomorrow()
        ' The test needs a full minute on each side of now within the same day, so near midnight
        ' it returns without checking anything.
        If Date.Now.TimeOfDay < TimeSpan.FromMinutes(2) OrElse Date.Now.TimeOfDay > New TimeSpan(23, 58, 0) Then Return
        Dim fiNext = GetType(Scheduler).GetField("m_dtStockFilesImportNextTrigger", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim tsPast = Date.Now.TimeOfDay.Subtract(TimeSpan.FromMinutes(1)), tsLater = Date.Now.TimeOfDay.Add(TimeSpan.FromMinutes(1))
        ' Setting the time recomputes the next trigger. For example, at 14:00, 13:59 has passed,
        ' so the trigger is tomorrow at 13:59, while 14:01 is today.
        TaskScheduler.StockFilesImportTriggerTime = tsPast
        Assert.Equal(Date.Today.AddDays(1) + tsPast, CDate(fiNext.GetValue(TaskScheduler)))
        TaskScheduler.StockFilesImportTriggerTime = tsLater
        Assert.Equal(Date.Today + tsLater, CDate(fiNext.GetValue(TaskScheduler)))
        ' The setter also stores the time in the settings table.
        Assert.Equal(tsLater, Database.SettingsStore.Load().StockFilesImportTime)
        ' Off for days (the timer disabled, the machine asleep): the missed trigger fires once, and the next lies ahead.
        Dim intImports As Integer
        AddHandler TaskScheduler.ImportTriggered, Sub() intImports += 1
        ' The last check is three days back and the next trigger two days back, so the tick
        ' handler sees a missed trigger.
        GetType(Scheduler).GetField("m_dtLastTriggerCheck", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(TaskScheduler, Date.Now.AddDays(-3))
        fiNext.SetValue(TaskScheduler, Date.Now.AddDays(-2))
        For intTick = 1 To 2
            Ui.Run(Sub() GetType(Scheduler).GetMethod("m_tScheduleTimer_Tick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(TaskScheduler, {Nothing, EventArgs.Empty}))
        Next
        Assert.Equal(1, intImports)
        ' The next trigger lies within the coming day, not at a time already passed.
        Assert.InRange(CDate(fiNext.GetValue(TaskScheduler)), Date.Now, Date.Now.AddDays(1))
    End Sub

    <Fact>
    Public Sub ProductCsvTakesFiveSevenAndEightFieldLinesAndSkipsTheRest()
        Dim ciKept = Threading.Thread.CurrentThread.CurrentCulture
        ' The date field 31/03/2024 is read under a day-first culture. The original culture is
        ' restored in Finally.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
        Try
            ' F5 keeps the comma inside its quoted description. F7 has a current price and a date.
            ' F7E leaves both empty. F8 has a non-numeric current price and date, which are read
            ' as empty, plus InfoFlags. The 6-field, 4-field and bad-price lines are skipped, as
            ' are the second F5 and the blank line.
            Dim strFile = WriteCsv(Path.Combine(m_strDir, "products.csv"),
                                   "F5,""Milk, 1L"",1.20,G,P",
                                   "F7,Bread,2.10,1.99,A,N,31/03/2024",
                                   "F7E,Jam,3.00,,A,N,",
                                   "F8,Tea,4.00,cheap,B,P,someday,NEW",
                                   "S6,Six,1.00,G,P,x",
                                   "S4,Four,1.00,G",
                                   "SP,Bad price,1.2.3,G,P",
                                   "F5,Second F5,9.99,G,P",
                                   "")
            ' A missing date or InfoFlags shows as "-", and an empty current price shows as
            ' nothing between the bars.
            Dim astrRead = LoadProductCsv(strFile).Select(Function(p) String.Join("|", p.ProductCode, p.Description, p.StandardPrice, p.CurrentPrice, p.Condition, p.PriceFlag, If(p.PromoEndDate.HasValue, p.PromoEndDate.Value.ToString("yyyy-MM-dd"), "-"), If(p.InfoFlags, "-")))
            Assert.Equal({"F5|Milk, 1L|1.20||G|P|-|-", "F7|Bread|2.10|1.99|A|N|2024-03-31|-", "F7E|Jam|3.00||A|N|-|-", "F8|Tea|4.00||B|P|-|NEW"}, astrRead)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = ciKept
        End Try
    End Sub

    <Fact>
    Public Sub BarcodeCsvIsCodeThenBarcodeKeepsTheFirstOfADuplicateAndFailsOnALineWithoutABarcode()
        ' The extra field after 501 is ignored. P3's 501 repeats a barcode already read, so P1
        ' keeps it.
        Dim strFile = WriteCsv(Path.Combine(m_strDir, "barcodes.csv"), "P1,501,extra", "P2,502", "P3,501")
        Assert.Equal({"501>P1", "502>P2"}, LoadBarcodeCsv(strFile).Select(Function(b) b.Barcode & ">" & b.ProductCode))
        ' The blank final line has no barcode field, so loading throws IndexOutOfRangeException
        ' instead of skipping it.
        WriteCsv(strFile, "P1,501", "")
        Assert.Throws(Of IndexOutOfRangeException)(Sub() LoadBarcodeCsv(strFile))
    End Sub

    <Fact>
    Public Sub ImportKeepsAndChangesMatchingRecordsAddsNewOnesAndRemovesTheRest()
        ' K1 stays as it is, C1 will change and G1 will be dropped. Barcode 701 stays, 702 moves
        ' from C1 to N1 and 703 goes.
        Dim spKept As New Database.SmProduct("K1", "Kept", 1D, Nothing, "G", "N", Nothing, Nothing)
        Dim spChanged As New Database.SmProduct("C1", "Changed", 2D, Nothing, "G", "N", Nothing, Nothing)
        Dim spGone As New Database.SmProduct("G1", "Gone", 3D, Nothing, "G", "N", Nothing, Nothing)
        Dim sbKept As New Database.SmBarcode("701", "K1"), sbMoved As New Database.SmBarcode("702", "C1"), sbGone As New Database.SmBarcode("703", "G1")
        For Each spProduct In {spKept, spChanged, spGone} : Database.Database.SmProducts.Add(spProduct) : Next
        For Each sbBarcode In {sbKept, sbMoved, sbGone} : Database.Database.SmBarcodes.Add(sbBarcode) : Next
        ' The lists are saved first, so the dropped records are saved rows that must be deleted.
        SaveAll()
        Database.Database.ImportProducts(New RecordBindingList(Of Database.SmProduct)({
            New Database.SmProduct("K1", "Kept", 1D, Nothing, "G", "N", Nothing, Nothing),
            New Database.SmProduct("C1", "Changed now", 2.5D, 2D, "G", "P", #6/1/2024#, "X"),
            New Database.SmProduct("N1", "New", 4D, Nothing, "G", "N", Nothing, Nothing)}))
        Database.Database.ImportBarcodes(New RecordBindingList(Of Database.SmBarcode)({
            New Database.SmBarcode("701", "K1"), New Database.SmBarcode("702", "N1"), New Database.SmBarcode("704", "N1")}))
        ' The existing objects are kept in their positions and updated in place, and the new
        ' product is appended after them.
        Assert.Same(spKept, Database.Database.SmProducts(0))
        Assert.Same(spChanged, Database.Database.SmProducts(1))
        Assert.Equal({"K1", "C1", "N1"}, Database.Database.SmProducts.Select(Function(p) p.ProductCode))
        Assert.Equal({"C1", "Changed now", "2.5", "P", "X"}, {spChanged.ProductCode, spChanged.Description, spChanged.StandardPrice.ToString(Globalization.CultureInfo.InvariantCulture), spChanged.PriceFlag, spChanged.InfoFlags})
        ' G1 and 703 are not in the imported lists, so they end up in RemovedItems for the next
        ' save to delete.
        Assert.Equal({spGone}, Database.Database.SmProducts.RemovedItems)
        Assert.Equal({sbGone}, Database.Database.SmBarcodes.RemovedItems)
        ' The existing barcode object is repointed rather than replaced.
        Assert.Equal("N1", sbMoved.ProductCode)
        SaveAll()
        ' After saving, the database matches the imported lists.
        Assert.Equal({"C1 Changed now 2.50", "K1 Kept 1.00", "N1 New 4.00"}, DbProducts())
        Assert.Equal({"701>K1", "702>N1", "704>N1"}, Database.SmBarcode.Load().Select(Function(b) b.Barcode & ">" & b.ProductCode).OrderBy(Function(s) s))
    End Sub

End Class
