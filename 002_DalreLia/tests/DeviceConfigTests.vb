<Collection("WinForms")>
Public Class DeviceConfigTests

    ''' <summary>Types strValue into txtBox and leaves it, as a user does; returns the three fields, Dots and OK's state.</summary>
    Private Shared Function Enter(frmCalculator As frmDotCalculator, txtBox As TextBox, strValue As String) As String()
        frmCalculator.ActiveControl = txtBox
        txtBox.Text = strValue
        frmCalculator.ActiveControl = frmCalculator.butCancel
        Return {frmCalculator.txtDots.Text, frmCalculator.txtInches.Text, frmCalculator.txtMillimeters.Text, frmCalculator.Dots.ToString(), frmCalculator.butOk.Enabled.ToString()}
    End Function

    ''' <summary>
    ''' Opens the label printer form on the device as Device > Edit Configuration does; the user enters the label width
    ''' in millimetres through the calculator, then presses OK or Cancel. Returns the widths shown before and after.
    ''' </summary>
    Private Shared Function EditLabelWidth(dev As DeviceHost, strMillimetres As String, blnOk As Boolean) As String()
        Dim astrShown(1) As String
        Using scClient As New SyncClient(dev.Endpoint, dev.Type)
            Ui.Run(Sub()
                       Using frmConfig As New frmDeviceConfigLabelPrinter
                           frmConfig.SyncClient = scClient
                           Dim dgvcWidth As DataGridViewCell = frmConfig.dgvSettings.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells(0).Value) = "LabelWidthDots").Cells(1)
                           astrShown(0) = CStr(dgvcWidth.Value)
                           Answer(Of frmDeviceConfigLabelPrinter)(
                               Sub(f)
                                   f.dgvSettings.CurrentCell = dgvcWidth
                                   Answer(Of frmDotCalculator)(Sub(c)
                                                                   Enter(c, c.txtMillimeters, strMillimetres)
                                                                   c.butOk.PerformClick()
                                                               End Sub)
                                   f.butCalculator.PerformClick()
                                   astrShown(1) = CStr(dgvcWidth.Value)
                                   If blnOk Then f.butOk.PerformClick() Else f.butCancel.PerformClick()
                               End Sub)
                           frmConfig.ShowDialog(Nothing)
                       End Using
                   End Sub)
        End Using
        Return astrShown
    End Function

    <Fact>
    Public Sub LabelPrinterSettingsRoundTripThroughTheDevice()
        Using dev As New DeviceHost(DeviceType.ShelfLabelPrinterV2)
            Using scClient As New SyncClient(dev.Endpoint, dev.Type)
                scClient.UploadConfiguration("<LabelPrinterSettings><LabelWidthDots>300</LabelWidthDots><LabelHeightDots>200</LabelHeightDots><LabelCodeFontSize>20</LabelCodeFontSize>" &
                    "<LabelDescriptionFontSize>20</LabelDescriptionFontSize><LabelPriceFontSize>40</LabelPriceFontSize><LabelBarcodeSize>40</LabelBarcodeSize><LabelDescriptionWidth>200</LabelDescriptionWidth></LabelPrinterSettings>")
            End Using
            ' 50.8 mm at 200 dpi is 400 dots: OK sends it, the next opening shows it; Cancel sends nothing.
            Assert.Equal({"300", "400"}, EditLabelWidth(dev, "50.8", True))
            Assert.Equal({"400", "200"}, EditLabelWidth(dev, "25.4", False))
            Assert.Equal("400", EditLabelWidth(dev, "25.4", False)(0))
        End Using
    End Sub

    <Fact>
    Public Sub DotCalculatorConvertsBetweenDotsInchesAndMillimetres()
        Ui.Run(Sub()
                   Using frmCalculator As New frmDotCalculator
                       frmCalculator.Show()
                       ' At zero dots per inch the other fields are left as they are.
                       frmCalculator.Dots = 300
                       Assert.Equal({"300", "", "10", "300", "True"}, Enter(frmCalculator, frmCalculator.txtMillimeters, "10"))
                       frmCalculator.DotsPerInch = 200
                       Assert.Equal({"300", "1.5", "38.1"}, {frmCalculator.txtDots.Text, frmCalculator.txtInches.Text, frmCalculator.txtMillimeters.Text})
                       Assert.Equal({"400", "2", "50.8", "400", "True"}, Enter(frmCalculator, frmCalculator.txtMillimeters, "50.8"))
                       Assert.Equal({"100", "0.5", "12.7", "100", "True"}, Enter(frmCalculator, frmCalculator.txtInches, "0.5"))
                       Assert.Equal({"250", "1.25", "31.75", "250", "True"}, Enter(frmCalculator, frmCalculator.txtDots, "250"))
                       Assert.Equal({"x", "1.25", "31.75", "250", "False"}, Enter(frmCalculator, frmCalculator.txtDots, "x"))
                       ' Dots, or inches whose dots, beyond the integer range are refused like text; later entries convert.
                       Assert.Equal("False", Enter(frmCalculator, frmCalculator.txtDots, "99999999999")(4))
                       Assert.Equal({"100", "0.5", "12.7", "100", "True"}, Enter(frmCalculator, frmCalculator.txtDots, "100"))
                       Assert.Equal("False", Enter(frmCalculator, frmCalculator.txtInches, "99999999999")(4))
                       Assert.Equal({"200", "1", "25.4", "200", "True"}, Enter(frmCalculator, frmCalculator.txtInches, "1"))
                   End Using
               End Sub)
    End Sub

End Class
