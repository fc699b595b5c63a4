' Exports one stocktake's per-item counts to a CSV file on a background thread, then marks that
' stocktake completed in the database. On load the form fetches the stocktake, builds the file
' path and starts the worker with an arguments object. The worker totals stock levels per item,
' joins them to the stocktake's items, writes one row per item and reports progress every hundred
' rows. The completion handler reads the result object, then saves on success or shows the error
' message. The stocktake record in m_sStocktake is loaded on load and updated on completion.
Imports System.ComponentModel
Imports System.IO

Public Class frmExport
    Inherits Form

    Private WithEvents m_bwExport As New BackgroundWorker

    ''' <summary>
    ''' Nothing when StocktakeID has no matching stocktake, which GetExportFile checks before the
    ''' worker starts.
    ''' </summary>
    Private m_sStocktake As Database.StStocktake

#Region "Properties"
    Private Class ExportWorkerArguments

        Public Sub New(ByVal gStocktakeID As Guid, ByVal strExportPath As String)
            Me.StocktakeID = gStocktakeID
            Me.ExportPath = strExportPath
        End Sub

        Public Property StocktakeID As Guid

        Public Property ExportPath As String

    End Class

    Private Class ExportWorkerProgress

        Public Sub New(ByVal intCurrentRecord As Integer, ByVal intTotalRecords As Integer)
            Me.CurrentRecord = intCurrentRecord
            Me.TotalRecords = intTotalRecords
        End Sub

        Public Property CurrentRecord As Integer
        Public Property TotalRecords As Integer

    End Class

    Private Class ExportWorkerResult

        Public Sub New(ByVal blnSuccess As Boolean, ByVal strErrorMessage As String)
            Me.Success = blnSuccess
            Me.ErrorMessage = strErrorMessage
        End Sub

        Public Property Success As Boolean
        Public Property ErrorMessage As String

    End Class

    ''' <summary>
    ''' Must be set before the form loads, because Load reads it straight away.
    ''' </summary>
    Public Property StocktakeID As Guid

#End Region

#Region "Help Functions"
    Private Sub frmExport_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim strExportFile As String

        'get stocktake
        m_sStocktake = Database.Database.GetStocktake(StocktakeID)

        'select export file
        strExportFile = GetExportFile()

        ' Nothing means the stocktake was not found and the user was already told, so the form
        ' closes without starting the worker.
        If strExportFile Is Nothing Then
            Me.Close()
            Exit Sub
        End If

        'start export
        m_bwExport.WorkerReportsProgress = True
        m_bwExport.WorkerSupportsCancellation = True
        m_bwExport.RunWorkerAsync(New ExportWorkerArguments(StocktakeID, strExportFile))

    End Sub

    Private Sub m_bwImport_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles m_bwExport.DoWork
        Dim args As ExportWorkerArguments
        Dim intRecordNum As Integer

        args = CType(e.Argument, ExportWorkerArguments)

        Try

            ' Groups every stock level row by item, across all stocktakes, so two rows for one
            ' item with counts 3 and 5, stamped 10:00 and 10:05, give Count 8, FirstCount 10:00
            ' and LastCount 10:05.
            Dim counts = From sl In Database.Database.StStockLevels _
                Group sl By ItemID = sl.ItemID Into ItemGroup = Group _
                Select ItemID, _
                    ItemGroup, _
                    Count = ItemGroup.Sum(Function(sl) sl.Count), _
                    FirstCount = ItemGroup.Min(Function(sl) sl.Timestamp), _
                    LastCount = ItemGroup.Max(Function(sl) sl.Timestamp)

            ' The inner joins keep only this stocktake's items that have at least one stock level,
            ' sorted by item code, with timestamps converted to local time.
            Dim stocktakeCounts = From st In Database.Database.StStocktakes _
                Join si In Database.Database.StStockItems On st.StocktakeID Equals si.StocktakeID _
                Join sc In counts On si.ItemID Equals sc.ItemID _
                Where st.StocktakeID = StocktakeID _
                Order By si.Code _
                Select StocktakeCode = st.StocktakeCode, _
                    StoreCode = st.StoreCode, _
                    Code = si.Code, _
                    Count = sc.Count, _
                    FirstCount = sc.FirstCount.ToLocalTime, _
                    LastCount = sc.LastCount.ToLocalTime

            ' Materialising once runs the query a single time, so the later Count calls for
            ' progress do not query again.
            Dim itemCounts = stocktakeCounts.ToList()

            'open export file
            Using fsExport = New FileStream(args.ExportPath, FileMode.Create, FileAccess.Write, FileShare.None),
                  csv As CsvWriter = New CsvWriter(fsExport)

                ' Rows carry no header, and dates are written in local time in the given pattern.
                csv.IncludeHeaders = False
                csv.DateTimeFormat = "dd-MMM-yyyy HH:mm:ss"
                csv.ConvertDateTimeToUtc = False
                csv.QuotingMethod = CsvWriter.CsvFileQuotingMethodEnum.QuoteTextAlwaysEscaped

                'loop through each item
                For Each r In itemCounts

                    csv.WriteLine(r.StocktakeCode, r.StoreCode, r.Code, r.Count, r.FirstCount, r.LastCount)

                    'cancel if necessary
                    If m_bwExport.CancellationPending() Then
                        e.Result = New ExportWorkerResult(False, "Export operation cancelled.")
                        Exit Sub
                    End If

                    'report progress
                    If intRecordNum Mod 100 = 0 Then
                        m_bwExport.ReportProgress(0, New ExportWorkerProgress(intRecordNum, itemCounts.Count))
                    End If

                    'increment counter
                    intRecordNum += 1
                Next

            End Using

            e.Result = New ExportWorkerResult(True, Nothing)
        Catch ex As Exception
            'error writing file
            e.Result = New ExportWorkerResult(False, "Error exporting stocktake." & vbNewLine & vbNewLine & ex.GetType.Name & ": " & ex.Message)
        End Try
    End Sub
    Private Sub m_bwImport_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles m_bwExport.ProgressChanged
        Dim p As ExportWorkerProgress

        'show export progress
        p = CType(e.UserState, ExportWorkerProgress)
        ' Maximum is set before Value so that Value stays inside the bar's range.
        pbProgress.Maximum = p.TotalRecords
        pbProgress.Value = p.CurrentRecord
    End Sub

    Private Sub m_bwImport_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles m_bwExport.RunWorkerCompleted
        Dim r As ExportWorkerResult

        'get export result
        r = CType(e.Result, ExportWorkerResult)

        ' Only a successful export stamps the UTC export time, marks the stocktake completed and
        ' saves through a new connection.
        If r.Success Then
            'save export to database
            m_sStocktake.ExportTimestamp = DateTime.UtcNow
            m_sStocktake.Completed = True
            Using scConnection As New SqlClient.SqlConnection(Settings.ConnectionString)
                scConnection.Open()

                Database.Database.Save(scConnection)

                scConnection.Close()
            End Using

            MsgBox("Stocktake export successful.", MsgBoxStyle.Information, "Export Stocktake")
        Else
            MsgBox(r.ErrorMessage, MsgBoxStyle.Critical, "Export Stocktake")
        End If

        ' Set for success and failure alike, so the caller cannot tell the outcome from
        ' DialogResult.
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Function GetExportFile() As String
        ' Creates the export folder before the stocktake is checked, so it exists even when the
        ' export is aborted.
        If Not Directory.Exists(Settings.ExportPath) Then Directory.CreateDirectory(Settings.ExportPath)

        If m_sStocktake Is Nothing Then
            MsgBox("Selected stocktake was not found in the database." & vbNewLine & vbNewLine & "Export aborted.", MsgBoxStyle.Critical, "Export Failrure")
            Return Nothing
        End If

        ' Builds a name of the form stake-count-store-stocktake-yyyyMMdd.csv from the freeze date;
        ' an existing file of that name is overwritten because the worker opens it with
        ' FileMode.Create.
        Return IO.Path.Combine(Settings.ExportPath, "stake-count-" & m_sStocktake.StoreCode & "-" & m_sStocktake.StocktakeCode & "-" & m_sStocktake.FreezeDate.Date.ToString("yyyyMMdd") & ".csv")

    End Function

#End Region

End Class
