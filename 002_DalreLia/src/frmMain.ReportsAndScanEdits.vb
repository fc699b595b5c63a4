' Builds and shows the stock variance and zero-count reports, records office count adjustments
' made from the scans grid, and switches which stocktake is active. The report handlers copy query
' results into a typed data table and pass it to frmReport together with a report layout path.
' Both grid handlers follow one pattern: add a StStockLevel to Database.Database.StStockLevels,
' save through a newly opened SqlConnection, then mirror the change into m_dsStocktakeData so the
' grid updates without a reload. m_sStocktake is the shared current stocktake that the grid,
' reports and menu state all depend on.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports DalreLia.Database
Imports Infragistics.Win.UltraWinGrid

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Member Variables"

#End Region

    ''' <summary>
    ''' Opens the variance filter and, only on OK, builds the count-ordered variance report from
    ''' GetVarianceData using the filter's count and value thresholds.
    ''' </summary>
    Private Sub mnuReportsStockVarianceCount_Click(sender As Object, e As EventArgs) Handles mnuReportsStockVarianceCount.Click

        Using frmVarianceFilter As New frmVarianceFilter

            If (frmVarianceFilter.ShowDialog = DialogResult.OK) Then

                Using StockReportDataset As New StockReportVariance.StockItemsDataTable

                    Try

                        ' Failures while fetching rows or showing the report land in the Catch
                        ' below as a message box, and the data table is still disposed by its
                        ' Using block.
                        For Each VarianceDataItem As VarianceData In GetVarianceData(frmVarianceFilter.VarianceCount, frmVarianceFilter.VarianceValue)

                            StockReportDataset.AddStockItemsRow(VarianceDataItem.Code, VarianceDataItem.Description, VarianceDataItem.Price, VarianceDataItem.IsPromotion, VarianceDataItem.FreezeQuantity, VarianceDataItem.Location, VarianceDataItem.Count, VarianceDataItem.VarianceCount, VarianceDataItem.VarianceValue, VarianceDataItem.AbsoluteVarianceCount, VarianceDataItem.AbsoluteVarianceValue)

                        Next

                        Using frmReport As New frmReport

                            frmReport.ReportFile = "Reports\rptStockReportVarianceCount.rpt"
                            frmReport.ReportData = StockReportDataset
                            frmReport.ShowDialog(Me)

                        End Using

                    Catch ex As Exception

                        MsgBox("Error creating report." & ControlChars.NewLine & ControlChars.NewLine & ex.GetType.Name & ": " & ex.Message, MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, "Report Failure")

                    End Try

                End Using

            End If

        End Using

    End Sub

    ''' <summary>
    ''' Mirrors the count report handler but loads the value report layout, so both share the same
    ''' rows and thresholds.
    ''' </summary>
    Private Sub mnuReportsStockVarianceValue_Click(sender As Object, e As EventArgs) Handles mnuReportsStockVarianceValue.Click

        Using frmVarianceFilter As New frmVarianceFilter

            If (frmVarianceFilter.ShowDialog(Me) = DialogResult.OK) Then

                Using StockReportDataset As New StockReportVariance.StockItemsDataTable

                    Try

                        For Each VarianceDataItem As VarianceData In GetVarianceData(frmVarianceFilter.VarianceCount, frmVarianceFilter.VarianceValue)

                            StockReportDataset.AddStockItemsRow(VarianceDataItem.Code, VarianceDataItem.Description, VarianceDataItem.Price, VarianceDataItem.IsPromotion, VarianceDataItem.FreezeQuantity, VarianceDataItem.Location, VarianceDataItem.Count, VarianceDataItem.VarianceCount, VarianceDataItem.VarianceValue, VarianceDataItem.AbsoluteVarianceCount, VarianceDataItem.AbsoluteVarianceValue)

                        Next

                        Using frmReport As New frmReport

                            frmReport.ReportFile = "Reports\rptStockReportVarianceValue.rpt"
                            frmReport.ReportData = StockReportDataset
                            frmReport.ShowDialog(Me)

                        End Using

                    Catch ex As Exception

                        MsgBox("Error creating report." & ControlChars.NewLine & ControlChars.NewLine & ex.GetType.Name & ": " & ex.Message, MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, "Report Failure")

                    End Try


                End Using

            End If

        End Using

    End Sub

    Private Sub mnuReportsZeroCount_Click(sender As Object, e As EventArgs) Handles mnuReportsZeroCount.Click

        ' Sums every stock level row per ItemID, adjustments included, so office corrections count
        ' toward the total; the stocktake filter is applied to the items in the next query.
        Dim QueryZeroCount = From sl In Database.Database.StStockLevels
                             Group By ItemID = sl.ItemID Into Count = Sum(sl.Count)


        ' Left join so that items with no stock level rows still appear, with a count of 0. Only
        ' items in the current stocktake that have a positive freeze quantity and a summed count
        ' of zero are kept. For example, freeze 5 at price 2.50 with no scans gives count 0,
        ' variance -5, value -12.50, and absolute values 5 and 12.50.
        Dim QueryStockItems = From si In Database.Database.StStockItems
                              Group Join sl In QueryZeroCount On si.ItemID Equals sl.ItemID
                               Into Group
                              From sl In Group.DefaultIfEmpty
                              Where si.StocktakeID = m_sStocktake.StocktakeID AndAlso si.FreezeQuantity > 0 AndAlso (If(sl IsNot Nothing, sl.Count, 0) = 0)
                              Select ItemID = si.ItemID,
                                     Code = si.Code,
                                     Description = si.Description,
                                     Price = si.Price,
                                     IsPromotion = si.IsPromotion,
                                     FreezeQuantity = si.FreezeQuantity,
                                     Count = (If(sl IsNot Nothing, sl.Count, 0)),
                                     VarianceCount = (If(sl IsNot Nothing, sl.Count, 0)) - si.FreezeQuantity,
                                     VarianceValue = ((If(sl IsNot Nothing, sl.Count, 0)) - si.FreezeQuantity) * si.Price,
                                     AbsoluteVarianceCount = Math.Abs((If(sl IsNot Nothing, sl.Count, 0)) - si.FreezeQuantity),
                                     AbsoluteVarianceValue = Math.Abs(((If(sl IsNot Nothing, sl.Count, 0)) - si.FreezeQuantity) * si.Price)


        Using StockReportDataset As New StockReportZeroCount.StockItemsDataTable

            Try

                ' Both LINQ queries are deferred and run here, inside the Try, so query errors,
                ' including a Nothing m_sStocktake, reach the error message.
                For Each StockItemRow In QueryStockItems

                    StockReportDataset.AddStockItemsRow(StockItemRow.Code, StockItemRow.Description, StockItemRow.Price, StockItemRow.IsPromotion, StockItemRow.FreezeQuantity, StockItemRow.Count, StockItemRow.VarianceCount, StockItemRow.VarianceValue, StockItemRow.AbsoluteVarianceCount, StockItemRow.AbsoluteVarianceValue)

                Next

                Using frmReport As New frmReport

                    frmReport.ReportFile = "Reports\rptStockReportZeroCount.rpt"
                    frmReport.ReportData = StockReportDataset
                    frmReport.ShowDialog(Me)

                End Using

            Catch ex As Exception

                MsgBox("Error creating report." & ControlChars.NewLine & ControlChars.NewLine & ex.GetType.Name & ": " & ex.Message, MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, "Report Failure")

            End Try

        End Using

    End Sub

    ''' <summary>
    ''' Reloads the grid first and then the product list, the same sequence the filter box uses on
    ''' Enter.
    ''' </summary>
    Private Sub butRefresh_Click(sender As Object, e As EventArgs) Handles butRefresh.Click
        PopulateStocktakeGrid()
        UpdateProductList()
    End Sub

    Private Sub txtFilterCodeDescription_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtFilterCodeDescription.KeyPress

        ' Enter applies the code/description filter; setting Handled stops the text box from
        ' processing the carriage return itself.
        If e.KeyChar = vbCr Then

            e.Handled = True

            PopulateStocktakeGrid()
            UpdateProductList()

        End If

    End Sub

