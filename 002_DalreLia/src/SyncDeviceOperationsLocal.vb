' Edits a device's SQLite database on the local machine: Begin downloads the file through the
' SyncClient into a temp file, opens it, and picks the table names for the device type. The public
' overrides then read or rewrite the tables through private per-table Load, Insert, Update,
' Replace, Delete and Truncate helpers. All of these share the one m_scConnection and the
' table-name fields. Complete compacts and closes the file, reads it back and uploads it, then
' sends any product timestamp that was recorded. Begin must therefore come first and Complete
' last.
Imports System.IO
Imports DalreLia.Database
Imports System.Text
Imports SQLite

''' <summary>
''' Every override runs against the local copy, so nothing reaches the device until Complete uploads
''' the whole file.
''' </summary>
Public Class SyncDeviceOperationsLocal : Inherits SyncDeviceOperations
	'Stores the sync client object
	Private m_scClient As SyncClient
	'There MUST be a way to do it without this stuff right?!
	Private m_dtDeviceType As DeviceType
	''' <summary>
	''' Opened in Begin and closed in Complete; every helper below uses it, so calling any of them
	''' outside that span has no open connection.
	''' </summary>
	Private m_scConnection As SQLiteConnection
	''' <summary>
	''' Path of the downloaded copy; Complete reads the edited bytes back from it and then deletes
	''' it.
	''' </summary>
	Private m_strTempFile As String
	''' <summary>
	''' Set once in Begin from the product table's schema; it picks which product SQL variant runs,
	''' with or without the InfoFlags column.
	''' </summary>
	Private m_blnHasInfoFlags As Boolean
	''' <summary>
	''' SetProductDataTimestamp only records the value here; Complete sends it after the database
	''' upload has succeeded.
	''' </summary>
	Private m_blnSetProductDate As Boolean
	Private m_dtNewProductDate As Date

	''' <summary>
	''' Table names vary by device type and are filled in Begin; the SQL helpers format them into
	''' every statement, so the Table attributes on the nested classes do not choose the table.
	''' </summary>
	Private m_strTableConfig As String
	Private m_strTableStockLevel As String
	Private m_strTableStockItems As String
	Private m_strTableStockCodes As String
	Private m_strTableProduct As String
	Private m_strTableBarcode As String

	Public Sub New(ByVal scClient As SyncClient)
		m_scClient = scClient
	End Sub

	''' <summary>
	''' Downloads and opens the device database, then fixes the table names that every later call
	''' relies on.
	''' </summary>
	Public Overrides Sub Begin(ByVal dtDeviceType As DeviceType)
		Dim abtData() As Byte

		m_dtDeviceType = dtDeviceType

		UpdateStatus("Downloading database...", 0, 0)

		'Create a temporary file for the database
		m_strTempFile = Path.GetTempFileName()
		'Download the database from the device
		abtData = m_scClient.DownloadDatabase()

		'Save data to the temp file
		Using fsWriteFile As New FileStream(m_strTempFile, FileMode.Create, FileAccess.Write, FileShare.None)
			' FileMode.Create truncates the empty file GetTempFileName already created and writes
			' the downloaded bytes in one call.
			fsWriteFile.Write(abtData, 0, abtData.Length)
		End Using

		'Open connection to the file
		m_scConnection = New SQLiteConnection(m_strTempFile, True)

		' Each device layout has its own table names. Printer and kiosk types set only the product
		' and barcode names, and stocktake scanners set only the stock tables, so a type's unset
		' names stay Nothing. Any other type gets all six default names.
		Select Case m_dtDeviceType
			Case DeviceType.CombinedStocktakeShelfLabel
				m_strTableConfig = "DBConfig"
				m_strTableStockLevel = "DBStockLevels"
				m_strTableStockItems = "DBStockItems"
				m_strTableStockCodes = "DBStockCodes"
				m_strTableProduct = "DBProduct"
				m_strTableBarcode = "DBBarcode"
			Case DeviceType.ShelfLabelPrinter, DeviceType.ShelfLabelPrinterV2
				m_strTableProduct = "Products"
				m_strTableBarcode = "Barcodes"
			Case DeviceType.StocktakeScanner, DeviceType.StocktakeScannerV2
				m_strTableConfig = "Config"
				m_strTableStockLevel = "StockLevels"
				m_strTableStockItems = "StockItems"
				m_strTableStockCodes = "StockCodes"
			Case DeviceType.PriceCheckKiosk
				m_strTableProduct = "Products"
				m_strTableBarcode = "Barcodes"
			' Default layout for any device type not listed above, with all six names set.
			Case Else
				m_strTableConfig = "Config"
				m_strTableStockLevel = "StockLevels"
				m_strTableStockItems = "StockItems"
				m_strTableStockCodes = "StockCodes"
				m_strTableProduct = "Product"
				m_strTableBarcode = "Barcode"
		End Select

		' A case-insensitive schema check on the product table, done once here so the product
		' helpers can branch on a flag instead of querying the schema each time.
		m_blnHasInfoFlags = DoesFieldExist(m_strTableProduct, "InfoFlags")

	End Sub

	''' <summary>
	''' Ends the session: the order is compact, close, read back, upload, send timestamp, then
	''' delete the temp file.
	''' </summary>
	Public Overrides Sub Complete()
		Dim abtData() As Byte = Nothing

		UpdateStatus("Uploading database...", 0, 0)

		'Close the SQLite connection
		m_scConnection.Execute("VACUUM")

		' VACUUM has just rebuilt the file, reclaiming the pages freed by the table truncations,
		' so the uploaded file is smaller. The connection is closed and disposed before the file
		' is reopened for reading.
		m_scConnection.Close()
		m_scConnection.Dispose()

		'Read back the data from the temp file in 10 attempts
		For intCounter As Integer = 1 To 10
			'Ok let's try reading back the data
			Try
				'Read back the file
				'Get the data back from the temp file
				Using fsReadFile As New FileStream(m_strTempFile, FileMode.Open, FileAccess.Read, FileShare.None)
					Using brReadFile As New BinaryReader(fsReadFile)
						' The whole file is read in one call; CInt limits this to files under 2
						' GB.
						abtData = brReadFile.ReadBytes(CInt(fsReadFile.Length))
					End Using
				End Using

			Catch myException As Exception
				' A failed open, for example while the file is still locked, clears the buffer and
				' waits 100 ms. Ten attempts give roughly one second before giving up.
				abtData = Nothing
				'Wait before trying again to let database close fully
				System.Threading.Thread.Sleep(100)
				Continue For
			End Try
			' Reached only after a successful read, so the retry loop stops at the first success.
			Exit For
		Next

		' Still Nothing only when all ten attempts threw.
		If abtData Is Nothing Then
			Throw New ApplicationException("Failed to read back database after editing.")
		End If

		' The upload happens before the timestamp is set, so a failed upload throws before any
		' timestamp reaches the device.
		m_scClient.UploadDatabase(abtData)

		'Check if there is a new product data timestamp to set
		If m_blnSetProductDate = True Then
			UpdateStatus("Setting product data timestamp...", 0, 0)
			m_scClient.SetProductDataTimestamp(m_dtNewProductDate)
		End If

		'Delete the file when we're done
		Try
			' A failure to delete the temp file is swallowed, so Complete still finishes normally
			' after a successful upload.
			File.Delete(m_strTempFile)
		Catch myException As Exception
		End Try

	End Sub

	''' <summary>
	''' Scans the config rows for the CurrentStocktakeID key and converts its text with
	''' StringToGuid. Without that row the loop ends with no Return.
	''' </summary>
	Public Overrides Function GetStocktakeID() As Guid
		UpdateStatus("Obtaining device stocktake ID...", 0, 0)
		For Each cConfig In LoadDBConfig()
			If cConfig.Key = "CurrentStocktakeID" Then Return StringToGuid(cConfig.Value)
		Next
	End Function

	Public Overrides Sub SetStocktakeID(gStocktakeID As Guid)
		' REPLACE INTO, keyed on Key, inserts the row the first time and overwrites its value
		' afterwards.
		InsertUpdateDBConfig(New Config("CurrentStocktakeID", GuidToString(gStocktakeID)))
	End Sub

	''' <summary>
	''' Loads every stock level row just to count it.
	''' </summary>
	Public Overrides Function GetStockScanCount() As Integer
		Return LoadDBStockLevels.Count
	End Function

	Public Overrides Sub ClearStockLevels()
		UpdateStatus("Clearing device stock levels...", 0, 0)
		TruncateDBStockLevels()
	End Sub

	Public Overrides Sub ClearStockItems()
		UpdateStatus("Clearing device stock items...", 0, 0)
		TruncateDBStockItems()
	End Sub

	Public Overrides Sub ClearStockCodes()
		UpdateStatus("Clearing device stock codes...", 0, 0)
		TruncateDBStockCodes()
	End Sub

	''' <summary>
	''' Copies every stock level into the result list and marks each row as Uploaded in the file.
	''' Each update runs as its own statement outside a transaction.
	''' </summary>
	Public Overrides Function DownloadStockLevels() As List(Of StStockLevel)
		Dim lstStockLevel As New List(Of StStockLevel)

		UpdateStatus("Downloading stock scans...", 0, 0)

		For Each sdoStockLevel In LoadDBStockLevels()
			' The final False is passed for every row, whatever the row's stored Uploaded flag
			' was.
			lstStockLevel.Add(New StStockLevel(sdoStockLevel.LevelID, sdoStockLevel.User, sdoStockLevel.ItemID, sdoStockLevel.Location, sdoStockLevel.Timestamp, sdoStockLevel.Count, False))
			sdoStockLevel.Uploaded = True
			UpdateDBStockLevels(sdoStockLevel)
		Next

		Return lstStockLevel
	End Function

	''' <summary>
	''' Replaces the device's stock items completely: the table is emptied first, then rows are
	''' inserted in batches.
	''' </summary>
	Public Overrides Sub UploadStockItems(ByVal lstStockItemUpload As List(Of StStockItem))
		UpdateStatus("Preparing to upload stock items...", 0, lstStockItemUpload.Count)

		' The truncation runs outside the batch transactions, so a failure part way through leaves
		' only the batches already committed.
		TruncateDBStockItems()

		Dim intPosition As Integer
		Dim lstStockItemBatch As List(Of StStockItem)
		While intPosition < lstStockItemUpload.Count
			UpdateStatus("Uploading stock items..", intPosition, lstStockItemUpload.Count)
			' Takes up to SyncBatchSize rows starting at intPosition. With 2,500 items and a batch
			' size of 1,000, the ranges are 0–999, 1000–1999 and then Min(1000, 500) = 500 rows.
			lstStockItemBatch = lstStockItemUpload.GetRange(intPosition, Math.Min(Settings.SyncBatchSize, lstStockItemUpload.Count - intPosition))
			intPosition += lstStockItemBatch.Count
			' Each batch is its own transaction, so the inserts for a batch are committed
			' together.
			m_scConnection.BeginTransaction()
			For Each siStockItem In lstStockItemBatch
				InsertDBStockItems(New StockItems(siStockItem))
			Next
			m_scConnection.Commit()
		End While

		UpdateStatus("Uploading stock items...", intPosition, lstStockItemUpload.Count)

	End Sub

	''' <summary>
	''' Same truncate-then-batched-insert pattern as UploadStockItems, applied to the stock codes
	''' table.
	''' </summary>
	Public Overrides Sub UploadStockCodes(ByVal lstStockCodeUpload As List(Of StStockCode))
		UpdateStatus("Preparing to upload stock codes...", 0, lstStockCodeUpload.Count)

		TruncateDBStockCodes()

		Dim intPosition As Integer
		Dim lstStockCodeBatch As List(Of StStockCode)
		While intPosition < lstStockCodeUpload.Count
			UpdateStatus("Uploading stock codes..", intPosition, lstStockCodeUpload.Count)
			lstStockCodeBatch = lstStockCodeUpload.GetRange(intPosition, Math.Min(Settings.SyncBatchSize, lstStockCodeUpload.Count - intPosition))
			intPosition += lstStockCodeBatch.Count
			m_scConnection.BeginTransaction()
			For Each scStockCode In lstStockCodeBatch
				InsertDBStockCodes(New StockCodes(scStockCode))
			Next
			m_scConnection.Commit()
		End While

		UpdateStatus("Uploading stock codes...", intPosition, lstStockCodeUpload.Count)

	End Sub

	''' <summary>
	''' Same batched pattern; InsertDBProduct chooses the column list per row from the device type
	''' and the InfoFlags flag.
	''' </summary>
	Public Overrides Sub UploadProducts(ByVal lstProductUpload As List(Of SmProduct))
		UpdateStatus("Preparing to upload products...", 0, lstProductUpload.Count)

		TruncateDBProduct()

		Dim intPosition As Integer
		Dim lstProductBatch As List(Of SmProduct)
		While intPosition < lstProductUpload.Count
			UpdateStatus("Uploading products...", intPosition, lstProductUpload.Count)
			lstProductBatch = lstProductUpload.GetRange(intPosition, Math.Min(Settings.SyncBatchSize, lstProductUpload.Count - intPosition))
			intPosition += lstProductBatch.Count
			m_scConnection.BeginTransaction()
			For Each pProduct In lstProductBatch
				InsertDBProduct(New Product(pProduct))
			Next
			m_scConnection.Commit()
		End While

		UpdateStatus("Uploading products...", intPosition, lstProductUpload.Count)

	End Sub

	''' <summary>
	''' Same truncate-then-batched-insert pattern as the other uploads, applied to the barcode
	''' table.
	''' </summary>
	Public Overrides Sub UploadBarcodes(ByVal lstBarcodeUpload As List(Of SmBarcode))
		UpdateStatus("Preparing to upload barcodes...", 0, lstBarcodeUpload.Count)

		TruncateBarcode()

		Dim intPosition As Integer
		Dim lstBarcodeBatch As List(Of SmBarcode)
		While intPosition < lstBarcodeUpload.Count
			UpdateStatus("Uploading barcodes...", intPosition, lstBarcodeUpload.Count)
			lstBarcodeBatch = lstBarcodeUpload.GetRange(intPosition, Math.Min(Settings.SyncBatchSize, lstBarcodeUpload.Count - intPosition))
			intPosition += lstBarcodeBatch.Count
			m_scConnection.BeginTransaction()
			For Each bBarcode In lstBarcodeBatch
				InsertBarcode(New Barcode(bBarcode))
			Next
			m_scConnection.Commit()
		End While

		UpdateStatus("Uploading barcodes...", intPosition, lstBarcodeUpload.Count)

	End Sub

	''' <summary>
	''' Only records the timestamp; Complete sends it to the device after the database upload.
	''' </summary>
	Public Overrides Sub SetProductDataTimestamp(ByVal dtProductDataTimestamp As Date)
		m_blnSetProductDate = True
		m_dtNewProductDate = dtProductDataTimestamp
	End Sub

	''' <summary>
	''' Writes the 16 bytes of ToByteArray as 32 uppercase hex digits with no separators; a byte of
	''' 10 becomes "0A". StringToGuid reverses this.
	''' </summary>
	Private Shared Function GuidToString(ByVal gGuid As Guid) As String
		Dim sbBuilder As New StringBuilder

		' ToByteArray keeps the Guid's internal byte order, which differs from the hyphenated text
		' form for the first three groups. This text only round-trips through StringToGuid.
		For Each byByte In gGuid.ToByteArray()
			sbBuilder.Append(byByte.ToString("X2"))
		Next

		Return sbBuilder.ToString()
	End Function

	''' <summary>
	''' Accepts either the hyphenated standard form or the 32-digit form produced by GuidToString.
	''' </summary>
	Private Shared Function StringToGuid(ByVal strGuid As String) As Guid
		'Need to convert to hex numbers
		Dim lstBytes As New List(Of Byte)

		' Hyphenated text is parsed by Guid.Parse, which handles the standard form's byte order
		' itself.
		If strGuid.Contains("-") Then
			Return Guid.Parse(strGuid)
		Else
			' Reads two hex digits per step, so 32 digits yield 16 bytes in the same order
			' GuidToString wrote them.
			For intLoop As Integer = 0 To strGuid.Length - 1 Step 2
				lstBytes.Add(Byte.Parse(strGuid.Substring(intLoop, 2), Globalization.NumberStyles.HexNumber))
			Next
			' The Guid byte-array constructor needs exactly 16 bytes, so any other length throws
			' here.
			Return New Guid(lstBytes.ToArray)
		End If
	End Function

	''' <summary>
	''' Returns True if any column of the table matches the name, ignoring case. A table with no
	''' reported columns gives False.
	''' </summary>
	Private Function DoesFieldExist(ByVal strTable As String, ByVal strField As String) As Boolean
		For Each ciColumnInfo In m_scConnection.GetTableInfo(strTable)
			If ciColumnInfo.Name.Equals(strField, StringComparison.OrdinalIgnoreCase) Then Return True
		Next
		Return False
	End Function

	''' <summary>
	''' Key/value row of the config table; Key is the primary key that the REPLACE in
	''' InsertUpdateDBConfig conflicts on.
	''' </summary>
	<Table("DBConfig")> Private Class Config
		<PrimaryKey()>
		Public Property [Key] As String
		Public Property [Value] As String

		Public Sub New()
		End Sub

		Public Sub New(ByVal strKey As String, ByVal strValue As String)
			[Key] = strKey
			[Value] = strValue
		End Sub
	End Class

	Private Function LoadDBConfig() As List(Of Config)
		' Query maps each result column onto the Config property with the same name.
		Return m_scConnection.Query(Of Config)(String.Format("SELECT [Key], [Value] FROM [{0}]", m_strTableConfig))
	End Function

	Private Function InsertDBConfig(ByVal obj As Config) As Integer
		Return m_scConnection.Execute(String.Format("INSERT INTO [{0}] ([Key], [Value]) VALUES (?, ?)", m_strTableConfig), obj.Key, obj.Value)
	End Function

	Private Function UpdateDBConfig(ByVal obj As Config) As Integer
		Return m_scConnection.Execute(String.Format("UPDATE [{0}] SET [Value] = ? WHERE [Key] = ?", m_strTableConfig), obj.Value, obj.Key)
	End Function

	Private Function InsertUpdateDBConfig(ByVal obj As Config) As Integer
		' REPLACE INTO deletes any row with the same Key and inserts the new one, acting as an
		' upsert.
		Return m_scConnection.Execute(String.Format("REPLACE INTO [{0}] ([Key], [Value]) VALUES (?, ?)", m_strTableConfig), obj.Key, obj.Value)
	End Function

	Private Function DeleteDBConfig(ByVal obj As Config) As Integer
		Return m_scConnection.Execute(String.Format("DELETE FROM [{0}] WHERE [Key] = ?", m_strTableConfig), obj.Key)
	End Function

	Private Function TruncateDBConfig() As Integer
		Return m_scConnection.Execute(String.Format("DELETE FROM [{0}]", m_strTableConfig))
	End Function

	<Table("DBStockLevels")> Private Class StockLevels
		''' <summary>
		''' The table stores LevelID as text. The Column attribute maps that column to this proxy,
		''' whose getter and setter convert through GuidToString and StringToGuid.
		''' </summary>
		<PrimaryKey(), Column("LevelID")>
		Public Property LevelIDProxy As String
			Get
				Return GuidToString([LevelID])
			End Get
			Set(value As String)
				[LevelID] = StringToGuid(value)
			End Set
		End Property
		''' <summary>
		''' Ignored by the mapper so only the text proxy binds to the LevelID column; code works
		''' with this Guid form.
		''' </summary>
		<Ignore()> Public Property [LevelID] As Guid

		Public Property [User] As String
		Public Property [ItemID] As Integer
		Public Property [Location] As Integer
		Public Property [Count] As Integer
		Public Property [Timestamp] As Date
		Public Property [Uploaded] As Boolean

		Public Sub New()
		End Sub

		''' <summary>
		''' Uploaded is not copied, so a row built here starts with it False.
		''' </summary>
		Public Sub New(ByVal slStockLevel As StStockLevel)
			LevelID = slStockLevel.LevelID
			User = slStockLevel.User
			ItemID = slStockLevel.ItemID
			Location = slStockLevel.Location
			Count = slStockLevel.Count
			Timestamp = slStockLevel.Timestamp
		End Sub

	End Class

	''' <summary>
	''' The selected LevelID column fills LevelIDProxy, which sets LevelID through StringToGuid.
	''' </summary>
	Private Function LoadDBStockLevels() As List(Of StockLevels)
		Return m_scConnection.Query(Of StockLevels)(String.Format("SELECT [LevelID], [User], [ItemID], [Location], [Count], [Timestamp], [Uploaded] FROM [{0}]", m_strTableStockLevel))
	End Function

	Private Function InsertDBStockLevels(ByVal obj As StockLevels) As Integer
		Return m_scConnection.Execute(String.Format("INSERT INTO [{0}] ([LevelID], [User], [ItemID], [Location], [Count], [Timestamp], [Uploaded]) VALUES (?, ?, ?, ?, ?, ?, ?)", m_strTableStockLevel), obj.LevelIDProxy, obj.User, obj.ItemID, obj.Location, obj.Count, obj.Timestamp, obj.Uploaded)
	End Function

	Private Function UpdateDBStockLevels(ByVal obj As StockLevels) As Integer
		Return m_scConnection.Execute(String.Format("UPDATE [{0}] SET [User] = ?, [ItemID] = ?, [Location] = ?, [Count] = ?, [Timestamp] = ?, [Uploaded] = ? WHERE [LevelID] = ?", m_strTableStockLevel), obj.User, obj.ItemID, obj.Location, obj.Count, obj.Timestamp, obj.Uploaded, obj.LevelIDProxy)
	End Function

	Private Function InsertUpdateDBStockLevels(ByVal obj As StockLevels) As Integer
		Return m_scConnection.Execute(String.Format("REPLACE INTO [{0}] ([LevelID], [User], [ItemID], [Location], [Count], [Timestamp], [Uploaded]) VALUES (?, ?, ?, ?, ?, ?, ?)", m_strTableStockLevel), obj.LevelIDProxy, obj.User, obj.ItemID, obj.Location, obj.Count, obj.Timestamp, obj.Uploaded)
	End Function

	Private Function DeleteDBStockLevels(ByVal obj As StockLevels) As Integer
		Return m_scConnection.Execute(String.Format("DELETE FROM [{0}] WHERE [LevelID] = ?", m_strTableStockLevel), obj.LevelIDProxy)
	End Function

	Private Function TruncateDBStockLevels() As Integer
		Return m_scConnection.Execute(String.Format("DELETE FROM [{0}]", m_strTableStockLevel))
	End Function

	''' <summary>
	''' Row of the stock items table, keyed on ItemID; it is built from StStockItem only for
	''' inserting.
	''' </summary>
	<Table("DBStockItems")> Private Class StockItems
		<PrimaryKey()> Public Property [ItemID] As Integer
		Public Property [Code] As String
		Public Property [Description] As String
		Public Property [Price] As Decimal
		Public Property [IsPromotion] As Boolean

		Public Sub New()
		End Sub

		Public Sub New(ByVal siStockItem As StStockItem)
			ItemID = siStockItem.ItemID
			Code = siStockItem.Code
			Description = siStockItem.Description
			Price = siStockItem.Price
			IsPromotion = siStockItem.IsPromotion
		End Sub
	End Class

	Private Function LoadDBStockItems() As List(Of StockItems)
		Return m_scConnection.Query(Of StockItems)(String.Format("SELECT [ItemID], [Code], [Description], [Price], [IsPromotion] FROM [{0}]", m_strTableStockItems))
	End Function

	Private Function InsertDBStockItems(ByVal obj As StockItems) As Integer
		Return m_scConnection.Execute(String.Format("INSERT INTO [{0}] ([ItemID], [Code], [Description], [Price], [IsPromotion]) VALUES (?, ?, ?, ?, ?)", m_strTableStockItems), obj.ItemID, obj.Code, obj.Description, obj.Price, obj.IsPromotion)
	End Function

	Private Function UpdateDBStockItems(ByVal obj As StockItems) As Integer
		Return m_scConnection.Execute(String.Format("UPDATE [{0}] SET [Code] = ?, [Description] = ?, [Price] = ?, [IsPromotion] = ? WHERE [ItemID] = ?", m_strTableStockItems), obj.Code, obj.Description, obj.Price, obj.IsPromotion, obj.ItemID)
	End Function

	Private Function InsertUpdateDBStockItems(ByVal obj As StockItems) As Integer
		Return m_scConnection.Execute(String.Format("REPLACE INTO [{0}] ([ItemID], [Code], [Description], [Price], [IsPromotion]) VALUES (?, ?, ?, ?, ?)", m_strTableStockItems), obj.ItemID, obj.Code, obj.Description, obj.Price, obj.IsPromotion)
	End Function

	Private Function DeleteDBStockItems(ByVal obj As StockItems) As Integer
		Return m_scConnection.Execute(String.Format("DELETE FROM [{0}] WHERE [ItemID] = ?", m_strTableStockItems), obj.ItemID)
	End Function

	Private Function TruncateDBStockItems() As Integer
		Return m_scConnection.Execute(String.Format("DELETE FROM [{0}]", m_strTableStockItems))
	End Function

	''' <summary>
	''' Row of the stock codes table, keyed on CodeID; ItemID links a code to a stock item.
	''' </summary>
	<Table("DBStockCodes")> Private Class StockCodes
		<PrimaryKey()> Public Property [CodeID] As Integer

		Public Property [ItemID] As Integer
		Public Property [Code] As String

		Public Sub New()
		End Sub

		Public Sub New(ByVal scStockCode As StStockCode)
			CodeID = scStockCode.CodeID
			ItemID = scStockCode.ItemID
			Code = scStockCode.Code
		End Sub
	End Class

	Private Function LoadDBStockCodes() As List(Of StockCodes)
		Return m_scConnection.Query(Of StockCodes)(String.Format("SELECT [CodeID], [ItemID], [Code] FROM [{0}]", m_strTableStockCodes))
	End Function

	Private Function InsertDBStockCodes(ByVal obj As StockCodes) As Integer
		Return m_scConnection.Execute(String.Format("INSERT INTO [{0}] ([CodeID], [ItemID], [Code]) VALUES (?, ?, ?)", m_strTableStockCodes), obj.CodeID, obj.ItemID, obj.Code)
	End Function

	Private Function UpdateDBStockCodes(ByVal obj As StockCodes) As Integer
		Return m_scConnection.Execute(String.Format("UPDATE [{0}] SET [ItemID] = ?, [Code] = ? WHERE [CodeID] = ?", m_strTableStockCodes), obj.ItemID, obj.Code, obj.CodeID)
	End Function

	Private Function InsertUpdateDBStockCodes(ByVal obj As StockCodes) As Integer
		Return m_scConnection.Execute(String.Format("REPLACE INTO [{0}] ([CodeID], [ItemID], [Code]) VALUES (?, ?, ?)", m_strTableStockCodes), obj.CodeID, obj.ItemID, obj.Code)
	End Function

	Private Function DeleteDBStockCodes(ByVal obj As StockCodes) As Integer
		Return m_scConnection.Execute(String.Format("DELETE FROM [{0}] WHERE [CodeID] = ?", m_strTableStockCodes), obj.CodeID)
	End Function

	Private Function TruncateDBStockCodes() As Integer
		Return m_scConnection.Execute(String.Format("DELETE FROM [{0}]", m_strTableStockCodes))
	End Function

	''' <summary>
	''' Product row shared by all three product layouts; which columns are actually read or written
	''' depends on the SQL variant chosen in each helper.
	''' </summary>
	<Table("DBProduct")> Private Class Product
		<PrimaryKey()> Public Property [ProductCode] As String
		Public Property [Description] As String
		Public Property [StandardPrice] As Decimal
		Public Property [Condition] As String
		Public Property [PriceFlag] As String
		Public Property [CurrentPrice] As Nullable(Of Decimal)
		''' <summary>
		''' Ignored by the mapper; the PromoEndDate column binds to PromoEndDateProxy as whole
		''' seconds.
		''' </summary>
		<Ignore()> Public Property [PromoEndDate] As Nullable(Of Date)
		Public Property [InfoFlags] As String

		''' <summary>
		''' Stores PromoEndDate as seconds since 1970-01-01, or NULL when there is no date. One day
		''' after that base date stores as 86400.
		''' </summary>
		<Column("PromoEndDate")>
		Public Property [PromoEndDateProxy] As Nullable(Of Long)
			Get
				' The subtraction ignores DateTime.Kind, so no time-zone shift is applied, and
				' CLng rounds any fractional second.
				Return If([PromoEndDate].HasValue = True, CLng(([PromoEndDate].Value - New DateTime(1970, 1, 1)).TotalSeconds), New Nullable(Of Long)())
			End Get
			Set(value As Nullable(Of Long))
				' Reading adds the stored seconds back to the same base date, and a NULL column
				' gives an empty Nullable.
				[PromoEndDate] = If(value.HasValue = True, New Date(1970, 1, 1) + TimeSpan.FromSeconds(value.Value), New Nullable(Of Date)())
			End Set
		End Property

		Public Sub New()
		End Sub

		''' <summary>
		''' Copies every field, including InfoFlags, even when the target layout has no InfoFlags
		''' column.
		''' </summary>
		Public Sub New(ByVal pProduct As SmProduct)
			ProductCode = pProduct.ProductCode
			Description = pProduct.Description
			StandardPrice = pProduct.StandardPrice
			Condition = pProduct.Condition
			PriceFlag = pProduct.PriceFlag
			CurrentPrice = pProduct.CurrentPrice
			PromoEndDate = pProduct.PromoEndDate
			InfoFlags = pProduct.InfoFlags
		End Sub
	End Class

	''' <summary>
	''' ShelfLabelPrinterV2 names the price column Price, so it is aliased to StandardPrice for
	''' mapping. The other layouts differ only in whether InfoFlags exists.
	''' </summary>
	Private Function LoadDBProduct() As List(Of Product)
		If m_dtDeviceType = DeviceType.ShelfLabelPrinterV2 Then
			' Checked before m_blnHasInfoFlags because this layout always includes InfoFlags.
			Return m_scConnection.Query(Of Product)(String.Format("SELECT [ProductCode], [Description], [Price] AS 'StandardPrice', [Condition], [PriceFlag], [CurrentPrice], [PromoEndDate], [InfoFlags] FROM [{0}]", m_strTableProduct))
		ElseIf m_blnHasInfoFlags = True Then
			Return m_scConnection.Query(Of Product)(String.Format("SELECT [ProductCode], [Description], [StandardPrice], [Condition], [PriceFlag], [CurrentPrice], [PromoEndDate], [InfoFlags] FROM [{0}]", m_strTableProduct))
		Else
			Return m_scConnection.Query(Of Product)(String.Format("SELECT [ProductCode], [Description], [StandardPrice], [Condition], [PriceFlag], [CurrentPrice], [PromoEndDate] FROM [{0}]", m_strTableProduct))
		End If
	End Function

	''' <summary>
	''' Same three-way branch as LoadDBProduct; the V2 branch writes StandardPrice into the Price
	''' column.
	''' </summary>
	Private Function InsertDBProduct(ByVal obj As Product) As Integer
		If m_dtDeviceType = DeviceType.ShelfLabelPrinterV2 Then
			Return m_scConnection.Execute(String.Format("INSERT INTO [{0}] ([ProductCode], [Description], [Price], [Condition], [PriceFlag], [CurrentPrice], [PromoEndDate], [InfoFlags]) VALUES (?, ?, ?, ?, ?, ?, ?, ?)", m_strTableProduct), obj.ProductCode, obj.Description, obj.StandardPrice, obj.Condition, obj.PriceFlag, obj.CurrentPrice, obj.PromoEndDateProxy, obj.InfoFlags)
		ElseIf m_blnHasInfoFlags = True Then
			Return m_scConnection.Execute(String.Format("INSERT INTO [{0}] ([ProductCode], [Description], [StandardPrice], [Condition], [PriceFlag], [CurrentPrice], [PromoEndDate], [InfoFlags]) VALUES (?, ?, ?, ?, ?, ?, ?, ?)", m_strTableProduct), obj.ProductCode, obj.Description, obj.StandardPrice, obj.Condition, obj.PriceFlag, obj.CurrentPrice, obj.PromoEndDateProxy, obj.InfoFlags)
		Else
			Return m_scConnection.Execute(String.Format("INSERT INTO [{0}] ([ProductCode], [Description], [StandardPrice], [Condition], [PriceFlag], [CurrentPrice], [PromoEndDate]) VALUES (?, ?, ?, ?, ?, ?, ?)", m_strTableProduct), obj.ProductCode, obj.Description, obj.StandardPrice, obj.Condition, obj.PriceFlag, obj.CurrentPrice, obj.PromoEndDateProxy)
		End If
	End Function

	Private Function UpdateDBProduct(ByVal obj As Product) As Integer
		If m_dtDeviceType = DeviceType.ShelfLabelPrinterV2 Then
			Return m_scConnection.Execute(String.Format("UPDATE [{0}] SET [Description] = ?, [Price] = ?, [Condition] = ?, [PriceFlag] = ?, [CurrentPrice] = ?, [PromoEndDate] = ?, [InfoFlags] = ? WHERE [ProductCode] = ?", m_strTableProduct), obj.Description, obj.StandardPrice, obj.Condition, obj.PriceFlag, obj.CurrentPrice, obj.PromoEndDateProxy, obj.InfoFlags, obj.ProductCode)
		ElseIf m_blnHasInfoFlags = True Then
			Return m_scConnection.Execute(String.Format("UPDATE [{0}] SET [Description] = ?, [StandardPrice] = ?, [Condition] = ?, [PriceFlag] = ?, [CurrentPrice] = ?, [PromoEndDate] = ?, [InfoFlags] = ? WHERE [ProductCode] = ?", m_strTableProduct), obj.Description, obj.StandardPrice, obj.Condition, obj.PriceFlag, obj.CurrentPrice, obj.PromoEndDateProxy, obj.InfoFlags, obj.ProductCode)
		Else
			Return m_scConnection.Execute(String.Format("UPDATE [{0}] SET [Description] = ?, [StandardPrice] = ?, [Condition] = ?, [PriceFlag] = ?, [CurrentPrice] = ?, [PromoEndDate] = ? WHERE [ProductCode] = ?", m_strTableProduct), obj.Description, obj.StandardPrice, obj.Condition, obj.PriceFlag, obj.CurrentPrice, obj.PromoEndDateProxy, obj.ProductCode)
		End If
	End Function

	''' <summary>
	''' REPLACE variant of the same three layouts, keyed on ProductCode.
	''' </summary>
	Private Function InsertUpdateDBProduct(ByVal obj As Product) As Integer
		If m_dtDeviceType = DeviceType.ShelfLabelPrinterV2 Then
			Return m_scConnection.Execute(String.Format("REPLACE INTO [{0}] ([ProductCode], [Description], [Price], [Condition], [PriceFlag], [CurrentPrice], [PromoEndDate], [InfoFlags]) VALUES (?, ?, ?, ?, ?, ?, ?, ?)", m_strTableProduct), obj.ProductCode, obj.Description, obj.StandardPrice, obj.Condition, obj.PriceFlag, obj.CurrentPrice, obj.PromoEndDateProxy, obj.InfoFlags)
		ElseIf m_blnHasInfoFlags = True Then
			Return m_scConnection.Execute(String.Format("REPLACE INTO [{0}] ([ProductCode], [Description], [StandardPrice], [Condition], [PriceFlag], [CurrentPrice], [PromoEndDate], [InfoFlags]) VALUES (?, ?, ?, ?, ?, ?, ?, ?)", m_strTableProduct), obj.ProductCode, obj.Description, obj.StandardPrice, obj.Condition, obj.PriceFlag, obj.CurrentPrice, obj.PromoEndDateProxy, obj.InfoFlags)
		Else
			Return m_scConnection.Execute(String.Format("REPLACE INTO [{0}] ([ProductCode], [Description], [StandardPrice], [Condition], [PriceFlag], [CurrentPrice], [PromoEndDate]) VALUES (?, ?, ?, ?, ?, ?, ?)", m_strTableProduct), obj.ProductCode, obj.Description, obj.StandardPrice, obj.Condition, obj.PriceFlag, obj.CurrentPrice, obj.PromoEndDateProxy)
		End If
	End Function

	Private Function DeleteDBProduct(ByVal obj As Product) As Integer
		Return m_scConnection.Execute(String.Format("DELETE FROM [{0}] WHERE [ProductCode] = ?", m_strTableProduct), obj.ProductCode)
	End Function

	Private Function TruncateDBProduct() As Integer
		Return m_scConnection.Execute(String.Format("DELETE FROM [{0}]", m_strTableProduct))
	End Function

	''' <summary>
	''' Barcode-to-product link; Barcode is the key, so several barcodes can point at one
	''' ProductCode.
	''' </summary>
	<Table("DBBarcode")> Private Class Barcode
		<PrimaryKey()> Public Property [Barcode] As String
		Public Property [ProductCode] As String

		Public Sub New()
		End Sub

		Public Sub New(ByVal bBarcode As SmBarcode)
			[Barcode] = bBarcode.Barcode
			ProductCode = bBarcode.ProductCode
		End Sub
	End Class

	''' <summary>
	''' Query maps the Barcode and ProductCode result columns onto the matching properties.
	''' </summary>
	Private Function LoadBarcode() As List(Of Barcode)
		Return m_scConnection.Query(Of Barcode)(String.Format("SELECT [Barcode], [ProductCode] FROM [{0}]", m_strTableBarcode))
	End Function

	Private Function InsertBarcode(ByVal obj As Barcode) As Integer
		Return m_scConnection.Execute(String.Format("INSERT INTO [{0}] ([Barcode], [ProductCode]) VALUES (?, ?)", m_strTableBarcode), obj.Barcode, obj.ProductCode)
	End Function

	Private Function UpdateBarcode(ByVal obj As Barcode) As Integer
		Return m_scConnection.Execute(String.Format("UPDATE [{0}] SET [ProductCode] = ? WHERE [Barcode] = ?", m_strTableBarcode), obj.ProductCode, obj.Barcode)
	End Function

	Private Function InsertUpdateBarcode(ByVal obj As Barcode) As Integer
		' REPLACE INTO overwrites the ProductCode of an existing barcode or inserts a new row.
		Return m_scConnection.Execute(String.Format("REPLACE INTO [{0}] ([Barcode], [ProductCode]) VALUES (?, ?)", m_strTableBarcode), obj.Barcode, obj.ProductCode)
	End Function

	Private Function DeleteBarcode(ByVal obj As Barcode) As Integer
		Return m_scConnection.Execute(String.Format("DELETE FROM [{0}] WHERE [Barcode] = ?", m_strTableBarcode), obj.Barcode)
	End Function

	Private Function TruncateBarcode() As Integer
		Return m_scConnection.Execute(String.Format("DELETE FROM [{0}]", m_strTableBarcode))
	End Function

End Class
