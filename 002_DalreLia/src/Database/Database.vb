' Keeps one shared, in-memory copy of each record list (devices, settings, stock-management
' products and barcodes, and stock-taking codes, items, levels and stocktakes) and gives the rest
' of the program lookups and merges over them. Initialize fills every list over one connection,
' while each property fills its own list on first read if it is still empty. The getters and merge
' methods work on the fields directly, so one of those two paths must have run first. Save writes
' the lists back over a caller-supplied connection.
Imports DalreLia.Common
Imports DalreLia.DataObjects
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Linq

Namespace Database

    ''' <summary>
    ''' Static-only holder; the private constructor stops instances, so all state lives in the
    ''' shared fields below.
    ''' </summary>
    Public NotInheritable Class Database

#Region "Variables & Properties"
        ''' <summary>
        ''' Each field stays Nothing until Initialize, a Load method or its property assigns it.
        ''' </summary>
        Private Shared ms_rblDevices As RecordBindingList(Of Device)
        Private Shared ms_ssSettingsStore As SettingsStore

        ' Stock Management
        Private Shared ms_rblSmBarcode As RecordBindingList(Of SmBarcode)
        Private Shared ms_rblSmProduct As RecordBindingList(Of SmProduct)

        ' Stock Taking
        Private Shared ms_rblStStockCode As RecordBindingList(Of StStockCode)
        Private Shared ms_rblStStockItem As RecordBindingList(Of StStockItem)
        Private Shared ms_rblStStockLevel As RecordBindingList(Of StStockLevel)
        Private Shared ms_rblStStocktake As RecordBindingList(Of StStocktake)

        ''' <summary>
        ''' Private so the class cannot be created.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' The property loads the list with the no-argument Load on first read and returns the same
        ''' cached list after that; the other properties below work the same way.
        ''' </summary>
        Public Shared ReadOnly Property Devices As RecordBindingList(Of Device)
            Get
                If ms_rblDevices Is Nothing Then ms_rblDevices = Device.Load()
                Return ms_rblDevices
            End Get
        End Property
        Public Shared ReadOnly Property Settings As SettingsStore
            Get
                If ms_ssSettingsStore Is Nothing Then ms_ssSettingsStore = SettingsStore.Load()
                Return ms_ssSettingsStore
            End Get
        End Property
        Public Shared ReadOnly Property SmBarcodes As RecordBindingList(Of SmBarcode)
            Get
                If ms_rblSmBarcode Is Nothing Then ms_rblSmBarcode = SmBarcode.Load
                Return ms_rblSmBarcode
            End Get
        End Property
        Public Shared ReadOnly Property SmProducts As RecordBindingList(Of SmProduct)
            Get
                If ms_rblSmProduct Is Nothing Then ms_rblSmProduct = SmProduct.Load()
                Return ms_rblSmProduct
            End Get
        End Property

        Public Shared ReadOnly Property StStockCodes As RecordBindingList(Of StStockCode)
            Get
                If ms_rblStStockCode Is Nothing Then ms_rblStStockCode = StStockCode.Load()
                Return ms_rblStStockCode
            End Get
        End Property
        Public Shared ReadOnly Property StStockItems As RecordBindingList(Of StStockItem)
            Get
                If ms_rblStStockItem Is Nothing Then ms_rblStStockItem = StStockItem.Load()
                Return ms_rblStStockItem
            End Get
        End Property
        Public Shared ReadOnly Property StStockLevels As RecordBindingList(Of StStockLevel)
            Get
                If ms_rblStStockLevel Is Nothing Then ms_rblStStockLevel = StStockLevel.Load()
                Return ms_rblStStockLevel
            End Get
        End Property
        Public Shared ReadOnly Property StStocktakes As RecordBindingList(Of StStocktake)
            Get
                If ms_rblStStocktake Is Nothing Then ms_rblStStocktake = StStocktake.Load()
                Return ms_rblStStocktake
            End Get
        End Property
#End Region

#Region "Initialize Method"
        ''' <summary>
        ''' Returns True only when the connection opens, the probe query runs and all eight loads
        ''' finish; an empty or Nothing string returns False at once.
        ''' </summary>
        Public Shared Function Initialize(strConnectionString As String) As Boolean
            If String.IsNullOrEmpty(strConnectionString) Then Return False

            Try
                ' Building from the caller's string keeps its settings and only lowers the connect
                ' timeout; a malformed string throws here and so ends in the False path.
                Dim scbConnectionStringBuilder As SqlConnectionStringBuilder = New SqlConnectionStringBuilder(strConnectionString)
                ' The timeout is in seconds, so an unreachable server fails in about 5 seconds.
                scbConnectionStringBuilder.ConnectTimeout = 5

                Using scConnection As SqlConnection = New SqlConnection(scbConnectionStringBuilder.ConnectionString)
                    scConnection.Open()

                    ' Ensure DB is accessible by running a trivial query before intensive ops
                    Using scCommand As SqlCommand = New SqlCommand("SELECT 1;", scConnection)
                        scCommand.ExecuteScalar()
                    End Using

                    ' All loads share the one open connection, in this order; if one throws, the
                    ' fields loaded before it keep their new lists and the rest keep their old
                    ' values.
                    ms_rblDevices = Device.Load(scConnection)
                    ms_ssSettingsStore = SettingsStore.Load(scConnection)

                    ms_rblSmBarcode = SmBarcode.Load(scConnection)
                    ms_rblSmProduct = SmProduct.Load(scConnection)

                    ms_rblStStockCode = StStockCode.Load(scConnection)
                    ms_rblStStockItem = StStockItem.Load(scConnection)
                    ms_rblStStockLevel = StStockLevel.Load(scConnection)
                    ms_rblStStocktake = StStocktake.Load(scConnection)

                    ' The Using block would close the connection anyway; this just closes it
                    ' before the block ends.
                    scConnection.Close()
                End Using

                Return True
            Catch
            End Try

            ' Reached only through the empty Catch, which swallows every exception, so the caller
            ' learns of a failure only through False.
            Return False
        End Function

#Region "Reload Temp Record Methods"

        ''' <summary>
        ''' Replaces the cached product list with a fresh load over the caller's open connection,
        ''' dropping any unsaved in-memory changes to the old list.
        ''' </summary>
        Public Shared Sub LoadSmProductRecords(scConnection As SqlConnection)
            ms_rblSmProduct = SmProduct.Load(scConnection)
        End Sub
        Public Shared Sub LoadSmBarcodeRecords(scConnection As SqlConnection)
            ms_rblSmBarcode = SmBarcode.Load(scConnection)
        End Sub


#End Region

#End Region

#Region "Save Method"
        ''' <summary>
        ''' Passes each field as it is, so a list never loaded is passed as Nothing; the settings
        ''' store is not handed to any Save here.
        ''' </summary>
        Public Shared Sub Save(scConnection As SqlConnection)
            Device.Save(ms_rblDevices, scConnection)
            SmBarcode.Save(ms_rblSmBarcode, scConnection)
            SmProduct.Save(ms_rblSmProduct, scConnection)
            StStockCode.Save(ms_rblStStockCode, scConnection)
            StStockItem.Save(ms_rblStStockItem, scConnection)
            StStockLevel.Save(ms_rblStStockLevel, scConnection)
            StStocktake.Save(ms_rblStStocktake, scConnection)

        End Sub

#End Region


#Region "Custom Query Methods"


#Region "Stock Taking Getter Methods"

        ''' <summary>
        ''' Returns the first stocktake with this ID, or Nothing when none matches.
        ''' </summary>
        Public Shared Function GetStocktake(gStocktakeID As Guid) As StStocktake
            Return ( _
                From i As StStocktake In ms_rblStStocktake _
                Where i.StocktakeID = gStocktakeID _
                Select i).FirstOrDefault

        End Function

        ''' <summary>
        ''' The parameters have no declared types, so they are Object and compared late-bound; VB's
        ''' And evaluates both conditions for every stocktake.
        ''' </summary>
        Public Shared Function GetStocktake(strStoreCode, strStocktakeCode) As StStocktake
            Return ( _
                From i As StStocktake In ms_rblStStocktake _
                Where i.StoreCode = strStoreCode _
                And i.StocktakeCode = strStocktakeCode _
                Select i).FirstOrDefault
        End Function

        Public Shared Function GetStockLevel(gLevelID As Guid) As StStockLevel
            Return ( _
                From i As StStockLevel In ms_rblStStockLevel _
                Where i.LevelID = gLevelID _
                Select i).FirstOrDefault
        End Function

        ''' <summary>
        ''' Builds a new list of the stocktake's items, so adding to or removing from the result
        ''' leaves the shared item list unchanged.
        ''' </summary>
        Public Shared Function GetStockItems(gStocktakeID As Guid) As RecordBindingList(Of StStockItem)
            Dim rblStockItem As New RecordBindingList(Of StStockItem)

            rblStockItem.AddRange( _
                From i As StStockItem In ms_rblStStockItem _
                Where i.StocktakeID = gStocktakeID _
                Select i)

            Return rblStockItem
        End Function

        ''' <summary>
        ''' Joins codes to items on ItemID and keeps codes whose item belongs to this stocktake; a
        ''' code matching two such items would appear twice.
        ''' </summary>
        Public Shared Function GetStockCodes(gStocktakeID As Guid) As RecordBindingList(Of StStockCode)
            Dim rblStockCodes As New RecordBindingList(Of StStockCode)

            rblStockCodes.AddRangeList( _
                (From c As StStockCode In ms_rblStStockCode _
                    Join i As StStockItem In ms_rblStStockItem On c.ItemID Equals i.ItemID _
                    Where i.StocktakeID = gStocktakeID _
                    Select c).ToList)
            Return rblStockCodes
        End Function

        ''' <summary>
        ''' With several active stocktakes, the first one in list order wins; with none, the result
        ''' is Nothing.
        ''' </summary>
        Public Shared Function GetActiveStocktake() As StStocktake
            Return ( _
                From i As StStocktake In ms_rblStStocktake _
                Where i.Active _
                Select i).FirstOrDefault

        End Function
