Imports CrystalDecisions.CrystalReports.Engine

' Report classes that the Cached* components create. frmReport opens the reports by file
' instead (Reports\*.rpt), so these carry nothing beyond the report base class.

Public Class rptStockReportItem
    Inherits ReportClass
End Class

Public Class rptStockReportItemLocation
    Inherits ReportClass
End Class

Public Class rptStockReportLocation
    Inherits ReportClass
End Class

Public Class rptStockReportLocationItem
    Inherits ReportClass
End Class

Public Class rptStockReportVarianceCode
    Inherits ReportClass
End Class

Public Class rptStockReportVarianceCount
    Inherits ReportClass
End Class
