Imports System.Globalization
Imports System.IO
Imports SkiaSharp
Imports LabelLayout = Valtatia.RetailMobility.LabelLayout

''' <summary>
''' Edits a label printer's settings: the label's own properties, kept on the device as one string
''' of XML elements named after them. The preview draws a sample label with the values shown.
''' </summary>
Public Class frmDeviceConfigLabelPrinter

    Private Shared ReadOnly SETTING_NAMES() As String = {"LabelWidthDots", "LabelHeightDots", "LabelCodeFontSize", "LabelDescriptionFontSize",
        "LabelPriceFontSize", "LabelBarcodeSize", "LabelBarcodeMargin", "LabelDescriptionWidth", "StockLineSeparatorWidth", "IsPrintDesc",
        "IsPrintPlu", "IsPrintCond", "IsPrintFlags", "IsPrintDate", "IsPrintBarcode", "LayoutSelection"}

    Private m_scClient As SyncClient
    Private m_lLabel As New LabelLayout.Label With {.StockCode = "123456", .Description = "Sample product", .ConditionCode = "A",
                                                      .Price = 12.5D, .InfoFlags = "P", .PrintDate = Date.Today}

    ''' <summary>
    ''' Setting the client downloads the device's settings, so a failure reaches the caller.
    ''' </summary>
    Public WriteOnly Property SyncClient As SyncClient
        Set(value As SyncClient)
            m_scClient = value
            Dim strSettings As String = m_scClient.DownloadConfiguration()
            If Not String.IsNullOrEmpty(strSettings) Then
                Dim xeSettings As XElement = XElement.Parse(strSettings)
                For Each xeValue As XElement In xeSettings.Elements().Where(Function(x) SETTING_NAMES.Contains(x.Name.LocalName))
                    SetLabelValue(xeValue.Name.LocalName, xeValue.Value)
                Next
            End If
            dgvSettings.Rows.Clear()
            For Each strName As String In SETTING_NAMES
                dgvSettings.Rows.Add(strName, GetLabelValue(strName))
            Next
            UpdatePreview()
        End Set
    End Property

    ''' <summary>
    ''' OK sends the settings shown to the device; Cancel sends nothing.
    ''' </summary>
    Public Shadows Function ShowDialog(ByVal owner As IWin32Window) As DialogResult
        ShowDialog = MyBase.ShowDialog(owner)
        If ShowDialog = DialogResult.OK Then
            m_scClient.UploadConfiguration(New XElement("LabelPrinterSettings", SETTING_NAMES.Select(Function(n) New XElement(n, GetLabelValue(n)))).ToString())
        End If
    End Function

    Private Function GetLabelValue(ByVal strName As String) As String
        Return Convert.ToString(GetType(LabelLayout.Label).GetProperty(strName).GetValue(m_lLabel), CultureInfo.InvariantCulture)
    End Function

    Private Sub SetLabelValue(ByVal strName As String, ByVal strValue As String)
        Dim piProperty = GetType(LabelLayout.Label).GetProperty(strName)
        If piProperty.PropertyType.IsEnum Then
            piProperty.SetValue(m_lLabel, [Enum].Parse(piProperty.PropertyType, strValue))
        Else
            piProperty.SetValue(m_lLabel, Convert.ChangeType(strValue, piProperty.PropertyType, CultureInfo.InvariantCulture))
        End If
    End Sub

    Private Sub UpdatePreview()
        If picPreview.Image IsNot Nothing Then picPreview.Image.Dispose()
        picPreview.Image = Nothing
        Try
            Using skImage As SKImage = SKImage.FromBitmap(m_lLabel.GetLabelBitmap()), skData As SKData = skImage.Encode(SKEncodedImageFormat.Png, 100)
                picPreview.Image = New Bitmap(New MemoryStream(skData.ToArray()))
            End Using
        Catch ex As Exception
            ' Settings that can't be drawn yet (no size, no barcode height) leave the preview empty.
        End Try
    End Sub

    Private Sub dgvSettings_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvSettings.CellValueChanged
        If e.RowIndex < 0 OrElse e.ColumnIndex <> 1 Then Return
        Dim strName As String = CStr(dgvSettings.Rows(e.RowIndex).Cells(0).Value)
        Try
            SetLabelValue(strName, CStr(dgvSettings.Rows(e.RowIndex).Cells(1).Value))
        Catch ex As Exception
            ' A value the setting can't take is put back.
            dgvSettings.Rows(e.RowIndex).Cells(1).Value = GetLabelValue(strName)
            Return
        End Try
        UpdatePreview()
    End Sub

    Private Sub butCalculator_Click(sender As Object, e As EventArgs) Handles butCalculator.Click
        ' Sizes in dots can be entered in millimetres or inches at the printer's resolution.
        Dim dgvrRow As DataGridViewRow = dgvSettings.CurrentRow
        If dgvrRow Is Nothing OrElse GetType(LabelLayout.Label).GetProperty(CStr(dgvrRow.Cells(0).Value)).PropertyType IsNot GetType(Integer) Then Return
        Using fCalculator As New frmDotCalculator
            fCalculator.DotsPerInch = 200
            fCalculator.Dots = CInt(dgvrRow.Cells(1).Value)
            If fCalculator.ShowDialog(Me) = DialogResult.OK Then dgvrRow.Cells(1).Value = fCalculator.Dots.ToString(CultureInfo.InvariantCulture)
        End Using
    End Sub

    Private Sub frmDeviceConfigLabelPrinter_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        m_lLabel.Dispose()
    End Sub
End Class
