Imports System.ComponentModel

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared

''' <summary>
''' Component that the report engine uses to create and cache rptStockReportItem instances.
''' </summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedrptStockReportItem

    Inherits Component
    Implements ICachedReport

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
        Dim rptDoc As New rptStockReportItem

        ' The new report takes this component's site, so it sits in the same container.
        rptDoc.Site = Site
        Return (rptDoc)
    End Function

    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
        ' This method exposes a programmable way
        ' to derive a cache key from the request context.
        ' The string returned will be used as is
        ' To use the default caching mechanism, return Nothing

        Return (Nothing)
    End Function

    ''' <summary>
    ''' Always True. Values assigned through the setter are discarded.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements ICachedReport.IsCacheable
        Get
            Return (True)
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Always False. Assignments are ignored.
    ''' </summary>
    Overridable Property ShareDBLogonInfo() As Boolean Implements ICachedReport.ShareDBLogonInfo
        Get
            Return (False)
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Fixed at the shared default timeout. The setter has no effect.
    ''' </summary>
    Public Overridable Property CacheTimeOut() As TimeSpan Implements ICachedReport.CacheTimeOut
        Get
            Return (CachedReportConstants.DEFAULT_TIMEOUT)
        End Get
        Set(ByVal value As TimeSpan)

        End Set
    End Property
End Class
