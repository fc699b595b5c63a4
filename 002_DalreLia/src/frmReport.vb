' Shows a Crystal Reports report, built from a report file and DataTable supplied by the caller,
' in an embedded viewer. The caller must set ReportFile and ReportData before showing the form,
' because Load reads both. Any failure while loading or binding is reported in a message box and
' the form closes. The loaded document is kept in a field so that FormClosed can dispose it.
Imports System.IO
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Windows.Forms
Public Class frmReport

    Public Property ReportFile As String
    Public Property ReportData As DataTable


    Private m_rdReport As ReportDocument


    Private Sub frmReport_Load(sender As Object, e As EventArgs) Handles Me.Load

        Try

            m_rdReport = New ReportDocument

            ' A relative ReportFile is resolved against the executable's folder, not the working
            ' directory; Path.Combine passes an absolute path through unchanged.
            m_rdReport.Load(Path.Combine(Me.GetLocalPath, Me.ReportFile))
            m_rdReport.SetDataSource(Me.ReportData)
            m_rdReport.VerifyDatabase()

            Me.crvReport.ShowGroupTreeButton = False
            Me.crvReport.ShowParameterPanelButton = False
            Me.crvReport.ToolPanelView = CrystalDecisions.Windows.Forms.ToolPanelViewType.None
            Me.crvReport.ReportSource = m_rdReport
            Me.crvReport.Refresh()

        Catch ex As Exception
            MsgBox("Failed to view report." + vbNewLine + vbNewLine + ex.Message, MsgBoxStyle.Critical, "Report Viewer")
            Me.Close()
        End Try

    End Sub


    ' The report document holds the engine's handles and temporary files until disposed.
    Private Sub frmReport_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

        If m_rdReport IsNot Nothing Then m_rdReport.Dispose()

    End Sub


    Private Function GetLocalPath() As String

        Return New FileInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).DirectoryName

    End Function

End Class
