<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmManualImport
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmManualImport))
        Me.butBarcodesBrowse = New System.Windows.Forms.Button()
        Me.txtBarcodesFile = New System.Windows.Forms.TextBox()
        Me.lblBarcodesFile = New System.Windows.Forms.Label()
        Me.butProductsBrowse = New System.Windows.Forms.Button()
        Me.txtProductsFile = New System.Windows.Forms.TextBox()
        Me.lblProductsFile = New System.Windows.Forms.Label()
        Me.butOk = New System.Windows.Forms.Button()
        Me.butCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'butBarcodesBrowse
        '
        Me.butBarcodesBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butBarcodesBrowse.Location = New System.Drawing.Point(517, 41)
        Me.butBarcodesBrowse.Name = "butBarcodesBrowse"
        Me.butBarcodesBrowse.Size = New System.Drawing.Size(75, 23)
        Me.butBarcodesBrowse.TabIndex = 5
        Me.butBarcodesBrowse.Text = "Browse..."
        Me.butBarcodesBrowse.UseVisualStyleBackColor = True
        '
        'txtBarcodesFile
        '
        Me.txtBarcodesFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBarcodesFile.Location = New System.Drawing.Point(92, 43)
        Me.txtBarcodesFile.Name = "txtBarcodesFile"
        Me.txtBarcodesFile.Size = New System.Drawing.Size(419, 20)
        Me.txtBarcodesFile.TabIndex = 4
        '
        'lblBarcodesFile
        '
        Me.lblBarcodesFile.AutoSize = True
        Me.lblBarcodesFile.Location = New System.Drawing.Point(12, 46)
        Me.lblBarcodesFile.Name = "lblBarcodesFile"
        Me.lblBarcodesFile.Size = New System.Drawing.Size(74, 13)
        Me.lblBarcodesFile.TabIndex = 3
        Me.lblBarcodesFile.Text = "Barcodes File:"
        '
        'butProductsBrowse
        '
        Me.butProductsBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butProductsBrowse.Location = New System.Drawing.Point(517, 12)
        Me.butProductsBrowse.Name = "butProductsBrowse"
        Me.butProductsBrowse.Size = New System.Drawing.Size(75, 23)
        Me.butProductsBrowse.TabIndex = 2
        Me.butProductsBrowse.Text = "Browse..."
        Me.butProductsBrowse.UseVisualStyleBackColor = True
        '
        'txtProductsFile
        '
        Me.txtProductsFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProductsFile.Location = New System.Drawing.Point(92, 14)
        Me.txtProductsFile.Name = "txtProductsFile"
        Me.txtProductsFile.Size = New System.Drawing.Size(419, 20)
        Me.txtProductsFile.TabIndex = 1
        '
        'lblProductsFile
        '
        Me.lblProductsFile.AutoSize = True
        Me.lblProductsFile.Location = New System.Drawing.Point(12, 17)
        Me.lblProductsFile.Name = "lblProductsFile"
        Me.lblProductsFile.Size = New System.Drawing.Size(71, 13)
        Me.lblProductsFile.TabIndex = 0
        Me.lblProductsFile.Text = "Products File:"
        '
        'butOk
        '
        Me.butOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.butOk.Enabled = False
        Me.butOk.Location = New System.Drawing.Point(436, 69)
        Me.butOk.Name = "butOk"
        Me.butOk.Size = New System.Drawing.Size(75, 23)
        Me.butOk.TabIndex = 6
        Me.butOk.Text = "&OK"
        Me.butOk.UseVisualStyleBackColor = True
        '
        'butCancel
        '
        Me.butCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.butCancel.Location = New System.Drawing.Point(517, 69)
        Me.butCancel.Name = "butCancel"
        Me.butCancel.Size = New System.Drawing.Size(75, 23)
        Me.butCancel.TabIndex = 7
        Me.butCancel.Text = "&Cancel"
        Me.butCancel.UseVisualStyleBackColor = True
        '
        'frmManualImport
        '
        Me.AcceptButton = Me.butOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.butCancel
        Me.ClientSize = New System.Drawing.Size(604, 104)
        Me.Controls.Add(Me.butCancel)
        Me.Controls.Add(Me.butOk)
        Me.Controls.Add(Me.butBarcodesBrowse)
        Me.Controls.Add(Me.txtBarcodesFile)
        Me.Controls.Add(Me.lblBarcodesFile)
        Me.Controls.Add(Me.butProductsBrowse)
        Me.Controls.Add(Me.txtProductsFile)
        Me.Controls.Add(Me.lblProductsFile)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmManualImport"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Manual Import"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents butBarcodesBrowse As System.Windows.Forms.Button
    Friend WithEvents txtBarcodesFile As System.Windows.Forms.TextBox
    Friend WithEvents lblBarcodesFile As System.Windows.Forms.Label
    Friend WithEvents butProductsBrowse As System.Windows.Forms.Button
    Friend WithEvents txtProductsFile As System.Windows.Forms.TextBox
    Friend WithEvents lblProductsFile As System.Windows.Forms.Label
    Friend WithEvents butOk As System.Windows.Forms.Button
    Friend WithEvents butCancel As System.Windows.Forms.Button
End Class
