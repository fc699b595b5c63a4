' Main window of the stocktake and device-management tool. On load it restores the splitter
' position, attaches the shared file monitor and background task manager, loads the active
' stocktake, and then refreshes the mode, grid, notifications, device menus, status and product
' list. Menu handlers close or exit the program, edit settings and reload the database, and act on
' the device selected in dlbDevices. Device actions configure or unconfigure it through Discovery,
' push stocktake or product data with SyncDevice, open a type-specific configuration dialog, or
' shut down the device application over a SyncClient. The two longer device handlers set
' m_blnExecuting for the duration of the device call and call UpdateDeviceMenus after each change
' to it.
Imports InTheHand.Net.Sockets
Imports InTheHand.Net
Imports InTheHand.Net.Bluetooth
Imports System.Threading
Imports System.IO
Imports System.Net.NetworkInformation

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declared WithEvents so the form can handle its events; it is not created here but assigned
    ''' from the shared BackgroundTasks object during Load.
    ''' </summary>
    Private WithEvents m_btmTaskManager As BackgroundTaskManager
    ''' <summary>
    ''' Also WithEvents, and likewise taken from the shared FileMonitor object in Load rather than
    ''' constructed by the form.
    ''' </summary>
    Private WithEvents m_imImportMonitor As ImportMonitor

#Region " Properties "

    ''' <summary>
    ''' True only while the edit-config or device-exit handler is talking to a device; both handlers
    ''' reset it to False afterwards and refresh the device menus.
    ''' </summary>
    Private m_blnExecuting As Boolean
    Private m_blProducts As System.ComponentModel.BindingList(Of DisplayProduct)
    ''' <summary>
    ''' Holds the stocktake returned by Database.GetActiveStocktake when the form loads.
    ''' </summary>
    Private m_sStocktake As DalreLia.Database.StStocktake
    ''' <summary>
    ''' A new, empty dsScanData is created at load; nothing shown here fills it.
    ''' </summary>
    Private m_dsStocktakeData As dsScanData
    Private m_blnUpdateAvailable As Boolean
    ''' <summary>
    ''' Set to StockManagement at load, immediately before UpdateAppMode is called.
    ''' </summary>
    Private m_ameAppMode As AppModeEnum

#End Region

    Private components As System.ComponentModel.IContainer

    Friend WithEvents txtFilterCodeDescription As System.Windows.Forms.TextBox
    Friend WithEvents butRefresh As System.Windows.Forms.Button
    Friend WithEvents lblFilterCodeDescription As System.Windows.Forms.Label
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsslCurrentStocktake As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents mnuStocktake As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuStocktakeSelect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuStocktakeUnlock As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuReports As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuReportsStockLevels As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuReportsStockLevelsItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuReportsStockLevelsLocationItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuReportsStockLevelsItemLocation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuReportsCountedBays As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuReportsStockVariance As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuReportsStockVarianceCode As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuReportsStockVarianceCount As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuReportsStockVarianceValue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuReportsZeroCount As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileImport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileExport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileStockManagement As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileStockManagementImportNow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileStockManagementManualImport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileStockManagementProductErrors As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsslUpdateAvailable As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents mnuDeviceContextUpdateStocktake As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeviceContextUpdateProducts As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeviceContextUpdateStocktakeFinal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuDeviceUpdateStocktake As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeviceUpdateStocktakeFinal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuDeviceUpdateProducts As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblDeviceStocktake As System.Windows.Forms.Label

    Public Sub New()
        InitializeComponent()
    End Sub

#Region " Form Methods "

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Set our splitter distance to what's defined in settings
        scOuterContainer.SplitterDistance = Settings.SplitterDistance

        ' Set our import monitor
        m_imImportMonitor = FileMonitor

        ' get our most recent stocktake
        m_sStocktake = Database.Database.GetActiveStocktake
        ' The dataset is created before UpdateForm and PopulateStocktakeGrid run later in this
        ' method.
        m_dsStocktakeData = New dsScanData

        ' The mode is assigned first so that UpdateAppMode acts on a known value.
        m_ameAppMode = AppModeEnum.StockManagement
        UpdateAppMode()

        ' Update the form
        UpdateForm()

        ' populate our stocktake grid
        PopulateStocktakeGrid()

        ' Update our notifications
        UpdateNotificationState()

        ' Update our background task properly
        m_btmTaskManager = BackgroundTasks
        UpdateDeviceMenus()

        ' Reads the manager's current state directly, so the status bar reflects any work already
        ' under way when the form opens.
        UpdateStatus(m_btmTaskManager.DoingWork, m_btmTaskManager.Status, m_btmTaskManager.ProgressStep, m_btmTaskManager.ProgressMax)

        ' List our products
        UpdateProductList()

        ' Enable and disable menu items
        mnuFileStockManagementProductErrors.Enabled = BackgroundTasks.DataAvailable

    End Sub

#End Region

#Region " Menu "

#Region " File "

    ''' <summary>
    ''' Closes only this form, whereas Exit ends the whole application behind a password check.
    ''' </summary>
    Private Sub mnuFileClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuFileClose.Click
        Close()
    End Sub

