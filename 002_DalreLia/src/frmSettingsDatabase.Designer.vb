<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettingsDatabase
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSettingsDatabase))
        Me.butOk = New System.Windows.Forms.Button()
        Me.butCancel = New System.Windows.Forms.Button()
        Me.lblAuthenticationLabel = New System.Windows.Forms.Label()
        Me.cmbAuthentication = New System.Windows.Forms.ComboBox()
        Me.cmbServer = New System.Windows.Forms.ComboBox()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.txtUsername = New System.Windows.Forms.TextBox()
        Me.lblDatastoreLabel = New System.Windows.Forms.Label()
        Me.butTest = New System.Windows.Forms.Button()
        Me.cmbDatastore = New System.Windows.Forms.ComboBox()
        Me.lblServerLabel = New System.Windows.Forms.Label()
        Me.lblUsernameLabel = New System.Windows.Forms.Label()
        Me.lblPasswordLabel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'butOk
        '
        Me.butOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butOk.Location = New System.Drawing.Point(288, 145)
        Me.butOk.Name = "butOk"
        Me.butOk.Size = New System.Drawing.Size(75, 23)
        Me.butOk.TabIndex = 1
        Me.butOk.Text = "&OK"
        Me.butOk.UseVisualStyleBackColor = True
        '
        'butCancel
        '
        Me.butCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.butCancel.Location = New System.Drawing.Point(369, 145)
        Me.butCancel.Name = "butCancel"
        Me.butCancel.Size = New System.Drawing.Size(75, 23)
        Me.butCancel.TabIndex = 2
        Me.butCancel.Text = "&Cancel"
        Me.butCancel.UseVisualStyleBackColor = True
        '
        'lblAuthenticationLabel
        '
        Me.lblAuthenticationLabel.AutoSize = True
        Me.lblAuthenticationLabel.Location = New System.Drawing.Point(12, 42)
        Me.lblAuthenticationLabel.Name = "lblAuthenticationLabel"
        Me.lblAuthenticationLabel.Size = New System.Drawing.Size(78, 13)
        Me.lblAuthenticationLabel.TabIndex = 2
        Me.lblAuthenticationLabel.Text = "Authentication:"
        '
        'cmbAuthentication
        '
        Me.cmbAuthentication.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbAuthentication.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAuthentication.FormattingEnabled = True
        Me.cmbAuthentication.Items.AddRange(New Object() {"Windows Authentication", "SQL Server Authentication"})
        Me.cmbAuthentication.Location = New System.Drawing.Point(96, 39)
        Me.cmbAuthentication.Name = "cmbAuthentication"
        Me.cmbAuthentication.Size = New System.Drawing.Size(348, 21)
        Me.cmbAuthentication.TabIndex = 3
        '
        'cmbServer
        '
        Me.cmbServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbServer.FormattingEnabled = True
        Me.cmbServer.Location = New System.Drawing.Point(96, 12)
        Me.cmbServer.Name = "cmbServer"
        Me.cmbServer.Size = New System.Drawing.Size(348, 21)
        Me.cmbServer.TabIndex = 1
        '
        'txtPassword
        '
        Me.txtPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPassword.Location = New System.Drawing.Point(111, 92)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(333, 20)
        Me.txtPassword.TabIndex = 7
        Me.txtPassword.UseSystemPasswordChar = True
        '
        'txtUsername
        '
        Me.txtUsername.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUsername.Location = New System.Drawing.Point(111, 66)
        Me.txtUsername.Name = "txtUsername"
        Me.txtUsername.Size = New System.Drawing.Size(333, 20)
        Me.txtUsername.TabIndex = 5
        '
        'lblDatastoreLabel
        '
        Me.lblDatastoreLabel.AutoSize = True
        Me.lblDatastoreLabel.Location = New System.Drawing.Point(12, 121)
        Me.lblDatastoreLabel.Name = "lblDatastoreLabel"
        Me.lblDatastoreLabel.Size = New System.Drawing.Size(56, 13)
        Me.lblDatastoreLabel.TabIndex = 8
        Me.lblDatastoreLabel.Text = "Datastore:"
        '
        'butTest
        '
        Me.butTest.Location = New System.Drawing.Point(12, 145)
        Me.butTest.Name = "butTest"
        Me.butTest.Size = New System.Drawing.Size(113, 23)
        Me.butTest.TabIndex = 10
        Me.butTest.Text = "&Test Connection"
        Me.butTest.UseVisualStyleBackColor = True
        '
        'cmbDatastore
        '
        Me.cmbDatastore.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbDatastore.FormattingEnabled = True
        Me.cmbDatastore.Location = New System.Drawing.Point(96, 118)
        Me.cmbDatastore.Name = "cmbDatastore"
        Me.cmbDatastore.Size = New System.Drawing.Size(348, 21)
        Me.cmbDatastore.TabIndex = 9
        '
        'lblServerLabel
        '
        Me.lblServerLabel.AutoSize = True
        Me.lblServerLabel.Location = New System.Drawing.Point(12, 15)
        Me.lblServerLabel.Name = "lblServerLabel"
        Me.lblServerLabel.Size = New System.Drawing.Size(70, 13)
        Me.lblServerLabel.TabIndex = 0
        Me.lblServerLabel.Text = "Server name:"
        '
        'lblUsernameLabel
        '
        Me.lblUsernameLabel.AutoSize = True
        Me.lblUsernameLabel.Location = New System.Drawing.Point(27, 69)
        Me.lblUsernameLabel.Name = "lblUsernameLabel"
        Me.lblUsernameLabel.Size = New System.Drawing.Size(36, 13)
        Me.lblUsernameLabel.TabIndex = 4
        Me.lblUsernameLabel.Text = "Login:"
        '
        'lblPasswordLabel
        '
        Me.lblPasswordLabel.AutoSize = True
        Me.lblPasswordLabel.Location = New System.Drawing.Point(27, 95)
        Me.lblPasswordLabel.Name = "lblPasswordLabel"
        Me.lblPasswordLabel.Size = New System.Drawing.Size(56, 13)
        Me.lblPasswordLabel.TabIndex = 6
        Me.lblPasswordLabel.Text = "Password:"
        '
        'frmSettingsDatabase
        '
        Me.AcceptButton = Me.butOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.butCancel
        Me.ClientSize = New System.Drawing.Size(456, 180)
        Me.Controls.Add(Me.lblAuthenticationLabel)
        Me.Controls.Add(Me.cmbAuthentication)
        Me.Controls.Add(Me.butCancel)
        Me.Controls.Add(Me.cmbServer)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.butOk)
        Me.Controls.Add(Me.txtUsername)
        Me.Controls.Add(Me.lblPasswordLabel)
        Me.Controls.Add(Me.lblDatastoreLabel)
        Me.Controls.Add(Me.lblUsernameLabel)
        Me.Controls.Add(Me.butTest)
        Me.Controls.Add(Me.lblServerLabel)
        Me.Controls.Add(Me.cmbDatastore)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSettingsDatabase"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Connect to Database"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents butOk As System.Windows.Forms.Button
    Friend WithEvents butCancel As System.Windows.Forms.Button
    Friend WithEvents lblAuthenticationLabel As System.Windows.Forms.Label
    Friend WithEvents cmbAuthentication As System.Windows.Forms.ComboBox
    Friend WithEvents cmbServer As System.Windows.Forms.ComboBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtUsername As System.Windows.Forms.TextBox
    Friend WithEvents lblDatastoreLabel As System.Windows.Forms.Label
    Friend WithEvents butTest As System.Windows.Forms.Button
    Friend WithEvents cmbDatastore As System.Windows.Forms.ComboBox
    Friend WithEvents lblServerLabel As System.Windows.Forms.Label
    Friend WithEvents lblUsernameLabel As System.Windows.Forms.Label
    Friend WithEvents lblPasswordLabel As System.Windows.Forms.Label
End Class