#End Region

#Region "Stock Management Import Methods"

        ''' <summary>
        ''' This methods imports the given products into the relevant tables
        ''' </summary>
        ''' <param name="rblNewProducts">RecordBinding list containing the records to import</param>
        Public Shared Sub ImportProducts(rblNewProducts As RecordBindingList(Of SmProduct))

            ' Keyed by ProductCode; Add throws if the cached list already holds two products with
            ' one code, or a Nothing code.
            Dim dicProducts As New Dictionary(Of String, SmProduct)
            Dim lsKeep As New List(Of String)
            Dim lsRemove As New List(Of SmProduct)

            ' Load lookup
            For Each xProduct In ms_rblSmProduct
                dicProducts.Add(xProduct.ProductCode, xProduct)
            Next

            ' Merge
            For Each xProduct In rblNewProducts
                ' The dictionary is not updated while merging, so an incoming code seen twice is
                ' added twice.
                If dicProducts.ContainsKey(xProduct.ProductCode) Then
                    dicProducts(xProduct.ProductCode).CopyFrom(xProduct)
                Else
                    ' An incoming product with no match is added itself, so the shared list now
                    ' holds that same object.
                    ms_rblSmProduct.Add(xProduct)
                End If
                lsKeep.Add(xProduct.ProductCode)
            Next

            ' Look for old records
            For Each xProduct In ms_rblSmProduct
                If Not lsKeep.Contains(xProduct.ProductCode) Then lsRemove.Add(xProduct)
            Next

            ' And delete
            For Each xProduct In lsRemove
                ms_rblSmProduct.Remove(xProduct)
            Next
        End Sub

        ''' <summary>
        ''' Same update, add and remove steps as ImportProducts, keyed on the Barcode string instead
        ''' of the product code.
        ''' </summary>
        Public Shared Sub ImportBarcodes(rblNewBarcodes As RecordBindingList(Of SmBarcode))

            Dim dicBarcodes As New Dictionary(Of String, SmBarcode)
            Dim lsKeep As New List(Of String)
            Dim lsRemove As New List(Of SmBarcode)

            ' Load lookup
            For Each xBarcode In ms_rblSmBarcode
                dicBarcodes.Add(xBarcode.Barcode, xBarcode)
            Next

            ' Merge
            For Each xBarcode In rblNewBarcodes
                If dicBarcodes.ContainsKey(xBarcode.Barcode) Then
                    dicBarcodes(xBarcode.Barcode).CopyFrom(xBarcode)
                Else
                    ms_rblSmBarcode.Add(xBarcode)
                End If
                lsKeep.Add(xBarcode.Barcode)
            Next

            ' Look for old records
            For Each xBarcode In ms_rblSmBarcode
                If Not lsKeep.Contains(xBarcode.Barcode) Then lsRemove.Add(xBarcode)
            Next

            ' And delete
            For Each xBarcode In lsRemove
                ms_rblSmBarcode.Remove(xBarcode)
            Next
        End Sub

