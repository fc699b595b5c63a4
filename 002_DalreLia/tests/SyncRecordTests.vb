''' <summary>
''' One UI thread for every WinForms test. Under Mono, WindowsFormsSynchronizationContext.Send goes to
''' the thread that first touched that type, so this thread touches it first and pumps for good.
''' </summary>
Friend Module Ui
    ''' <summary>
    ''' Built once, on first use of the module; every Run call marshals through this control, so all
    ''' WinForms tests in the process share one UI thread.
    ''' </summary>
    Private ReadOnly m_ctlInvoker As Control = StartThread()

    Private Function StartThread() As Control
        Dim ctlInvoker As Control = Nothing
        Dim mreReady As New Threading.ManualResetEvent(False)
        Dim tUi As New Threading.Thread(Sub()
                                            Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
                                            ctlInvoker = New Control()
                                            ' Reading Handle creates the window handle on this
                                            ' thread, so BeginInvoke from other threads has a
                                            ' target before the caller is released.
                                            Dim hWnd = ctlInvoker.Handle
                                            mreReady.Set()
                                            ' Application.Run with no form pumps messages until
                                            ' the process ends; IsBackground keeps this thread
                                            ' from holding the test host open.
                                            Application.Run()
                                        End Sub) With {.IsBackground = True}
        tUi.SetApartmentState(Threading.ApartmentState.STA)
        tUi.Start()
        ' Blocks until the control and its handle exist, so the caller never gets Nothing.
        mreReady.WaitOne()
        Return ctlInvoker
    End Function

    ''' <summary>Runs aBody on the UI thread and waits; its exception is rethrown here.</summary>
    Friend Sub Run(aBody As Action)
        Dim exError As Exception = Nothing
        ' BeginInvoke with a bounded wait, rather than Invoke, makes a hung body fail after 60
        ' seconds; the exception is caught inside the delegate so it never escapes on the UI
        ' thread.
        Dim iarResult = m_ctlInvoker.BeginInvoke(New MethodInvoker(Sub()
                                                                       Try
                                                                           aBody()
                                                                       Catch ex As Exception
                                                                           exError = ex
                                                                       End Try
                                                                   End Sub))
        Assert.True(iarResult.AsyncWaitHandle.WaitOne(60000), "UI thread timed out")
        ' ExceptionDispatchInfo rethrows on the test thread with the original stack trace kept.
        If exError IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(exError).Throw()
    End Sub
End Module

''' <summary>
''' xUnit does not run tests in one collection in parallel, so these tests take turns on the shared
''' UI thread.
''' </summary>
<Collection("WinForms")>
Public Class SyncRecordTests

    Private Shared Function Reader(msStream As MemoryStream) As BinaryReader
        ' Copies the written bytes into a fresh stream at position zero, so reading starts at the
        ' first record while the writer's stream stays at its end.
        Return New BinaryReader(New MemoryStream(msStream.ToArray()), Text.Encoding.UTF8)
    End Function

    <Fact>
    Public Sub ProductExportWritesFlaggedFieldsAndInfoFlagsOnlyForV2()
        Dim dtPromo As New Date(2024, 5, 6, 7, 8, 9)
        Dim spFull As New Database.SmProduct("P1", "Milk", 2.5D, 1.99D, "AB", "P", dtPromo, "XY")
        Dim spBare As New Database.SmProduct("P2", "Bread", 3D, Nothing, "", Nothing, Nothing, Nothing)
        For Each blnV2 In {True, False}
            Dim msStream As New MemoryStream
            spFull.Export(msStream, blnV2)
            spBare.Export(msStream, blnV2)
            Dim brReader = Reader(msStream)
            Assert.Equal({"P1", "Milk"}, {brReader.ReadString(), brReader.ReadString()})
            Assert.Equal(2.5D, brReader.ReadDecimal())
            ' The expected flag byte is &H1F with v2 and &HF without; the extra bit goes with the
            ' "XY" string, which is read only when blnV2 is set.
            Assert.Equal(If(blnV2, &H1F, &HF), CInt(brReader.ReadByte()))
            ' Only the first character of "AB" is expected, followed by "P" as a single char.
            Assert.Equal({"A"c, "P"c}, {brReader.ReadChar(), brReader.ReadChar()})
            Assert.Equal(1.99D, brReader.ReadDecimal())
            Assert.Equal(dtPromo.Ticks, brReader.ReadInt64())
            If blnV2 Then Assert.Equal("XY", brReader.ReadString())
            Assert.Equal({"P2", "Bread"}, {brReader.ReadString(), brReader.ReadString()})
            Assert.Equal(3D, brReader.ReadDecimal())
            ' With no optional values, spBare is expected to write a zero flag byte and nothing
            ' after its price.
            Assert.Equal(0, CInt(brReader.ReadByte()))
            ' Position equal to Length proves nothing beyond the expected fields was written.
            Assert.Equal(msStream.Length, brReader.BaseStream.Position)
        Next
    End Sub

    <Fact>
    Public Sub BarcodeStockItemAndStockCodeExportInWireOrder()
        Dim msStream As New MemoryStream
        Dim sbBarcode As New Database.SmBarcode("5012345678900", "P1")
        Dim siItem As New Database.StStockItem(42, Guid.NewGuid(), "C42", "Tea", 4.75D, True, 9)
        Dim scCode As New Database.StStockCode(7, 42, "5000000000007")
        sbBarcode.Export(msStream)
        siItem.Export(msStream)
        scCode.Export(msStream)
        Dim brReader = Reader(msStream)
        Assert.Equal({"5012345678900", "P1"}, {brReader.ReadString(), brReader.ReadString()})
        ' The Guid and the trailing 9 passed to StStockItem do not appear in the expected bytes;
        ' the stock code record follows straight after the boolean.
        Assert.Equal(42, brReader.ReadInt32())
        Assert.Equal({"C42", "Tea"}, {brReader.ReadString(), brReader.ReadString()})
        Assert.Equal(4.75D, brReader.ReadDecimal())
        Assert.True(brReader.ReadBoolean())
        Assert.Equal({7, 42}, {brReader.ReadInt32(), brReader.ReadInt32()})
        Assert.Equal("5000000000007", brReader.ReadString())
        Assert.Equal(msStream.Length, brReader.BaseStream.Position)
    End Sub

    <Fact>
    Public Sub StockLevelImportReadsDeviceRecordsPlainAndDeflated()
        Dim agLevels = {Guid.NewGuid(), Guid.NewGuid()}
        Dim dtWhen As New Date(2024, 1, 2, 3, 4, 5, 678)
        For Each blnZip In {False, True}
            Dim msData As New MemoryStream
            ' Disposing the DeflateStream flushes the compressed tail into msData; ToArray still
            ' works on the closed MemoryStream.
            Using sOut As Stream = If(blnZip, New Compression.DeflateStream(msData, Compression.CompressionMode.Compress), CType(msData, Stream))
                Dim bwWriter As New BinaryWriter(sOut, Text.Encoding.UTF8)
                For i = 0 To 1
                    bwWriter.Write(agLevels(i).ToByteArray())
                    bwWriter.Write("scanner é" & i)
                    bwWriter.Write(40 + i)
                    bwWriter.Write(7 + i)
                    bwWriter.Write(-3 * i)
                    bwWriter.Write(dtWhen.Ticks + i)
                Next
                bwWriter.Flush()
            End Using
            Dim msIn As New MemoryStream(msData.ToArray())
            Dim sIn As Stream = If(blnZip, New Compression.DeflateStream(msIn, Compression.CompressionMode.Decompress), CType(msIn, Stream))
            For i = 0 To 1
                ' Two Import calls on one stream must each consume exactly one record, including
                ' from the non-seekable deflate stream.
                Dim slLevel = Database.StStockLevel.Import(sIn)
                Assert.Equal(agLevels(i), slLevel.LevelID)
                Assert.Equal("scanner é" & i, slLevel.User)
                Assert.Equal({40 + i, -3 * i}, {slLevel.ItemID, slLevel.Count})
                Assert.Equal(CStr(7 + i), slLevel.Location)
                ' The +i tick offset checks full tick precision, beyond the 678 milliseconds.
                Assert.Equal(dtWhen.Ticks + i, slLevel.Timestamp.Ticks)
            Next
        Next
    End Sub

    <Fact>
    Public Sub BackgroundTasksRunInOrderAndCallBackOnCreatingThread()
        Dim lstLog As New List(Of String)
        Dim mreDone As New Threading.ManualResetEvent(False)
        Dim btmManager As BackgroundTaskManager = Nothing
        Dim intUiThread As Integer
        ' The manager is created on the UI thread, and its id is saved so each log entry can show
        ' which thread wrote it.
        Ui.Run(Sub()
                   intUiThread = Threading.Thread.CurrentThread.ManagedThreadId
                   btmManager = New BackgroundTaskManager()
               End Sub)
        Dim aLog As Action(Of String) = Sub(strEntry)
                                            SyncLock lstLog
                                                ' Tasks log from a worker thread and callbacks from
                                                ' the UI thread, hence the lock and the "@ui" tag.
                                                lstLog.Add(strEntry & If(Threading.Thread.CurrentThread.ManagedThreadId = intUiThread, "@ui", ""))
                                            End SyncLock
                                        End Sub
        btmManager.EnqueueTask(Sub() aLog("a1"), Sub() aLog("c1"))
        ' Expected log: the failing task gets "e2 boom" but no "c2", so the error handler replaces
        ' the completion handler, and the queue goes on to task 3.
        btmManager.EnqueueTask(Sub()
                                   aLog("a2")
                                   Throw New InvalidOperationException("boom")
                               End Sub, Sub() aLog("c2"), Sub(ex) aLog("e2 " & ex.Message))
        btmManager.EnqueueTask(Sub() aLog("a3"), Sub() aLog("c3"), Sub(ex) aLog("e3"))
        ' A task with no handlers; because tasks run in order, its signal means the earlier tasks
        ' have run.
        btmManager.EnqueueTask(Sub() mreDone.Set())
        Assert.True(mreDone.WaitOne(20000), "tasks did not finish")
        btmManager.Dispose()
        ' Task bodies carry no "@ui" tag, so they run off the UI thread, while every callback is
        ' expected on it.
        Assert.Equal({"a1", "c1@ui", "a2", "e2 boom@ui", "a3", "c3@ui"}, lstLog)
        ' Disposed on the UI thread while a task with a completion handler runs: the handler still runs there, and
        ' Dispose returns.
        Dim mreStarted As New Threading.ManualResetEvent(False)
        Ui.Run(Sub()
                   btmManager = New BackgroundTaskManager()
                   btmManager.EnqueueTask(Sub()
                                              mreStarted.Set()
                                              Threading.Thread.Sleep(300)
                                          End Sub, Sub() aLog("c4"))
                   ' Keeps the UI thread busy until the task is running, so Dispose is called
                   ' mid-task; the test expects "c4" to still run on the UI thread and Dispose to
                   ' return, with Ui.Run's 60-second timeout catching a hang.
                   mreStarted.WaitOne()
                   btmManager.Dispose()
               End Sub)
        Assert.Equal("c4@ui", lstLog.Last())
    End Sub

End Class
