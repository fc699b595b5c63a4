' Runs and reports data syncs between the main form and the selected device, and keeps the device
' panel, the menus and the status bar in step with that device and the app mode. SyncDevice locks
' the UI, sets m_blnExecuting and queues a background task. The task calls UpdateStocktake and/or
' UpdateProducts, which both go through ProcessSync to drive one Sync pass over a SyncClient.
' StocktakeSync_StatusUpdated turns that pass's stage events into a progress value out of 10000.
' On success or failure the task's callbacks clear m_blnExecuting and refresh the UI, and
' UpdateDeviceMenus reads that flag to decide which sync items may be enabled.
Imports DalreLia.Sync

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Does nothing, with no message, when the device is null, not present or not available.
    ''' blnProducts is not read here; product syncing is decided inside the task from the device
    ''' type, the app mode and blnFinal.
    ''' </summary>
    Private Sub SyncDevice(ByVal dDevice As Device, ByVal blnFinal As Boolean, ByVal blnStocktake As Boolean, ByVal blnProducts As Boolean)
        ' Check the device is available.
        If (Not dDevice Is Nothing) AndAlso dDevice.Present AndAlso dDevice.Available Then
            ' Disable UI.
            mnuFileStockManagement.Enabled = False
            ' The completion callbacks do not set this back themselves. UpdateDeviceMenus
            ' re-enables it whenever a device is still selected.
            mnuDevice.Enabled = False
            dlbDevices.Enabled = False
            TaskScheduler.Enabled = False

            ' Set executing state.
            m_blnExecuting = True

            ' Must follow the flag change, so the sync and config items are greyed out while the
            ' task runs.
            UpdateDeviceMenus()

            ' Three delegates are passed: the sync work, a handler for normal completion, and a
            ' handler that takes the exception. Both handlers restore the same UI state, so a
            ' change to one should be copied to the other.
            BackgroundTasks.EnqueueTask(
                Sub()
                    ' This starts False and stays False for devices without stocktake support, or
                    ' when no stocktake sync was asked for. The final product push below therefore
                    ' follows only a successful stocktake update.
                    Dim blnCompletedOK As Boolean

                    ' Only stocktake-capable types enter here; for any other type a stocktake
                    ' request is skipped without error.
                    If blnStocktake AndAlso (dDevice.DeviceType = DeviceType.StocktakeScanner OrElse dDevice.DeviceType = DeviceType.StocktakeScannerV2 OrElse dDevice.DeviceType = DeviceType.CombinedStocktakeShelfLabel) Then
                        ' Check that the stocktake is valid.
                        If Not (m_sStocktake Is Nothing) AndAlso m_sStocktake.Current Then
                            blnCompletedOK = UpdateStocktake(dDevice, m_sStocktake, blnFinal, blnStocktake)

                            If Not blnCompletedOK Then Throw New Exception("Error updating stocktake in device")
                        Else
                            Throw New InvalidOperationException("Unable to view stocktake content")
                        End If
                    End If

                    ' Products are pushed either to a product-capable device in StockManagement
                    ' mode, or after a successful final stocktake sync. For example, a
                    ' CombinedStocktakeShelfLabel device in Stocktake mode with blnFinal set gets
                    ' its stocktake and then its products in one task.
                    If ((dDevice.DeviceType = DeviceType.ShelfLabelPrinter OrElse dDevice.DeviceType = DeviceType.ShelfLabelPrinterV2 _
                         OrElse dDevice.DeviceType = DeviceType.PriceCheckKiosk OrElse dDevice.DeviceType = DeviceType.CombinedStocktakeShelfLabel) _
                        AndAlso m_ameAppMode = AppModeEnum.StockManagement) OrElse (blnCompletedOK AndAlso blnFinal) Then
                        ' For plain stocktake scanners reached through a final sync, this returns
                        ' True without contacting the device.
                        blnCompletedOK = UpdateProducts(dDevice)

                        If Not blnCompletedOK Then Throw New Exception("Error updating product list in device")
                    End If
                End Sub,
                Sub()
                    ' Enable UI.
                    mnuFileStockManagement.Enabled = True
                    dlbDevices.Enabled = True
                    TaskScheduler.Enabled = True

                    ' Leave executing state.
                    m_blnExecuting = False

                    UpdateDeviceMenus()
                    PopulateStocktakeGrid()
                    UpdateProductList()
                End Sub,
                Sub(ex As Exception)
                    ' Collects the message of the exception and of every inner exception,
                    ' outermost first, so the dialog shows the whole chain of causes.
                    Dim lsExceptions As New Generic.List(Of String)
                    Dim ex2 As Exception = ex
                    Do While Not ex2 Is Nothing
                        lsExceptions.Add(ex2.Message)
                        ex2 = ex2.InnerException
                    Loop

                    ' Display the exception.
                    MsgBox("Error syncing with device." & vbCrLf & vbCrLf & String.Join(vbCrLf, lsExceptions), MsgBoxStyle.Critical)

                    ' Enable UI.
                    mnuFileStockManagement.Enabled = True
                    dlbDevices.Enabled = True
                    TaskScheduler.Enabled = True

                    ' Leave executing state.
                    m_blnExecuting = False

                    UpdateDeviceMenus()
                    PopulateStocktakeGrid()
                    UpdateProductList()
                End Sub)
        End If
    End Sub

    ''' <summary>
    ''' The stocktake argument is not passed on; the Sync pass works out the stocktake data for
    ''' itself.
    ''' </summary>
    Private Function UpdateStocktake(ByVal dDevice As Device, ByVal sStocktake As Database.StStocktake, ByVal blnFinal As Boolean, ByVal blnStocktake As Boolean) As Boolean
        Return ProcessSync(dDevice, blnStocktake, False, blnFinal)
    End Function

    Private Function UpdateProducts(ByVal dDevice As Device) As Boolean
        ' Stocktake scanners hold no product tables: only product devices take products.
        If dDevice.DeviceType = DeviceType.StocktakeScanner OrElse dDevice.DeviceType = DeviceType.StocktakeScannerV2 Then Return True
        ' A products-only pass: stocktake off and not final.
        Return ProcessSync(dDevice, False, True, False)
    End Function

    ''' <summary>
    ''' One Sync pass with the device, as modMain.StartSyncingToDevices runs it; a failure is raised
    ''' to SyncDevice's error callback.
    ''' </summary>
    Private Function ProcessSync(ByVal dDevice As Device, ByVal blnStocktake As Boolean, ByVal blnProducts As Boolean, ByVal blnFinal As Boolean) As Boolean
        ' The Using block disposes the client connection even when Process throws.
        Using oClient As New SyncClient(dDevice.SyncEndpoint, dDevice.DeviceType)
            oClient.UseDataCompression = Settings.SyncUseCompression

            Dim oSyncManager As New Sync(oClient)

            AddHandler oSyncManager.StatusUpdated, AddressOf StocktakeSync_StatusUpdated

            Try
                ' Database download is turned on only for the three stocktake-capable device
                ' types, the same set that SyncDevice and UpdateDeviceMenus test.
                oSyncManager.UseDatabaseDownload = (dDevice.DeviceType = DeviceType.StocktakeScanner OrElse dDevice.DeviceType = DeviceType.StocktakeScannerV2 OrElse dDevice.DeviceType = DeviceType.CombinedStocktakeShelfLabel)
                oSyncManager.SyncStocktake = blnStocktake
                oSyncManager.SyncProducts = blnProducts
                oSyncManager.StocktakeFinalSync = blnFinal
                oSyncManager.DeviceType = dDevice.DeviceType

                ' Any failure in the pass escapes as an exception, so the True below is returned
                ' only after Process completes.
                oSyncManager.Process()
            Finally
                ' Removed in Finally so that a failed pass leaves no handler attached to the
                ' discarded Sync object.
                RemoveHandler oSyncManager.StatusUpdated, AddressOf StocktakeSync_StatusUpdated
            End Try
        End Using

        Return True
    End Function

    ''' <summary>
    ''' Each stage gets an equal share of the bar, and progress inside the current stage fills that
    ''' share. For Stage 1 of StageMax 4 with Progress 50 of 100, the value is 0.25 + 0.5 × 0.25 =
    ''' 0.375, reported as 3750 of 10000.
    ''' </summary>
    Private Sub StocktakeSync_StatusUpdated(ByVal sender As Object, ByVal e As StatusUpdatedEventArgs)
        Dim sngProgress As Single

        If e.StageMax > 0 Then
            sngProgress = CType(e.Stage, Single) / CType(e.StageMax, Single)

            Dim sngStageProgress As Single = 1.0F / CType(e.StageMax, Single)

            If e.ProgressMax > 0 Then
                sngProgress += (CType(e.Progress, Single) / CType(e.ProgressMax, Single)) * sngStageProgress
            End If
        Else
            ' With no stage count, the bar is reset to zero instead of dividing by zero.
            sngProgress = 0
        End If

        ' The clamp keeps the value at 10000 when Stage reaches StageMax and the in-stage share
        ' pushes the sum past 1.
        BackgroundTasks.SetStatus(e.StatusText, CInt(Math.Min(sngProgress * 10000, 10000)), 10000)
    End Sub

    Private Sub UpdateDeviceInfo()
        ' Update the UI to match the current device.
        Dim dDevice As Device = dlbDevices.SelectedDevice
        If Not dDevice Is Nothing Then
            lblDeviceName.Text = dDevice.MachineName
            ' The "D" format gives the 32 hex digits in hyphenated groups, upper-cased here.
            lblDeviceID.Text = dDevice.DeviceID.ToString("D").ToUpper
            If Not dDevice.Version Is Nothing Then
                lblDeviceVersion.Text = dDevice.Version.ToString
            Else
                lblDeviceVersion.Text = "-"
            End If
            If Not dDevice.SyncEndpoint Is Nothing AndAlso Not dDevice.SyncEndpoint.Address Is Nothing Then
                lblDeviceIPAddress.Text = dDevice.SyncEndpoint.Address.ToString
            Else
                lblDeviceIPAddress.Text = "-"
            End If
            ' For a Guid, Nothing is Guid.Empty, so this means the device holds no stocktake.
            If dDevice.CurrentStocktakeID = Nothing Then
                lblDeviceStocktake.Text = "-"
            ElseIf Not m_sStocktake Is Nothing AndAlso dDevice.CurrentStocktakeID = m_sStocktake.StocktakeID Then
                lblDeviceStocktake.Text = "Current"
            Else
                lblDeviceStocktake.Text = "Differs"
            End If
            ' For a Date, Nothing is DateTime.MinValue, so any real timestamp passes this test.
            If dDevice.ProductDataTimestamp > Nothing Then
                lblDeviceStockDate.Text = dDevice.ProductDataTimestamp.ToString("dd/MM/yyyy")
            Else
                lblDeviceStockDate.Text = "-"
            End If
        Else
            lblDeviceName.Text = "-"
            lblDeviceID.Text = "-"
            lblDeviceVersion.Text = "-"
            lblDeviceIPAddress.Text = "-"
            lblDeviceStocktake.Text = "-"
            lblDeviceStockDate.Text = "-"
        End If
    End Sub

    ''' <summary>
    ''' A negative step or maximum switches the bar to marquee style for work of unknown length. The
    ''' step must not exceed the maximum, or setting Value throws.
    ''' </summary>
    Private Sub UpdateStatus(ByVal blnDoingWork As Boolean, ByVal strStatus As String, ByVal intProgressStep As Integer, ByVal intProgressMax As Integer)
        If blnDoingWork Then
            tsslStatus.Visible = True
            tsslStatus.Text = strStatus

            If intProgressStep >= 0 AndAlso intProgressMax >= 0 Then
                tspbProgress.Style = ProgressBarStyle.Continuous
                tspbProgress.Maximum = intProgressMax
                tspbProgress.Value = intProgressStep
                tspbProgress.Visible = True
            Else
                tspbProgress.Style = ProgressBarStyle.Marquee
                tspbProgress.Visible = True
            End If
        Else
            tsslStatus.Text = String.Empty
            tspbProgress.Visible = False
        End If
    End Sub

    Private Sub UpdateDeviceMenus()
        Dim dDevice As Device = dlbDevices.SelectedDevice
        If Not dDevice Is Nothing Then
            ' A configured device can be deleted but not imported, and an unconfigured one the
            ' reverse.
            If dDevice.Configured Then
                mnuDeviceImport.Enabled = False
                mnuDeviceDelete.Enabled = True
            Else
                mnuDeviceImport.Enabled = True
                mnuDeviceDelete.Enabled = False
            End If

            Dim blnSupportsStocktake, blnSupportsProducts, blnHasOutstandingStocktake As Boolean

            If dDevice.Present AndAlso dDevice.Available AndAlso Not m_blnExecuting Then
                blnSupportsStocktake = (dDevice.DeviceType = DeviceType.StocktakeScanner OrElse dDevice.DeviceType = DeviceType.StocktakeScannerV2 OrElse dDevice.DeviceType = DeviceType.CombinedStocktakeShelfLabel)
                blnSupportsProducts = (dDevice.DeviceType = DeviceType.ShelfLabelPrinter OrElse dDevice.DeviceType = DeviceType.ShelfLabelPrinterV2 OrElse dDevice.DeviceType = DeviceType.PriceCheckKiosk OrElse dDevice.DeviceType = DeviceType.CombinedStocktakeShelfLabel)
                ' A device counts as having an outstanding stocktake when it carries a stocktake
                ' ID while the loaded stocktake is already completed. That blocks further ordinary
                ' stocktake updates but still allows the final one.
                blnHasOutstandingStocktake = (dDevice.CurrentStocktakeID <> Guid.Empty AndAlso Not (m_sStocktake Is Nothing) AndAlso m_sStocktake.Completed)
            Else
                blnSupportsStocktake = False
                blnSupportsProducts = False
                blnHasOutstandingStocktake = False
            End If

            ' Activate the menu items that are relevant to the device.
            If dDevice.Present AndAlso dDevice.Available AndAlso Not m_blnExecuting Then
                ' Every sync item also requires data to be available and the matching app mode, so
                ' each device type exposes only the syncs that SyncDevice can act on in the
                ' current mode.
                mnuDeviceUpdateStocktake.Enabled = (m_btmTaskManager.DataAvailable AndAlso blnSupportsStocktake AndAlso Not blnHasOutstandingStocktake AndAlso m_ameAppMode = AppModeEnum.Stocktake)
                mnuDeviceUpdateStocktakeFinal.Enabled = (m_btmTaskManager.DataAvailable AndAlso blnSupportsStocktake AndAlso m_ameAppMode = AppModeEnum.Stocktake)
                mnuDeviceUpdateProducts.Enabled = (m_btmTaskManager.DataAvailable AndAlso blnSupportsProducts AndAlso m_ameAppMode = AppModeEnum.StockManagement)
                mnuDeviceEditConfig.Enabled = True
                mnuDeviceExit.Enabled = True
            Else
                mnuDeviceUpdateStocktake.Enabled = False
                mnuDeviceUpdateStocktakeFinal.Enabled = False
                mnuDeviceUpdateProducts.Enabled = False
                mnuDeviceEditConfig.Enabled = False
                mnuDeviceExit.Enabled = False
            End If

            mnuDevice.Enabled = True
        Else
            mnuDeviceImport.Enabled = False
            mnuDeviceDelete.Enabled = False
            mnuDeviceUpdateStocktake.Enabled = False
            mnuDeviceUpdateStocktakeFinal.Enabled = False
            mnuDeviceUpdateProducts.Enabled = False
            mnuDeviceEditConfig.Enabled = False
            mnuDeviceExit.Enabled = False
            mnuDevice.Enabled = False
        End If

        ' Update the menus.
        mnuDeviceContextImport.Enabled = mnuDeviceImport.Enabled
        mnuDeviceContextDelete.Enabled = mnuDeviceDelete.Enabled
        mnuDeviceContextUpdateStocktake.Enabled = mnuDeviceUpdateStocktake.Enabled
        mnuDeviceContextUpdateStocktakeFinal.Enabled = mnuDeviceUpdateStocktakeFinal.Enabled
        mnuDeviceContextUpdateProducts.Enabled = mnuDeviceUpdateProducts.Enabled
        mnuDeviceContextEditConfig.Enabled = mnuDeviceEditConfig.Enabled
        mnuDeviceContextExit.Enabled = mnuDeviceExit.Enabled
        cmsDeviceContext.Enabled = mnuDevice.Enabled

        ' Update status.
        tsslLastImport.Text = "Product list " & Database.Database.Settings.LastStockFilesImportTimestamp.ToString("dd/MM/yyyy")
    End Sub

    ''' <summary>
    ''' The device list is told the mode first. A mode not listed below leaves menus, panels and
    ''' caption unchanged.
    ''' </summary>
    Private Sub UpdateAppMode()
        dlbDevices.CurrentAppMode = m_ameAppMode

        Select Case m_ameAppMode
            Case AppModeEnum.StockManagement
                mnuViewStockManagement.Checked = True
                mnuViewStocktake.Checked = False
                mnuStocktake.Visible = False
                mnuReports.Visible = False
                ' The panel being shown is docked to fill before becoming visible; the other panel
                ' is only hidden, keeping its own dock setting.
                pnlStockManagement.Dock = DockStyle.Fill
                pnlStockManagement.Visible = True
                pnlStocktake.Visible = False
                Text = "Valtatia Product Manager - Stock Management"

            Case AppModeEnum.Stocktake
                mnuViewStockManagement.Checked = False
                mnuViewStocktake.Checked = True
                mnuStocktake.Visible = True
                mnuReports.Visible = True
                pnlStocktake.Dock = DockStyle.Fill
                pnlStocktake.Visible = True
                pnlStockManagement.Visible = False
                Text = "Valtatia Product Manager - Stocktake"

        End Select
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Releases the designer's component container only on an explicit dispose. The base
            ' class is disposed in Finally, so it runs even if that step throws.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