#End Region

#Region "Stock Taking Overwite Methods"

        ''' <summary>
        ''' Folds an edited copy of stock items back into the shared list: new items are added,
        ''' dirty ones update their match by ItemID and items neither new nor dirty are skipped.
        ''' </summary>
        Public Shared Sub MergeStockItems(rblNewStockItems As RecordBindingList(Of StStockItem))

            Dim xStockItem As StStockItem

            For Each xStockItem In rblNewStockItems
                If xStockItem.IsNew Then
                    ms_rblStStockItem.Add(xStockItem)
                ElseIf xStockItem.IsDirty Then
                    Dim xExistingItem As StStockItem = ( _
                        From i As StStockItem In ms_rblStStockItem _
                        Where i.ItemID = xStockItem.ItemID _
                        Select i).FirstOrDefault

                    If xExistingItem IsNot Nothing Then
                        xExistingItem.CopyFrom(xStockItem)
                    Else
                        ms_rblStStockItem.Add(xStockItem)
                    End If
                End If
            Next

            ' RemovedItems holds items taken out of the incoming list; each is removed from the
            ' shared list only if the shared list contains it.
            For Each xStockItem In rblNewStockItems.RemovedItems
                If ms_rblStStockItem.Contains(xStockItem) Then ms_rblStStockItem.Remove(xStockItem)
            Next
        End Sub

        ''' <summary>
        ''' Same add, update and remove steps as MergeStockItems, matching on CodeID.
        ''' </summary>
        Public Shared Sub MergeStockCodes(rblNewStockCodes As RecordBindingList(Of StStockCode))

            Dim xStockCode As StStockCode

            For Each xStockCode In rblNewStockCodes
                If xStockCode.IsNew Then
                    ms_rblStStockCode.Add(xStockCode)
                ElseIf xStockCode.IsDirty Then
                    Dim xExistingCode As StStockCode = ( _
                        From c As StStockCode In ms_rblStStockCode _
                        Where c.CodeID = xStockCode.CodeID _
                        Select c).FirstOrDefault

                    If xExistingCode IsNot Nothing Then
                        xExistingCode.CopyFrom(xStockCode)
                    Else
                        ms_rblStStockCode.Add(xStockCode)
                    End If
                End If
            Next

            For Each xStockCode In rblNewStockCodes.RemovedItems
                If ms_rblStStockCode.Contains(xStockCode) Then ms_rblStStockCode.Remove(xStockCode)
            Next
        End Sub

#End Region

        ''' <summary>
        ''' Goes through the StStocktakes property, so unlike the other getters it loads the list on
        ''' demand; with no stocktakes FirstOrDefault gives DateTime.MinValue.
        ''' </summary>
        Public Shared Function GetLatestStocktakeDate() As DateTime
            Return (From st As StStocktake _
                In StStocktakes _
            Order By st.ImportTimestamp Descending _
            Select st.ImportTimestamp).FirstOrDefault
        End Function

#End Region


    End Class

End Namespace
