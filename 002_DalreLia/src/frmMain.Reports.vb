' Builds three stocktake reports from menu clicks: stock levels per item and location, a
' per-location summary, and a variance report filtered by thresholds from a dialog. Each handler
' queries the stock item and stock level tables for the stocktake in m_sStocktake and copies the
' rows into a typed report data table. It then passes that table and a report file path to
' frmReport, which is shown modally. The variance handler gets its rows from GetVarianceData.
' Errors while filling or showing a report are caught and shown in a message box.
#Region " Compiling Options "

Option Explicit On
Option Strict On

#End Region

Partial Public Class frmMain
    Inherits Form

#Region " Member Variables "

#End Region

    Private Sub mnuReportsStockLevelsItemLocation_Click(sender As Object, e As EventArgs) Handles mnuReportsStockLevelsItemLocation.Click

        ' The inner join gives one row per stock level record, so an item counted in several
        ' locations appears once per location, and items with no level records are left out.
        Dim qryResults = (From si In Database.Database.StStockItems
                          Join sl In Database.Database.StStockLevels
                          On si.ItemID Equals sl.ItemID
                          Where si.StocktakeID = m_sStocktake.StocktakeID
                          Order By si.ItemID, sl.Location
                          Select si.Code, si.Description, si.Price, si.IsPromotion, si.FreezeQuantity,
                                 sl.Location, sl.User, sl.Timestamp, sl.Count)

        Using dtTable As New StockReportItemLocation.ReportDataTable

            Try

                ' The query is deferred and only runs here, inside the Try, so database errors are
                ' reported by the Catch below.
                For Each aResult In qryResults
                    ' Timestamp passes through ToLocalTime before it goes into the report row.
                    dtTable.AddReportRow(aResult.Code, aResult.Description, aResult.Price, aResult.IsPromotion,
                                         aResult.FreezeQuantity, aResult.Location, aResult.Timestamp.ToLocalTime, aResult.Count, aResult.User)
                Next

                Using frmReport As New frmReport()

                    frmReport.ReportFile = "Reports\rptStockReportItemLocation.rpt"

                    frmReport.ReportData = dtTable

                    ' The report window is modal, and the data table stays alive until it closes
                    ' and both Using blocks dispose.
                    frmReport.ShowDialog(Me)

                End Using

            Catch ex As Exception

                MsgBox("Error creating report." & vbNewLine & vbNewLine &
                       ex.GetType.Name & ": " & ex.Message, MsgBoxStyle.Critical, "Report Failure")

            End Try

        End Using

    End Sub

    Private Sub mnuReportsCountedBays_Click(sender As Object, e As EventArgs) Handles mnuReportsCountedBays.Click

        ' The inner query totals count times price per location and item. The outer query counts
        ' those item groups per location and sums their values. Example: item 1 counted as 3 and 2
        ' at 1.50, and item 2 as 4 at 2.00, gives ItemCount 2 and Price 15.50.
        Dim qryResultsLocation = From tbl In
                                     (
                                     From sl In Database.Database.StStockLevels
                                     Join si In Database.Database.StStockItems
                                     On sl.ItemID Equals si.ItemID
                                     Where si.StocktakeID = m_sStocktake.StocktakeID
                                     Group By sl.Location, sl.ItemID
                                     Into Price = Sum(sl.Count * si.Price)
                                     Select Location, ItemID, Price
                                     )
                                 Group By tbl.Location
                                 Into ItemCount = Count(), Price = Sum(tbl.Price)
                                 Select Location, ItemCount, Price

        Using dtTable As New StockReportLocations.StockLevelsDataTable

            Try

                ' Ordering uses ItemLocationComparer on the grouped results instead of a query
                ' Order By.
                For Each aResult In qryResultsLocation.OrderBy(Function(rec) rec.Location, New ItemLocationComparer())
                    dtTable.AddStockLevelsRow(aResult.Location, aResult.ItemCount, aResult.Price)
                Next

                Using frmReport As New frmReport()

                    frmReport.ReportFile = "Reports\rptStockReportLocation.rpt"

                    frmReport.ReportData = dtTable

                    frmReport.ShowDialog(Me)

                End Using

            Catch ex As Exception

                MsgBox("Error creating report." & vbNewLine & vbNewLine &
                       ex.GetType.Name & ": " & ex.Message, MsgBoxStyle.Critical, "Report Failure")

            End Try

        End Using

    End Sub

    ''' <summary>
    ''' Returns a deferred query of per-item variances. When both thresholds are zero, every counted
    ''' item is kept. Otherwise an item is kept if it meets either non-zero threshold by absolute
    ''' count or absolute value.
    ''' </summary>
    Private Function GetVarianceData(intVarianceCount As Integer, decVarianceValue As Decimal) As IEnumerable(Of VarianceData)

        ' Counts are summed per item and location, then per item. The stocktake filter is not
        ' applied here; it comes from the join with the filtered items.
        Dim qryLevels = From sl In Database.Database.StStockLevels
                        Group By sl.ItemID, sl.Location
                        Into Count = Sum(sl.Count)
                        Group By ItemID
                        Into Count = Sum(Count),
                        Location = LocationCounts()

        ' The Where drops items with no level records. Example: FreezeQuantity 10, counted 7,
        ' price 2.00 gives variance -3 and value -6.00. With thresholds 5 and 5.00, the count test
        ' fails (3 < 5) but the value test passes (6.00 >= 5.00), so the item is kept.
        Dim qryResults = (From si In
                              (
                              From si In Database.Database.StStockItems
                              Where si.StocktakeID = m_sStocktake.StocktakeID
                              Select si
                              )
                          Group Join sl In qryLevels On si.ItemID Equals sl.ItemID
                          Into Group
                          From sl In Group.DefaultIfEmpty
                          Where If(Not (sl Is Nothing), If(intVarianceCount = 0 AndAlso decVarianceValue = 0D, True,
                               If(intVarianceCount <> 0, Math.Abs(sl.Count - si.FreezeQuantity) >= intVarianceCount, False) Or
                               If(decVarianceValue <> 0, Math.Abs((sl.Count - si.FreezeQuantity) * si.Price) >= decVarianceValue, False)),
                               False)
                          Select New VarianceData(si.ItemID, si.Code, si.Description, si.Price, si.IsPromotion, si.FreezeQuantity,
                                    If(Not (sl Is Nothing), sl.Count, 0), If(Not (sl Is Nothing), sl.Location, String.Empty),
                                    If(Not (sl Is Nothing), sl.Count, 0) - si.FreezeQuantity, (If(Not (sl Is Nothing), sl.Count, 0) - si.FreezeQuantity) * si.Price,
                                    Math.Abs(If(Not (sl Is Nothing), sl.Count, 0) - si.FreezeQuantity), Math.Abs((If(Not (sl Is Nothing), sl.Count, 0) - si.FreezeQuantity) * si.Price)
                          ))

        ' Nothing is executed yet; the caller's enumeration runs the query.
        Return qryResults

    End Function

    Private Sub mnuReportsStockVarianceCode_Click(sender As Object, e As EventArgs) Handles mnuReportsStockVarianceCode.Click

        Using frmFilter As New frmVarianceFilter()

            ' If the filter dialog is cancelled, no query runs and no report opens.
            If frmFilter.ShowDialog(Me) = DialogResult.OK Then

                Using dtTable As New StockReportVariance.StockItemsDataTable

                    Try

                        For Each aResult In GetVarianceData(frmFilter.VarianceCount, frmFilter.VarianceValue)

                            dtTable.AddStockItemsRow(aResult.Code, aResult.Description, aResult.Price, aResult.IsPromotion,
                                aResult.FreezeQuantity, aResult.Location, aResult.Count, aResult.VarianceCount,
                                aResult.VarianceValue, aResult.AbsoluteVarianceCount, aResult.AbsoluteVarianceValue)

                        Next

                        Using frmReport As New frmReport()

                            frmReport.ReportFile = "Reports\rptStockReportVarianceCode.rpt"

                            frmReport.ReportData = dtTable

                            frmReport.ShowDialog(Me)

                        End Using

                    Catch ex As Exception

                        MsgBox("Error creating report." & vbNewLine & vbNewLine &
                               ex.GetType.Name & ": " & ex.Message, MsgBoxStyle.Critical, "Report Failure")

                    End Try

                End Using

            End If

        End Using

    End Sub

End Class
