<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSettings))
    Me.butOk = New System.Windows.Forms.Button()
    Me.butCancel = New System.Windows.Forms.Button()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.txtStockFilesImportPath = New System.Windows.Forms.TextBox()
    Me.butStockFilesImportPathBrowse = New System.Windows.Forms.Button()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.dtpStockImportTime = New System.Windows.Forms.DateTimePicker()
    Me.butStockFilesCompletedPathBrowse = New System.Windows.Forms.Button()
    Me.txtStockFilesCompletedPath = New System.Windows.Forms.TextBox()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.dtpDeviceSyncTime = New System.Windows.Forms.DateTimePicker()
    Me.Label4 = New System.Windows.Forms.Label()
    Me.tcTabs = New System.Windows.Forms.TabControl()
    Me.TabPage1 = New System.Windows.Forms.TabPage()
    Me.Label8 = New System.Windows.Forms.Label()
    Me.Label7 = New System.Windows.Forms.Label()
    Me.txtStockFilesBarcodePattern = New System.Windows.Forms.TextBox()
    Me.txtStockFilesProductPattern = New System.Windows.Forms.TextBox()
    Me.nudUploadBatchSize = New System.Windows.Forms.NumericUpDown()
    Me.cbUploadUseCompression = New System.Windows.Forms.CheckBox()
    Me.Label6 = New System.Windows.Forms.Label()
    Me.Label5 = New System.Windows.Forms.Label()
    Me.TabPage2 = New System.Windows.Forms.TabPage()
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
    Me.TabPage3 = New System.Windows.Forms.TabPage()
    Me.Label9 = New System.Windows.Forms.Label()
    Me.txtSupervisorPassword = New System.Windows.Forms.TextBox()
    Me.butSupervisorPasswordSet = New System.Windows.Forms.Button()
    Me.TabPage4 = New System.Windows.Forms.TabPage()
    Me.butImportProcessedPathBrowse = New System.Windows.Forms.Button()
    Me.txtImportProcessedPath = New System.Windows.Forms.TextBox()
    Me.lblImportProcessedPathLabel = New System.Windows.Forms.Label()
    Me.butExportPathBrowse = New System.Windows.Forms.Button()
    Me.butImportPathBrowse = New System.Windows.Forms.Button()
    Me.txtExportPath = New System.Windows.Forms.TextBox()
    Me.txtImportPath = New System.Windows.Forms.TextBox()
    Me.lblExportPathLabel = New System.Windows.Forms.Label()
    Me.lblImportPathLabel = New System.Windows.Forms.Label()
    Me.tcTabs.SuspendLayout()
    Me.TabPage1.SuspendLayout()
    CType(Me.nudUploadBatchSize, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.TabPage2.SuspendLayout()
    Me.TabPage3.SuspendLayout()
    Me.TabPage4.SuspendLayout()
    Me.SuspendLayout()
    '
    'butOk
    '
    Me.butOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.butOk.Location = New System.Drawing.Point(559, 267)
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
    Me.butCancel.Location = New System.Drawing.Point(640, 267)
    Me.butCancel.Name = "butCancel"
    Me.butCancel.Size = New System.Drawing.Size(75, 23)
    Me.butCancel.TabIndex = 2
    Me.butCancel.Text = "&Cancel"
    Me.butCancel.UseVisualStyleBackColor = True
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.Location = New System.Drawing.Point(6, 11)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(114, 13)
    Me.Label1.TabIndex = 0
    Me.Label1.Text = "Stock files import path:"
    '
    'txtStockFilesImportPath
    '
    Me.txtStockFilesImportPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtStockFilesImportPath.Location = New System.Drawing.Point(147, 8)
    Me.txtStockFilesImportPath.Name = "txtStockFilesImportPath"
    Me.txtStockFilesImportPath.Size = New System.Drawing.Size(461, 20)
    Me.txtStockFilesImportPath.TabIndex = 1
    '
    'butStockFilesImportPathBrowse
    '
    Me.butStockFilesImportPathBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.butStockFilesImportPathBrowse.Location = New System.Drawing.Point(614, 6)
    Me.butStockFilesImportPathBrowse.Name = "butStockFilesImportPathBrowse"
    Me.butStockFilesImportPathBrowse.Size = New System.Drawing.Size(75, 23)
    Me.butStockFilesImportPathBrowse.TabIndex = 2
    Me.butStockFilesImportPathBrowse.Text = "Browse..."
    Me.butStockFilesImportPathBrowse.UseVisualStyleBackColor = True
    '
    'Label2
    '
    Me.Label2.AutoSize = True
    Me.Label2.Location = New System.Drawing.Point(6, 118)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(112, 13)
    Me.Label2.TabIndex = 10
    Me.Label2.Text = "Stock files import time:"
    '
    'dtpStockImportTime
    '
    Me.dtpStockImportTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.dtpStockImportTime.Format = System.Windows.Forms.DateTimePickerFormat.Time
    Me.dtpStockImportTime.Location = New System.Drawing.Point(147, 115)
    Me.dtpStockImportTime.Name = "dtpStockImportTime"
    Me.dtpStockImportTime.Size = New System.Drawing.Size(542, 20)
    Me.dtpStockImportTime.TabIndex = 11
    '
    'butStockFilesCompletedPathBrowse
    '
    Me.butStockFilesCompletedPathBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.butStockFilesCompletedPathBrowse.Location = New System.Drawing.Point(614, 35)
    Me.butStockFilesCompletedPathBrowse.Name = "butStockFilesCompletedPathBrowse"
    Me.butStockFilesCompletedPathBrowse.Size = New System.Drawing.Size(75, 23)
    Me.butStockFilesCompletedPathBrowse.TabIndex = 5
    Me.butStockFilesCompletedPathBrowse.Text = "Browse..."
    Me.butStockFilesCompletedPathBrowse.UseVisualStyleBackColor = True
    '
    'txtStockFilesCompletedPath
    '
    Me.txtStockFilesCompletedPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtStockFilesCompletedPath.Location = New System.Drawing.Point(147, 37)
    Me.txtStockFilesCompletedPath.Name = "txtStockFilesCompletedPath"
    Me.txtStockFilesCompletedPath.Size = New System.Drawing.Size(461, 20)
    Me.txtStockFilesCompletedPath.TabIndex = 4
    '
    'Label3
    '
    Me.Label3.AutoSize = True
    Me.Label3.Location = New System.Drawing.Point(6, 40)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(135, 13)
    Me.Label3.TabIndex = 3
    Me.Label3.Text = "Stock files completed path:"
    '
    'dtpDeviceSyncTime
    '
    Me.dtpDeviceSyncTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.dtpDeviceSyncTime.Format = System.Windows.Forms.DateTimePickerFormat.Time
    Me.dtpDeviceSyncTime.Location = New System.Drawing.Point(147, 141)
    Me.dtpDeviceSyncTime.Name = "dtpDeviceSyncTime"
    Me.dtpDeviceSyncTime.Size = New System.Drawing.Size(542, 20)
    Me.dtpDeviceSyncTime.TabIndex = 13
    '
    'Label4
    '
    Me.Label4.AutoSize = True
    Me.Label4.Location = New System.Drawing.Point(6, 144)
    Me.Label4.Name = "Label4"
    Me.Label4.Size = New System.Drawing.Size(115, 13)
    Me.Label4.TabIndex = 12
    Me.Label4.Text = "Device auto-sync time:"
    '
    'tcTabs
    '
    Me.tcTabs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.tcTabs.Controls.Add(Me.TabPage1)
    Me.tcTabs.Controls.Add(Me.TabPage4)
    Me.tcTabs.Controls.Add(Me.TabPage2)
    Me.tcTabs.Controls.Add(Me.TabPage3)
    Me.tcTabs.Location = New System.Drawing.Point(12, 12)
    Me.tcTabs.Name = "tcTabs"
    Me.tcTabs.SelectedIndex = 0
    Me.tcTabs.Size = New System.Drawing.Size(703, 249)
    Me.tcTabs.TabIndex = 0
    '
    'TabPage1
    '
    Me.TabPage1.Controls.Add(Me.Label8)
    Me.TabPage1.Controls.Add(Me.Label7)
    Me.TabPage1.Controls.Add(Me.txtStockFilesBarcodePattern)
    Me.TabPage1.Controls.Add(Me.txtStockFilesProductPattern)
    Me.TabPage1.Controls.Add(Me.nudUploadBatchSize)
    Me.TabPage1.Controls.Add(Me.cbUploadUseCompression)
    Me.TabPage1.Controls.Add(Me.Label6)
    Me.TabPage1.Controls.Add(Me.Label5)
    Me.TabPage1.Controls.Add(Me.butStockFilesImportPathBrowse)
    Me.TabPage1.Controls.Add(Me.dtpDeviceSyncTime)
    Me.TabPage1.Controls.Add(Me.Label1)
    Me.TabPage1.Controls.Add(Me.Label4)
    Me.TabPage1.Controls.Add(Me.txtStockFilesImportPath)
    Me.TabPage1.Controls.Add(Me.butStockFilesCompletedPathBrowse)
    Me.TabPage1.Controls.Add(Me.Label2)
    Me.TabPage1.Controls.Add(Me.txtStockFilesCompletedPath)
    Me.TabPage1.Controls.Add(Me.dtpStockImportTime)
    Me.TabPage1.Controls.Add(Me.Label3)
    Me.TabPage1.Location = New System.Drawing.Point(4, 22)
    Me.TabPage1.Name = "TabPage1"
    Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
    Me.TabPage1.Size = New System.Drawing.Size(695, 223)
    Me.TabPage1.TabIndex = 0
    Me.TabPage1.Text = "Stock Manager"
    Me.TabPage1.UseVisualStyleBackColor = True
    '
    'Label8
    '
    Me.Label8.AutoSize = True
    Me.Label8.Location = New System.Drawing.Point(6, 92)
    Me.Label8.Name = "Label8"
    Me.Label8.Size = New System.Drawing.Size(102, 13)
    Me.Label8.TabIndex = 8
    Me.Label8.Text = "Barcode file pattern:"
    '
    'Label7
    '
    Me.Label7.AutoSize = True
    Me.Label7.Location = New System.Drawing.Point(6, 66)
    Me.Label7.Name = "Label7"
    Me.Label7.Size = New System.Drawing.Size(99, 13)
    Me.Label7.TabIndex = 6
    Me.Label7.Text = "Product file pattern:"
    '
    'txtStockFilesBarcodePattern
    '
    Me.txtStockFilesBarcodePattern.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtStockFilesBarcodePattern.Location = New System.Drawing.Point(147, 89)
    Me.txtStockFilesBarcodePattern.Name = "txtStockFilesBarcodePattern"
    Me.txtStockFilesBarcodePattern.Size = New System.Drawing.Size(542, 20)
    Me.txtStockFilesBarcodePattern.TabIndex = 9
    '
    'txtStockFilesProductPattern
    '
    Me.txtStockFilesProductPattern.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtStockFilesProductPattern.Location = New System.Drawing.Point(147, 63)
    Me.txtStockFilesProductPattern.Name = "txtStockFilesProductPattern"
    Me.txtStockFilesProductPattern.Size = New System.Drawing.Size(542, 20)
    Me.txtStockFilesProductPattern.TabIndex = 7
    '
    'nudUploadBatchSize
    '
    Me.nudUploadBatchSize.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.nudUploadBatchSize.Location = New System.Drawing.Point(147, 168)
    Me.nudUploadBatchSize.Maximum = New Decimal(New Integer() {5000, 0, 0, 0})
    Me.nudUploadBatchSize.Minimum = New Decimal(New Integer() {20, 0, 0, 0})
    Me.nudUploadBatchSize.Name = "nudUploadBatchSize"
    Me.nudUploadBatchSize.Size = New System.Drawing.Size(542, 20)
    Me.nudUploadBatchSize.TabIndex = 15
    Me.nudUploadBatchSize.Value = New Decimal(New Integer() {20, 0, 0, 0})
    '
    'cbUploadUseCompression
    '
    Me.cbUploadUseCompression.AutoSize = True
    Me.cbUploadUseCompression.Location = New System.Drawing.Point(147, 196)
    Me.cbUploadUseCompression.Name = "cbUploadUseCompression"
    Me.cbUploadUseCompression.Size = New System.Drawing.Size(15, 14)
    Me.cbUploadUseCompression.TabIndex = 17
    Me.cbUploadUseCompression.UseVisualStyleBackColor = True
    '
    'Label6
    '
    Me.Label6.AutoSize = True
    Me.Label6.Location = New System.Drawing.Point(6, 196)
    Me.Label6.Name = "Label6"
    Me.Label6.Size = New System.Drawing.Size(130, 13)
    Me.Label6.TabIndex = 16
    Me.Label6.Text = "Compress data for upload:"
    '
    'Label5
    '
    Me.Label5.AutoSize = True
    Me.Label5.Location = New System.Drawing.Point(6, 170)
    Me.Label5.Name = "Label5"
    Me.Label5.Size = New System.Drawing.Size(95, 13)
    Me.Label5.TabIndex = 14
    Me.Label5.Text = "Upload batch size:"
    '
    'TabPage2
    '
    Me.TabPage2.Controls.Add(Me.lblAuthenticationLabel)
    Me.TabPage2.Controls.Add(Me.cmbAuthentication)
    Me.TabPage2.Controls.Add(Me.cmbServer)
    Me.TabPage2.Controls.Add(Me.txtPassword)
    Me.TabPage2.Controls.Add(Me.txtUsername)
    Me.TabPage2.Controls.Add(Me.lblDatastoreLabel)
    Me.TabPage2.Controls.Add(Me.butTest)
    Me.TabPage2.Controls.Add(Me.cmbDatastore)
    Me.TabPage2.Controls.Add(Me.lblServerLabel)
    Me.TabPage2.Controls.Add(Me.lblUsernameLabel)
    Me.TabPage2.Controls.Add(Me.lblPasswordLabel)
    Me.TabPage2.Location = New System.Drawing.Point(4, 22)
    Me.TabPage2.Name = "TabPage2"
    Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
    Me.TabPage2.Size = New System.Drawing.Size(695, 223)
    Me.TabPage2.TabIndex = 1
    Me.TabPage2.Text = "Database"
    Me.TabPage2.UseVisualStyleBackColor = True
    '
    'lblAuthenticationLabel
    '
    Me.lblAuthenticationLabel.AutoSize = True
    Me.lblAuthenticationLabel.Location = New System.Drawing.Point(6, 36)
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
    Me.cmbAuthentication.Location = New System.Drawing.Point(90, 33)
    Me.cmbAuthentication.Name = "cmbAuthentication"
    Me.cmbAuthentication.Size = New System.Drawing.Size(599, 21)
    Me.cmbAuthentication.TabIndex = 3
    '
    'cmbServer
    '
    Me.cmbServer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cmbServer.FormattingEnabled = True
    Me.cmbServer.Location = New System.Drawing.Point(90, 6)
    Me.cmbServer.Name = "cmbServer"
    Me.cmbServer.Size = New System.Drawing.Size(599, 21)
    Me.cmbServer.TabIndex = 1
    '
    'txtPassword
    '
    Me.txtPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtPassword.Location = New System.Drawing.Point(105, 86)
    Me.txtPassword.Name = "txtPassword"
    Me.txtPassword.Size = New System.Drawing.Size(584, 20)
    Me.txtPassword.TabIndex = 7
    Me.txtPassword.UseSystemPasswordChar = True
    '
    'txtUsername
    '
    Me.txtUsername.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtUsername.Location = New System.Drawing.Point(105, 60)
    Me.txtUsername.Name = "txtUsername"
    Me.txtUsername.Size = New System.Drawing.Size(584, 20)
    Me.txtUsername.TabIndex = 5
    '
    'lblDatastoreLabel
    '
    Me.lblDatastoreLabel.AutoSize = True
    Me.lblDatastoreLabel.Location = New System.Drawing.Point(6, 115)
    Me.lblDatastoreLabel.Name = "lblDatastoreLabel"
    Me.lblDatastoreLabel.Size = New System.Drawing.Size(56, 13)
    Me.lblDatastoreLabel.TabIndex = 8
    Me.lblDatastoreLabel.Text = "Datastore:"
    '
    'butTest
    '
    Me.butTest.Location = New System.Drawing.Point(6, 139)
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
    Me.cmbDatastore.Location = New System.Drawing.Point(90, 112)
    Me.cmbDatastore.Name = "cmbDatastore"
    Me.cmbDatastore.Size = New System.Drawing.Size(599, 21)
    Me.cmbDatastore.TabIndex = 9
    '
    'lblServerLabel
    '
    Me.lblServerLabel.AutoSize = True
    Me.lblServerLabel.Location = New System.Drawing.Point(6, 9)
    Me.lblServerLabel.Name = "lblServerLabel"
    Me.lblServerLabel.Size = New System.Drawing.Size(70, 13)
    Me.lblServerLabel.TabIndex = 0
    Me.lblServerLabel.Text = "Server name:"
    '
    'lblUsernameLabel
    '
    Me.lblUsernameLabel.AutoSize = True
    Me.lblUsernameLabel.Location = New System.Drawing.Point(21, 63)
    Me.lblUsernameLabel.Name = "lblUsernameLabel"
    Me.lblUsernameLabel.Size = New System.Drawing.Size(36, 13)
    Me.lblUsernameLabel.TabIndex = 4
    Me.lblUsernameLabel.Text = "Login:"
    '
    'lblPasswordLabel
    '
    Me.lblPasswordLabel.AutoSize = True
    Me.lblPasswordLabel.Location = New System.Drawing.Point(21, 89)
    Me.lblPasswordLabel.Name = "lblPasswordLabel"
    Me.lblPasswordLabel.Size = New System.Drawing.Size(56, 13)
    Me.lblPasswordLabel.TabIndex = 6
    Me.lblPasswordLabel.Text = "Password:"
    '
    'TabPage3
    '
    Me.TabPage3.Controls.Add(Me.Label9)
    Me.TabPage3.Controls.Add(Me.txtSupervisorPassword)
    Me.TabPage3.Controls.Add(Me.butSupervisorPasswordSet)
    Me.TabPage3.Location = New System.Drawing.Point(4, 22)
    Me.TabPage3.Name = "TabPage3"
    Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
    Me.TabPage3.Size = New System.Drawing.Size(695, 223)
    Me.TabPage3.TabIndex = 2
    Me.TabPage3.Text = "Security"
    Me.TabPage3.UseVisualStyleBackColor = True
    '
    'Label9
    '
    Me.Label9.AutoSize = True
    Me.Label9.Location = New System.Drawing.Point(6, 11)
    Me.Label9.Name = "Label9"
    Me.Label9.Size = New System.Drawing.Size(109, 13)
    Me.Label9.TabIndex = 3
    Me.Label9.Text = "Supervisor Password:"
    '
    'txtSupervisorPassword
    '
    Me.txtSupervisorPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtSupervisorPassword.Location = New System.Drawing.Point(121, 8)
    Me.txtSupervisorPassword.Name = "txtSupervisorPassword"
    Me.txtSupervisorPassword.Size = New System.Drawing.Size(487, 20)
    Me.txtSupervisorPassword.TabIndex = 4
    Me.txtSupervisorPassword.UseSystemPasswordChar = True
    '
    'butSupervisorPasswordSet
    '
    Me.butSupervisorPasswordSet.Location = New System.Drawing.Point(614, 6)
    Me.butSupervisorPasswordSet.Name = "butSupervisorPasswordSet"
    Me.butSupervisorPasswordSet.Size = New System.Drawing.Size(75, 23)
    Me.butSupervisorPasswordSet.TabIndex = 5
    Me.butSupervisorPasswordSet.Text = "Set"
    Me.butSupervisorPasswordSet.UseVisualStyleBackColor = True
    '
    'TabPage4
    '
    Me.TabPage4.Controls.Add(Me.butImportProcessedPathBrowse)
    Me.TabPage4.Controls.Add(Me.txtImportProcessedPath)
    Me.TabPage4.Controls.Add(Me.lblImportProcessedPathLabel)
    Me.TabPage4.Controls.Add(Me.butExportPathBrowse)
    Me.TabPage4.Controls.Add(Me.butImportPathBrowse)
    Me.TabPage4.Controls.Add(Me.txtExportPath)
    Me.TabPage4.Controls.Add(Me.txtImportPath)
    Me.TabPage4.Controls.Add(Me.lblExportPathLabel)
    Me.TabPage4.Controls.Add(Me.lblImportPathLabel)
    Me.TabPage4.Location = New System.Drawing.Point(4, 22)
    Me.TabPage4.Name = "TabPage4"
    Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
    Me.TabPage4.Size = New System.Drawing.Size(695, 223)
    Me.TabPage4.TabIndex = 3
    Me.TabPage4.Text = "Stocktake"
    Me.TabPage4.UseVisualStyleBackColor = True
    '
    'butImportProcessedPathBrowse
    '
    Me.butImportProcessedPathBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.butImportProcessedPathBrowse.Location = New System.Drawing.Point(614, 32)
    Me.butImportProcessedPathBrowse.Name = "butImportProcessedPathBrowse"
    Me.butImportProcessedPathBrowse.Size = New System.Drawing.Size(75, 23)
    Me.butImportProcessedPathBrowse.TabIndex = 14
    Me.butImportProcessedPathBrowse.Text = "Browse..."
    Me.butImportProcessedPathBrowse.UseVisualStyleBackColor = True
    '
    'txtImportProcessedPath
    '
    Me.txtImportProcessedPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtImportProcessedPath.Location = New System.Drawing.Point(129, 32)
    Me.txtImportProcessedPath.Name = "txtImportProcessedPath"
    Me.txtImportProcessedPath.Size = New System.Drawing.Size(479, 20)
    Me.txtImportProcessedPath.TabIndex = 13
    '
    'lblImportProcessedPathLabel
    '
    Me.lblImportProcessedPathLabel.AutoSize = True
    Me.lblImportProcessedPathLabel.Location = New System.Drawing.Point(6, 35)
    Me.lblImportProcessedPathLabel.Name = "lblImportProcessedPathLabel"
    Me.lblImportProcessedPathLabel.Size = New System.Drawing.Size(117, 13)
    Me.lblImportProcessedPathLabel.TabIndex = 12
    Me.lblImportProcessedPathLabel.Text = "Import Processed Path:"
    '
    'butExportPathBrowse
    '
    Me.butExportPathBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.butExportPathBrowse.Location = New System.Drawing.Point(614, 58)
    Me.butExportPathBrowse.Name = "butExportPathBrowse"
    Me.butExportPathBrowse.Size = New System.Drawing.Size(75, 23)
    Me.butExportPathBrowse.TabIndex = 17
    Me.butExportPathBrowse.Text = "Browse..."
    Me.butExportPathBrowse.UseVisualStyleBackColor = True
    '
    'butImportPathBrowse
    '
    Me.butImportPathBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.butImportPathBrowse.Location = New System.Drawing.Point(614, 6)
    Me.butImportPathBrowse.Name = "butImportPathBrowse"
    Me.butImportPathBrowse.Size = New System.Drawing.Size(75, 23)
    Me.butImportPathBrowse.TabIndex = 11
    Me.butImportPathBrowse.Text = "Browse..."
    Me.butImportPathBrowse.UseVisualStyleBackColor = True
    '
    'txtExportPath
    '
    Me.txtExportPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtExportPath.Location = New System.Drawing.Point(129, 58)
    Me.txtExportPath.Name = "txtExportPath"
    Me.txtExportPath.Size = New System.Drawing.Size(479, 20)
    Me.txtExportPath.TabIndex = 16
    '
    'txtImportPath
    '
    Me.txtImportPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtImportPath.Location = New System.Drawing.Point(129, 6)
    Me.txtImportPath.Name = "txtImportPath"
    Me.txtImportPath.Size = New System.Drawing.Size(479, 20)
    Me.txtImportPath.TabIndex = 10
    '
    'lblExportPathLabel
    '
    Me.lblExportPathLabel.AutoSize = True
    Me.lblExportPathLabel.Location = New System.Drawing.Point(6, 61)
    Me.lblExportPathLabel.Name = "lblExportPathLabel"
    Me.lblExportPathLabel.Size = New System.Drawing.Size(65, 13)
    Me.lblExportPathLabel.TabIndex = 15
    Me.lblExportPathLabel.Text = "Export Path:"
    '
    'lblImportPathLabel
    '
    Me.lblImportPathLabel.AutoSize = True
    Me.lblImportPathLabel.Location = New System.Drawing.Point(6, 9)
    Me.lblImportPathLabel.Name = "lblImportPathLabel"
    Me.lblImportPathLabel.Size = New System.Drawing.Size(64, 13)
    Me.lblImportPathLabel.TabIndex = 9
    Me.lblImportPathLabel.Text = "Import Path:"
    '
    'frmSettings
    '
    Me.AcceptButton = Me.butOk
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.CancelButton = Me.butCancel
    Me.ClientSize = New System.Drawing.Size(727, 302)
    Me.Controls.Add(Me.tcTabs)
    Me.Controls.Add(Me.butCancel)
    Me.Controls.Add(Me.butOk)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmSettings"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Settings"
    Me.tcTabs.ResumeLayout(False)
    Me.TabPage1.ResumeLayout(False)
    Me.TabPage1.PerformLayout()
    CType(Me.nudUploadBatchSize, System.ComponentModel.ISupportInitialize).EndInit()
    Me.TabPage2.ResumeLayout(False)
    Me.TabPage2.PerformLayout()
    Me.TabPage3.ResumeLayout(False)
    Me.TabPage3.PerformLayout()
    Me.TabPage4.ResumeLayout(False)
    Me.TabPage4.PerformLayout()
    Me.ResumeLayout(False)

  End Sub

  Friend WithEvents butOk As System.Windows.Forms.Button
  Friend WithEvents butCancel As System.Windows.Forms.Button
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents txtStockFilesImportPath As System.Windows.Forms.TextBox
  Friend WithEvents butStockFilesImportPathBrowse As System.Windows.Forms.Button
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents dtpStockImportTime As System.Windows.Forms.DateTimePicker
  Friend WithEvents butStockFilesCompletedPathBrowse As System.Windows.Forms.Button
  Friend WithEvents txtStockFilesCompletedPath As System.Windows.Forms.TextBox
  Friend WithEvents Label3 As System.Windows.Forms.Label
  Friend WithEvents dtpDeviceSyncTime As System.Windows.Forms.DateTimePicker
  Friend WithEvents Label4 As System.Windows.Forms.Label
  Friend WithEvents tcTabs As System.Windows.Forms.TabControl
  Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
  Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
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
  Friend WithEvents nudUploadBatchSize As System.Windows.Forms.NumericUpDown
  Friend WithEvents cbUploadUseCompression As System.Windows.Forms.CheckBox
  Friend WithEvents Label6 As System.Windows.Forms.Label
  Friend WithEvents Label5 As System.Windows.Forms.Label
  Friend WithEvents txtStockFilesProductPattern As System.Windows.Forms.TextBox
  Friend WithEvents txtStockFilesBarcodePattern As System.Windows.Forms.TextBox
  Friend WithEvents Label8 As System.Windows.Forms.Label
  Friend WithEvents Label7 As System.Windows.Forms.Label
  Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
  Friend WithEvents Label9 As System.Windows.Forms.Label
  Friend WithEvents txtSupervisorPassword As System.Windows.Forms.TextBox
  Friend WithEvents butSupervisorPasswordSet As System.Windows.Forms.Button
  Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
  Friend WithEvents butImportProcessedPathBrowse As System.Windows.Forms.Button
  Friend WithEvents txtImportProcessedPath As System.Windows.Forms.TextBox
  Friend WithEvents lblImportProcessedPathLabel As System.Windows.Forms.Label
  Friend WithEvents butExportPathBrowse As System.Windows.Forms.Button
  Friend WithEvents butImportPathBrowse As System.Windows.Forms.Button
  Friend WithEvents txtExportPath As System.Windows.Forms.TextBox
  Friend WithEvents txtImportPath As System.Windows.Forms.TextBox
  Friend WithEvents lblExportPathLabel As System.Windows.Forms.Label
  Friend WithEvents lblImportPathLabel As System.Windows.Forms.Label
End Class
