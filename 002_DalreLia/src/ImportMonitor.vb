''' <summary>
''' Watches two import folders and raises Available whenever either one holds a complete pair of
''' files dated later than any pair seen so far. The constructor and a repeating five-second timer
''' both call Update. Update lists the valid imports through each nested class's GetFiles, sorts
''' them newest first, and stores the newest date and its two paths in the fields behind the
''' read-only properties. The event is posted through the synchronization context captured in New,
''' so handlers run there and not on the timer's thread-pool thread. A flag guarded by SyncLock
''' stops overlapping ticks from running Update at the same time.
''' </summary>
Public Class ImportMonitor
    Private Const TIMER_INTERVAL_MS As Integer = 5000

#Region "Events"
    Public Event Available(sender As Object, e As EventArgs)
#End Region

#Region "Fields"
    ''' <summary>
    ''' Starts as Date.MinValue, so the first valid stock import found always counts as new; the
    ''' stocktake date below behaves the same way.
    ''' </summary>
    Private m_dtLatestStockDate As Date
    Private m_strLatestStockProductFile As String
    Private m_strLatestStockBarcodeFile As String

    Private m_dtLatestStocktakeDate As Date
    Private m_strLatestStocktakeProductFile As String
    Private m_strLatestStocktakeBarcodeFile As String

    ''' <summary>
    ''' Declared WithEvents so that the Handles clause on m_tTimer_Elapsed is wired to whichever
    ''' timer is assigned here.
    ''' </summary>
    Private WithEvents m_tTimer As Timers.Timer

    ''' <summary>
    ''' Target for posting Available. It is captured on the constructing thread, so events come back
    ''' to that thread.
    ''' </summary>
    Private m_scContext As Threading.SynchronizationContext
    ''' <summary>
    ''' True while an Update is running. Elapsed can fire again before a slow scan finishes, and
    ''' this flag makes the later call return at once.
    ''' </summary>
    Private m_blnIsProcessing As Boolean

#End Region

#Region "Properties"
    Public ReadOnly Property LatestStockDate As Date
        Get
            Return m_dtLatestStockDate
        End Get
    End Property

    Public ReadOnly Property LatestStockProductFile As String
        Get
            Return m_strLatestStockProductFile
        End Get
    End Property

    Public ReadOnly Property LatestStockBarcodeFile As String
        Get
            Return m_strLatestStockBarcodeFile
        End Get
    End Property

    Public ReadOnly Property LatestStocktakeDate As Date
        Get
            Return m_dtLatestStocktakeDate
        End Get
    End Property

    Public ReadOnly Property LatestStocktakeProductFile As String
        Get
            Return m_strLatestStocktakeProductFile
        End Get
    End Property

    Public ReadOnly Property LatestStocktakeBarcodeFile As String
        Get
            Return m_strLatestStocktakeBarcodeFile
        End Get
    End Property

#End Region

#Region "Methods"
    Public Sub New()
        m_scContext = Threading.SynchronizationContext.Current
        ' On a thread that has no context yet, this installs a Windows Forms one on the current
        ' thread. Posts to it then run only once this thread pumps messages.
        If m_scContext Is Nothing Then
            Threading.SynchronizationContext.SetSynchronizationContext(New Windows.Forms.WindowsFormsSynchronizationContext)
            m_scContext = Threading.SynchronizationContext.Current
        End If

        ' Scans once before the timer exists, so the properties are filled as soon as construction
        ' ends.
        Update()

        m_tTimer = New Timers.Timer(TIMER_INTERVAL_MS)
        ' With the default AutoReset the timer keeps firing every five seconds until the object is
        ' dropped.
        m_tTimer.Start()
    End Sub

    Private Sub m_tTimer_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles m_tTimer.Elapsed
        Update()
    End Sub

    Private Sub Update()
        SyncLock Me
            ' The check and the set happen inside one lock, so only one caller can move the flag
            ' from False to True.
            If m_blnIsProcessing Then Return
            m_blnIsProcessing = True
        End SyncLock

        Dim blnNewFilesAvailable As Boolean = False

        Try
            Dim aryFiles As List(Of StockImport) = StockImport.GetFiles()
            ' Comparing r to l reverses the order: an import dated 3rd sorts ahead of one dated
            ' 1st. Imports on the same date keep no fixed order, so when two stores share the
            ' newest date either one may be chosen.
            aryFiles.Sort(Function(l, r) r.Datestamp.CompareTo(l.Datestamp))
            If aryFiles.Count > 0 Then
                Dim fileLatest As StockImport = aryFiles(0)
                ' Only a strictly later date replaces the stored one. Another import on the same
                ' date is ignored, and an older date never rolls the state back.
                If m_dtLatestStockDate < fileLatest.Datestamp Then
                    m_dtLatestStockDate = fileLatest.Datestamp
                    m_strLatestStockProductFile = fileLatest.StockFile
                    m_strLatestStockBarcodeFile = fileLatest.CodeFile

                    blnNewFilesAvailable = True
                End If
            End If
        Catch

        End Try

        Try
            Dim aryFiles As List(Of StocktakeImport) = StocktakeImport.GetFiles()
            aryFiles.Sort(Function(l, r) r.Datestamp.CompareTo(l.Datestamp))
            If aryFiles.Count > 0 Then
                Dim fileLatest As StocktakeImport = aryFiles(0)
                ' Same rule as for stock imports. Stocktake state is kept separately, so a new
                ' stocktake alone is enough to raise the event.
                If m_dtLatestStocktakeDate < fileLatest.Datestamp Then
                    m_dtLatestStocktakeDate = fileLatest.Datestamp
                    m_strLatestStocktakeProductFile = fileLatest.StockFile
                    m_strLatestStocktakeBarcodeFile = fileLatest.CodeFile

                    blnNewFilesAvailable = True
                End If
            End If
        Catch

        End Try

        Try
            ' At most one event is posted per Update, even when both kinds changed. Handlers read
            ' the properties to see what is new.
            If blnNewFilesAvailable Then
                m_scContext.Post(Sub()
                                     RaiseEvent Available(Me, EventArgs.Empty)
                                 End Sub, Nothing)
            End If
        Catch ex As Exception

        End Try

        SyncLock Me
            ' Reached on every path, because each block above catches its own errors. The next
            ' tick can therefore always run.
            m_blnIsProcessing = False
        End SyncLock

    End Sub

#End Region

#Region "Classes"
    ''' <summary>
    ''' One stock import, identified by store code and date. It is valid only when both its stock
    ''' file and its gtin file exist in Settings.StockFilesImportPath.
    ''' </summary>
    Private Class StockImport
        Public ReadOnly Property StoreCode As String
        Public ReadOnly Property Datestamp As Date
        Public ReadOnly Property IsValid As Boolean

        Public ReadOnly Property StockFile As String
            Get
                ' Rebuilt from the parsed parts. For store code 12 this gives stock-12- followed
                ' by the eight date digits and .csv.
                Dim strFilename As String = "stock-" & StoreCode & "-" & Datestamp.ToString("yyyyMMdd") & ".csv"
                Return IO.Path.Combine(Settings.StockFilesImportPath, strFilename)
            End Get
        End Property

        Public ReadOnly Property CodeFile As String
            Get
                Dim strFilename As String = "gtin-" & StoreCode & "-" & Datestamp.ToString("yyyyMMdd") & ".csv"
                Return IO.Path.Combine(Settings.StockFilesImportPath, strFilename)
            End Get
        End Property

        Public Shared Function GetFiles() As List(Of StockImport)
            Dim listFiles As New List(Of StockImport)

            Dim di As New IO.DirectoryInfo(Settings.StockFilesImportPath)

            ' Creating a missing folder lets GetFiles below return an empty list instead of
            ' failing.
            If Not IO.Directory.Exists(Settings.StockFilesImportPath) Then
                IO.Directory.CreateDirectory(Settings.StockFilesImportPath)
            End If

            For Each fi As IO.FileInfo In di.GetFiles("stock-*.csv")
                Try
                    Dim fileImport As New StockImport(fi.Name)
                    ' Names that fail to parse throw and are skipped by the catch. Names that
                    ' parse but lack the matching gtin file are dropped by IsValid.
                    If fileImport.IsValid Then listFiles.Add(fileImport)
                Catch ex As Exception

                End Try
            Next

            Return listFiles
        End Function

        Public Sub New(strFile As String)
            Dim strFilename As String = IO.Path.GetFileNameWithoutExtension(strFile)

            Dim strTokens() As String = strFilename.Split("-"c)
            ' The name must split into exactly prefix, store and date. A store code that contains
            ' a dash gives four tokens and is rejected.
            If strTokens.Count <> 3 Then Throw New ArgumentException()

            StoreCode = strTokens(1)
            ' Needs exactly eight digits in year, month, day order. Any other date text throws and
            ' the file is skipped.
            If Not Date.TryParseExact(strTokens(2), "yyyyMMdd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AssumeLocal, Datestamp) Then Throw New ArgumentException()

            ' Checks the rebuilt paths, so a file counts only if its name reads back exactly in
            ' the canonical form.
            IsValid = (IO.File.Exists(StockFile) AndAlso IO.File.Exists(CodeFile))
        End Sub

        Public Sub New(strStoreCode As String, dtDatestamp As Date)
            StoreCode = strStoreCode
            Datestamp = dtDatestamp

            IsValid = (IO.File.Exists(StockFile) AndAlso IO.File.Exists(CodeFile))
        End Sub

        Public Overrides Function ToString() As String
            Return "Store code: " & StoreCode & ", Date: " & Datestamp.ToString("dd/MM/yyyy")
        End Function
    End Class

    ''' <summary>
    ''' Stocktake counterpart of StockImport, with an extra control code between store and date,
    ''' reading from Settings.ImportPath.
    ''' </summary>
    Private Class StocktakeImport
        Public ReadOnly Property StoreCode As String
        Public ReadOnly Property ControlCode As String
        Public ReadOnly Property Datestamp As Date
        Public ReadOnly Property IsValid As Boolean

        Public ReadOnly Property StockFile As String
            Get
                Dim strFilename As String = "stake-" & StoreCode & "-" & ControlCode & "-" & Datestamp.ToString("yyyyMMdd") & ".csv"
                Return IO.Path.Combine(Settings.ImportPath, strFilename)
            End Get
        End Property

        Public ReadOnly Property CodeFile As String
            Get
                Dim strFilename As String = "gtin-" & StoreCode & "-" & ControlCode & "-" & Datestamp.ToString("yyyyMMdd") & ".csv"
                Return IO.Path.Combine(Settings.ImportPath, strFilename)
            End Get
        End Property

        Public Shared Function GetFiles() As List(Of StocktakeImport)
            Dim listFiles As New List(Of StocktakeImport)

            Dim di As New IO.DirectoryInfo(Settings.ImportPath)

            If Not IO.Directory.Exists(Settings.ImportPath) Then
                IO.Directory.CreateDirectory(Settings.ImportPath)
            End If

            For Each fi As IO.FileInfo In di.GetFiles("stake-*.csv")
                Try
                    Dim fileImport As New StocktakeImport(fi.Name)
                    If fileImport.IsValid Then listFiles.Add(fileImport)
                Catch ex As Exception

                End Try
            Next

            Return listFiles
        End Function

        Public Sub New(strFile As String)
            Dim strFilename As String = IO.Path.GetFileNameWithoutExtension(strFile)

            Dim strTokens() As String = strFilename.Split("-"c)
            ' Four tokens are required: prefix, store code, control code and date. Any code that
            ' contains a dash breaks the split.
            If strTokens.Count <> 4 Then Throw New ArgumentException()

            StoreCode = strTokens(1)
            ControlCode = strTokens(2)
            If Not Date.TryParseExact(strTokens(3), "yyyyMMdd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AssumeLocal, Datestamp) Then Throw New ArgumentException()

            ' Both the stake file and its four-part gtin file must exist before the import is
            ' listed.
            IsValid = (IO.File.Exists(StockFile) AndAlso IO.File.Exists(CodeFile))
        End Sub

        Public Sub New(strStoreCode As String, strControlCode As String, dtDatestamp As Date)
            StoreCode = strStoreCode
            ControlCode = strControlCode
            Datestamp = dtDatestamp

            IsValid = (IO.File.Exists(StockFile) AndAlso IO.File.Exists(CodeFile))
        End Sub

        Public Overrides Function ToString() As String
            Return "Store code: " & StoreCode & ", Control code: " & ControlCode & ", Date: " & Datestamp.ToString("dd/MM/yyyy")
        End Function
    End Class

#End Region
End Class
