Imports System.Data.SqlClient
Imports System.Reflection
Imports DalreLia.Database
Imports Infragistics.Win.UltraWinGrid

' The stocktake jobs run as a user runs them: frmMain's menus and grid, and the dialogs they open, answered by a timer
' on the UI thread. Runs against the SQL Server stand-in named by DALRELIA_TEST_SQL, in a catalog of its own; the
' settings are set in memory and the files are made in a temp folder.
<Collection("WinForms")>
Public Class StocktakeJobTests
    Implements IDisposable

    ''' <summary>
    ''' The connection string comes from DALRELIA_TEST_SQL, but the catalog is always replaced with
    ''' DalreLiaStocktakeJobs. Every test therefore writes to one shared catalog. Seed, Levels and
    ''' Save all use this same string.
    ''' </summary>
    Private Shared ReadOnly ms_strConnection As String = New SqlConnectionStringBuilder(Environment.GetEnvironmentVariable("DALRELIA_TEST_SQL")) With {.InitialCatalog = "DalreLiaStocktakeJobs"}.ConnectionString
    ''' <summary>
    ''' WritePair writes this header as the first line of each stake- file. The rows after it follow
    ''' the same seven columns. For example, "C1,S…,100001,Milk,10,1.99,P" gives control ID C1, item
    ''' code 100001, freeze quantity 10, price 1.99 and price flag P.
    ''' </summary>
    Private Const HEADER As String = "Stock Take Control ID,Store Code,Item Code,Stock Description,Freeze Quantity,Current Price,Price Flag"
    ''' <summary>
    ''' The new Guid gives each test instance its own folder. Imports read from its "in" subfolder,
    ''' processed files go to "done" and exports go to "out". Dispose deletes the whole tree.
    ''' </summary>
    Private ReadOnly m_strFolder As String = Path.Combine(Path.GetTempPath(), "dalrelia-stocktake-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The store code is "S" plus five hex characters of a new Guid, six characters in all.
    ''' Stocktakes, items, products and file names from one test therefore do not meet rows that
    ''' other tests left in the shared catalog. Assertions filter by this code.
    ''' </summary>
    Private ReadOnly m_strStore As String = "S" & Guid.NewGuid().ToString("N").Substring(0, 5)
    ''' <summary>
    ''' The constructor and RunMain replace these globals, so the originals are kept here and put
    ''' back in Dispose.
    ''' </summary>
    Private ReadOnly m_csSaved As clsSettings = modMain.Settings
    Private ReadOnly m_btmSaved As BackgroundTaskManager = modMain.BackgroundTasks
    ''' <summary>
    ''' This is the queue of expected dialogs, as pairs of form type name and the action that
    ''' answers it. The timer in RunUi only looks at the head of the queue, so Answer and
    ''' AnswerMessage must be called in the order the dialogs appear. RunUi fails if any entry is
    ''' left over.
    ''' </summary>
    Private ReadOnly m_lstSteps As New List(Of KeyValuePair(Of String, Action(Of Form)))
    ''' <summary>
    ''' Message texts are added in the order the boxes were shown, which is why tests index this
    ''' list as 0, 1 and so on.
    ''' </summary>
    Private ReadOnly m_lstMessages As New List(Of String)
    ''' <summary>
    ''' The lock makes sure that only one caller creates the shared UI thread.
    ''' </summary>
    Private Shared ReadOnly ms_objLock As New Object
    ' frmMain saves the settings whenever its splitter moves, as it does when it opens: the files are put back after each test.
    Private Shared ReadOnly ms_strSettingsFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Valtatia", "Stock Control System")
    ''' <summary>
    ''' This snapshot is taken when the instance is built. Each full path maps to the file's bytes,
    ''' or to Nothing if the file did not exist. Dispose uses it to rewrite or delete each file.
    ''' </summary>
    Private ReadOnly m_dicSettingsFiles As Dictionary(Of String, Byte()) = {"settings.xml", "settings_backup.xml"}.ToDictionary(Function(f) Path.Combine(ms_strSettingsFolder, f), Function(f) If(File.Exists(Path.Combine(ms_strSettingsFolder, f)), File.ReadAllBytes(Path.Combine(ms_strSettingsFolder, f)), Nothing))
    ''' <summary>
    ''' This holds the synchronization context of the single UI thread. It is created by the first
    ''' RunUi call and kept for the rest of the process.
    ''' </summary>
    Private Shared ms_scUi As Threading.SynchronizationContext

    ''' <summary>
    ''' The settings are replaced in memory so that import, processed and export paths all point
    ''' into this test's folder. The folders themselves are not created here: WritePair makes "in",
    ''' and the jobs under test make "done" and "out".
    ''' </summary>
    Public Sub New()
        modMain.Settings = New clsSettings With {.ConnectionString = ms_strConnection, .ImportPath = Path.Combine(m_strFolder, "in"),
            .ImportProcessedPath = Path.Combine(m_strFolder, "done"), .ExportPath = Path.Combine(m_strFolder, "out")}
        ' Initialize must return True, or every test fails at once with a message naming the
        ' variable.
        Assert.True(Database.Database.Initialize(ms_strConnection), "DALRELIA_TEST_SQL must name the SQL Server stand-in")
    End Sub

    ''' <summary>
    ''' Globals are put back first, then the settings files, and the temp folder is deleted last.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        modMain.Settings = m_csSaved
        modMain.BackgroundTasks = m_btmSaved
        For Each kvFile In m_dicSettingsFiles
            ' If a file had bytes at the start, it is written back with them. If it had none, any
            ' copy the test created is deleted, so the machine's settings end as they began.
            If kvFile.Value IsNot Nothing Then File.WriteAllBytes(kvFile.Key, kvFile.Value) Else If File.Exists(kvFile.Key) Then File.Delete(kvFile.Key)
        Next
        If Directory.Exists(m_strFolder) Then Directory.Delete(m_strFolder, True)
    End Sub

#Region "Helpers"

    ''' <summary>The next dialog of this type that shows gets act, as a user's answer.</summary>
    Private Sub Answer(Of T As Form)(act As Action(Of T))
        ' The key is the type's simple name because the timer compares it with f.GetType().Name.
        ' The cast wraps act so that every queue entry has the same Action(Of Form) type.
        m_lstSteps.Add(New KeyValuePair(Of String, Action(Of Form))(GetType(T).Name, Sub(f) act(CType(f, T))))
    End Sub

    ''' <summary>The next message box is read into m_lstMessages and answered with drAnswer.</summary>
    Private Sub AnswerMessage(drAnswer As DialogResult)
        ' Message boxes are matched by the type name "MessageBoxForm". Their text is read from the
        ' non-public field msgbox_text by reflection. Setting DialogResult then closes the modal
        ' box with the chosen answer.
        m_lstSteps.Add(New KeyValuePair(Of String, Action(Of Form))("MessageBoxForm", Sub(f)
                                                                                           m_lstMessages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                                                                                           f.DialogResult = drAnswer
                                                                                       End Sub))
    End Sub

    ''' <summary>
    ''' Opens the main window on the UI thread and runs act on it, while a timer takes the answers in order;
    ''' with blnStocktake the window is first put in the Stocktake view, as View > Stocktake does.
    ''' </summary>
    Private Sub RunMain(act As Action(Of frmMain), Optional blnStocktake As Boolean = True)
        ' Each run gets a new BackgroundTaskManager, which is disposed once the window has closed.
        ' Dispose later restores the manager that was there before the test.
        RunUi(Sub()
                  modMain.BackgroundTasks = New BackgroundTaskManager()
                  Using frm As New frmMain
                      frm.Show()
                      ' Clicking the menu switches the window to the Stocktake view. Tests that
                      ' check the other view pass False here.
                      If blnStocktake Then frm.mnuViewStocktake.PerformClick()
                      ' Modal dialogs that act opens run their own message loops on this thread,
                      ' so the answer timer keeps ticking while act waits inside them.
                      act(frm)
                      frm.Close()
                  End Using
                  modMain.BackgroundTasks.Dispose()
              End Sub)
    End Sub

    ''' <summary>
    ''' Runs act on the thread that Mono's WindowsFormsSynchronizationContext posts to (one control for the whole
    ''' process, made by the first thread that uses it), so that background workers report back to the thread that
    ''' shows the forms; a message loop of its own makes it when no test has. A timer there takes the answers.
    ''' </summary>
    Private Sub RunUi(act As Action)
        ' The check and the creation happen under one lock, so at most one UI thread is ever
        ' started, even if two tests arrive together.
        SyncLock ms_objLock
            If ms_scUi Is Nothing Then
                Dim mreReady As New Threading.ManualResetEvent(False)
                ' The thread creates the context on itself, signals that it is ready, then runs
                ' Application.Run with no form. That message loop never ends, so posted work is
                ' always processed. IsBackground keeps the thread from holding the process open.
                Dim thUi As New Threading.Thread(Sub()
                                                     ms_scUi = New WindowsFormsSynchronizationContext()
                                                     mreReady.Set()
                                                     Application.Run()
                                                 End Sub) With {.IsBackground = True}
                ' WinForms needs a single-threaded apartment for its COM-based features, so this
                ' must be set before Start.
                thUi.SetApartmentState(Threading.ApartmentState.STA)
                thUi.Start()
                ' Waiting inside the lock guarantees that ms_scUi is set before any caller reaches
                ' Post.
                mreReady.WaitOne()
            End If
        End SyncLock
        ' An exception thrown on the UI thread is kept here and rethrown on the test thread, where
        ' xUnit sees it.
        Dim exError As Exception = Nothing
        Dim mreDone As New Threading.ManualResetEvent(False)
        ' Post does not wait for act to run, so the test thread blocks on mreDone below.
        ms_scUi.Post(Sub()
                         ' This WinForms timer ticks on the UI thread every 50 ms, including
                         ' inside the nested loops of modal dialogs. That is how dialogs opened by
                         ' act get answered.
                         Dim tmrAnswers As New Timer With {.Interval = 50}
                         AddHandler tmrAnswers.Tick, Sub()
                                                         ' Only the head step is tried. If its dialog is not
                                                         ' yet open and visible, the tick does nothing and
                                                         ' the next tick tries again. A dialog that appears
                                                         ' out of order therefore stalls the run until the
                                                         ' timeout.
                                                         If m_lstSteps.Count = 0 Then Return
                                                         ' LastOrDefault picks the most recently opened
                                                         ' visible form of that type name.
                                                         Dim frmOpen = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible AndAlso f.GetType().Name = m_lstSteps(0).Key)
                                                         If frmOpen Is Nothing Then Return
                                                         Dim actStep = m_lstSteps(0).Value
                                                         ' The step is removed before its action runs. If the
                                                         ' action opens another modal dialog, the ticks
                                                         ' inside that dialog see the next step instead of
                                                         ' running this one again.
                                                         m_lstSteps.RemoveAt(0)
                                                         actStep(frmOpen)
                                                     End Sub
                         tmrAnswers.Start()
                         ' The exception is caught so that the timer is still disposed and mreDone
                         ' is still set. Without this, the test thread would wait the full minute.
                         Try
                             act()
                         Catch ex As Exception
                             exError = ex
                         End Try
                         tmrAnswers.Dispose()
                         mreDone.Set()
                     End Sub, Nothing)
        ' The run may take at most 60 seconds. On timeout the message lists the keys still queued,
        ' for example "frmImport, MessageBoxForm".
        Assert.True(mreDone.WaitOne(60000), "The UI did not finish; steps left: " & String.Join(", ", m_lstSteps.Select(Function(s) s.Key)))
        If exError IsNot Nothing Then Throw New Exception("UI thread: " & exError.ToString(), exError)
        ' Any step left over means an expected dialog never appeared.
        Assert.Empty(m_lstSteps)
    End Sub

    ''' <summary>A stocktake of this test's store with items "code|description" (price 1.50, freeze 6), saved.</summary>
    Private Function Seed(strCode As String, blnActive As Boolean, blnCompleted As Boolean, ParamArray astrItems() As String) As StStocktake
        ' The freeze date is fixed at 3 March 2024. The export test expects it in the file name as
        ' 20240303.
        Dim stStocktake As New StStocktake With {.StoreCode = m_strStore, .StocktakeCode = strCode, .ImportTimestamp = Date.Now, .FreezeDate = #3/3/2024#, .Completed = blnCompleted}
        ' Only one stocktake may be active, so every other stocktake in memory is deactivated
        ' first. The Save below writes those changes too.
        If blnActive Then
            For Each stOther In Database.Database.StStocktakes
                stOther.Active = False
            Next
            stStocktake.Active = True
        End If
        Database.Database.StStocktakes.Add(stStocktake)
        For Each strItem In astrItems
            ' Each "code|description" string is split at "|". For example, "111|First" gives code
            ' 111 and description First, with price 1.50 and freeze quantity 6.
            Database.Database.StStockItems.Add(New StStockItem(0, stStocktake.StocktakeID, strItem.Split("|"c)(0), strItem.Split("|"c)(1), 1.5D, False, 6))
        Next
        ' The data is written to SQL before the window opens, so the stocktake is already in the
        ' catalog.
        Save()
        Return stStocktake
    End Function

    Private Function Item(stStocktake As StStocktake, strCode As String) As StStockItem
        ' Single throws if the code is missing from the stocktake or appears twice in it.
        Return Database.Database.StStockItems.Single(Function(i) i.StocktakeID = stStocktake.StocktakeID AndAlso i.Code = strCode)
    End Function

    ''' <summary>Stock levels "code,location,count,hh:mm[,adj]" (UTC on 3 March 2024), as a device sync stores them.</summary>
    Private Sub Levels(stStocktake As StStocktake, ParamArray astrLevels() As String)
        ' Take "A1,2,-2,09:00,adj" as an example. It gives item A1, location "2", count -2 and
        ' 09:00 on 3 March 2024. Any fifth field, whatever its text, marks the level as an
        ' adjustment. Each level gets a new Guid and the user "Dev".
        For Each strLevel In astrLevels
            Dim astrFields = strLevel.Split(","c)
            Database.Database.StStockLevels.Add(New StStockLevel(Guid.NewGuid, "Dev", Item(stStocktake, astrFields(0)).ItemID, astrFields(1), #3/3/2024#.Add(TimeSpan.Parse(astrFields(3))), CInt(astrFields(2)), astrFields.Length > 4))
        Next
        Save()
    End Sub

    Private Shared Sub Save()
        ' Each call opens its own connection and writes every pending change of the in-memory
        ' database.
        Using scConnection As New SqlConnection(ms_strConnection)
            scConnection.Open()
            Database.Database.Save(scConnection)
        End Using
    End Sub

    ''' <summary>Writes a stake-/gtin- pair into the import folder; lines are separated by "/".</summary>
    Private Sub WritePair(strControl As String, strDate As String, strStake As String, strGtin As String)
        ' The folder is created here because the constructor only sets the path.
        Directory.CreateDirectory(modMain.Settings.ImportPath)
        ' The name follows the pattern stake-{store}-{control}-{date}.csv. An empty strStake
        ' writes the header alone, which is how the empty-stocktake case is built.
        File.WriteAllText(Path.Combine(modMain.Settings.ImportPath, "stake-" & m_strStore & "-" & strControl & "-" & strDate & ".csv"), HEADER & vbCrLf & If(strStake = "", "", strStake.Replace("/", vbCrLf) & vbCrLf))
        ' Nothing writes no gtin- file at all, which gives an unpaired stake- file. An empty
        ' string writes a gtin- file with only its header.
        If strGtin IsNot Nothing Then File.WriteAllText(Path.Combine(modMain.Settings.ImportPath, "gtin-" & m_strStore & "-" & strControl & "-" & strDate & ".csv"), "Stock Code,GTIN" & vbCrLf & If(strGtin = "", "", strGtin.Replace("/", vbCrLf) & vbCrLf))
    End Sub

    Private Shared Function Scans(frm As frmMain) As UltraGrid
        ' The search covers all child controls, and Single requires exactly one match named
        ' ugScans.
        Return CType(frm.Controls.Find("ugScans", True).Single(), UltraGrid)
    End Function

    ''' <summary>The stand-in grid's band views: Item, ItemLocation, ItemLocationScan.</summary>
    Private Shared Function Grids(frm As frmMain) As DataGridView()
        Return Scans(frm).Controls(0).Controls.OfType(Of DataGridView)().ToArray()
    End Function

    ''' <summary>The grid's Item rows as "code=count", or its Location rows as "location=count"; "*" marks adjusted.</summary>
    Private Shared Function Rows(frm As frmMain, Optional strTable As String = "Item") As String()
        ' The strings are read from the bound dataset, not from the grid. For example, a row with
        ' Code 100, Count 9 and Adjusted True reads "100=9*".
        Return CType(Scans(frm).DataSource, dsScanData).Tables(strTable).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(If(strTable = "Item", "Code", "Location")) & "=" & r("Count") & If(r("Adjusted"), "*", ""))).ToArray()
    End Function

    Private Shared Sub SelectRow(dgvGrid As DataGridView, strColumn As String, objValue As Object)
        ' The row is matched on its bound value with Equals on Object, so the type must match: the
        ' string "4" does not equal the Integer 4. The row's first cell becomes current, which is
        ' the row selection the dependent band grids follow.
        dgvGrid.CurrentCell = dgvGrid.Rows.Cast(Of DataGridViewRow)().First(Function(r) Equals(CType(r.DataBoundItem, DataRowView)(strColumn), objValue)).Cells(0)
    End Sub

    ''' <summary>Selects the device in the device list and runs mnuSync of the Device menu on it, as a user does; waits until the sync ends.</summary>
    Private Shared Sub SyncFromMenu(frm As frmMain, dev As DeviceHost, mnuSync As ToolStripMenuItem)
        ' The data-available flag and a new Scheduler are set before the menu is checked. After
        ' the sync, the scheduler is disabled and cleared so it does not outlive this window.
        modMain.BackgroundTasks.SetDataAvailable(True)
        modMain.TaskScheduler = New Scheduler()
        ' The device entry is added only once, from the host's ID, type, endpoint and name. A
        ' second sync in the same window reuses it.
        If frm.dlbDevices.Items.Count = 0 Then frm.dlbDevices.Items.Add(New DalreLia.Device With {.DeviceID = dev.DeviceID, .DeviceType = dev.Type, .SyncEndpoint = dev.Endpoint, .MachineName = dev.Name, .Present = True, .Available = True, .Configured = True})
        frm.dlbDevices.SelectedIndex = 0
        ' The menu text is the failure message, so a disabled menu is named in the report.
        Assert.True(mnuSync.Enabled, mnuSync.Text)
        mnuSync.PerformClick()
        ' Messages are pumped until the device list is enabled again, which marks the end of the
        ' sync. No timeout is set here, so RunUi's 60 seconds bound the wait.
        Do Until frm.dlbDevices.Enabled
            Application.DoEvents()
        Loop
        modMain.TaskScheduler.Enabled = False
        modMain.TaskScheduler = Nothing
    End Sub

#End Region

#Region "Jobs"

    <Fact>
    Public Sub ImportStocktakeCreatesThenUpdatesItAndMovesTheFiles()
        ' The gtin row for 999999 has no matching item in the stake file, and the code check
        ' further down shows it is not stored.
        WritePair("C1", "20240303", "C1," & m_strStore & ",100001,Milk,10,1.99,P/C1," & m_strStore & ",100002,Bread,5,2.50,/C1," & m_strStore & ",100003,Eggs,0,3.20,N",
                  "100001,5000000000011/100001,5000000000012/100002,5000000000028/999999,5000000000099")
        Dim intListed As Integer
        Answer(Of frmImport)(Sub(f)
                                 intListed = f.lvImport.Items.Count
                                 f.lvImport.Items(0).Selected = True
                                 f.butOk.PerformClick()
                             End Sub)
        ' Yes answers "select the imported stocktake?", so the new stocktake becomes active and is
        ' shown in the grid.
        AnswerMessage(DialogResult.Yes)
        Dim strStatus As String = Nothing, astrGrid As String() = Nothing
        RunMain(Sub(frm)
                    frm.mnuFileImport.PerformClick()
                    strStatus = frm.tsslCurrentStocktake.Text
                    astrGrid = Rows(frm)
                End Sub)
        Assert.Equal(1, intListed)
        Assert.Equal("Do you want to select the imported stocktake?", m_lstMessages.Single())
        Assert.StartsWith("Stocktake: C1/" & m_strStore & " (", strStatus)
        Assert.Equal({"100001=0", "100002=0", "100003=0"}, astrGrid)
        ' After the import, only "in" and "done" exist. "in" is empty and both files of the pair
        ' are in "done".
        Assert.Equal({"done", "in"}, Directory.GetDirectories(m_strFolder).Select(Function(d) Path.GetFileName(d)).OrderBy(Function(d) d).ToArray())
        Assert.Equal(2, Directory.GetFiles(Path.Combine(m_strFolder, "done")).Length)
        Assert.Empty(Directory.GetFiles(modMain.Settings.ImportPath))

        ' Initialize reloads from the catalog, so the checks below see what was written and not
        ' the in-memory objects.
        Database.Database.Initialize(ms_strConnection)
        Dim stStocktake = Database.Database.GetStocktake(m_strStore, "C1")
        Assert.Equal(New Object() {#3/3/2024#, True, False}, New Object() {stStocktake.FreezeDate, stStocktake.Active, stStocktake.Completed})
        Dim siMilk = Item(stStocktake, "100001")
        ' Price flag "P" gives IsPromotion True. The empty flag in the second import gives False.
        Assert.Equal(New Object() {"Milk", 1.99D, True, 10}, New Object() {siMilk.Description, siMilk.Price, siMilk.IsPromotion, siMilk.FreezeQuantity})
        Assert.Equal({"100001:5000000000011", "100001:5000000000012", "100002:5000000000028"}, Database.Database.GetStockCodes(stStocktake.StocktakeID).Select(Function(c) Database.Database.StStockItems.Single(Function(i) i.ItemID = c.ItemID).Code & ":" & c.Code).OrderBy(Function(s) s).ToArray())
        ' This level of 4 at location 1 must survive the re-import: the grid below shows
        ' "100001=4".
        Levels(stStocktake, "100001,1,4,10:00")

        ' Re-imported: the same stocktake (store and control ID) with one item gone, one changed and one new, whose
        ' code the file repeats: its last row's values are kept.
        WritePair("C1", "20240304", "C1," & m_strStore & ",100001,Milk semi,11,2.05,/C1," & m_strStore & ",100002,Bread,5,2.50,/C1," & m_strStore & ",100004,Butter,3,1.80,/C1," & m_strStore & ",100004,Butter salted,4,1.90,",
                  "100001,5000000000011/100004,5000000000042")
        Answer(Of frmImport)(Sub(f)
                                 f.lvImport.Items(0).Selected = True
                                 f.butOk.PerformClick()
                             End Sub)
        AnswerMessage(DialogResult.No)
        RunMain(Sub(frm)
                    frm.mnuFileImport.PerformClick()
                    astrGrid = Rows(frm)
                End Sub)
        ' 100003 is gone, 100004 is added and Milk keeps its count of 4.
        Assert.Equal({"100001=4", "100002=0", "100004=0"}, astrGrid)
        Database.Database.Initialize(ms_strConnection)
        ' The same store and control ID update the one stocktake instead of adding a second.
        Assert.Single(Database.Database.StStocktakes, Function(s) s.StoreCode = m_strStore)
        siMilk = Item(stStocktake, "100001")
        Assert.Equal(New Object() {"Milk semi", 2.05D, False, 11}, New Object() {siMilk.Description, siMilk.Price, siMilk.IsPromotion, siMilk.FreezeQuantity})
        Assert.Equal({"100001", "100002", "100004"}, Database.Database.GetStockItems(stStocktake.StocktakeID).Select(Function(i) i.Code).OrderBy(Function(s) s).ToArray())
        Assert.Equal(("Butter salted", 4), (Item(stStocktake, "100004").Description, Item(stStocktake, "100004").FreezeQuantity))
        ' Codes that are absent from the second gtin- file are dropped from the stocktake.
        Assert.Equal({"5000000000011", "5000000000042"}, Database.Database.GetStockCodes(stStocktake.StocktakeID).Select(Function(c) c.Code).OrderBy(Function(s) s).ToArray())
        ' The two pairs differ in their dates, so all four files stay side by side in "done".
        Assert.Equal(4, Directory.GetFiles(Path.Combine(m_strFolder, "done")).Length)
    End Sub

    <Fact>
    Public Sub SelectStocktakeMakesTheChosenOneActiveAndShowsIt()
        Dim stFirst = Seed("SEL1", True, False, "111|First")
        Dim stSecond = Seed("SEL2", False, True, "222|Second")
        Dim strBefore As String = Nothing, strAfter As String = Nothing, astrGrid As String() = Nothing
        Dim blnPreselected As Boolean
        Answer(Of frmSelectStocktake)(Sub(f)
                                          ' The dialog opens with the active stocktake selected,
                                          ' and each list item's Tag holds a StocktakeID.
                                          blnPreselected = f.lvStocktakes.SelectedItems.Cast(Of ListViewItem)().Single().Tag.Equals(stFirst.StocktakeID)
                                          For Each lviItem As ListViewItem In f.lvStocktakes.Items
                                              lviItem.Selected = lviItem.Tag.Equals(stSecond.StocktakeID)
                                          Next
                                          f.butOk.PerformClick()
                                      End Sub)
        RunMain(Sub(frm)
                    strBefore = frm.tsslCurrentStocktake.Text
                    frm.mnuStocktakeSelect.PerformClick()
                    strAfter = frm.tsslCurrentStocktake.Text
                    astrGrid = Rows(frm)
                End Sub)
        Assert.True(blnPreselected)
        Assert.StartsWith("Stocktake: SEL1/", strBefore)
        Assert.StartsWith("Stocktake: SEL2/" & m_strStore, strAfter)
        ' A completed stocktake shows " - Completed)" at the end of the status text.
        Assert.EndsWith(" - Completed)", strAfter)
        Assert.Equal({"222=0"}, astrGrid)
        Database.Database.Initialize(ms_strConnection)
        Assert.Equal({"SEL2"}, Database.Database.StStocktakes.Where(Function(s) s.Active).Select(Function(s) s.StocktakeCode).ToArray())
    End Sub

    <Fact>
    Public Sub UnlockStocktakeAsksTheAdminPasswordAndReopensIt()
        ' The salt and hash are set in memory, so the dialog checks "Adm1n" against them. The
        ' confirmation message comes first, then the password dialog.
        modMain.Settings.AdminPasswordSalt = Crypto.GenerateSalt()
        modMain.Settings.AdminPasswordHash = Crypto.HashPassword("Adm1n", modMain.Settings.AdminPasswordSalt)
        Dim stStocktake = Seed("UNL", True, True, "333|Locked")
        AnswerMessage(DialogResult.Yes)
        Answer(Of frmAuthenticateAdmin)(Sub(f)
                                            f.txtPassword.Text = "Adm1n"
                                            f.butOk.PerformClick()
                                        End Sub)
        Dim acaBefore, acaAfter As CellClickAction, strAfter As String = Nothing
        RunMain(Sub(frm)
                    ' While the stocktake is completed, location counts only select rows. After
                    ' unlocking they can be edited.
                    acaBefore = Scans(frm).DisplayLayout.Bands("ItemLocation").Columns("Count").CellClickAction
                    frm.mnuStocktakeUnlock.PerformClick()
                    acaAfter = Scans(frm).DisplayLayout.Bands("ItemLocation").Columns("Count").CellClickAction
                    strAfter = frm.tsslCurrentStocktake.Text
                End Sub)
        Assert.StartsWith("In order to enable editing of the stocktake", m_lstMessages.Single())
        Assert.Equal(CellClickAction.RowSelect, acaBefore)
        Assert.Equal(CellClickAction.EditAndSelectText, acaAfter)
        Assert.DoesNotContain("Completed", strAfter)
        Database.Database.Initialize(ms_strConnection)
        Assert.False(Database.Database.GetStocktake(stStocktake.StocktakeID).Completed)
    End Sub

    <Fact>
    Public Sub ExportStocktakeWritesSumsWithFirstAndLastTimesAndCompletesIt()
        ' The items are seeded out of order. The export lists A1 before B2, and C3 is left out
        ' because it has no levels.
        Dim stStocktake = Seed("EXP", True, False, "B2|Banana", "A1|Apple", "C3|Cherry")
        Dim stOther = Seed("OTH", False, False, "A1|Apple")
        ' A1 sums to 5 - 2 + 4 = 7. Its first time is the 09:00 adjustment and its last is 11:30.
        ' B2 has one level, so 12:00 is both its first and last time.
        Levels(stStocktake, "A1,1,5,10:00", "A1,2,-2,09:00,adj", "A1,1,4,11:30", "B2,7,1,12:00")
        ' The 50 counted against the other stocktake's A1 must not reach this export.
        Levels(stOther, "A1,1,50,08:00")
        Database.Database.Initialize(ms_strConnection)
        ' Yes confirms the export warning, whose text keeps the program's own spelling, and OK
        ' closes the success message.
        AnswerMessage(DialogResult.Yes)
        AnswerMessage(DialogResult.OK)
        Dim strStatus As String = Nothing
        RunMain(Sub(frm)
                    frm.mnuFileExport.PerformClick()
                    strStatus = frm.tsslCurrentStocktake.Text
                End Sub)
        Assert.StartsWith("WARNINIG: Exporting the currently open stocktake", m_lstMessages(0))
        Assert.Equal("Stocktake export successful.", m_lstMessages(1))
        Assert.EndsWith(" - Completed)", strStatus)
        ' Levels are stored as UTC. ToLocalTime treats the unspecified date as UTC, so the
        ' expected times are local, formatted as "dd-MMM-yyyy HH:mm:ss".
        Dim fnTime = Function(strTime As String) #3/3/2024#.Add(TimeSpan.Parse(strTime)).ToLocalTime.ToString("dd-MMM-yyyy HH:mm:ss")
        Assert.Equal({"""EXP"",""" & m_strStore & """,""A1"",7," & fnTime("09:00") & "," & fnTime("11:30"),
                      """EXP"",""" & m_strStore & """,""B2"",1," & fnTime("12:00") & "," & fnTime("12:00")},
                     File.ReadAllLines(Path.Combine(m_strFolder, "out", "stake-count-" & m_strStore & "-EXP-20240303.csv")))
        Database.Database.Initialize(ms_strConnection)
        stStocktake = Database.Database.GetStocktake(stStocktake.StocktakeID)
        Assert.True(stStocktake.Completed)
        ' The export time is stored in UTC and must fall within the last minute.
        Assert.InRange(stStocktake.ExportTimestamp.Value, Date.UtcNow.AddMinutes(-1), Date.UtcNow)
    End Sub

    <Fact>
    Public Sub CountGridSumsPerItemAndLocationFiltersAndRefreshes()
        Dim stStocktake = Seed("GRD", True, False, "100|Red Apple", "200|Pear", "300|apple juice")
        ' Item 100 totals 3 + 2 + 4 = 9 and is marked adjusted because one of its levels is. By
        ' location, 1 has 3 + 2 = 5, 2 has 4 (adjusted) and 5 has 1 from item 300.
        Levels(stStocktake, "100,1,3,10:00", "100,1,2,10:05", "100,2,4,10:10,adj", "300,5,1,10:15")
        Dim astrAll As String() = Nothing, astrFiltered As String() = Nothing, astrRefreshed As String() = Nothing, astrLocations As String() = Nothing
        Dim intScans, intShown As Integer
        RunMain(Sub(frm)
                    astrAll = Rows(frm)
                    astrLocations = Rows(frm, "Location")
                    ' The Scan table holds one row per level, four in all.
                    intScans = CType(Scans(frm).DataSource, dsScanData).Scan.Rows.Count
                    ' "APPLE" matches "Red Apple" and "apple juice" regardless of case, and Pear
                    ' drops out.
                    frm.txtFilterCodeDescription.Text = "APPLE"
                    frm.butRefresh.PerformClick()
                    astrFiltered = Rows(frm)
                    intShown = Grids(frm)(0).Rows.Count
                    frm.txtFilterCodeDescription.Text = ""
                    ' This level is saved to SQL while the window is open. The refresh must reload
                    ' it, giving "200=6", and the cleared filter brings back all three items.
                    Levels(stStocktake, "200,3,6,11:00")
                    frm.butRefresh.PerformClick()
                    astrRefreshed = Rows(frm)
                End Sub)
        Assert.Equal({"100=9*", "200=0", "300=1"}, astrAll)
        Assert.Equal({"1=5", "2=4*", "5=1"}, astrLocations)
        Assert.Equal(4, intScans)
        Assert.Equal({"100=9*", "300=1"}, astrFiltered)
        Assert.Equal(2, intShown)
        Assert.Equal({"100=9*", "200=6", "300=1"}, astrRefreshed)
    End Sub

    <Fact>
    Public Sub EditingALocationCountAddsTheDifferenceAsAnOfficeAdjustment()
        Dim stStocktake = Seed("EDT", True, False, "400|Soap", "500|Salt")
        ' For item 400, location 4 has 3 + 2 = 5 and location 6 has 1. Item 500 has 9 at location
        ' 4.
        Levels(stStocktake, "400,4,3,10:00", "400,4,2,10:05", "400,6,1,10:10", "500,4,9,10:15")
        Dim intItemID = Item(stStocktake, "400").ItemID
        Dim drScan As DataRow = Nothing, astrGrid As String() = Nothing, astrLocations As String() = Nothing
        RunMain(Sub(frm)
                    Dim dgvGrids = Grids(frm)
                    ' Item 400 is selected first so that the location grid shows only its
                    ' locations.
                    SelectRow(dgvGrids(0), "Code", "400")
                    SelectRow(dgvGrids(1), "Location", "4")
                    dgvGrids(1).CurrentCell = dgvGrids(1).CurrentRow.Cells("Count")
                    ' This edit goes through the editing control as a keyboard entry does. EndEdit
                    ' commits the new count of 8.
                    dgvGrids(1).BeginEdit(True)
                    dgvGrids(1).EditingControl.Text = "8"
                    dgvGrids(1).NotifyCurrentCellDirty(True)
                    dgvGrids(1).EndEdit()
                    drScan = CType(Scans(frm).DataSource, dsScanData).Scan.Rows.Cast(Of DataRow)().Last()
                    astrLocations = Rows(frm, "Location")
                    astrGrid = Rows(frm)
                End Sub)
        Dim slAdded = Database.Database.StStockLevels.Last()
        ' The new value 8 minus the old 5 gives a new level of 3, by user "Office", marked as an
        ' adjustment.
        Assert.Equal(New Object() {intItemID, "4", "Office", 3, True}, New Object() {slAdded.ItemID, slAdded.Location, slAdded.User, slAdded.Count, slAdded.IsAdjustment})
        Assert.Equal(DateTimeKind.Utc, slAdded.Timestamp.Kind)
        Assert.InRange(slAdded.Timestamp, Date.UtcNow.AddMinutes(-1), Date.UtcNow)
        Assert.Equal(New Object() {intItemID, "4", "Office", 3, True}, New Object() {drScan("ItemID"), drScan("Location"), drScan("User"), drScan("Count"), drScan("IsAdjustment")})
        ' There are two "4" rows: 8 for item 400 and 9 for item 500. Item 400's total becomes 8 +
        ' 1 = 9, marked adjusted.
        Assert.Equal({"4=8*", "6=1", "4=9"}, astrLocations)
        Assert.Equal({"400=9*", "500=9"}, astrGrid)
        Database.Database.Initialize(ms_strConnection)
        ' The level must be in SQL right after the edit, with no separate save.
        Assert.Single(Database.Database.StStockLevels, Function(l) l.LevelID = slAdded.LevelID AndAlso l.Count = 3)
    End Sub

    <Fact>
    Public Sub ManualCountFromStockScanAddsTheCountAtTheTypedLocation()
        Dim stStocktake = Seed("MAN", True, False, "600|Rice")
        Levels(stStocktake, "600,1,5,10:00")
        Dim intItemID = Item(stStocktake, "600").ItemID
        Dim blnOkForText As Boolean = True, blnOkForNumber As Boolean, strCode As String = Nothing
        ' The dialog receives the selected item's code. OK stays disabled while the count is "abc"
        ' and is enabled for "4".
        Answer(Of frmStockScan)(Sub(f)
                                    strCode = f.ItemCode
                                    f.Controls("txtLocation").Text = "9"
                                    f.Controls("txtCount").Text = "abc"
                                    blnOkForText = f.Controls("butOk").Enabled
                                    f.Controls("txtCount").Text = "4"
                                    blnOkForNumber = f.Controls("butOk").Enabled
                                    CType(f.Controls("butOk"), Button).PerformClick()
                                End Sub)
        Dim astrGrid As String() = Nothing, astrLocations As String() = Nothing
        RunMain(Sub(frm)
                    Dim dgvItems = Grids(frm)(0)
                    SelectRow(dgvItems, "Code", "600")
                    ' The protected OnCellDoubleClick is invoked by reflection on the current row,
                    ' which raises CellDoubleClick as a double-click does.
                    GetType(DataGridView).GetMethod("OnCellDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dgvItems, {New DataGridViewCellEventArgs(0, dgvItems.CurrentRow.Index)})
                    astrGrid = Rows(frm)
                    astrLocations = Rows(frm, "Location")
                End Sub)
        Assert.Equal("600", strCode)
        Assert.False(blnOkForText)
        Assert.True(blnOkForNumber)
        ' The 5 already at location 1 plus the 4 typed at location 9 gives 9, marked adjusted.
        Assert.Equal({"600=9*"}, astrGrid)
        Assert.Equal({"1=5", "9=4*"}, astrLocations)
        Database.Database.Initialize(ms_strConnection)
        Dim slAdded = Database.Database.StStockLevels.Single(Function(l) l.ItemID = intItemID AndAlso l.Location = "9")
        Assert.Equal(New Object() {"Office", 4, True}, New Object() {slAdded.User, slAdded.Count, slAdded.IsAdjustment})
        Assert.InRange(slAdded.Timestamp, Date.UtcNow.AddMinutes(-1), Date.UtcNow)
    End Sub

    <Theory>
    <InlineData(DeviceType.StocktakeScanner)>
    <InlineData(DeviceType.CombinedStocktakeShelfLabel)>
    Public Sub FinalSyncTakesTheScansInAndClearsTheDeviceAndSendsProductsToAProductDevice(dtType As DeviceType)
        Dim stStocktake = Seed("FIN", True, False, "800|Flour")
        ' The product code is the store string, so the SQLite query below finds only this test's
        ' product.
        Database.Database.SmProducts.Add(New SmProduct(m_strStore, "Flour 1kg", 2.2D, 2.2D, "A", "P", New Date(2030, 1, 31), ""))
        Using dev As New DeviceHost(dtType)
            RunMain(Sub(frm)
                        ' The first sync sends the stocktake to the device. The scan of item 800
                        ' at location 3 with count 7 is then taken in by the final sync.
                        SyncFromMenu(frm, dev, frm.mnuDeviceUpdateStocktake)
                        dev.Scan("800,3,7")
                        SyncFromMenu(frm, dev, frm.mnuDeviceUpdateStocktakeFinal)
                    End Sub)
            Using scClient As New SyncClient(dev.Endpoint, dev.Type)
                ' After the final sync the device holds no stocktake, shown by the empty Guid.
                Assert.Equal(Guid.Empty, scClient.GetStocktakeID())
            End Using
            ' Only the combined device type is checked for products in its SQLite file.
            If dtType = DeviceType.CombinedStocktakeShelfLabel Then
                Using scDevice As New SQLite.SQLiteConnection(Path.Combine(dev.Folder, "device.db"))
                    Assert.Equal("Flour 1kg", scDevice.ExecuteScalar(Of String)("SELECT [Description] FROM [DBProduct] WHERE [ProductCode] = '" & m_strStore & "'"))
                End Using
            End If
        End Using
        Database.Database.Initialize(ms_strConnection)
        Dim slLevel = Database.Database.StStockLevels.Single(Function(l) l.ItemID = Item(stStocktake, "800").ItemID)
        Assert.Equal(("3", 7), (slLevel.Location, slLevel.Count))
    End Sub

    <Fact>
    Public Sub ProductListSyncSendsProductsToACombinedDeviceWithNoStocktakeSelected()
        ' Every stocktake is deactivated and saved, so the window opens with none selected.
        ' RunMain gets False, so the Stocktake view is not opened.
        For Each stOther In Database.Database.StStocktakes
            stOther.Active = False
        Next
        Database.Database.SmProducts.Add(New SmProduct(m_strStore, "Oats 500g", 3.1D, Nothing, "", "", Nothing, Nothing))
        Save()
        Using dev As New DeviceHost(DeviceType.CombinedStocktakeShelfLabel)
            RunMain(Sub(frm) SyncFromMenu(frm, dev, frm.mnuDeviceUpdateProducts), False)
            Using scDevice As New SQLite.SQLiteConnection(Path.Combine(dev.Folder, "device.db"))
                Assert.Equal("Oats 500g", scDevice.ExecuteScalar(Of String)("SELECT [Description] FROM [DBProduct] WHERE [ProductCode] = '" & m_strStore & "'"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub FinalSyncOfACompletedStocktakeAsksAndUncompletesItToTakeTheScansIn()
        Dim stStocktake = Seed("FCM", True, False, "810|Sugar")
        Dim mtShown As frmSyncMismatch.MismatchType
        ' The answers go in this order: Yes to the export warning, OK to the export result, then
        ' the mismatch dialog raised during the final sync. That dialog appears because the export
        ' completed the stocktake.
        AnswerMessage(DialogResult.Yes)
        AnswerMessage(DialogResult.OK)
        Answer(Of frmSyncMismatch)(Sub(f)
                                       mtShown = f.Mismatch
                                       f.rbUncomplete.Checked = True
                                       f.butAccept.PerformClick()
                                   End Sub)
        Using dev As New DeviceHost(DeviceType.StocktakeScannerV2)
            RunMain(Sub(frm)
                        SyncFromMenu(frm, dev, frm.mnuDeviceUpdateStocktake)
                        dev.Scan("810,2,5")
                        frm.mnuFileExport.PerformClick()
                        SyncFromMenu(frm, dev, frm.mnuDeviceUpdateStocktakeFinal)
                    End Sub)
            Using scClient As New SyncClient(dev.Endpoint, dev.Type)
                Assert.Equal(Guid.Empty, scClient.GetStocktakeID())
            End Using
        End Using
        Assert.Equal(frmSyncMismatch.MismatchType.Completed, mtShown)
        Database.Database.Initialize(ms_strConnection)
        Assert.False(Database.Database.GetStocktake(stStocktake.StocktakeID).Completed)
        ' Choosing uncomplete takes the scan in: item 810 gets its count of 5, and the stocktake
        ' is no longer completed.
        Assert.Equal(5, Database.Database.StStockLevels.Single(Function(l) l.ItemID = Item(stStocktake, "810").ItemID).Count)
    End Sub

    <Fact>
    Public Sub ViewMenuSwitchesBetweenStockManagementAndStocktake()
        Dim ablnModes As New List(Of Boolean())
        RunMain(Sub(frm)
                    ' Six flags are read: both panels, both menus, the menu check mark and the
                    ' title suffix.
                    Dim fnState = Function() New Boolean() {frm.pnlStockManagement.Visible, frm.pnlStocktake.Visible, frm.mnuStocktake.Available, frm.mnuReports.Available, frm.mnuViewStocktake.Checked, frm.Text.EndsWith("- Stocktake")}
                    ablnModes.Add(fnState())
                    frm.mnuViewStocktake.PerformClick()
                    ablnModes.Add(fnState())
                    frm.mnuViewStockManagement.PerformClick()
                    ablnModes.Add(fnState())
                End Sub, False)
        ' The window opens in stock management because RunMain gets False here. Stocktake turns
        ' all six flags over, and stock management brings back the first state.
        Assert.Equal({True, False, False, False, False, False}, ablnModes(0))
        Assert.Equal({False, True, True, True, True, True}, ablnModes(1))
        Assert.Equal(ablnModes(0), ablnModes(2))
    End Sub

    <Fact>
    Public Sub SplitterOpensWhereItWasLeftAndEveryMoveIsSaved()
        ' The value 356 is set in memory only. The window must open at it, and moving to 300
        ' writes the settings files.
        modMain.Settings.SplitterDistance = 356
        Dim lstOpened As New List(Of Integer)
        RunMain(Sub(frm)
                    lstOpened.Add(frm.scOuterContainer.SplitterDistance)
                    frm.scOuterContainer.SplitterDistance = 300
                End Sub, False)
        ' The settings are reloaded from disk, so the second window opens at whatever the first
        ' one saved.
        modMain.Settings = clsSettings.LoadSettings()
        RunMain(Sub(frm) lstOpened.Add(frm.scOuterContainer.SplitterDistance), False)
        Assert.Equal({356, 300}, lstOpened)
        Assert.Equal(300, clsSettings.LoadSettings().SplitterDistance)
    End Sub

#End Region

#Region "Rules"

    <Fact>
    Public Sub StocktakeImportRefusesEmptyMixedBadNumberAndMissingBarcodeFiles()
        ' Each case reads "XX|rows". The first two characters name the case and its import
        ' subfolder, and {0} becomes the store. E1 is empty, T2 mixes control IDs T2 and T3, B3
        ' has freeze "x5", and M4's gtin- row has a code but no GTIN.
        Dim astrCases = {"E1|", "T2|T2,{0},200001,A,1,1.00,/T3,{0},200002,B,1,1.00,", "B3|B3,{0},200001,A,x5,1.00,", "M4|M4,{0},200001,A,1,1.00,"}
        Dim lstListed As New List(Of Integer)
        For Each strCase In astrCases
            modMain.Settings.ImportPath = Path.Combine(m_strFolder, strCase.Substring(0, 2))
            ' Only M4 gets the gtin row "200001". The others get a gtin- file with just its
            ' header.
            WritePair(strCase.Substring(0, 2), "20240301", String.Format(strCase.Substring(3), m_strStore), If(strCase.StartsWith("M4"), "200001", ""))
            Answer(Of frmImport)(Sub(f)
                                     lstListed.Add(f.lvImport.Items.Count)
                                     f.lvImport.Items(0).Selected = True
                                     f.butOk.PerformClick()
                                 End Sub)
            AnswerMessage(DialogResult.OK)
            ' After an error, the import dialog stays open and is closed here.
            Answer(Of frmImport)(Sub(f) f.Close())
        Next
        ' Not listed: a date that is not yyyyMMdd, a code with a "-" in it, a stake- file without its gtin- file.
        WritePair("C9", "2024031", "", "")
        WritePair("X-C9", "20240301", "", "")
        WritePair("C8", "20240301", "", Nothing)
        RunUi(Sub()
                  For Each strCase In astrCases
                      ' ImportPath is set before each dialog so that each one lists only its own
                      ' case. Every step queued in the loop above is consumed by these four
                      ' dialogs.
                      modMain.Settings.ImportPath = Path.Combine(m_strFolder, strCase.Substring(0, 2))
                      Using frm As New frmImport
                          frm.ShowDialog()
                      End Using
                  Next
              End Sub)
        Assert.Equal({1, 1, 1, 1}, lstListed)
        Assert.Equal("Failed to import stocktake: This stocktake is empty.", m_lstMessages(0))
        Assert.Equal("Import file contains more than one stocktake.", m_lstMessages(1))
        Assert.Equal("Failed to import stocktake: Conversion from string ""x5"" to type 'Integer' is not valid.", m_lstMessages(2))
        Assert.Equal("Failed to import stocktake: Conversion from type 'DBNull' to type 'String' is not valid.", m_lstMessages(3))
        ' No failed import moved anything, so the processed folder is never created.
        Assert.False(Directory.Exists(modMain.Settings.ImportProcessedPath))
    End Sub

    <Fact>
    Public Sub ClosingTheImportDialogWhileItRunsStopsTheImportAndLeavesTheFiles()
        ' Fifty items make the import run long enough to be closed while it is still working.
        WritePair("CX", "20240305", String.Join("/", Enumerable.Range(300001, 50).Select(Function(i) "CX," & m_strStore & "," & i & ",Item,1,1.00,")), "300001,5000000300001")
        Dim bwImport As ComponentModel.BackgroundWorker = Nothing
        Answer(Of frmImport)(Sub(f)
                                 ' The worker is read from the non-public property m_bwImport, so
                                 ' the test can wait for it to stop.
                                 bwImport = CType(GetType(frmImport).GetProperty("m_bwImport", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), ComponentModel.BackgroundWorker)
                                 f.lvImport.Items(0).Selected = True
                                 f.butOk.PerformClick()
                                 f.Close()
                             End Sub)
        RunMain(Sub(frm)
                    frm.mnuFileImport.PerformClick()
                    ' Messages are pumped until the worker has stopped, so its completion runs
                    ' before the files are counted.
                    Do While bwImport.IsBusy
                        Application.DoEvents()
                    Loop
                End Sub)
        Assert.Equal(2, Directory.GetFiles(modMain.Settings.ImportPath).Length)
        Assert.False(Directory.Exists(modMain.Settings.ImportProcessedPath))
    End Sub

    <Fact>
    Public Sub MergeAddsNewCopiesChangedIgnoresUnchangedAndDropsRemovedRecords()
        ' The seeded stocktake is inactive, and code C701 is attached to item 701.
        Dim stStocktake = Seed("MRG", False, False, "701|Kept", "702|Changed", "703|Removed")
        Database.Database.StStockCodes.Add(New StStockCode(0, Item(stStocktake, "701").ItemID, "C701"))
        Save()
        Dim intItems = Database.Database.StStockItems.Count
        Dim siKept = Item(stStocktake, "701"), siChanged = Item(stStocktake, "702")
        Dim rblItems As RecordBindingList(Of StStockItem)
        Using scConnection As New SqlConnection(ms_strConnection)
            scConnection.Open()
            ' These items are loaded anew from SQL, so they are separate objects from the
            ' in-memory master records.
            rblItems = New RecordBindingList(Of StStockItem)(StStockItem.Load(scConnection).Where(Function(i) i.StocktakeID = stStocktake.StocktakeID))
        End Using
        rblItems.Single(Function(i) i.Code = "702").Description = "Now changed"
        ' The changes are a changed 702, a removed copy of 701 and a new 704. The master list
        ' separately loses its own 703.
        rblItems.Remove(rblItems.Single(Function(i) i.Code = "701"))
        rblItems.Add(New StStockItem(0, stStocktake.StocktakeID, "704", "New", 1D, False, 0))
        Dim rblMaster = Database.Database.GetStockItems(stStocktake.StocktakeID)
        rblMaster.Remove(Item(stStocktake, "703"))
        Database.Database.MergeStockItems(rblItems)
        Database.Database.MergeStockItems(rblMaster)
        ' The removed copy of 701 is not the master's record, so 701 stays; the master's own 703 goes.
        Assert.Equal(intItems, Database.Database.StStockItems.Count)
        ' Changed records are copied into the existing master objects, which keep their identity
        ' and become dirty.
        Assert.Same(siKept, Item(stStocktake, "701"))
        Assert.Same(siChanged, Item(stStocktake, "702"))
        Assert.Equal("Now changed", siChanged.Description)
        Assert.True(siChanged.IsDirty)
        Assert.DoesNotContain(Database.Database.StStockItems, Function(i) i.Code = "703" AndAlso i.StocktakeID = stStocktake.StocktakeID)
        ' 704 has not been saved, so it is still new.
        Assert.True(Item(stStocktake, "704").IsNew)

        Dim rblCodes = Database.Database.GetStockCodes(stStocktake.StocktakeID)
        ' The cleared list plus one new code, merged, must leave only C702, so C701 is dropped.
        rblCodes.Clear()
        rblCodes.Add(New StStockCode(0, siChanged.ItemID, "C702"))
        Database.Database.MergeStockCodes(rblCodes)
        Assert.Equal({"C702"}, Database.Database.GetStockCodes(stStocktake.StocktakeID).Select(Function(c) c.Code).ToArray())
    End Sub

    <Fact>
    Public Sub ItemLocationComparerPutsNumbersInValueOrderBeforeText()
        ' The comparer is a non-public nested type, so it is created by reflection with nonPublic
        ' set to True.
        Dim icComparer = CType(Activator.CreateInstance(GetType(frmMain).GetNestedType("ItemLocationComparer", BindingFlags.NonPublic), True), IComparer(Of String))
        ' Numbers come first in value order (-1, 2, 05, 10), then text (A1, B).
        Assert.Equal({"-1", "2", "05", "10", "A1", "B"}, {"B", "10", "A1", "05", "2", "-1"}.OrderBy(Function(s) s, icComparer).ToArray())
        ' "5" and "05" compare as equal because they have the same value.
        Assert.Equal(0, icComparer.Compare("5", "05"))
    End Sub

#End Region

End Class
