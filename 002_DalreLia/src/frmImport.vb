' Lets the user pick a pending stocktake from the import folder and loads it into the database on
' a background worker. GetStocktakeFiles finds each "stake-" CSV whose "gtin-" partner exists, and
' PopulateStocktakes lists them with the parsed StocktakeImport in each item's Tag. butOk_Click
' hands the selected import to m_bwImport, whose DoWork reads both CSVs through LoadCSV and finds
' or creates the stocktake. It then syncs the stocktake's items with the stock file, rebuilds its
' codes from the code file, saves after each phase, and finally moves both files to the processed
' folder. Progress and the outcome travel back to the UI thread as ImportWorkerProgress and
' ImportWorkerResult objects, and a successful run closes the form with OK, leaving the
' stocktake's ID in StocktakeID.
Imports DalreLia.Database
Imports System.IO
Imports System.Globalization
Public Class frmImport
    ''' <summary>Private class used to pass progress from the background worker to the UI thread.</summary>
    Private Class ImportWorkerProgress
        ''' <summary>
        ''' -1 is a sentinel that tells ProgressChanged the worker is still preparing; any other
        ''' value counts the rows done in the current loop, out of TotalRecords.
        ''' </summary>
        Public Property CurrentRecord As Integer
        Public Property TotalRecords As Integer
        Public Sub New(ByVal intCurrentRecord As Integer, ByVal intTotalRecords As Integer)
            CurrentRecord = intCurrentRecord
            TotalRecords = intTotalRecords
        End Sub
    End Class

    ''' <summary>Private class used to pass the result from the background worker back to the UI thread.</summary>
    Private Class ImportWorkerResult
        ''' <summary>
        ''' False with an ErrorMessage of Nothing marks a cancelled run, which RunWorkerCompleted
        ''' ends without a message box.
        ''' </summary>
        Public Property Success As Boolean
        Public Property ErrorMessage As String
        Public Sub New(ByVal blnSuccess As Boolean, ByVal strErrorMessage As String)
            Success = blnSuccess
            ErrorMessage = strErrorMessage
        End Sub
    End Class

    ''' <summary>Private class used as storage for available stocktakes.</summary>
    Private Class StocktakeImport
        ''' <summary>Public constructor. Parses a given file name to get the store, control code and date.</summary>
        Public Sub New(ByVal strFile As String)
            ' The name without its extension must split on '-' into exactly four parts: prefix,
            ' store code, control code and an eight-digit yyyyMMdd date. For "stake-S1-C7-"
            ' followed by eight digits, fields(1) is "S1" and fields(2) is "C7". A code that
            ' itself holds a '-' gives five parts and is rejected. The prefix in fields(0) is not
            ' checked here.
            Dim fields = Path.GetFileNameWithoutExtension(strFile).Split("-"c)
            If fields.Count <> 4 Then Throw New ArgumentException()

            m_strStoreCode = fields(1)
            m_strControlCode = fields(2)
            ' An unparseable date also throws ArgumentException, which GetStocktakeFiles catches
            ' so the file is skipped.
            If Not Date.TryParseExact(fields(3), "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.AssumeLocal, m_dtDatestamp) Then Throw New ArgumentException()
        End Sub

        ''' <summary>Public constructor. Creates a stocktake import object based on the given data.</summary>
        Public Sub New(ByVal strStoreCode As String, ByVal strControlCode As String, ByVal dtDatestamp As Date)
            m_strStoreCode = strStoreCode
            m_strControlCode = strControlCode
            m_dtDatestamp = dtDatestamp
        End Sub

        ''' <summary>Returns the store code part of the import.</summary>
        Public ReadOnly Property StoreCode As String
            Get
                Return m_strStoreCode
            End Get
        End Property
        Private m_strStoreCode As String

        ''' <summary>Returns the control code part of the import.</summary>
        Public ReadOnly Property ControlCode As String
            Get
                Return m_strControlCode
            End Get
        End Property
        Private m_strControlCode As String

        ''' <summary>Returns the date part of the import.</summary>
        Public ReadOnly Property Datestamp As Date
            Get
                Return m_dtDatestamp
            End Get
        End Property
        Private m_dtDatestamp As Date

        ''' <summary>Returns the fully qualified name of the stock CSV.</summary>
        Public ReadOnly Property StockFile As String
            Get
                ' Rebuilt from the parsed parts with the same yyyyMMdd format, so for a name
                ' parsed by the first constructor this gives back the original stake- file inside
                ' the import folder.
                Return Path.Combine(Settings.ImportPath, "stake-" & m_strStoreCode & "-" & m_strControlCode & "-" & m_dtDatestamp.ToString("yyyyMMdd") & ".csv")
            End Get
        End Property

        ''' <summary>Returns the fully qualified name of the code CSV.</summary>
        Public ReadOnly Property CodeFile As String
            Get
                ' Same parts behind the gtin- prefix, naming the partner file that holds the codes
                ' of each item.
                Return Path.Combine(Settings.ImportPath, "gtin-" & m_strStoreCode & "-" & m_strControlCode & "-" & m_dtDatestamp.ToString("yyyyMMdd") & ".csv")
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return "Store code: " & m_strStoreCode & ", Control code: " & m_strControlCode & ", Date: " & m_dtDatestamp.ToString("dd/MM/yyyy")
        End Function
    End Class

    ''' <summary>Private class used to wrap some of the stocktake SQL logic.</summary>
    Private Class StockInterface
        Implements IDisposable

        ''' <summary>
        ''' Builds one data adapter per table with commands bound to the given connection and
        ''' transaction. It fills an in-memory table of the stocktake's items and of their codes,
        ''' then deletes those codes from the database. Each command gives up after 10 seconds.
        ''' </summary>
        Public Sub New(ByVal scConnection As SqlClient.SqlConnection, ByVal stTransaction As SqlClient.SqlTransaction, ByVal gStocktakeID As Guid)
            m_scSelectStockItems = New SqlClient.SqlCommand("SELECT [ItemID], [StocktakeID], [Code], [Description], [Price], [IsPromotion], [FreezeQuantity] FROM [StockItems] WHERE [StocktakeID] = @StocktakeID", scConnection, stTransaction)
            m_scSelectStockItems.CommandTimeout = 10
            m_scSelectStockItems.Parameters.Add("@StocktakeID", SqlDbType.UniqueIdentifier).Value = gStocktakeID
            m_scSelectStockItems.UpdatedRowSource = UpdateRowSource.None

            m_scInsertStockItem = New SqlClient.SqlCommand("INSERT INTO [StockItems] ([StocktakeID], [Code], [Description], [Price], [IsPromotion], [FreezeQuantity]) VALUES (@StocktakeID, @Code, @Description, @Price, @IsPromotion, @FreezeQuantity); SELECT @@IDENTITY", scConnection, stTransaction)
            m_scInsertStockItem.CommandTimeout = 10
            m_scInsertStockItem.Parameters.Add("@StocktakeID", SqlDbType.UniqueIdentifier).Value = gStocktakeID
            ' SourceColumn ties each parameter to the same-named column of m_dtStockItems, whose
            ' columns come from the SELECT above, so the adapter fills the parameters from each
            ' changed row.
            m_scInsertStockItem.Parameters.Add("@Code", SqlDbType.NVarChar).SourceColumn = "Code"
            m_scInsertStockItem.Parameters.Add("@Description", SqlDbType.NVarChar).SourceColumn = "Description"
            m_scInsertStockItem.Parameters.Add("@Price", SqlDbType.Money).SourceColumn = "Price"
            m_scInsertStockItem.Parameters.Add("@IsPromotion", SqlDbType.Bit).SourceColumn = "IsPromotion"
            m_scInsertStockItem.Parameters.Add("@FreezeQuantity", SqlDbType.Int).SourceColumn = "FreezeQuantity"
            m_scInsertStockItem.UpdatedRowSource = UpdateRowSource.OutputParameters

            m_scUpdateStockItem = New SqlClient.SqlCommand("UPDATE [StockItems] SET [Description] = @Description, [Price] = @Price, [IsPromotion] = @IsPromotion, [FreezeQuantity] = @FreezeQuantity WHERE [ItemID] = @ItemID", scConnection, stTransaction)
            m_scUpdateStockItem.CommandTimeout = 10
            m_scUpdateStockItem.Parameters.Add("@ItemID", SqlDbType.Int).SourceColumn = "ItemID"
            m_scUpdateStockItem.Parameters.Add("@Description", SqlDbType.NVarChar).SourceColumn = "Description"
            m_scUpdateStockItem.Parameters.Add("@Price", SqlDbType.Money).SourceColumn = "Price"
            m_scUpdateStockItem.Parameters.Add("@IsPromotion", SqlDbType.Bit).SourceColumn = "IsPromotion"
            m_scUpdateStockItem.Parameters.Add("@FreezeQuantity", SqlDbType.Int).SourceColumn = "FreezeQuantity"
            m_scUpdateStockItem.UpdatedRowSource = UpdateRowSource.None

            m_scDeleteStockItem = New SqlClient.SqlCommand("DELETE FROM [StockItems] WHERE [ItemID] = @ItemID", scConnection, stTransaction)
            m_scDeleteStockItem.CommandTimeout = 10
            m_scDeleteStockItem.Parameters.Add("@ItemID", SqlDbType.Int)
            m_scDeleteStockItem.UpdatedRowSource = UpdateRowSource.None

            m_dtStockItems = New DataTable("StockItems")

            m_sdaStockItems = New SqlClient.SqlDataAdapter(m_scSelectStockItems)
            m_sdaStockItems.InsertCommand = m_scInsertStockItem
            m_sdaStockItems.UpdateCommand = m_scUpdateStockItem
            m_sdaStockItems.DeleteCommand = m_scDeleteStockItem
            ' Up to 100 row changes are grouped into one round trip when Update runs.
            m_sdaStockItems.UpdateBatchSize = 100
            ' Fill runs at once, so the items are read inside the caller's transaction as soon as
            ' the object is built.
            m_sdaStockItems.Fill(m_dtStockItems)

            m_scSelectStockCodes = New SqlClient.SqlCommand("SELECT sc.[CodeID], sc.[ItemID], sc.[Code] FROM [StockCodes] sc INNER JOIN [StockItems] si ON sc.[ItemID] = si.[ItemID] WHERE si.[StocktakeID] = @StocktakeID", scConnection, stTransaction)
            m_scSelectStockCodes.CommandTimeout = 10
            m_scSelectStockCodes.Parameters.Add("@StocktakeID", SqlDbType.UniqueIdentifier).Value = gStocktakeID
            m_scSelectStockCodes.UpdatedRowSource = UpdateRowSource.None

            m_scInsertStockCode = New SqlClient.SqlCommand("INSERT INTO [StockCodes] ([ItemID], [Code]) VALUES (@ItemID, @Code)", scConnection, stTransaction)
            m_scInsertStockCode.CommandTimeout = 10
            m_scInsertStockCode.Parameters.Add("@ItemID", SqlDbType.Int).SourceColumn = "ItemID"
            m_scInsertStockCode.Parameters.Add("@Code", SqlDbType.NVarChar).SourceColumn = "Code"
            m_scInsertStockCode.UpdatedRowSource = UpdateRowSource.None

            m_dtStockCodes = New DataTable("StockCodes")

            m_sdaStockCodes = New SqlClient.SqlDataAdapter(m_scSelectStockCodes)
            m_sdaStockCodes.InsertCommand = m_scInsertStockCode
            m_sdaStockCodes.UpdateBatchSize = 100
            m_sdaStockCodes.Fill(m_dtStockCodes)

            ' Runs last in the constructor, after m_dtStockCodes was filled, so that table still
            ' holds the rows this statement removes from the database.
            Using sccDeleteStockCodes = New SqlClient.SqlCommand("DELETE FROM [StockCodes] WHERE [ItemID] IN (SELECT [ItemID] FROM [StockItems] WHERE [StocktakeID] = @StocktakeID)", scConnection, stTransaction)
                sccDeleteStockCodes.CommandTimeout = 10
                sccDeleteStockCodes.Parameters.Add("@StocktakeID", SqlDbType.UniqueIdentifier).Value = gStocktakeID
                sccDeleteStockCodes.ExecuteNonQuery()
            End Using
        End Sub

        Public ReadOnly Property StockItems As RecordBindingList(Of StStockItem)
            Get
                Return m_rblStockItems
            End Get
        End Property
        Private m_rblStockItems As RecordBindingList(Of StStockItem)
        Private m_scSelectStockItems As SqlClient.SqlCommand
        Private m_scInsertStockItem As SqlClient.SqlCommand
        Private m_scUpdateStockItem As SqlClient.SqlCommand
        Private m_scDeleteStockItem As SqlClient.SqlCommand
        Private m_sdaStockItems As SqlClient.SqlDataAdapter
        Private m_dtStockItems As DataTable

        Public Sub UpdateStockItems()
            ' Update sends every added, changed or deleted row through the matching command; the
            ' table is then replaced and refilled so it shows the rows as stored.
            m_sdaStockItems.Update(m_dtStockItems)
            m_dtStockItems = New DataTable("StockItems")
            m_sdaStockItems.Fill(m_dtStockItems)
        End Sub

        Public ReadOnly Property StockCodes As RecordBindingList(Of StStockCode)
            Get
                Return m_rblStockCodes
            End Get
        End Property
        Private m_rblStockCodes As RecordBindingList(Of StStockCode)
        Private m_scSelectStockCodes As SqlClient.SqlCommand
        Private m_scInsertStockCode As SqlClient.SqlCommand
        Private m_sdaStockCodes As SqlClient.SqlDataAdapter
        Private m_dtStockCodes As DataTable

        Public Sub UpdateStockCodes()
            ' The code adapter has only a select and an insert command, so this pushes new rows
            ' only, then refills the table as UpdateStockItems does.
            m_sdaStockCodes.Update(m_dtStockCodes)
            m_dtStockCodes = New DataTable("StockCodes")
            m_sdaStockCodes.Fill(m_dtStockCodes)
        End Sub

#Region "IDisposable"

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' The flag makes repeat calls do nothing, so each command and adapter is disposed
            ' once.
            If Not m_blnDisposed Then

                If disposing Then
                    m_sdaStockItems.Dispose()
                    m_sdaStockItems = Nothing

                    m_scSelectStockItems.Dispose()
                    m_scSelectStockItems = Nothing

                    m_scInsertStockItem.Dispose()
                    m_scInsertStockItem = Nothing

                    m_scUpdateStockItem.Dispose()
                    m_scUpdateStockItem = Nothing

                    m_scDeleteStockItem.Dispose()
                    m_scDeleteStockItem = Nothing

                    m_sdaStockCodes.Dispose()
                    m_sdaStockCodes = Nothing

                    m_scSelectStockCodes.Dispose()
                    m_scSelectStockCodes = Nothing

                    m_scInsertStockCode.Dispose()
                    m_scInsertStockCode = Nothing
                End If
            End If

            m_blnDisposed = True
        End Sub

        Private m_blnDisposed As Boolean

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

    ''' <summary>Returns the stocktake ID represent by the imported stocktake.</summary>
    Public ReadOnly Property StocktakeID As Guid
        Get
            Return m_gStocktakeID
        End Get
    End Property
    ''' <summary>
    ''' Written by the worker thread as soon as the stocktake is found or created, so it holds a
    ''' value even when a later step fails; it reflects a finished import only after the dialog
    ''' returns OK.
    ''' </summary>
    Private m_gStocktakeID As Guid

    ''' <summary>Worker to import the stocktake.</summary>
    Private WithEvents m_bwImport As New System.ComponentModel.BackgroundWorker

    ''' <summary>Form load.</summary>
    Private Sub frmImport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        PopulateStocktakes()
    End Sub

    ''' <summary>Import stocktake selected.</summary>
    Private Sub lvImport_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lvImport.SelectedIndexChanged
        ' OK stays disabled without a selection, which butOk_Click relies on when it reads
        ' SelectedItems(0).
        butOk.Enabled = (lvImport.SelectedItems.Count > 0)
    End Sub

    ''' <summary>Import stocktake.</summary>
    Private Sub butOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles butOk.Click
        ' The button and list stay disabled while the worker runs, so RunWorkerAsync cannot be
        ' called again on a busy worker; RunWorkerCompleted turns them back on after a failure or
        ' a cancel.
        butOk.Enabled = False
        lvImport.Enabled = False
        m_bwImport.WorkerReportsProgress = True
        m_bwImport.WorkerSupportsCancellation = True
        ' The StocktakeImport stored in the item's Tag by PopulateStocktakes arrives as e.Argument
        ' in DoWork.
        m_bwImport.RunWorkerAsync(CType(lvImport.SelectedItems(0).Tag, StocktakeImport))
    End Sub

    ''' <summary>Background worker thread that imports a stocktake.</summary>
    Private Sub m_bwImport_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles m_bwImport.DoWork
        ' Runs on a worker thread, so it touches no controls and reaches the UI only through
        ' ReportProgress and e.Result. Each Return sets e.Result first, because RunWorkerCompleted
        ' casts it.
        Dim siImport = CType(e.Argument, StocktakeImport)
        Dim lstImportItemCodes As Generic.List(Of String) = New Generic.List(Of String)()
        Dim dctItemIDsByCode As Generic.Dictionary(Of String, Integer) = New Generic.Dictionary(Of String, Integer)()
        Dim dctItems As Generic.Dictionary(Of String, StStockItem) = New Generic.Dictionary(Of String, StStockItem)()

        'Read the stock items and codes
        'The sources for these are CSV files in the settings path.
        'Report the exception message if any step along the way fails.
        Try
            ' Names are applied by position, so the stock file's columns must come in this order.
            ' The three nested Try blocks give each stage its own message prefix, and an error
            ' thrown deeper is caught by the innermost handler. Database errors and lookups of
            ' absent columns therefore read "Failed to import stocktake".
            Using dtStockItems As DataTable = LoadCSV(siImport.StockFile, "ImportItems", "Stock Take Control ID", "Store Code", "Item Code", "Stock Description", "Freeze Quantity", "Current Price", "Price Flag")
                Try
                    Using dtStockCodes As DataTable = LoadCSV(siImport.CodeFile, "ImportCodes", "Stock Code", "GTIN")
                        Try
                            ' Thrown rather than returned, so the innermost Catch reports it as
                            ' "Failed to import stocktake: This stocktake is empty."
                            If dtStockItems.Rows.Count = 0 Then
                                Throw New ApplicationException("This stocktake is empty.")
                            End If

                            'Make sure the stocktake is all the same.
                            For Each rowItem As DataRow In dtStockItems.Rows
                                ' Every row must share the first row's control ID and store code.
                                ' These CSV values, not the parts of the file name, decide which
                                ' stocktake is updated.
                                If rowItem("Stock Take Control ID") <> dtStockItems.Rows(0)("Stock Take Control ID") OrElse rowItem("Store Code") <> dtStockItems.Rows(0)("Store Code") Then
                                    e.Result = New ImportWorkerResult(False, "Import file contains more than one stocktake.")
                                    Return
                                End If
                            Next

                            'Start hitting the database.
                            Using scConnection As New SqlClient.SqlConnection(Settings.ConnectionString)
                                'Fulfill the dependency between items and codes.
                                'we need to know the item ID of the existing or imported items
                                'with which to register the codes.
                                scConnection.Open()
                                ' Looks up the stocktake by the CSV's store code and control ID.
                                ' An existing stocktake keeps its own timestamp and freeze date;
                                ' only a new one takes its FreezeDate from the date in the file
                                ' name.
                                Dim stkStocktake As StStocktake = Database.Database.GetStocktake(dtStockItems.Rows(0)("Store Code"), dtStockItems.Rows(0)("Stock Take Control ID"))
                                If stkStocktake IsNot Nothing Then
                                    m_gStocktakeID = stkStocktake.StocktakeID
                                Else
                                    stkStocktake = New StStocktake()
                                    stkStocktake.ImportTimestamp = DateTime.Now()
                                    stkStocktake.FreezeDate = siImport.Datestamp.Date
                                    stkStocktake.StocktakeCode = dtStockItems.Rows(0)("Stock Take Control ID")
                                    stkStocktake.StoreCode = dtStockItems.Rows(0)("Store Code")
                                    ' The ID is read from the new object before it is saved.
                                    m_gStocktakeID = stkStocktake.StocktakeID
                                    Database.Database.StStocktakes.Add(stkStocktake)

                                    ' Saved at once, so the stocktake exists before any items are
                                    ' merged under its ID.
                                    Database.Database.Save(scConnection)
                                End If

                                'Going forward, keep track of the status by report progress to the caller.  Ideally this
                                'would be done with a proper percentage completed, but it would involve doing a virtual
                                'pass over hundreds to thousands of records, which seems inefficient.
                                m_bwImport.ReportProgress(0, New ImportWorkerProgress(-1, dtStockItems.Rows.Count))

                                'Get a reference to the collections for the stock items and codes in the stocktake.
                                Dim rblStockItems As RecordBindingList(Of StStockItem) = Database.Database.GetStockItems(m_gStocktakeID)
                                Dim rblStockCodes As RecordBindingList(Of StStockCode) = Database.Database.GetStockCodes(m_gStocktakeID)

                                'Build a dictionary of the existing items, for checking what we need to add.
                                For Each stItem In rblStockItems
                                    ' Add throws on a code already present, so a stocktake already
                                    ' holding two items with one code ends the import through the
                                    ' innermost Catch.
                                    dctItems.Add(stItem.Code, stItem)
                                Next

                                'Delete items which are not represented in the import file.
                                lstImportItemCodes.AddRange(From row As DataRow In dtStockItems.Rows Select CType(row("Item Code"), String))
                                ' ToList takes a copy, so items can be removed from the binding
                                ' list while looping. Removed items stay in dctItems, but only
                                ' codes absent from the CSV are removed, so the row loop never
                                ' looks them up.
                                For Each stItem In rblStockItems.ToList()
                                    If Not lstImportItemCodes.Contains(stItem.Code) Then rblStockItems.Remove(stItem)
                                Next

                                ' Switches from the preparing label to the bar at zero before any
                                ' row is processed.
                                m_bwImport.ReportProgress(0, New ImportWorkerProgress(0, dtStockItems.Rows.Count))

                                Dim intCurrentRecord As Integer = 0

                                For Each rowItem As DataRow In dtStockItems.Rows
                                    ' Cancellation is checked only here and in the code loop; a
                                    ' cancelled import saves no more, moves no file and reports
                                    ' no success.
                                    If m_bwImport.CancellationPending Then
                                        e.Result = New ImportWorkerResult(False, Nothing)
                                        Return
                                    End If

                                    ' A new code creates a fresh item in the binding list. A known
                                    ' code, whether already stored or made by an earlier row, is
                                    ' overwritten in place with this row's values, so the last row
                                    ' for a code wins.
                                    If Not dctItems.ContainsKey(CType(rowItem("Item Code"), String)) Then
                                        Dim stItem As StStockItem = New StStockItem
                                        stItem.StocktakeID = m_gStocktakeID
                                        stItem.Code = rowItem("Item Code")
                                        stItem.Description = rowItem("Stock Description")
                                        stItem.Price = rowItem("Current Price")
                                        ' Only a flag equal to "P" marks a promotion; any other
                                        ' value sets False.
                                        stItem.IsPromotion = (CStr(rowItem("Price Flag")) = "P")
                                        stItem.FreezeQuantity = rowItem("Freeze Quantity")
                                        rblStockItems.Add(stItem)
                                        ' A code repeated further down the file updates this item.
                                        dctItems.Add(stItem.Code, stItem)
                                    Else
                                        Dim stItem As StStockItem = dctItems(CType(rowItem("Item Code"), String))
                                        stItem.Description = rowItem("Stock Description")
                                        stItem.Price = rowItem("Current Price")
                                        stItem.IsPromotion = (CStr(rowItem("Price Flag")) = "P")
                                        stItem.FreezeQuantity = rowItem("Freeze Quantity")
                                    End If

                                    intCurrentRecord += 1
                                    ' Reports every 100th row, so 250 rows report at 100 and 200.
                                    ' The last partial block shows no update before the code loop
                                    ' resets the bar.
                                    If intCurrentRecord Mod 100 = 0 Then m_bwImport.ReportProgress(0, New ImportWorkerProgress(intCurrentRecord, dtStockItems.Rows.Count))
                                Next

                                ' Items are merged and saved before codes are built, because the
                                ' code loop reads each item's ItemID. A cancel or failure after
                                ' this point leaves the item changes saved.
                                Database.Database.MergeStockItems(rblStockItems)
                                Database.Database.Save(scConnection)

                                'We now have a built, updated, resolved stock items table.
                                'Build a dictionary that links code to item ID for determining what to do with the imported codes.
                                For Each stItem In rblStockItems
                                    ' Each code is here once, since a code repeated in the stock
                                    ' CSV updates the item its first row made.
                                    dctItemIDsByCode.Add(stItem.Code, stItem.ItemID)
                                Next

                                'Remove all the existing stock codes, then import the file and rebuild them.
                                'It's faster this way than checking each one against a list.
                                rblStockCodes.Clear()

                                intCurrentRecord = 0

                                ' The code list was cleared just above, so the rebuilt list holds
                                ' only the code file's rows. A row whose Stock Code matches no
                                ' item of this stocktake is skipped without notice, and several
                                ' GTINs may point at one item.
                                For Each rowCode As DataRow In dtStockCodes.Rows
                                    If m_bwImport.CancellationPending Then
                                        e.Result = New ImportWorkerResult(False, Nothing)
                                        Return
                                    End If

                                    If dctItemIDsByCode.ContainsKey(CType(rowCode("Stock Code"), String)) Then
                                        Dim stCode As StStockCode = New StStockCode
                                        stCode.ItemID = dctItemIDsByCode(CType(rowCode("Stock Code"), String))
                                        stCode.Code = rowCode("GTIN")
                                        rblStockCodes.Add(stCode)
                                    End If

                                    intCurrentRecord += 1
                                    ' Counts against the code file's rows, so the bar's maximum
                                    ' changes when this loop starts reporting.
                                    If intCurrentRecord Mod 100 = 0 Then m_bwImport.ReportProgress(0, New ImportWorkerProgress(intCurrentRecord, dtStockCodes.Rows.Count))
                                Next

                                ' The rebuilt code list is merged and saved over the same open
                                ' connection as the items.
                                Database.Database.MergeStockCodes(rblStockCodes)
                                Database.Database.Save(scConnection)

                                scConnection.Close()
                            End Using
                        Catch ex As Exception
                            e.Result = New ImportWorkerResult(False, "Failed to import stocktake: " & ex.Message)
                            Return
                        End Try
                    End Using
                Catch ex As Exception
                    e.Result = New ImportWorkerResult(False, "Failed to read stock codes CSV: " & ex.Message)
                    Return
                End Try
            End Using
        Catch ex As Exception
            e.Result = New ImportWorkerResult(False, "Failed to read stocktake CSV: " & ex.Message)
            Return
        End Try

        'The import worked.
        'Move the two files to the processed directory (if possible!), and return success.
        Try
            ' Reached only when the import ran to the end; each earlier exit returns before this
            ' point.
            If Not Directory.Exists(Settings.ImportProcessedPath) Then
                Directory.CreateDirectory(Settings.ImportProcessedPath)
            End If

            ' A failure of either move is ignored and success is still reported. If only the first
            ' move works, the code file stays behind without its stake- partner, so the list no
            ' longer offers it.
            File.Move(siImport.StockFile, Path.Combine(Settings.ImportProcessedPath, Path.GetFileName(siImport.StockFile)))
            File.Move(siImport.CodeFile, Path.Combine(Settings.ImportProcessedPath, Path.GetFileName(siImport.CodeFile)))
        Catch
        End Try

        e.Result = New ImportWorkerResult(True, Nothing)
    End Sub

    ''' <summary>Load a stock CSV file.</summary>
    Private Function LoadCSV(strFile As String, strTableName As String, ParamArray astrColumnNames As String()) As DataTable
        Dim dtCSV As DataTable

        ' FileShare.Read lets other readers open the file while it is read but keeps writers out.
        Using fsFile As New FileStream(strFile, FileMode.Open, FileAccess.Read, FileShare.Read)
            Using crImport As New CsvReader(fsFile)
                dtCSV = crImport.ReadTable()
                dtCSV.TableName = strTableName

                'Rename the columns in order with the names passed in.
                'Columns that weren't present are never touched.
                For intIndex As Integer = 0 To Math.Min(astrColumnNames.Count - 1, dtCSV.Columns.Count - 1)
                    dtCSV.Columns(intIndex).ColumnName = astrColumnNames(intIndex)
                Next
            End Using
        End Using

        Return dtCSV
    End Function

    ''' <summary>Thread has updated us.</summary>
    Private Sub m_bwImport_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles m_bwImport.ProgressChanged
        ' Raised on the UI thread because RunWorkerAsync was started from a button click, so
        ' controls can be changed here.
        Dim iwpProgress As ImportWorkerProgress = CType(e.UserState, ImportWorkerProgress)

        ' The -1 sentinel, sent before the row loops begin, shows the preparing label instead of
        ' the bar.
        If iwpProgress.CurrentRecord = -1 Then
            lblPreparing.Visible = True
            Return
        End If

        lblPreparing.Visible = False
        ' Maximum is set before Value, and CurrentRecord never exceeds TotalRecords, so each value
        ' lands in range.
        pbProgress.Maximum = iwpProgress.TotalRecords
        pbProgress.Value = iwpProgress.CurrentRecord
        pbProgress.Visible = True
    End Sub

    ''' <summary>Thread has ended.</summary>
    Private Sub m_bwImport_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles m_bwImport.RunWorkerCompleted
        Dim iwrResult As ImportWorkerResult = CType(e.Result, ImportWorkerResult)
        pbProgress.Visible = False
        lblPreparing.Visible = False

        ' Setting DialogResult on a modal form closes it, and the caller can then read
        ' StocktakeID.
        If iwrResult.Success Then
            DialogResult = DialogResult.OK
        Else
            ' An ErrorMessage of Nothing means the run was cancelled, so only the controls are
            ' turned back on.
            If iwrResult.ErrorMessage IsNot Nothing Then MsgBox(iwrResult.ErrorMessage, MsgBoxStyle.Critical, "Import Stocktake")
            butOk.Enabled = True
            lvImport.Enabled = True
        End If
    End Sub

    ''' <summary>Form closed.</summary>
    Private Sub frmImport_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' CancelAsync only sets CancellationPending. The worker checks it only at the top of its
        ' two row loops, and from there saves and moves nothing more.
        If m_bwImport.IsBusy Then
            m_bwImport.CancelAsync()
        End If
    End Sub

    ''' <summary>Populate list of stocktakes.</summary>
    Private Sub PopulateStocktakes()
        ' Rebuilds the list from the folder's current contents; the form calls it once, on load.
        Dim lstImports As Generic.List(Of StocktakeImport) = GetStocktakeFiles()

        lvImport.Items.Clear()

        Dim lviItem As ListViewItem
        For Each siImport In lstImports
            lviItem = New ListViewItem(siImport.StoreCode)
            lviItem.SubItems.Add(siImport.ControlCode)
            ' The date is shown in the current culture's short format, unlike the fixed yyyyMMdd
            ' used in the file name.
            lviItem.SubItems.Add(siImport.Datestamp.ToString("d"))
            lviItem.Tag = siImport
            lvImport.Items.Add(lviItem)
        Next
    End Sub

    ''' <summary>Build a list of available stocktakes by searching the import directory for files which match the expected format.</summary>
    Private Function GetStocktakeFiles() As Generic.List(Of StocktakeImport)
        Dim lstImports As New Generic.List(Of StocktakeImport)
        ' The DirectoryInfo is made before the folder may be created; GetFiles reads the folder
        ' only when called, so a freshly created folder gives an empty list.
        Dim dirInfo As New DirectoryInfo(Settings.ImportPath)

        If Not Directory.Exists(Settings.ImportPath) Then
            Directory.CreateDirectory(Settings.ImportPath)
        End If

        Dim siImport As StocktakeImport
        ' Only stake- files are scanned. A name that fails StocktakeImport's parse throws and is
        ' skipped, and one without its gtin- partner is left out.
        For Each fiFile In dirInfo.GetFiles("stake-*.csv")
            Try
                siImport = New StocktakeImport(fiFile.Name)

                'Only add it if the code file also exists.
                If File.Exists(Path.Combine(Settings.ImportPath, siImport.CodeFile)) Then lstImports.Add(siImport)
            Catch
                'Not a stocktake file.  Skip.
            End Try
        Next

        Return lstImports
    End Function
End Class
