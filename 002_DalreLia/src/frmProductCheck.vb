' Checks product data for three kinds of inconsistency: product codes that no barcode refers to,
' barcodes whose product code matches no product, and product descriptions that repeat when case
' is ignored. When the form loads and the data is available, Populate queues the three scans as
' one background task, followed by a completion step that shows the counts and enables the
' buttons. The three result lists are shared state. The scans write them, and the completion step
' and SaveReport read them, so Save can only be used after the scans finish and at least one list
' has entries.
Imports System.IO
Imports DalreLia.Database
Imports DalreLia.Database.Database

Public Class frmProductCheck

    ''' <summary>
    ''' Product codes from SmProducts that no SmBarcode references.
    ''' </summary>
    Private m_lstProductsWithoutBarcodes As List(Of String)
    ''' <summary>
    ''' Barcode values, not product codes, whose ProductCode matches no product.
    ''' </summary>
    Private m_lstBarcodesWithoutProducts As List(Of String)
    ''' <summary>
    ''' Upper-cased descriptions that occur more than once, each listed only once.
    ''' </summary>
    Private m_lstDuplicateProductNames As List(Of String)

    Private Sub frmProductCheck_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        lblStatus.Text = "Searching for product errors..."

        ' Without data the scans are never queued, so the three lists stay Nothing and none of the
        ' completion step's label or button changes happen.
        If BackgroundTasks.DataAvailable Then
            Populate()
        Else
            lblStatus.Text = "Product data is not available."
        End If

    End Sub

    Private Sub butSave_Click(sender As Object, e As EventArgs) Handles butSave.Click

        Using dial As New SaveFileDialog
            With dial
                .Title = "Save Product Error Report"
                .Filter = "Text Files|*.txt|All Files (*.*)|*.*"
                .DefaultExt = ".txt"
                .OverwritePrompt = True
                If dial.ShowDialog(Me) = DialogResult.OK Then
                    SaveReport(dial.FileName)
                End If
            End With

        End Using

    End Sub

    Private Sub Populate()

        BackgroundTasks.EnqueueTask(
            Sub()
                ' Populate on a background thread
                BackgroundTasks.SetStatus("Searching for products without barcodes...", 0, 3)
                m_lstProductsWithoutBarcodes = GetProductsWithoutBarcodes()
                BackgroundTasks.SetStatus("Searching for barcodes without products...", 1, 3)
                m_lstBarcodesWithoutProducts = GetBarcodesWithoutProducts()
                BackgroundTasks.SetStatus("Searching for duplicate product names...", 2, 3)
                m_lstDuplicateProductNames = GetDuplicateProductNames()
            End Sub,
            Sub()
                lblStatus.Text = "Complete"
                ' Each label's current text is used as the format string, so it must contain a {0}
                ' placeholder. The placeholder is consumed by this single formatting pass.
                lblProductsWithoutBarcodes.Text = String.Format(lblProductsWithoutBarcodes.Text, m_lstProductsWithoutBarcodes.Count)
                lblBarcodesWithoutProducts.Text = String.Format(lblBarcodesWithoutProducts.Text, m_lstBarcodesWithoutProducts.Count)
                lblDuplicateProductNames.Text = String.Format(lblDuplicateProductNames.Text, m_lstDuplicateProductNames.Count)
                lblProductsWithoutBarcodes.Visible = True
                lblBarcodesWithoutProducts.Visible = True
                lblDuplicateProductNames.Visible = True
                butOk.Enabled = True
                ' Save is enabled only when at least one list has entries. For example, counts of
                ' 0, 0 and 2 sum to 2, so a report can be saved.
                butSave.Enabled = (m_lstProductsWithoutBarcodes.Count + m_lstBarcodesWithoutProducts.Count + m_lstDuplicateProductNames.Count) > 0
            End Sub)

    End Sub

    Private Function GetDuplicateProductNames() As List(Of String)

        Dim lstOutput As New List(Of String)
        Dim lstAllProductNames As New List(Of String)

        For Each product As SmProduct In SmProducts
            ' Comparison is by upper-cased description. With "Milk", "MILK" and "milk", the first
            ' records MILK, the second adds MILK to the output, and the third is skipped because
            ' MILK is already listed.
            If (lstAllProductNames.Contains(product.Description.ToUpper)) Then
                If Not lstOutput.Contains(product.Description.ToUpper) Then
                    lstOutput.Add(product.Description.ToUpper)
                End If
            Else
                lstAllProductNames.Add(product.Description.ToUpper)
            End If
        Next

        Return lstOutput

    End Function

    Private Function GetProductsWithoutBarcodes() As List(Of String)

        Dim lstOutput As New List(Of String)
        Dim lstAllProductCodes As New List(Of String)

        For Each barcode As SmBarcode In SmBarcodes
            ' Duplicate codes are harmless here, because this list is only searched.
            lstAllProductCodes.Add(barcode.ProductCode)
        Next

        For Each product As SmProduct In SmProducts
            ' List.Contains searches linearly, so each product is checked against every collected
            ' barcode code.
            If Not lstAllProductCodes.Contains(product.ProductCode) Then
                lstOutput.Add(product.ProductCode)
            End If
        Next

        Return lstOutput

    End Function

    Private Function GetBarcodesWithoutProducts() As List(Of String)

        Dim lstOutput As New List(Of String)
        Dim lstAllProductCodes As New List(Of String)

        For Each product As SmProduct In SmProducts
            lstAllProductCodes.Add(product.ProductCode)
        Next

        For Each barcode As SmBarcode In SmBarcodes
            If Not lstAllProductCodes.Contains(barcode.ProductCode) Then
                ' The barcode value is reported rather than its unmatched product code.
                lstOutput.Add(barcode.Barcode)
            End If
        Next

        Return lstOutput

    End Function

    Private Sub SaveReport(strFile As String)

        ' Constructing a StreamWriter from a path replaces any existing file. The save dialog has
        ' already asked before overwriting.
        Using sw As New StreamWriter(strFile)
            ' Each header and its tab-indented entries are written only when that list is
            ' non-empty, so an empty category leaves no trace in the report.
            If (m_lstProductsWithoutBarcodes.Count > 0) Then
                sw.WriteLine("Products with no matching barcodes:")
                For Each strProduct As String In m_lstProductsWithoutBarcodes
                    sw.WriteLine(vbTab + strProduct)
                Next
            End If
            If (m_lstBarcodesWithoutProducts.Count > 0) Then
                sw.WriteLine("Barcodes with no matching products:")
                For Each strProduct As String In m_lstBarcodesWithoutProducts
                    sw.WriteLine(vbTab + strProduct)
                Next
            End If
            If (m_lstDuplicateProductNames.Count > 0) Then
                sw.WriteLine("Duplicate product names:")
                For Each strProduct As String In m_lstDuplicateProductNames
                    sw.WriteLine(vbTab + strProduct)
                Next
            End If
        End Using

    End Sub
End Class
