''' <summary>
''' Runs one sync pass through a local or remote device-operations object and reports progress
''' through StatusUpdated.
''' </summary>
Public Class Sync

	Public Event StatusUpdated(sender As Object, e As StatusUpdatedEventArgs)

	Public Class StatusUpdatedEventArgs

		Inherits EventArgs

		Private _StatusText As String

		Private _Stage As Integer
		Private _StageMax As Integer

		Private _Progress As Integer
		Private _ProgressMax As Integer

		Public ReadOnly Property StatusText As String
			Get
				Return _StatusText
			End Get
		End Property

		Public ReadOnly Property Stage As Integer
			Get
				Return _Stage
			End Get
		End Property

		Public ReadOnly Property StageMax As Integer
			Get
				Return _StageMax
			End Get
		End Property

		Public ReadOnly Property Progress As Integer
			Get
				Return _Progress
			End Get
		End Property

		Public ReadOnly Property ProgressMax As Integer
			Get
				Return _ProgressMax
			End Get
		End Property

		Public Sub New(strStatusText As String)
			Me._StatusText = strStatusText
		End Sub

		Public Sub New(strStatusText As String, intStage As Integer, intStageMax As Integer, intProgress As Integer, intProgressMax As Integer)
			Me._StatusText = strStatusText

			Me._Stage = intStage
			Me._StageMax = intStageMax

			Me._Progress = intProgress
			Me._ProgressMax = intProgressMax
		End Sub

	End Class

	Private m_scClient As SyncClient

	Private m_strTempFile As String
	Public Property UseDatabaseDownload As Boolean
	Public Property SyncStocktake As Boolean = False
	Public Property SyncProducts As Boolean = False
	Public Property StocktakeFinalSync As Boolean = False
	Public Property DeviceType As DeviceType = DeviceType.Unknown

	Private WithEvents m_ssdoOperations As SyncDeviceOperations

	Private m_intStage As Integer
	Private m_intStageMax As Integer
	Private m_strPhaseStage As String

	Public Sub New(scClient As SyncClient)
		Me.m_scClient = scClient
	End Sub

	Private Sub m_ssdoOperations_StatusUpdated(sender As Object, e As SyncDeviceOperations.StatusEventArgs) Handles m_ssdoOperations.StatusUpdated
		' Text reads "Phase: (stage/max) detail", e.g. "Stocktake: (2/5) ..." when both stocktake
		' and products are synced. Stage comes from this class, progress from the device
		' operation.
		RaiseEvent StatusUpdated(Me, New StatusUpdatedEventArgs(Me.m_strPhaseStage & ": (" & Me.m_intStage & "/" & Me.m_intStageMax & ") " & e.StatusText, Me.m_intStage, Me.m_intStageMax, e.Progress, e.ProgressMax))
	End Sub

	''' <summary>
	''' Phases run in order: Init, Stocktake, Products, Finalize. Begin must come before any other
	''' device operation, and Complete comes last.
	''' </summary>
	Public Sub Process()
		m_intStage = 0
		m_intStageMax = 0
		If SyncStocktake Then
			' Every stocktake branch below advances m_intStage exactly three times and products
			' twice. Keep these totals in step if steps are added or removed.
			m_intStageMax += 3
		End If
		If SyncProducts Then
			m_intStageMax += 2
		End If

		m_strPhaseStage = "Init"
		If Me.UseDatabaseDownload Then
			m_ssdoOperations = New SyncDeviceOperationsLocal(m_scClient)
			m_ssdoOperations.Begin(Me.DeviceType)
		Else
			m_ssdoOperations = New SyncDeviceOperationsRemote(m_scClient)
			m_ssdoOperations.Begin(Me.DeviceType)
		End If

		' The phase name is set even when the phase is skipped, because it prefixes status text
		' from the device operations.
		m_strPhaseStage = "Stocktake"
		If SyncStocktake Then

			' Extract the delta stocktake scans

			Dim gLocalID As Guid
			Dim sil As List(Of Database.StStockItem)
			Dim scl As List(Of Database.StStockCode)

			' There are three scenarios here:
			'
			' 1. Final Sync. There is no delta and we reset the back office ID to 0
			' 2. Not a final sync, no stocktake in progress. We reset the back office ID to 0
			' 3. Not a final sync, stocktake in progress. We provide a delta sync and tell the back office of this device's ID.
			'
			' If we have scenario 1 or 2 and there is actually a stocktake in progress on tbe back office, then we simply
			' download any updated stock levels.
			'
			' If we have scenario 3, but the server ID does not match the back office ID then a stocktake has either just
			' started or stopped. If just started then we simply download the stock but don't send a delta. If stopped then
			' we show a warning, wait for the user to confirm, send all stock and last of all set the back office ID to 0

			If StocktakeFinalSync Then
				' A final sync sends no scans and presents no local stocktake, so it is handled
				' like having no local stocktake.
				gLocalID = Guid.Empty
				sil = New List(Of Database.StStockItem)
				scl = New List(Of Database.StStockCode)
			Else
				gLocalID = Me.GetCurrentLocalStocktake()
				' Only scans belonging to the current local stocktake are sent. With no local
				' stocktake this selects the rows whose StocktakeID is Guid.Empty.
				sil = (From si As Database.StStockItem In Database.Database.StStockItems Where si.StocktakeID = gLocalID Select si).ToList
				' Codes are limited to items of the local stocktake by joining on ItemID.
				scl = (From c In (From sc In Database.Database.StStockCodes Join si In Database.Database.StStockItems On sc.ItemID Equals si.ItemID
								 Where si.StocktakeID = gLocalID
								 Select sc, si) Select c.sc).ToList
			End If

			Dim gRemoteID As Guid = m_ssdoOperations.GetStocktakeID()

			' The four branches cover every pairing of empty and non-empty IDs. The last two are
			' reached only when both IDs are non-empty.
			If gRemoteID = Guid.Empty And gLocalID = Guid.Empty Then

				' No current stocktake, so clear all stock data from the mobile device
				m_ssdoOperations.ClearStockLevels()
				m_intStage += 1

				m_ssdoOperations.ClearStockItems()
				m_intStage += 1

				m_ssdoOperations.ClearStockCodes()
				m_intStage += 1
			ElseIf gRemoteID = Guid.Empty And gLocalID <> Guid.Empty Then

				' No current stocktake, but local stocktake, just delta sync the current stocktake scans
				m_ssdoOperations.ClearStockLevels()
				m_intStage += 1

				m_ssdoOperations.UploadStockItems(sil)
				m_intStage += 1

				m_ssdoOperations.UploadStockCodes(scl)
				m_intStage += 1

				' The stocktake ID is set last, after the scans are sent, so the device records it
				' only once the uploads have gone through.
				m_ssdoOperations.SetStocktakeID(gLocalID)
			ElseIf gRemoteID <> Guid.Empty And gLocalID = Guid.Empty Then

				' Current stocktake, but no local stocktake so let the user decide to flush this stocktake,
				' start counting items with a different stocktake

				Dim srResolution As frmSyncMismatch.ResolutionMethod = Me.CheckForSyncMismatch(gRemoteID, gLocalID)

				' Cancel leaves Process here, so neither the products phase nor Complete runs.
				Select Case srResolution
					Case frmSyncMismatch.ResolutionMethod.Cancel
						' User decied to cancel out of the sync entirely
						Exit Sub
					Case frmSyncMismatch.ResolutionMethod.Ignore
						' User decided to flush all stock, stocktake etc data (effectively waiting for the current stocktake to end before doing anything)
						m_ssdoOperations.ClearStockLevels()
						m_intStage += 1

						m_ssdoOperations.ClearStockItems()
						m_intStage += 1

						m_ssdoOperations.ClearStockCodes()
						m_intStage += 1

						' Stocktake will be started by the back once the device starts counting
						m_ssdoOperations.SetStocktakeID(Guid.Empty)
					Case frmSyncMismatch.ResolutionMethod.Proceed
						' User decided to proceed anyway: mark the device's stocktake uncompleted,
						' download the stock levels and clear the stock data on the device.
						SetStocktakeCompleted(gRemoteID, False)

						' We're unlikely to get an old stocktakeID to download previous stocktake levels and we're definately not going to duplicated scans.
						DownloadStockLevels()

						' The device's stock levels are cleared only after DownloadStockLevels has
						' imported them, so the counts are not lost.
						m_ssdoOperations.ClearStockLevels()
						m_intStage += 1

						m_ssdoOperations.ClearStockItems()
						m_intStage += 1

						m_ssdoOperations.ClearStockCodes()
						m_intStage += 1

						' Stocktake will be started by the back once the device starts counting
						m_ssdoOperations.SetStocktakeID(Guid.Empty)
				End Select
			ElseIf gRemoteID <> gLocalID Then

				' gRemoteID <> gLocalID

				' Current stocktake differs from the local stocktake so let the user decide how to resolve it

				Dim srResolution As frmSyncMismatch.ResolutionMethod = Me.CheckForSyncMismatch(gRemoteID, gLocalID)

				Select Case srResolution
					Case frmSyncMismatch.ResolutionMethod.Cancel
						' User decied to cancel out of the sync entirely
						Exit Sub
					Case frmSyncMismatch.ResolutionMethod.Ignore
						' User decided to flush stocklevels table only
						m_ssdoOperations.ClearStockLevels()
						m_intStage += 1

						m_ssdoOperations.UploadStockItems(sil)
						m_intStage += 1

						m_ssdoOperations.UploadStockCodes(scl)
						m_intStage += 1

						m_ssdoOperations.SetStocktakeID(gLocalID)
					Case frmSyncMismatch.ResolutionMethod.Proceed
						' User decided to proceed anyway: mark the device's stocktake uncompleted,
						' download the stock levels and send the local scans.
						SetStocktakeCompleted(gRemoteID, False)

						' We're unlikely to get an old stocktakeID to download previous stocktake levels and we're definately not going to duplicated scans.
						DownloadStockLevels()

						m_ssdoOperations.ClearStockLevels()
						m_intStage += 1

						m_ssdoOperations.UploadStockItems(sil)
						m_intStage += 1

						m_ssdoOperations.UploadStockCodes(scl)
						m_intStage += 1

						m_ssdoOperations.SetStocktakeID(gLocalID)
				End Select

			Else

				' gRemoteID =  gLocalID

				' Same stocktake on the server and locally, download all stock
				' and upload existing stocktake changes
				Me.DownloadStockLevels()
				' DownloadStockLevels stands as the first of the three stages here, where the
				' other branches clear stock levels.
				m_intStage += 1

				m_ssdoOperations.UploadStockItems(sil)
				m_intStage += 1

				m_ssdoOperations.UploadStockCodes(scl)
				m_intStage += 1

			End If
		End If

		m_strPhaseStage = "Products"
		If SyncProducts Then
			m_ssdoOperations.UploadProducts(Database.Database.SmProducts.ToList)
			m_intStage += 1

			m_ssdoOperations.UploadBarcodes(Database.Database.SmBarcodes.ToList)
			m_intStage += 1

			' The product data timestamp is set after products and barcodes are uploaded.
			m_ssdoOperations.SetProductDataTimestamp(Database.Database.Settings.LastStockFilesImportTimestamp)
		End If

		m_strPhaseStage = "Finalize"
		m_ssdoOperations.Complete()
	End Sub

	Private Function CheckForSyncMismatch(gRemoteStocktakeID As Guid, gLocalStocktakeID As Guid) As frmSyncMismatch.ResolutionMethod

		'are there any scans in the mobile device to upload?
		If (Me.m_ssdoOperations.GetStockScanCount() > 0) Then
			'yes there are...

			' Does the stocktake exist on the server? This is important and figuring it out is a little awkward
			' if we get no result from GetStocktake then the stocktake does not exist and this device may
			' be out of date. If we delete the local stock data then the user may have lost stock scans.
			' If we do nothing then the device may be waiting for a stocktake to end when really, it doesn't exist.

			If Me.StocktakeExists(gRemoteStocktakeID) Then
				' Stocktake exists on the server, what is its status?
				If Me.StocktakeCompleted(gRemoteStocktakeID) Then

					' Stocktake already completed: display a warning and let the user decide

					Using frm As New frmSyncMismatch
						frm.Mismatch = frmSyncMismatch.MismatchType.Completed
						frm.ShowDialog()

						' Resolution is read before the Using block disposes the form.
						Return frm.Resolution

					End Using
				Else

					' Not completed, no checks then
					Return frmSyncMismatch.ResolutionMethod.Proceed

				End If
			Else
				Using frm As New frmSyncMismatch
					frm.Mismatch = frmSyncMismatch.MismatchType.NotFound
					frm.ShowDialog()

					Return frm.Resolution

				End Using
			End If
		Else

			Return frmSyncMismatch.ResolutionMethod.Proceed

		End If

	End Function

	Private Function StocktakeExists(gStocktakeID As Guid) As Boolean

		Return (Database.Database.GetStocktake(gStocktakeID) IsNot Nothing)

	End Function

	Private Function StocktakeCompleted(gStocktakeID As Guid) As Boolean

		Dim stStocktake As Database.StStocktake = Database.Database.GetStocktake(gStocktakeID)

		' An unknown stocktake counts as not completed.
		If stStocktake Is Nothing Then
			Return False
		Else
			Return stStocktake.Completed
		End If

	End Function

	Private Sub SetStocktakeCompleted(gStocktakeID As Guid, blnCompleted As Boolean)

		Dim stStocktake As Database.StStocktake = Database.Database.GetStocktake(gStocktakeID)

		' For an unknown ID nothing is changed or saved.
		If stStocktake IsNot Nothing Then
			stStocktake.Completed = blnCompleted
			Using sqlConnection = New SqlClient.SqlConnection(modMain.Settings.ConnectionString)
				sqlConnection.Open()
				Database.Database.Save(sqlConnection)
				sqlConnection.Close()
			End Using
		End If

	End Sub

	Private Sub DownloadStockLevels()

		Dim StockLevels As List(Of Database.StStockLevel) = Me.m_ssdoOperations.DownloadStockLevels()

		' Progress 0 of 0 carries no measurable progress for this step.
		RaiseEvent StatusUpdated(Me, New StatusUpdatedEventArgs("Importing stock scans...", m_intStage, m_intStageMax, 0, 0))

		' Stock levels are matched by LevelID. An existing row is overwritten field by field, and
		' an unmatched one is added.
		For Each sl As Database.StStockLevel In StockLevels

			Dim slLocal As Database.StStockLevel = Database.Database.GetStockLevel(sl.LevelID)

			If slLocal IsNot Nothing Then
				slLocal.LevelID = sl.LevelID
				slLocal.User = sl.User
				slLocal.ItemID = sl.ItemID
				slLocal.Location = sl.Location
				slLocal.Timestamp = sl.Timestamp
				slLocal.Count = sl.Count
			Else
				Database.Database.StStockLevels.Add(sl)
			End If
		Next

		' A single save after the loop writes all imported levels together. It still runs when
		' nothing was downloaded.
		Using sqlConnection = New SqlClient.SqlConnection(modMain.Settings.ConnectionString)
			sqlConnection.Open()
			Database.Database.Save(sqlConnection)
			sqlConnection.Close()
		End Using

	End Sub

	Private Function GetCurrentLocalStocktake() As Guid

		'Get the cuurent, uncompleted and active stocktake ID

		Dim stStocktake As Database.StStocktake

		Try
			' If several active, uncompleted stocktakes exist, the first in collection order is
			' used.
			stStocktake = (From s As Database.StStocktake In Database.Database.StStocktakes Where s.Active = True AndAlso s.Completed = False Select s).FirstOrDefault()
			If stStocktake Is Nothing Then
				Return Guid.Empty
			Else
				Return stStocktake.StocktakeID
			End If
		Catch ex As Exception
			Return Guid.Empty
		End Try

	End Function

End Class