#Region "Stocktake Grid"

    ''' <summary>
    ''' Treats an edited location Count as the new total. The handler records only the difference
    ''' from the sum of that location's existing scan rows, as an office adjustment, so the scans
    ''' add up to the entered value. For example, scans of 3 and 4 with an entered value of 10 give
    ''' an adjustment of 3.
    ''' </summary>
    Private Sub ugScans_AfterCellUpdate(sender As Object, e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles ugScans.AfterCellUpdate

        ' Check that the cell updated is an Item Location Count cell.
        If e.Cell.Value IsNot Nothing AndAlso e.Cell.Band.Key = "ItemLocation" AndAlso e.Cell.Column.Key = "Count" Then

            Dim DifferenceCount As Integer

            Dim CurrentCount As Integer

            ' CurrentCount starts at 0, so a location with no child scans gives an adjustment
            ' equal to the entered value.
            For Each ChildRow As UltraGridRow In e.Cell.Row.ChildBands("ItemLocationScan").Rows

                CurrentCount += ChildRow.Cells.Item("Count").Value

            Next

            DifferenceCount = CInt(e.Cell.Value) - CurrentCount

            ' Stored with a UTC timestamp; the dataset copy below converts it back to local time
            ' for display.
            Dim Scan As New StStockLevel(Guid.NewGuid,
                                         "Office",
                                         CInt(e.Cell.Row.Cells.Item("ItemID").Value),
                                         CStr(e.Cell.Row.Cells.Item("Location").Value),
                                         Date.UtcNow,
                                         DifferenceCount,
                                         True)

            Database.Database.StStockLevels.Add(Scan)

            ' Each save opens its own connection, which the Using block disposes even if Save
            ' throws.
            Using sdDatabaseConnection As New SqlConnection(Settings.ConnectionString)

                sdDatabaseConnection.Open()

                Database.Database.Save(sdDatabaseConnection)

                sdDatabaseConnection.Close()

            End Using

            ' The location's Count is not increased here because the edited cell already holds the
            ' new total, while the parent item's Count takes the difference so it stays equal to
            ' the sum of its locations.
            Dim ScanDataRow As dsScanData.ScanRow = m_dsStocktakeData.Scan.AddScanRow(Scan.ItemID, Scan.Location, Scan.User, Scan.Timestamp.ToLocalTime, Scan.Count, Scan.IsAdjustment)

            ScanDataRow.LocationRowParent.Adjusted = True
            ScanDataRow.LocationRowParent.ItemRow.Adjusted = True
            ScanDataRow.LocationRowParent.ItemRow.Count += DifferenceCount

        End If

    End Sub

    ''' <summary>
    ''' Double-clicking an item or item-location row of an open, not completed stocktake lets the
    ''' user enter an extra counted quantity; any other row leaves itemRow as Nothing and nothing
    ''' happens.
    ''' </summary>
    Private Sub ugScans_DoubleClickRow(sender As Object, e As Infragistics.Win.UltraWinGrid.DoubleClickRowEventArgs) Handles ugScans.DoubleClickRow

        Dim strLocation As String = String.Empty

        Dim itemRow As dsScanData.ItemRow = Nothing

        Dim stockItem As StStockItem = Nothing

        Dim locationRow As dsScanData.LocationRow = Nothing

        If (e.Row.IsDataRow AndAlso (m_sStocktake IsNot Nothing AndAlso Not (m_sStocktake.Completed))) Then

            If (e.Row.Band.Key = "Item") Then

                itemRow = CType(CType(e.Row.ListObject, DataRowView).Row, dsScanData.ItemRow)

                strLocation = String.Empty

            ElseIf (e.Row.Band.Key = "ItemLocation") Then


                strLocation = CType(CType(e.Row.ListObject, DataRowView).Row, dsScanData.LocationRow).Location
                itemRow = CType(CType(e.Row.ParentRow.ListObject, DataRowView).Row, dsScanData.ItemRow)


            End If

        End If

        If (itemRow IsNot Nothing) Then

            ' Linear search for the stock item of the current stocktake with this ItemID; if none
            ' matches, the dialog is not shown.
            For Each sItem As StStockItem In Database.Database.StStockItems

                If (sItem.StocktakeID = m_sStocktake.StocktakeID AndAlso sItem.ItemID = itemRow.ItemID) Then

                    stockItem = sItem
                    Exit For

                End If

            Next

            If (stockItem IsNot Nothing) Then

                Using frmStockScan As New frmStockScan

                    frmStockScan.ItemCode = stockItem.Code
                    frmStockScan.ItemDescription = stockItem.Description
                    ' Empty when an item row was clicked, so the location is taken from what the
                    ' dialog returns rather than from the grid.
                    frmStockScan.ItemLocation = strLocation


                    If (frmStockScan.ShowDialog(Me) = DialogResult.OK) Then

                        ' Finds the location row for this item and the dialog's location, creating
                        ' one with count 0 if the location is new.
                        For Each loc As dsScanData.LocationRow In m_dsStocktakeData.Location.Rows
                            If (loc.ItemID = itemRow.ItemID AndAlso loc.Location = frmStockScan.ItemLocation) Then
                                locationRow = loc
                                Exit For
                            End If
                        Next

                        If (locationRow Is Nothing) Then

                            locationRow = m_dsStocktakeData.Location.NewLocationRow
                            locationRow.ItemID = itemRow.ItemID
                            locationRow.Location = frmStockScan.ItemLocation
                            locationRow.Count = 0
                            locationRow.Adjusted = True

                            m_dsStocktakeData.Location.Rows.Add(locationRow)

                        End If

                        Dim newScanRow As dsScanData.ScanRow = m_dsStocktakeData.Scan.NewScanRow

                        newScanRow.ItemID = itemRow.ItemID
                        newScanRow.Location = frmStockScan.ItemLocation
                        newScanRow.User = "Office"
                        ' The dataset holds local time and is converted to UTC for storage, the
                        ' opposite direction from the cell-edit handler.
                        newScanRow.Timestamp = Date.Now
                        newScanRow.Count = frmStockScan.ItemCount
                        newScanRow.IsAdjustment = True

                        m_dsStocktakeData.Scan.Rows.Add(newScanRow)

                        Dim newScan As New StStockLevel(Guid.NewGuid,
                                                        newScanRow.User,
                                                        newScanRow.ItemID,
                                                        newScanRow.Location,
                                                        newScanRow.Timestamp.ToUniversalTime,
                                                        newScanRow.Count,
                                                        newScanRow.IsAdjustment)

                        Database.Database.StStockLevels.Add(newScan)

                        Using sdDatabaseConnection As New SqlConnection(Settings.ConnectionString)

                            sdDatabaseConnection.Open()

                            Database.Database.Save(sdDatabaseConnection)

                            sdDatabaseConnection.Close()

                        End Using

                        ' Unlike the cell edit, the dialog count is an increment, so it is added
                        ' to the location and item totals.
                        locationRow.Count += frmStockScan.ItemCount
                        locationRow.Adjusted = True

                        ' An item with no scans can have a null Count, so it is assigned rather
                        ' than added. For example, null plus 4 gives 4, and a later 2 gives 6.
                        If (itemRow.IsCountNull) Then

                            itemRow.Count = frmStockScan.ItemCount

                        Else

                            itemRow.Count += frmStockScan.ItemCount

                        End If

                        itemRow.Adjusted = True

                    End If

                End Using

            End If

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Marks only the stocktake with the given ID as Active, clears every other one, and saves. If
    ''' no ID matches, m_sStocktake stays Nothing and all stocktakes end up inactive.
    ''' </summary>
    Friend Sub SetActiveStocktake(gStocktakeID As Guid)

        m_sStocktake = Nothing

        For Each StocktakeItem As StStocktake In Database.Database.StStocktakes

            If StocktakeItem.StocktakeID = gStocktakeID Then

                m_sStocktake = StocktakeItem

                StocktakeItem.Active = True

            Else

                StocktakeItem.Active = False

            End If

        Next


        Using sdDatabaseConnection As New SqlConnection(Settings.ConnectionString)

            sdDatabaseConnection.Open()

            Database.Database.Save(sdDatabaseConnection)

            sdDatabaseConnection.Close()

        End Using


    End Sub

    ''' <summary>
    ''' Shows the current stocktake in the status bar and enables export, unlock, reports and the
    ''' grid only when one is selected; Completed changes the label text here but not the enabled
    ''' state.
    ''' </summary>
    Private Sub UpdateForm()

        If m_sStocktake IsNot Nothing Then

            tsslCurrentStocktake.Text = "Stocktake: " & m_sStocktake.StocktakeCode &
                                        "/" & m_sStocktake.StoreCode & " (" & m_sStocktake.ImportTimestamp.ToString("yyyy/MM/dd HH:mm:ss") & IIf(m_sStocktake.Completed, " - Completed", "") & ")"


            mnuFileExport.Enabled = True
            mnuStocktakeUnlock.Enabled = True
            mnuReports.Enabled = True
            ugScans.Enabled = True

        Else

            tsslCurrentStocktake.Text = "No stocktake selected"
            mnuFileExport.Enabled = False
            mnuStocktakeUnlock.Enabled = False
            mnuReports.Enabled = False
            ugScans.Enabled = False

        End If

    End Sub

    ''' <summary>
    ''' Lowercases both strings before matching; an empty needle always matches, and a Nothing
    ''' haystack throws.
    ''' </summary>
    Private Function ContainsCaseInsensitive(ByVal strHaystack As String,
                                             ByVal strNeedle As String) As Boolean

        Return (strHaystack.ToLower.Contains(strNeedle.ToLower))

    End Function

End Class
