<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVarianceFilter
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
        Me.butGenerate = New System.Windows.Forms.Button()
        Me.butCancel = New System.Windows.Forms.Button()
        Me.chkVarianceCount = New System.Windows.Forms.CheckBox()
        Me.chkVarianceValue = New System.Windows.Forms.CheckBox()
        Me.nudVarianceCount = New System.Windows.Forms.NumericUpDown()
        Me.nudVarianceValue = New System.Windows.Forms.NumericUpDown()
        CType(Me.nudVarianceCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudVarianceValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'butGenerate
        '
        Me.butGenerate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butGenerate.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.butGenerate.Location = New System.Drawing.Point(149, 64)
        Me.butGenerate.Name = "butGenerate"
        Me.butGenerate.Size = New System.Drawing.Size(75, 23)
        Me.butGenerate.TabIndex = 0
        Me.butGenerate.Text = "Generate"
        Me.butGenerate.UseVisualStyleBackColor = True
        '
        'butCancel
        '
        Me.butCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.butCancel.Location = New System.Drawing.Point(230, 64)
        Me.butCancel.Name = "butCancel"
        Me.butCancel.Size = New System.Drawing.Size(75, 23)
        Me.butCancel.TabIndex = 1
        Me.butCancel.Text = "Cancel"
        Me.butCancel.UseVisualStyleBackColor = True
        '
        'chkVarianceCount
        '
        Me.chkVarianceCount.AutoSize = True
        Me.chkVarianceCount.Checked = True
        Me.chkVarianceCount.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkVarianceCount.Location = New System.Drawing.Point(11, 13)
        Me.chkVarianceCount.Name = "chkVarianceCount"
        Me.chkVarianceCount.Size = New System.Drawing.Size(149, 17)
        Me.chkVarianceCount.TabIndex = 2
        Me.chkVarianceCount.Text = "Minimum Variance (Count)"
        Me.chkVarianceCount.UseVisualStyleBackColor = True
        '
        'chkVarianceValue
        '
        Me.chkVarianceValue.AutoSize = True
        Me.chkVarianceValue.Checked = True
        Me.chkVarianceValue.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkVarianceValue.Location = New System.Drawing.Point(11, 39)
        Me.chkVarianceValue.Name = "chkVarianceValue"
        Me.chkVarianceValue.Size = New System.Drawing.Size(148, 17)
        Me.chkVarianceValue.TabIndex = 3
        Me.chkVarianceValue.Text = "Minimum Variance (Value)"
        Me.chkVarianceValue.UseVisualStyleBackColor = True
        '
        'nudVarianceCount
        '
        Me.nudVarianceCount.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudVarianceCount.Location = New System.Drawing.Point(166, 12)
        Me.nudVarianceCount.Maximum = New Decimal(New Integer() {10000000, 0, 0, 0})
        Me.nudVarianceCount.Name = "nudVarianceCount"
        Me.nudVarianceCount.Size = New System.Drawing.Size(139, 20)
        Me.nudVarianceCount.TabIndex = 4
        Me.nudVarianceCount.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nudVarianceCount.ThousandsSeparator = True
        Me.nudVarianceCount.Value = New Decimal(New Integer() {25, 0, 0, 0})
        '
        'nudVarianceValue
        '
        Me.nudVarianceValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudVarianceValue.DecimalPlaces = 2
        Me.nudVarianceValue.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.nudVarianceValue.Location = New System.Drawing.Point(166, 38)
        Me.nudVarianceValue.Maximum = New Decimal(New Integer() {10000000, 0, 0, 0})
        Me.nudVarianceValue.Name = "nudVarianceValue"
        Me.nudVarianceValue.Size = New System.Drawing.Size(139, 20)
        Me.nudVarianceValue.TabIndex = 5
        Me.nudVarianceValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nudVarianceValue.ThousandsSeparator = True
        Me.nudVarianceValue.Value = New Decimal(New Integer() {50, 0, 0, 0})
        '
        'frmVarianceFilter
        '
        Me.AcceptButton = Me.butGenerate
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.butCancel
        Me.ClientSize = New System.Drawing.Size(317, 99)
        Me.Controls.Add(Me.nudVarianceValue)
        Me.Controls.Add(Me.nudVarianceCount)
        Me.Controls.Add(Me.chkVarianceValue)
        Me.Controls.Add(Me.chkVarianceCount)
        Me.Controls.Add(Me.butCancel)
        Me.Controls.Add(Me.butGenerate)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmVarianceFilter"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Variance Report Filters"
        CType(Me.nudVarianceCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudVarianceValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents butGenerate As System.Windows.Forms.Button
    Private WithEvents butCancel As System.Windows.Forms.Button
    Private WithEvents chkVarianceCount As System.Windows.Forms.CheckBox
    Private WithEvents chkVarianceValue As System.Windows.Forms.CheckBox
    Private WithEvents nudVarianceCount As System.Windows.Forms.NumericUpDown
    Private WithEvents nudVarianceValue As System.Windows.Forms.NumericUpDown
End Class
