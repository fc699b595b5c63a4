<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProductCheck
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmProductCheck))
        Me.butOk = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.lblProductsWithoutBarcodes = New System.Windows.Forms.Label()
        Me.lblBarcodesWithoutProducts = New System.Windows.Forms.Label()
        Me.lblDuplicateProductNames = New System.Windows.Forms.Label()
        Me.butSave = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'butOk
        '
        Me.butOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.butOk.Enabled = False
        Me.butOk.Location = New System.Drawing.Point(296, 81)
        Me.butOk.Name = "butOk"
        Me.butOk.Size = New System.Drawing.Size(75, 23)
        Me.butOk.TabIndex = 4
        Me.butOk.Text = "&OK"
        Me.butOk.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(12, 94)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(38, 13)
        Me.lblStatus.TabIndex = 3
        Me.lblStatus.Text = "Ready"
        '
        'lblProductsWithoutBarcodes
        '
        Me.lblProductsWithoutBarcodes.AutoSize = True
        Me.lblProductsWithoutBarcodes.Location = New System.Drawing.Point(12, 12)
        Me.lblProductsWithoutBarcodes.Margin = New System.Windows.Forms.Padding(3)
        Me.lblProductsWithoutBarcodes.Name = "lblProductsWithoutBarcodes"
        Me.lblProductsWithoutBarcodes.Size = New System.Drawing.Size(227, 13)
        Me.lblProductsWithoutBarcodes.TabIndex = 0
        Me.lblProductsWithoutBarcodes.Text = "There are {0} product(s) without any barcodes."
        Me.lblProductsWithoutBarcodes.Visible = False
        '
        'lblBarcodesWithoutProducts
        '
        Me.lblBarcodesWithoutProducts.AutoSize = True
        Me.lblBarcodesWithoutProducts.Location = New System.Drawing.Point(12, 31)
        Me.lblBarcodesWithoutProducts.Margin = New System.Windows.Forms.Padding(3)
        Me.lblBarcodesWithoutProducts.Name = "lblBarcodesWithoutProducts"
        Me.lblBarcodesWithoutProducts.Size = New System.Drawing.Size(274, 13)
        Me.lblBarcodesWithoutProducts.TabIndex = 1
        Me.lblBarcodesWithoutProducts.Text = "There are {0} barcode(s) that have no matching product."
        Me.lblBarcodesWithoutProducts.Visible = False
        '
        'lblDuplicateProductNames
        '
        Me.lblDuplicateProductNames.AutoSize = True
        Me.lblDuplicateProductNames.Location = New System.Drawing.Point(12, 50)
        Me.lblDuplicateProductNames.Margin = New System.Windows.Forms.Padding(3)
        Me.lblDuplicateProductNames.Name = "lblDuplicateProductNames"
        Me.lblDuplicateProductNames.Size = New System.Drawing.Size(198, 13)
        Me.lblDuplicateProductNames.TabIndex = 2
        Me.lblDuplicateProductNames.Text = "There are {0} duplicate product name(s)."
        Me.lblDuplicateProductNames.Visible = False
        '
        'butSave
        '
        Me.butSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butSave.Enabled = False
        Me.butSave.Location = New System.Drawing.Point(215, 81)
        Me.butSave.Name = "butSave"
        Me.butSave.Size = New System.Drawing.Size(75, 23)
        Me.butSave.TabIndex = 5
        Me.butSave.Text = "&Save..."
        Me.butSave.UseVisualStyleBackColor = True
        '
        'frmProductCheck
        '
        Me.AcceptButton = Me.butOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(383, 116)
        Me.Controls.Add(Me.butSave)
        Me.Controls.Add(Me.lblDuplicateProductNames)
        Me.Controls.Add(Me.lblBarcodesWithoutProducts)
        Me.Controls.Add(Me.lblProductsWithoutBarcodes)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.butOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmProductCheck"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Product List Check"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents butOk As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblProductsWithoutBarcodes As System.Windows.Forms.Label
    Friend WithEvents lblBarcodesWithoutProducts As System.Windows.Forms.Label
    Friend WithEvents lblDuplicateProductNames As System.Windows.Forms.Label
    Friend WithEvents butSave As System.Windows.Forms.Button
End Class
