' Routes the main form's menu, device list, filter box, background task and import monitor events
' into the form's refresh methods. The product grid is rebuilt by filtering the in-memory product
' and barcode collections into a binding list. Stocktake handlers open modal dialogs and, on OK,
' change the active stocktake and then call UpdateForm followed by PopulateStocktakeGrid. The two
' report handlers join stock items to stock levels for the open stocktake, fill a typed data table
' and pass it to the report viewer. Handlers share form state: m_ameAppMode, m_blProducts,
' m_blnUpdateAvailable and m_sStocktake.
Imports System.ComponentModel
Imports DalreLia.Database

Partial Public Class frmMain
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Device menu items are recomputed on every click, so they match the current selection and data
  ''' state at that moment.
  ''' </summary>
  Private Sub mnuDevice_Click(sender As Object, e As EventArgs) Handles mnuDevice.Click
    UpdateDeviceMenus()
  End Sub

  ''' <summary>
  ''' The mode field is set first and UpdateAppMode takes no argument, so the field is how the new
  ''' mode reaches it; the same holds for the stocktake handler below.
  ''' </summary>
  Private Sub mnuViewStockManagement_Click(sender As Object, e As EventArgs) Handles mnuViewStockManagement.Click
    m_ameAppMode = AppModeEnum.StockManagement
    UpdateAppMode()
  End Sub

  Private Sub mnuViewStocktake_Click(sender As Object, e As EventArgs) Handles mnuViewStocktake.Click
    m_ameAppMode = AppModeEnum.Stocktake
    UpdateAppMode()
  End Sub

  Private Sub cmsDeviceContext_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsDeviceContext.Opening
    UpdateDeviceMenus()
  End Sub

  ''' <summary>
  ''' The product errors item is enabled only while background data is available; device menus are
  ''' refreshed as well.
  ''' </summary>
  Private Sub m_btmTaskManager_DataAvailableChanged(sender As Object, e As BackgroundTaskManager.DataAvailableChangedEventArgs) Handles m_btmTaskManager.DataAvailableChanged

    UpdateDeviceMenus()
    mnuFileStockManagementProductErrors.Enabled = BackgroundTasks.DataAvailable
  End Sub

  Private Sub m_btmTaskManager_StatusChanged(sender As Object, e As BackgroundTaskManager.StatusChangedEventArgs) Handles m_btmTaskManager.StatusChanged
    UpdateStatus(e.DoingWork, e.Status, e.ProgressStep, e.ProgressMax)
  End Sub

  ''' <summary>
  ''' A new selection refreshes both the info panel and the menus, while a change of the selected
  ''' device's details below refreshes only the info panel.
  ''' </summary>
  Private Sub dlbDevices_SelectedIndexChanged(sender As Object, e As EventArgs) Handles dlbDevices.SelectedIndexChanged
    UpdateDeviceInfo()
    UpdateDeviceMenus()
  End Sub

  Private Sub dlbDevices_SelectedDeviceDetailsChanged(sender As Object, e As EventArgs) Handles dlbDevices.SelectedDeviceDetailsChanged
    UpdateDeviceInfo()
  End Sub

  Private Sub dlbDevices_DeviceDocked(sender As Object, e As DeviceListBox.DeviceDockedEventArgs) Handles dlbDevices.DeviceDocked

  End Sub

  Private Sub scOuterContainer_SplitterMoved(sender As Object, e As SplitterEventArgs) Handles scOuterContainer.SplitterMoved
    ' The splitter position is saved on every move, not only on close; the designer's position,
    ' set before the form has a handle, is not a move and would overwrite the saved one.
    If Not IsHandleCreated Then Return
    Settings.SplitterDistance = e.SplitX
    Settings.SaveSettings()
  End Sub

  ''' <summary>
  ''' New files reported by the monitor are checked against the database so the update notice in the
  ''' status bar appears or hides.
  ''' </summary>
  Private Sub m_imImportMonitor_Available(sender As Object, e As EventArgs) Handles m_imImportMonitor.Available
    UpdateNotificationState()
  End Sub

  Private Sub mnuFileStockManagementImportNow_Click(sender As Object, e As EventArgs) Handles mnuFileStockManagementImportNow.Click
    StartImportProductData()
  End Sub

  ''' <summary>
  ''' The import only starts on OK; the two files chosen in the dialog are passed and the last two
  ''' arguments are left as Nothing.
  ''' </summary>
  Private Sub mnuFileStockManagementManualImport_Click(sender As Object, e As EventArgs) Handles mnuFileStockManagementManualImport.Click

    Using frm As New frmManualImport

      If frm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        StartImportProductData(frm.ProductsFile, frm.BarcodesFile, Nothing, Nothing)
      End If

    End Using

  End Sub

  Private Sub mnuFileStockManagementProductErrors_Click(sender As Object, e As EventArgs) Handles mnuFileStockManagementProductErrors.Click

    Using frm As New frmProductCheck
      frm.ShowDialog(Me)
    End Using

  End Sub

  Private Sub butFilterApply_Click(sender As Object, e As EventArgs) Handles butFilterApply.Click
    UpdateProductList()
  End Sub

  ''' <summary>
  ''' Enter applies the filter like the Apply button; marking the key handled keeps the carriage
  ''' return from the text box's default handling. The barcode and description boxes below do the
  ''' same.
  ''' </summary>
  Private Sub txtFilterProductCode_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtFilterProductCode.KeyPress
    If e.KeyChar = vbCr Then
      e.Handled = True
      UpdateProductList()
    End If
  End Sub

  Private Sub txtFilterBarcode_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtFilterBarcode.KeyPress
    If e.KeyChar = vbCr Then
      e.Handled = True
      UpdateProductList()
    End If
  End Sub

  Private Sub txtFilterDescription_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtFilterDescription.KeyPress
    If e.KeyChar = vbCr Then
      e.Handled = True
      UpdateProductList()
    End If
  End Sub

  ''' <summary>
  ''' The field is cleared first; when no data is available it stays Nothing and the grid is not
  ''' rebound, so the grid keeps its previous binding.
  ''' </summary>
  Public Sub UpdateProductList()

    m_blProducts = Nothing

    If BackgroundTasks.DataAvailable Then
      m_blProducts = CreateDisplayData()
      ugProducts.SetDataBinding(m_blProducts, Nothing, True)
    End If

  End Sub

  ''' <summary>
  ''' Builds one DisplayProduct per product, keyed by product code, then attaches barcodes. Code and
  ''' barcode filters are case-sensitive substring matches; description matching is case-insensitive
  ''' because both sides are upper-cased. Empty filter boxes mean no filter. Without a barcode
  ''' filter, products with no barcodes stay with an empty list. With barcode filter "123", a
  ''' product with "5012345" and "999" keeps only "5012345", and a product whose barcodes all fail
  ''' is removed. Barcodes for products not in the dictionary are skipped.
  ''' </summary>
  Private Function CreateDisplayData() As BindingList(Of DisplayProduct)

    Dim dctDisplayProducts As New Dictionary(Of String, DisplayProduct)
    Dim lsDisplayProducts As List(Of DisplayProduct)
    Dim strProductCode As String = Nothing
    Dim strDescription As String = Nothing
    Dim strBarcode As String = Nothing

    If Not String.IsNullOrEmpty(txtFilterProductCode.Text) Then
      strProductCode = txtFilterProductCode.Text
    End If

    If Not String.IsNullOrEmpty(txtFilterDescription.Text) Then
      strDescription = txtFilterDescription.Text.ToUpper()
    End If

    If Not String.IsNullOrEmpty(txtFilterBarcode.Text) Then
      strBarcode = txtFilterBarcode.Text
    End If

    ' With neither text filter set, every product is added without checking.
    If (strProductCode Is Nothing AndAlso strDescription Is Nothing) Then

      For Each smpProduct As SmProduct In Database.Database.SmProducts
        dctDisplayProducts.Add(smpProduct.ProductCode, New DisplayProduct(smpProduct))
      Next

    Else

      For Each smpProduct As SmProduct In Database.Database.SmProducts
        If (strProductCode Is Nothing OrElse smpProduct.ProductCode.Contains(strProductCode)) Then
          If (strDescription Is Nothing OrElse smpProduct.Description.ToUpper.Contains(strDescription)) Then
            dctDisplayProducts.Add(smpProduct.ProductCode, New DisplayProduct(smpProduct))
          End If
        End If
      Next

    End If

    If (strBarcode Is Nothing) Then

      For Each smbBarcode As SmBarcode In Database.Database.SmBarcodes
        If (dctDisplayProducts.ContainsKey(smbBarcode.ProductCode)) Then
          dctDisplayProducts(smbBarcode.ProductCode).Barcodes.Add(smbBarcode.Barcode)
        End If
      Next

    Else

      For Each smbBarcode As SmBarcode In Database.Database.SmBarcodes
        If (smbBarcode.Barcode.Contains(strBarcode)) Then
          If (dctDisplayProducts.ContainsKey(smbBarcode.ProductCode)) Then
            dctDisplayProducts(smbBarcode.ProductCode).Barcodes.Add(smbBarcode.Barcode)
          End If
        End If
      Next

    End If

    lsDisplayProducts = dctDisplayProducts.Values.ToList

    ' Only with a barcode filter can an empty barcode list mean the product failed the filter, so
    ' only then are such products dropped.
    If strBarcode IsNot Nothing Then
      lsDisplayProducts.RemoveAll(Function(dpProduct As DisplayProduct) dpProduct.Barcodes.Count = 0)
    End If

    Return New BindingList(Of DisplayProduct)(lsDisplayProducts)

  End Function

  ''' <summary>
  ''' Compares the newest file dates seen by the import monitor with the last stock file import
  ''' timestamp and the latest stocktake date held in the database; each newer side adds its name to
  ''' the label.
  ''' </summary>
  Public Sub UpdateNotificationState()

    Dim blnStockNeedsUpdate As Boolean
    Dim blnStocktakeNeedsUpdate As Boolean
    Dim lsTypes As New List(Of String)

    Try

      If m_imImportMonitor.LatestStockDate > Database.Database.Settings.LastStockFilesImportTimestamp Then
        blnStockNeedsUpdate = True
        lsTypes.Add("Stock List")
      End If

      If m_imImportMonitor.LatestStocktakeDate > Database.Database.GetLatestStocktakeDate() Then
        blnStocktakeNeedsUpdate = True
        lsTypes.Add("Stocktake")
      End If

      m_blnUpdateAvailable = blnStockNeedsUpdate OrElse blnStocktakeNeedsUpdate

      ' The text is built even when nothing is newer; with both newer it reads "Update Available
      ' (Stock List, Stocktake)", and with neither it is "Update Available ()" but hidden by the
      ' next line.
      tsslUpdateAvailable.Text = "Update Available (" & String.Join(", ", lsTypes) & ")"
      tsslUpdateAvailable.Visible = m_blnUpdateAvailable

    Catch

    End Try

  End Sub

  Private Sub mnuFileImport_Click(sender As Object, e As EventArgs) Handles mnuFileImport.Click

    Using frm As New frmImport

      If frm.ShowDialog(Me) = DialogResult.OK Then
        ' The notice is refreshed before anything else because a completed import can change the
        ' latest stocktake date it compares against; the form and grid are refreshed whether or
        ' not the user selects the stocktake.
        UpdateNotificationState()

        If MsgBox("Do you want to select the imported stocktake?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Select Stocktake") = MsgBoxResult.Yes Then
          SetActiveStocktake(frm.StocktakeID)
        End If

        UpdateForm()
        PopulateStocktakeGrid()

      End If

    End Using

  End Sub

  Private Sub mnuFileExport_Click(sender As Object, e As EventArgs) Handles mnuFileExport.Click

    ' Nothing happens when no stocktake is open. A completed stocktake exports without a prompt;
    ' otherwise any answer other than No proceeds. Form and grid are refreshed after the dialog
    ' whatever its result, since exporting can mark the stocktake completed.
    If m_sStocktake IsNot Nothing Then

      If m_sStocktake.Completed OrElse MsgBox("WARNINIG: Exporting the currently open stocktake will mark it as completed. Once a stocktake is complete, no new data can be added or edited. Are you sure you with to export?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, "Export Stocktake") <> MsgBoxResult.No Then

        Using frm As New frmExport
          frm.StocktakeID = m_sStocktake.StocktakeID
          frm.ShowDialog(Me)
        End Using

        UpdateForm()
        PopulateStocktakeGrid()

      End If
    End If

  End Sub

  Private Sub mnuStocktakeSelect_Click(sender As Object, e As EventArgs) Handles mnuStocktakeSelect.Click

    Using frm As New frmSelectStocktake

      If frm.ShowDialog(Me) = DialogResult.OK Then
        SetActiveStocktake(frm.StocktakeID)
        UpdateForm()
        PopulateStocktakeGrid()
      End If

    End Using

  End Sub

  Private Sub mnuStocktakeUnlock_Click(sender As Object, e As EventArgs) Handles mnuStocktakeUnlock.Click

    ' Unlocking needs both the confirmation and a successful admin dialog; the stocktake is
    ' fetched again by the open ID, marked incomplete and saved through a fresh connection. If the
    ' lookup returns Nothing, nothing is saved or refreshed.
    If MsgBox("In order to enable editing of the stocktake, it must be marked as incomplete. Are you sure you want to unlock this stocktake?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Unlock Stocktake") = MsgBoxResult.Yes Then

      Using frm As New frmAuthenticateAdmin

        If frm.ShowDialog(Me) = DialogResult.OK Then
          Dim sStocktake As StStocktake = Database.Database.GetStocktake(m_sStocktake.StocktakeID)
          If sStocktake IsNot Nothing Then
            sStocktake.Completed = False
            Using sqlConn As New SqlClient.SqlConnection(Settings.ConnectionString)
              sqlConn.Open()
              Database.Database.Save(sqlConn)
              sqlConn.Close()
            End Using
            UpdateForm()
            PopulateStocktakeGrid()
          End If
        End If

      End Using

    End If

  End Sub

  Private Sub mnuReportsStockLevelsItem_Click(sender As Object, e As EventArgs) Handles mnuReportsStockLevelsItem.Click

    ' The inner group sums counts per item across all locations, so 3 at one location and 5 at
    ' another give 8. The join keeps only items with at least one level row, limited to the open
    ' stocktake. The query runs when enumerated inside the Try, so query errors reach the message
    ' box.
    Dim qryCounts = From si In Database.Database.StStockItems Join sl In (From sl In Database.Database.StStockLevels Group By sl.ItemID Into Count = Sum(sl.Count)) On si.ItemID Equals sl.ItemID Where si.StocktakeID = m_sStocktake.StocktakeID Select si.Code, si.Description, si.Price, si.IsPromotion, si.FreezeQuantity, sl.Count

    Using dtReport As New StockReportItem.StockItemsDataTable

      Try

        For Each recRec In qryCounts

          dtReport.AddStockItemsRow(recRec.Code, recRec.Description, recRec.Price, recRec.IsPromotion, recRec.FreezeQuantity, recRec.Count)

        Next

        Using frm As New frmReport
          frm.ReportFile = "Reports\rptStockReportItem.rpt"
          frm.ReportData = dtReport
          frm.ShowDialog(Me)
        End Using
      Catch ex As Exception
        MsgBox("Error creating report." & ControlChars.NewLine & ControlChars.NewLine & ex.GetType.Name & ": " & ex.Message, MsgBoxStyle.Critical, "Report Failure")
      End Try

    End Using

  End Sub

  Private Sub mnuReportsStockLevelsLocationItem_Click(sender As Object, e As EventArgs) Handles mnuReportsStockLevelsLocationItem.Click

    ' Gives one row per stock level rather than per item. Rows are ordered by location then item
    ' here, and then re-sorted by location with ItemLocationComparer, which decides the final
    ' location order. Timestamps are converted to local time for display.
    Dim qryCounts = From si In Database.Database.StStockItems Join sl In Database.Database.StStockLevels On si.ItemID Equals sl.ItemID Where si.StocktakeID = m_sStocktake.StocktakeID Order By sl.Location, si.ItemID Select si.Code, si.Description, si.Price, si.IsPromotion, si.FreezeQuantity, sl.Location, sl.User, sl.Timestamp, sl.Count

    Using dtReport As New StockReportLocationItem.ReportDataTable

      Try

        For Each recRec In qryCounts.OrderBy(Function(rec) rec.Location, New ItemLocationComparer)

          dtReport.AddReportRow(recRec.Code, recRec.Description, recRec.Price, recRec.IsPromotion, recRec.FreezeQuantity, recRec.Location, recRec.Timestamp.ToLocalTime, recRec.Count, recRec.User)

        Next

        Using frm As New frmReport
          frm.ReportFile = "Reports\rptStockReportLocationItem.rpt"
          frm.ReportData = dtReport
          frm.ShowDialog(Me)
        End Using
      Catch ex As Exception
        MsgBox("Error creating report." & ControlChars.NewLine & ControlChars.NewLine & ex.GetType.Name & ": " & ex.Message, MsgBoxStyle.Critical, "Report Failure")
      End Try

    End Using

  End Sub

End Class