#End Region

#Region " Import "

#End Region

#Region " Export "

#End Region

#Region " Stock Management "

#End Region

    ''' <summary>
    ''' If authentication fails or is cancelled, nothing happens and the application keeps running.
    ''' </summary>
    Private Sub mnuFileExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuFileExit.Click
        If frmPassword.Authenticate(Me) Then
            Application.Exit()
        End If
    End Sub

#End Region

#Region " Settings "

    ''' <summary>
    ''' The database is reloaded only when the settings dialog returns OK; cancelling leaves the
    ''' loaded data untouched.
    ''' </summary>
    Private Sub mnuSettingsConfiguration_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuSettingsConfiguration.Click
        If frmPassword.Authenticate(Me) Then
            Using fForm As New frmSettings
                If fForm.ShowDialog(Me) = DialogResult.OK Then
                    ' Force a reload of the database
                    StartLoadDatabase()
                End If
            End Using
        End If
    End Sub

#End Region

#Region " Devices "

    ''' <summary>
    ''' Serves both the main menu and the context menu; when no device is selected the click does
    ''' nothing.
    ''' </summary>
    Private Sub mnuDeviceImport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuDeviceImport.Click, mnuDeviceContextImport.Click
        If dlbDevices.SelectedDevice IsNot Nothing Then
            ' Start our configuration process
            Discovery.ConfigureDevice(dlbDevices.SelectedDevice)
        End If
    End Sub

    ''' <summary>
    ''' Because AndAlso evaluates left to right, the password prompt appears before the selection is
    ''' checked, so the user can be asked to authenticate even when no device is selected.
    ''' </summary>
    Private Sub mnuDeviceDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuDeviceDelete.Click, mnuDeviceContextDelete.Click
        If frmPassword.Authenticate(Me) AndAlso dlbDevices.SelectedDevice IsNot Nothing Then
            Discovery.UnconfigureDevice(dlbDevices.SelectedDevice.DeviceID)
        End If
    End Sub

    ''' <summary>
    ''' Only the three stocktake scanner types are synced; any other device type falls through the
    ''' Select without doing anything. The call differs from the final-stocktake handler only in its
    ''' first SyncDevice argument.
    ''' </summary>
    Private Sub mnuDeviceContextUpdateStocktake_Click(sender As Object, e As EventArgs) Handles mnuDeviceUpdateStocktake.Click, mnuDeviceContextUpdateStocktake.Click
        Select Case dlbDevices.SelectedDevice.DeviceType
            Case DeviceType.StocktakeScanner,
                DeviceType.CombinedStocktakeShelfLabel,
                DeviceType.StocktakeScannerV2
                SyncDevice(dlbDevices.SelectedDevice, False, True, False)
        End Select
    End Sub

    ''' <summary>
    ''' Same as the stocktake update above, except that the first SyncDevice argument is True.
    ''' </summary>
    Private Sub mnuDeviceContextUpdateStocktakeFinal_Click(sender As Object, e As EventArgs) Handles mnuDeviceUpdateStocktakeFinal.Click, mnuDeviceContextUpdateStocktakeFinal.Click
        Select Case dlbDevices.SelectedDevice.DeviceType
            Case DeviceType.StocktakeScanner,
                DeviceType.CombinedStocktakeShelfLabel,
                DeviceType.StocktakeScannerV2
                SyncDevice(dlbDevices.SelectedDevice, True, True, False)
        End Select
    End Sub

    ''' <summary>
    ''' Sends product data with the third SyncDevice flag set. CombinedStocktakeShelfLabel appears
    ''' in this list and in the stocktake lists, so that device type accepts both kinds of update.
    ''' </summary>
    Private Sub mnuDeviceContextUpdateProducts_Click(sender As Object, e As EventArgs) Handles mnuDeviceUpdateProducts.Click, mnuDeviceContextUpdateProducts.Click
        Select Case dlbDevices.SelectedDevice.DeviceType
            Case DeviceType.ShelfLabelPrinter,
                DeviceType.ShelfLabelPrinterV2,
                DeviceType.CombinedStocktakeShelfLabel,
                DeviceType.PriceCheckKiosk
                SyncDevice(dlbDevices.SelectedDevice, False, False, True)
        End Select
    End Sub

    Private Sub mnuDeviceEditConfig_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuDeviceEditConfig.Click, mnuDeviceContextEditConfig.Click
        Dim oDevice As Device

        ' Ensure we have a valid, present and available device
        oDevice = dlbDevices.SelectedDevice
        ' The device must be selected, present and available before anything is attempted;
        ' otherwise the handler does nothing and leaves the flag and menus as they are.
        If oDevice IsNot Nothing AndAlso oDevice.Present AndAlso oDevice.Available Then

            If frmPassword.Authenticate(Me) Then
                Try
                    ' The flag is raised and the menus are refreshed before the device is
                    ' contacted, so the menus are updated while the dialog is open.
                    m_blnExecuting = True

                    UpdateDeviceMenus()

                    Select Case oDevice.DeviceType
                        ' Each branch creates its own SyncClient and disposes it together with the
                        ' dialog. Stocktake-only scanner types have no branch here, so for them
                        ' only the flag toggling and menu refreshes happen.
                        Case DeviceType.PriceCheckKiosk
                            ' Create our sync client
                            Using scClient As New SyncClient(oDevice.SyncEndpoint, oDevice.DeviceType)

                                ' Show the form
                                Using fForm As New frmDeviceConfigPriceCheck
                                    fForm.SyncClient = scClient
                                    fForm.ShowDialog(Me)

                                End Using
                            End Using

                        Case DeviceType.ShelfLabelPrinter, DeviceType.ShelfLabelPrinterV2
                            ' Create our sync client
                            Using scClient As New SyncClient(oDevice.SyncEndpoint, oDevice.DeviceType)

                                ' Show the form
                                Using fForm As New frmDeviceConfigLabelPrinter
                                    fForm.SyncClient = scClient
                                    fForm.ShowDialog(Me)

                                End Using
                            End Using
                        ' The combined device reuses the label-printer configuration form that the
                        ' shelf label printer types use.
                        Case DeviceType.CombinedStocktakeShelfLabel
                            ' Create our sync client
                            Using scClient As New SyncClient(oDevice.SyncEndpoint, oDevice.DeviceType)

                                ' Show the form
                                Using fForm As New frmDeviceConfigLabelPrinter
                                    fForm.SyncClient = scClient
                                    fForm.ShowDialog(Me)

                                End Using
                            End Using

                    End Select


                Catch ex As Exception
                    ' Any exception from creating the client or running the dialog is shown to the
                    ' user here instead of being propagated.
                    MsgBox("Error communicating with device." & ControlChars.NewLine & ControlChars.NewLine & ex.Message, MsgBoxStyle.Critical)
                End Try

            End If

            ' Runs whether or not authentication succeeded, as long as the device guard passed, so
            ' a failed password still triggers a menu refresh.
            m_blnExecuting = False
            UpdateDeviceMenus()

        End If

    End Sub
    ''' <summary>
    ''' Shuts down the application running on the selected device; according to the prompt, it can
    ''' only be restarted from the device itself.
    ''' </summary>
    Private Sub mnuDeviceExit_Click(sender As Object, e As EventArgs) Handles mnuDeviceExit.Click, mnuDeviceContextExit.Click

        Dim oDevice As Device

        ' Ensure we have a valid, present and available device
        oDevice = dlbDevices.SelectedDevice
        If oDevice IsNot Nothing AndAlso oDevice.Present AndAlso oDevice.Available Then

            ' The user must confirm before the password prompt; answering No skips both the
            ' password prompt and the device call.
            If MsgBox("Are you sure you want to close the application on the device?" & ControlChars.NewLine & ControlChars.NewLine & "Application can only be restarted from the device itself.", MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                If frmPassword.Authenticate(Me) Then
                    Try
                        m_blnExecuting = True

                        UpdateDeviceMenus()

                        ' Create our sync client
                        Using scClient As New SyncClient(oDevice.SyncEndpoint, oDevice.DeviceType)

                            ' Ask the box to kill the Application
                            scClient.KillApplication()

                        End Using
                    Catch ex As Exception
                        MsgBox("Error communicating with device." & ControlChars.NewLine & ControlChars.NewLine & ex.Message, MsgBoxStyle.Critical)
                    End Try

                End If

                ' The reset happens inside the confirmation branch, after either a completed call
                ' or a reported error.
                m_blnExecuting = False
            End If

        End If

        ' Runs on every path, including when no usable device is selected or the user declined the
        ' prompt.
        UpdateDeviceMenus()

    End Sub

#End Region

End Class
