' Fills the stocktake grid with three levels of count data for the current stocktake: per-item
' totals, per-item-and-location totals, and the individual scan records, all read from the stock
' level and stock item tables. Each level is written into its own table of m_dsStocktakeData, and
' an optional code/description filter from txtFilterCodeDescription is applied to every level. The
' filled dataset is then bound to ugScans. The count column is made editable only while the
' stocktake is not completed.
Imports Infragistics.Win.UltraWinGrid

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Stocktakes"
    ''' <summary>
    ''' Populate the stocktake grid
    ''' </summary>
    Private Sub PopulateStocktakeGrid()
        Try
            ' The tables are emptied before the m_sStocktake check, so with no stocktake selected
            ' the grid is left with no rows.
            m_dsStocktakeData.Scan.Clear()
            m_dsStocktakeData.Location.Clear()
            m_dsStocktakeData.Item.Clear()

            ' Worked example: an item scanned twice at location A (counts 3 and 2) and once at B
            ' (count 4, an adjustment) yields one Item row (Count 9, Adjusted True), two Location
            ' rows (A: 5, False; B: 4, True) and three Scan rows.
            If Not m_sStocktake Is Nothing Then
                ' Group stock items into Stocktake Items

                ' Count the total number of items counted for each item and whether an adjustment has been made against the item
                Dim qStocktakeItems = From sl In Database.Database.StStockLevels
                                      Group sl By sl.ItemID Into cnt = Sum(sl.Count), adj = Any(sl.IsAdjustment)
                                      Select ItemID, Count = cnt, Adjusted = adj

                ' Join the stock items to the counts
                Dim qStockItems = From si In Database.Database.StStockItems
                                  Where si.StocktakeID = m_sStocktake.StocktakeID
                                  Group Join sl In qStocktakeItems
                                  On si.ItemID Equals sl.ItemID Into Count = Sum(sl.Count), Adjusted = Any(sl.Adjusted)
                                  Select si.ItemID, si.Code, si.Description, si.Price, Count, Adjusted

                ' Filter based on search text
                If Not String.IsNullOrEmpty(txtFilterCodeDescription.Text) Then
                    ' qStocktakeItems sums stock levels across every stocktake, but the group join
                    ' only keeps items of this stocktake. Items with no stock levels still appear,
                    ' with Count 0 and Adjusted False, because Sum of an empty group is 0 and Any
                    ' is False. The filter runs in memory and keeps an item if either its
                    ' description or its code contains the text.
                    For Each sItem In qStockItems
                        If ContainsCaseInsensitive(sItem.Description, txtFilterCodeDescription.Text) OrElse ContainsCaseInsensitive(sItem.Code, txtFilterCodeDescription.Text) Then
                            m_dsStocktakeData.Item.AddItemRow(sItem.ItemID, sItem.Code, sItem.Description, sItem.Price, sItem.Count, sItem.Adjusted)
                        End If
                    Next
                Else
                    For Each sItem In qStockItems
                        m_dsStocktakeData.Item.AddItemRow(sItem.ItemID, sItem.Code, sItem.Description, sItem.Price, sItem.Count, sItem.Adjusted)
                    Next
                End If

                ' Filter based on search text
                If Not String.IsNullOrEmpty(txtFilterCodeDescription.Text) Then
                    ' Here the text filter is applied before grouping, so location totals are only
                    ' built for matching items. An item with no stock levels gets no location
                    ' rows, since these are inner joins.
                    Dim qStockItemsFiltered = From sl In Database.Database.StStockLevels
                                              Join si In Database.Database.StStockItems
                                              On sl.ItemID Equals si.ItemID
                                              Where si.StocktakeID = m_sStocktake.StocktakeID AndAlso (ContainsCaseInsensitive(si.Description, txtFilterCodeDescription.Text) OrElse ContainsCaseInsensitive(si.Code, txtFilterCodeDescription.Text))
                                              Group sl By sl.ItemID, sl.Location Into cnt = Sum(sl.Count), adj = Any(sl.IsAdjustment)
                                              Select ItemID, Location, Count = cnt, Adjusted = adj

                    ' The second join against StStockItems reshapes each grouped row into the
                    ' columns of the location table.
                    Dim qFilteredStockLocations = From si In Database.Database.StStockItems
                                                  Join sl In qStockItemsFiltered
                                                  On si.ItemID Equals sl.ItemID
                                                  Select sl.ItemID, sl.Location, sl.Count, sl.Adjusted

                    For Each sLocation In qFilteredStockLocations
                        ' Rows are built through NewLocationRow and filled field by field before
                        ' being added to the location table.
                        Dim drLocation As dsScanData.LocationRow = m_dsStocktakeData.Location.NewLocationRow
                        drLocation.ItemID = sLocation.ItemID
                        drLocation.Location = sLocation.Location
                        drLocation.Count = sLocation.Count
                        drLocation.Adjusted = sLocation.Adjusted
                        m_dsStocktakeData.Location.AddLocationRow(drLocation)
                    Next
                Else
                    ' Count the total number of items counted for each location and whether an adjustment has been made
                    Dim qLocations = From sl In Database.Database.StStockLevels
                                     Join si In Database.Database.StStockItems
                                     On sl.ItemID Equals si.ItemID
                                     Where si.StocktakeID = m_sStocktake.StocktakeID
                                     Group sl By sl.ItemID, sl.Location Into cnt = Sum(sl.Count), adj = Any(sl.IsAdjustment)
                                     Select ItemID, Location, Count = cnt, Adjusted = adj

                    ' Join the stock items to the counts. Assume that for all stock levels there is a corresponding stock item
                    Dim qStockLocations = From si In Database.Database.StStockItems
                                          Join sl In qLocations
                                          On si.ItemID Equals sl.ItemID
                                          Select sl.ItemID, sl.Location, sl.Count, sl.Adjusted

                    ' Same grouping as the filtered branch, without the text condition.
                    For Each sLocation In qStockLocations
                        Dim drLocation As dsScanData.LocationRow = m_dsStocktakeData.Location.NewLocationRow
                        drLocation.ItemID = sLocation.ItemID
                        drLocation.Location = sLocation.Location
                        drLocation.Count = sLocation.Count
                        drLocation.Adjusted = sLocation.Adjusted
                        m_dsStocktakeData.Location.AddLocationRow(drLocation)
                    Next
                End If

                ' Join the scanned entries
                Dim qStockScan = From si In Database.Database.StStockItems
                                 Join sl In Database.Database.StStockLevels
                                 On si.ItemID Equals sl.ItemID
                                 Where si.StocktakeID = m_sStocktake.StocktakeID

                ' Filter based on search text
                If Not String.IsNullOrEmpty(txtFilterCodeDescription.Text) Then
                    ' Every stock level row becomes one scan row, so the scan level shows each
                    ' individual count and adjustment rather than a total. Matching uses the same
                    ' code-or-description rule as the item level.
                    For Each sScan In qStockScan
                        If ContainsCaseInsensitive(sScan.si.Description, txtFilterCodeDescription.Text) OrElse ContainsCaseInsensitive(sScan.si.Code, txtFilterCodeDescription.Text) Then
                            ' Timestamps are converted with ToLocalTime so the grid shows local
                            ' times.
                            m_dsStocktakeData.Scan.AddScanRow(sScan.si.ItemID, sScan.sl.Location, sScan.sl.User, sScan.sl.Timestamp.ToLocalTime, sScan.sl.Count, sScan.sl.IsAdjustment)
                        End If
                    Next
                Else
                    For Each sScan In qStockScan
                        m_dsStocktakeData.Scan.AddScanRow(sScan.si.ItemID, sScan.sl.Location, sScan.sl.User, sScan.sl.Timestamp.ToLocalTime, sScan.sl.Count, sScan.sl.IsAdjustment)
                    Next
                End If

                ' Binding happens only after all three tables are filled.
                ugScans.DataSource = m_dsStocktakeData

                ' For a completed stocktake, clicking a count cell in the ItemLocation band only
                ' selects the row. Otherwise the cell opens for editing with its text selected.
                ugScans.DisplayLayout.Bands("ItemLocation").Columns("Count").CellClickAction = IIf(m_sStocktake.Completed, CellClickAction.RowSelect, CellClickAction.EditAndSelectText)
            End If
        Catch ex As Exception
            ' On any failure, the three tables are emptied again. The grid then shows no rows
            ' rather than partly filled levels. The exception is not rethrown.
            m_dsStocktakeData.Scan.Clear()
            m_dsStocktakeData.Location.Clear()
            m_dsStocktakeData.Item.Clear()
        End Try
    End Sub
#End Region
End Class
