<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmImport
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()>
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
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
		Me.butOk = New System.Windows.Forms.Button()
		Me.butCancel = New System.Windows.Forms.Button()
		Me.pbProgress = New System.Windows.Forms.ProgressBar()
		Me.lvImport = New System.Windows.Forms.ListView()
		Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.lblPreparing = New System.Windows.Forms.Label()
		Me.SuspendLayout()
		'
		'butOk
		'
		Me.butOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.butOk.Enabled = False
		Me.butOk.Location = New System.Drawing.Point(277, 319)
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
		Me.butCancel.Location = New System.Drawing.Point(358, 319)
		Me.butCancel.Name = "butCancel"
		Me.butCancel.Size = New System.Drawing.Size(75, 23)
		Me.butCancel.TabIndex = 7
		Me.butCancel.Text = "&Cancel"
		Me.butCancel.UseVisualStyleBackColor = True
		'
		'pbProgress
		'
		Me.pbProgress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.pbProgress.Location = New System.Drawing.Point(15, 319)
		Me.pbProgress.Name = "pbProgress"
		Me.pbProgress.Size = New System.Drawing.Size(259, 23)
		Me.pbProgress.TabIndex = 8
		Me.pbProgress.Visible = False
		'
		'lvImport
		'
		Me.lvImport.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lvImport.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
		Me.lvImport.FullRowSelect = True
		Me.lvImport.HideSelection = False
		Me.lvImport.Location = New System.Drawing.Point(12, 12)
		Me.lvImport.Name = "lvImport"
		Me.lvImport.Size = New System.Drawing.Size(421, 301)
		Me.lvImport.TabIndex = 9
		Me.lvImport.UseCompatibleStateImageBehavior = False
		Me.lvImport.View = System.Windows.Forms.View.Details
		'
		'ColumnHeader1
		'
		Me.ColumnHeader1.Text = "Store Code"
		Me.ColumnHeader1.Width = 120
		'
		'ColumnHeader2
		'
		Me.ColumnHeader2.Text = "Control Code"
		Me.ColumnHeader2.Width = 120
		'
		'ColumnHeader3
		'
		Me.ColumnHeader3.Text = "Date"
		Me.ColumnHeader3.Width = 120
		'
		'lblPreparing
		'
		Me.lblPreparing.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.lblPreparing.AutoSize = True
		Me.lblPreparing.Location = New System.Drawing.Point(12, 324)
		Me.lblPreparing.Name = "lblPreparing"
		Me.lblPreparing.Size = New System.Drawing.Size(61, 13)
		Me.lblPreparing.TabIndex = 10
		Me.lblPreparing.Text = "Preparing..."
		Me.lblPreparing.Visible = False
		'
		'frmImport
		'
		Me.AcceptButton = Me.butOk
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.butCancel
		Me.ClientSize = New System.Drawing.Size(445, 354)
		Me.ControlBox = False
		Me.Controls.Add(Me.lblPreparing)
		Me.Controls.Add(Me.lvImport)
		Me.Controls.Add(Me.pbProgress)
		Me.Controls.Add(Me.butCancel)
		Me.Controls.Add(Me.butOk)
		Me.MaximizeBox = False
		Me.MinimizeBox = false
		Me.Name = "frmImport"
		Me.ShowInTaskbar = false
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Import Stocktake"
		Me.ResumeLayout(false)
		Me.PerformLayout

End Sub
    Friend WithEvents butOk As System.Windows.Forms.Button
    Friend WithEvents butCancel As System.Windows.Forms.Button
    Friend WithEvents pbProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents lvImport As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblPreparing As System.Windows.Forms.Label
End Class
