' Typed report DataSets filled by the Reports menu handlers (frmMain.EventHandlers, .Reports and
' .ReportsAndScanEdits) and read by the report files in Reports\*.rpt. Each has only the table,
' columns and Add...Row method that the handlers use.

Public Class StockReportItem
    Inherits DataSet

    ''' <summary>
    ''' Table "StockItems" with six columns. StockReportZeroCount's table extends it, and
    ''' StockReportVariance's table extends that one, each adding columns.
    ''' </summary>
    Public Class StockItemsDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("StockItems")
            Columns.Add("Code", GetType(String))
            Columns.Add("Description", GetType(String))
            Columns.Add("Price", GetType(Decimal))
            Columns.Add("IsPromotion", GetType(Boolean))
            Columns.Add("FreezeQuantity", GetType(Integer))
            Columns.Add("Count", GetType(Integer))
        End Sub

        ''' <summary>
        ''' Rows.Add matches its values to columns by position, so the arguments must stay in the
        ''' same order as the columns.
        ''' </summary>
        Public Sub AddStockItemsRow(Code As String, Description As String, Price As Decimal, IsPromotion As Boolean, FreezeQuantity As Integer, Count As Integer)
            Rows.Add(Code, Description, Price, IsPromotion, FreezeQuantity, Count)
        End Sub
    End Class
End Class

Public Class StockReportLocationItem
    Inherits DataSet

    ''' <summary>
    ''' Inherits the other table's name "Report", its nine columns and its ReportRow rows unchanged;
    ''' only the type differs.
    ''' </summary>
    Public Class ReportDataTable
        Inherits StockReportItemLocation.ReportDataTable
    End Class
End Class

Public Class StockReportItemLocation
    Inherits DataSet

    Public Class ReportDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("Report")
            Columns.Add("Code", GetType(String))
            Columns.Add("Description", GetType(String))
            Columns.Add("Price", GetType(Decimal))
            Columns.Add("IsPromotion", GetType(Boolean))
            Columns.Add("FreezeQuantity", GetType(Integer))
            Columns.Add("Location", GetType(String))
            Columns.Add("Timestamp", GetType(Date))
            Columns.Add("Count", GetType(Integer))
            Columns.Add("User", GetType(String))
        End Sub

        ''' <summary>
        ''' The cast succeeds because NewRowFromBuilder makes every row of this table a ReportRow.
        ''' </summary>
        Public Function AddReportRow(Code As String, Description As String, Price As Decimal, IsPromotion As Boolean, FreezeQuantity As Integer, Location As String, Timestamp As Date, Count As Integer, User As String) As ReportRow
            Return CType(Rows.Add(Code, Description, Price, IsPromotion, FreezeQuantity, Location, Timestamp, Count, User), ReportRow)
        End Function

        ''' <summary>
        ''' Without this override Rows.Add would create plain DataRows, and the CType in
        ''' AddReportRow would throw.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New ReportRow(builder)
        End Function
    End Class

    Public Class ReportRow
        Inherits DataRow

        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub
    End Class
End Class

Public Class StockReportLocations
    Inherits DataSet

    Public Class StockLevelsDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("StockLevels")
            Columns.Add("Location", GetType(String))
            Columns.Add("ItemCount", GetType(Integer))
            Columns.Add("Price", GetType(Decimal))
        End Sub

        Public Function AddStockLevelsRow(Location As String, ItemCount As Integer, Price As Decimal) As StockLevelsRow
            ' The cast holds because of the NewRowFromBuilder override below.
            Return CType(Rows.Add(Location, ItemCount, Price), StockLevelsRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New StockLevelsRow(builder)
        End Function
    End Class

    Public Class StockLevelsRow
        Inherits DataRow

        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub
    End Class
End Class

Public Class StockReportVariance
    Inherits DataSet

    Public Class StockItemsDataTable
        Inherits StockReportZeroCount.StockItemsDataTable

        Public Sub New()
            ' The base constructors run first and add ten columns, so Location would land at index
            ' 10; SetOrdinal moves it to 5, between FreezeQuantity and Count. The positional
            ' Rows.Add below depends on this.
            Columns.Add("Location", GetType(String)).SetOrdinal(5)
        End Sub

        Public Overloads Sub AddStockItemsRow(Code As String, Description As String, Price As Decimal, IsPromotion As Boolean, FreezeQuantity As Integer, Location As String, Count As Integer, VarianceCount As Integer, VarianceValue As Decimal, AbsoluteVarianceCount As Integer, AbsoluteVarianceValue As Decimal)
            ' Eleven values in column order, with Location fifth after FreezeQuantity.
            Rows.Add(Code, Description, Price, IsPromotion, FreezeQuantity, Location, Count, VarianceCount, VarianceValue, AbsoluteVarianceCount, AbsoluteVarianceValue)
        End Sub
    End Class
End Class

Public Class StockReportZeroCount
    Inherits DataSet

    Public Class StockItemsDataTable
        Inherits StockReportItem.StockItemsDataTable

        Public Sub New()
            ' Added after the six base columns, so these take positions 6 to 9.
            Columns.Add("VarianceCount", GetType(Integer))
            Columns.Add("VarianceValue", GetType(Decimal))
            Columns.Add("AbsoluteVarianceCount", GetType(Integer))
            Columns.Add("AbsoluteVarianceValue", GetType(Decimal))
        End Sub

        Public Overloads Sub AddStockItemsRow(Code As String, Description As String, Price As Decimal, IsPromotion As Boolean, FreezeQuantity As Integer, Count As Integer, VarianceCount As Integer, VarianceValue As Decimal, AbsoluteVarianceCount As Integer, AbsoluteVarianceValue As Decimal)
            ' Ten values by position: the six base columns followed by the four variance columns.
            Rows.Add(Code, Description, Price, IsPromotion, FreezeQuantity, Count, VarianceCount, VarianceValue, AbsoluteVarianceCount, AbsoluteVarianceValue)
        End Sub
    End Class
End Class
