<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSyncMismatch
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
    Me.lblQuestion = New System.Windows.Forms.Label()
    Me.rbCancel = New System.Windows.Forms.RadioButton()
    Me.rbIgnore = New System.Windows.Forms.RadioButton()
    Me.rbUncomplete = New System.Windows.Forms.RadioButton()
    Me.butAccept = New System.Windows.Forms.Button()
    Me.SuspendLayout()
    '
    'lblQuestion
    '
    Me.lblQuestion.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblQuestion.Location = New System.Drawing.Point(12, 9)
    Me.lblQuestion.Name = "lblQuestion"
    Me.lblQuestion.Size = New System.Drawing.Size(354, 52)
    Me.lblQuestion.TabIndex = 0
    Me.lblQuestion.Text = "Stock scans on the device are for a stocktake that does not exist. The scan data " & _
    "is probably for a stocktake at another location." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "What would you like to do?"
    '
    'rbCancel
    '
    Me.rbCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.rbCancel.AutoSize = True
    Me.rbCancel.Checked = True
    Me.rbCancel.Location = New System.Drawing.Point(26, 77)
    Me.rbCancel.Name = "rbCancel"
    Me.rbCancel.Size = New System.Drawing.Size(140, 17)
    Me.rbCancel.TabIndex = 1
    Me.rbCancel.TabStop = True
    Me.rbCancel.Text = "Cancel the current sync."
    Me.rbCancel.UseVisualStyleBackColor = True
    '
    'rbIgnore
    '
    Me.rbIgnore.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.rbIgnore.AutoSize = True
    Me.rbIgnore.Location = New System.Drawing.Point(26, 100)
    Me.rbIgnore.Name = "rbIgnore"
    Me.rbIgnore.Size = New System.Drawing.Size(326, 17)
    Me.rbIgnore.TabIndex = 2
    Me.rbIgnore.Text = "Ignore the problem and wipe the scan data. (Password required)"
    Me.rbIgnore.UseVisualStyleBackColor = True
    '
    'rbUncomplete
    '
    Me.rbUncomplete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.rbUncomplete.AutoSize = True
    Me.rbUncomplete.Location = New System.Drawing.Point(26, 123)
    Me.rbUncomplete.Name = "rbUncomplete"
    Me.rbUncomplete.Size = New System.Drawing.Size(300, 17)
    Me.rbUncomplete.TabIndex = 3
    Me.rbUncomplete.TabStop = True
    Me.rbUncomplete.Text = "Mark the stocktake as uncompleted and import scan data."
    Me.rbUncomplete.UseVisualStyleBackColor = True
    '
    'butAccept
    '
    Me.butAccept.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.butAccept.Location = New System.Drawing.Point(291, 172)
    Me.butAccept.Name = "butAccept"
    Me.butAccept.Size = New System.Drawing.Size(75, 23)
    Me.butAccept.TabIndex = 4
    Me.butAccept.Text = "Accept"
    Me.butAccept.UseVisualStyleBackColor = True
    '
    'frmSyncMismatch
    '
    Me.AcceptButton = Me.butAccept
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(378, 207)
    Me.Controls.Add(Me.butAccept)
    Me.Controls.Add(Me.rbUncomplete)
    Me.Controls.Add(Me.rbIgnore)
    Me.Controls.Add(Me.rbCancel)
    Me.Controls.Add(Me.lblQuestion)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmSyncMismatch"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Sync Mismatch"
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents lblQuestion As System.Windows.Forms.Label
  Friend WithEvents rbCancel As System.Windows.Forms.RadioButton
  Friend WithEvents rbIgnore As System.Windows.Forms.RadioButton
  Friend WithEvents rbUncomplete As System.Windows.Forms.RadioButton
  Friend WithEvents butAccept As System.Windows.Forms.Button
End Class
