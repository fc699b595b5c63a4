''' <summary>
''' Lets the user pick a products CSV and a barcodes CSV for a manual import, and hands both paths
''' to the caller through read-only properties. Each browse button opens a single-file dialog and
''' writes the chosen path into its text box. The shared TextChanged handler then decides whether OK
''' may be pressed. The properties return the raw box text, so a typed path is not checked for
''' existence here.
''' </summary>
Public Class frmManualImport

    Public ReadOnly Property ProductsFile As String
        Get
            Return Me.txtProductsFile.Text
        End Get
    End Property

    Public ReadOnly Property BarcodesFile As String
        Get
            Return Me.txtBarcodesFile.Text
        End Get
    End Property


    Private Sub butProductsBrowse_Click(sender As Object, e As EventArgs) Handles butProductsBrowse.Click

        Using ofd As New OpenFileDialog

            ofd.Title = "Select product list..."
            ofd.Filter = "CSV Files|*.csv|All Files (*.*)|*.*"
            ofd.Multiselect = False

            If ofd.ShowDialog = Windows.Forms.DialogResult.OK Then
                Me.txtProductsFile.Text = ofd.FileName
            End If

        End Using

    End Sub

    Private Sub butBarcodesBrowse_Click(sender As Object, e As EventArgs) Handles butBarcodesBrowse.Click

        Using ofd As New OpenFileDialog

            ofd.Title = "Select barcode list..."
            ofd.Filter = "CSV Files|*.csv|All Files (*.*)|*.*"
            ofd.Multiselect = False

            If ofd.ShowDialog = Windows.Forms.DialogResult.OK Then
                Me.txtBarcodesFile.Text = ofd.FileName
            End If

        End Using

    End Sub

    ''' <summary>
    ''' One handler serves both boxes, so OK follows an edit in either one. It is enabled only while
    ''' both hold text: a filled products box with an empty barcodes box gives False.
    ''' </summary>
    Private Sub ProductsBarcodesFiles_TextChanged(sender As Object, e As EventArgs) Handles txtProductsFile.TextChanged, txtBarcodesFile.TextChanged

        Me.butOk.Enabled = (Me.txtProductsFile.Text.Length > 0) AndAlso (Me.txtBarcodesFile.Text.Length > 0)

    End Sub

End Class
