Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim Appearance1 As Appearance = New Appearance
        Dim UltraGridBand1 As UltraGridBand = New UltraGridBand("Product", -1)
        Dim UltraGridColumn10 As UltraGridColumn = New UltraGridColumn("ProductCode", -1, Nothing, 0, SortIndicator.Ascending, False)
        Dim UltraGridColumn11 As UltraGridColumn = New UltraGridColumn("Description")
        Dim UltraGridColumn12 As UltraGridColumn = New UltraGridColumn("Price")
        Dim Appearance2 As Appearance = New Appearance
        Dim Appearance3 As Appearance = New Appearance
        Dim UltraGridColumn13 As UltraGridColumn = New UltraGridColumn("Condition")
        Dim Appearance4 As Appearance = New Appearance
        Dim Appearance5 As Appearance = New Appearance
        Dim UltraGridColumn14 As UltraGridColumn = New UltraGridColumn("PriceFlag")
        Dim Appearance6 As Appearance = New Appearance
        Dim Appearance7 As Appearance = New Appearance
        Dim UltraGridColumn15 As UltraGridColumn = New UltraGridColumn("CurrentPrice")
        Dim Appearance8 As Appearance = New Appearance
        Dim Appearance9 As Appearance = New Appearance
        Dim UltraGridColumn16 As UltraGridColumn = New UltraGridColumn("PromoEndDate")
        Dim Appearance10 As Appearance = New Appearance
        Dim Appearance11 As Appearance = New Appearance
        Dim UltraGridColumn17 As UltraGridColumn = New UltraGridColumn("InfoFlags")
        Dim Appearance12 As Appearance = New Appearance
        Dim Appearance13 As Appearance = New Appearance
        Dim UltraGridColumn18 As UltraGridColumn = New UltraGridColumn("Barcodes")
        Dim UltraGridBand2 As UltraGridBand = New UltraGridBand("Barcodes", 0)
        Dim UltraGridColumn1 As UltraGridColumn = New UltraGridColumn("Value", -1, Nothing, 0, SortIndicator.Ascending, False)
        Dim Appearance26 As Appearance = New Appearance
        Dim Appearance27 As Appearance = New Appearance
        Dim Appearance28 As Appearance = New Appearance
        Dim Appearance29 As Appearance = New Appearance
        Dim Appearance30 As Appearance = New Appearance
        Dim Appearance31 As Appearance = New Appearance
        Dim Appearance32 As Appearance = New Appearance
        Dim Appearance33 As Appearance = New Appearance
        Dim Appearance34 As Appearance = New Appearance
        Dim Appearance35 As Appearance = New Appearance
        Dim Appearance36 As Appearance = New Appearance
        Dim Appearance37 As Appearance = New Appearance
        Dim UltraGridBand3 As UltraGridBand = New UltraGridBand("Item", -1)
        Dim UltraGridColumn5 As UltraGridColumn = New UltraGridColumn("ItemID", -1, Nothing, 0, SortIndicator.Ascending, False)
        Dim UltraGridColumn6 As UltraGridColumn = New UltraGridColumn("Code")
        Dim UltraGridColumn7 As UltraGridColumn = New UltraGridColumn("Description")
        Dim UltraGridColumn8 As UltraGridColumn = New UltraGridColumn("Price")
        Dim Appearance42 As Appearance = New Appearance
        Dim Appearance43 As Appearance = New Appearance
        Dim UltraGridColumn2 As UltraGridColumn = New UltraGridColumn("Count")
        Dim Appearance44 As Appearance = New Appearance
        Dim Appearance45 As Appearance = New Appearance
        Dim UltraGridColumn3 As UltraGridColumn = New UltraGridColumn("Adjusted", -1, 958817860)
        Dim UltraGridColumn4 As UltraGridColumn = New UltraGridColumn("ItemLocation")
        Dim UltraGridBand4 As UltraGridBand = New UltraGridBand("ItemLocation", 0)
        Dim UltraGridColumn26 As UltraGridColumn = New UltraGridColumn("ItemID", -1, Nothing, 0, SortIndicator.Ascending, False)
        Dim UltraGridColumn27 As UltraGridColumn = New UltraGridColumn("Location")
        Dim UltraGridColumn28 As UltraGridColumn = New UltraGridColumn("Count")
        Dim Appearance46 As Appearance = New Appearance
        Dim Appearance47 As Appearance = New Appearance
        Dim UltraGridColumn29 As UltraGridColumn = New UltraGridColumn("Adjusted", -1, 958817860)
        Dim UltraGridColumn9 As UltraGridColumn = New UltraGridColumn("ItemLocationScan")
        Dim UltraGridBand5 As UltraGridBand = New UltraGridBand("ItemLocationScan", 1)
        Dim UltraGridColumn30 As UltraGridColumn = New UltraGridColumn("ItemID")
        Dim UltraGridColumn31 As UltraGridColumn = New UltraGridColumn("Location")
        Dim UltraGridColumn_User As UltraGridColumn = New UltraGridColumn("User")
        Dim UltraGridColumn32 As UltraGridColumn = New UltraGridColumn("Timestamp", -1, Nothing, 0, SortIndicator.Ascending, False)
        Dim UltraGridColumn33 As UltraGridColumn = New UltraGridColumn("Count")
        Dim Appearance48 As Appearance = New Appearance
        Dim Appearance49 As Appearance = New Appearance
        Dim UltraGridColumn39 As UltraGridColumn = New UltraGridColumn("IsAdjustment", -1, 958817860)
        Dim Appearance50 As Appearance = New Appearance
        Dim Appearance51 As Appearance = New Appearance
        Dim Appearance52 As Appearance = New Appearance
        Dim Appearance53 As Appearance = New Appearance
        Dim Appearance54 As Appearance = New Appearance
        Dim Appearance55 As Appearance = New Appearance
        Dim Appearance56 As Appearance = New Appearance
        Dim Appearance57 As Appearance = New Appearance
        Dim Appearance58 As Appearance = New Appearance
        Dim Appearance59 As Appearance = New Appearance
        Dim Appearance60 As Appearance = New Appearance
        Dim Appearance61 As Appearance = New Appearance
        Dim ValueList1 As ValueList = New ValueList(958817860)
        Dim ValueListItem1 As ValueListItem = New ValueListItem
        Dim ValueListItem2 As ValueListItem = New ValueListItem
        Dim Appearance62 As Appearance = New Appearance
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.cmsDeviceContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuDeviceContextImport = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeviceContextDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuDeviceContextUpdate = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeviceContextUpdateStocktake = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeviceContextUpdateStocktakeFinal = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuDeviceContextUpdateProducts = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeviceContextEditConfig = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuDeviceContextExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.scOuterContainer = New System.Windows.Forms.SplitContainer()
        Me.tlpDeviceInterface = New System.Windows.Forms.TableLayoutPanel()
        Me.lblDeviceVersion = New System.Windows.Forms.Label()
        Me.lblDeviceNameLabel = New System.Windows.Forms.Label()
        Me.lblDeviceVersionLabel = New System.Windows.Forms.Label()
        Me.lblDeviceName = New System.Windows.Forms.Label()
        Me.lblDeviceIPAddressLabel = New System.Windows.Forms.Label()
        Me.lblDeviceIPAddress = New System.Windows.Forms.Label()
        Me.lblDeviceIDLabel = New System.Windows.Forms.Label()
        Me.lblDeviceID = New System.Windows.Forms.Label()
        Me.lblDeviceStockDateLabel = New System.Windows.Forms.Label()
        Me.lblDeviceStockDate = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblDeviceStocktake = New System.Windows.Forms.Label()
        Me.pnlStockManagement = New System.Windows.Forms.Panel()
        Me.ugProducts = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.butFilterApply = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtFilterBarcode = New System.Windows.Forms.TextBox()
        Me.txtFilterProductCode = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtFilterDescription = New System.Windows.Forms.TextBox()
        Me.pnlStocktake = New System.Windows.Forms.Panel()
        Me.ugScans = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.txtFilterCodeDescription = New System.Windows.Forms.TextBox()
        Me.butRefresh = New System.Windows.Forms.Button()
        Me.lblFilterCodeDescription = New System.Windows.Forms.Label()
        Me.ssStatusStrip = New System.Windows.Forms.StatusStrip()
        Me.tsslLastImport = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslCurrentStocktake = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslUpdateAvailable = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tspbProgress = New System.Windows.Forms.ToolStripProgressBar()
        Me.msMenu = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileImport = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileStockManagement = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileStockManagementImportNow = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileStockManagementManualImport = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileStockManagementProductErrors = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFileClose = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSettingsConfiguration = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDevice = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeviceImport = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeviceDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuDeviceUpdate = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeviceUpdateStocktake = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeviceUpdateStocktakeFinal = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuDeviceUpdateProducts = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuDeviceEditConfig = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeviceExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewStockManagement = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewStocktake = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStocktake = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStocktakeSelect = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStocktakeUnlock = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuReports = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuReportsStockLevels = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuReportsStockLevelsItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuReportsStockLevelsLocationItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuReportsStockLevelsItemLocation = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuReportsCountedBays = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuReportsStockVariance = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuReportsStockVarianceCode = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuReportsStockVarianceCount = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuReportsStockVarianceValue = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuReportsZeroCount = New System.Windows.Forms.ToolStripMenuItem()
        Me.dlbDevices = New DalreLia.DeviceListBox()
        Me.cmsDeviceContext.SuspendLayout()
        CType(Me.scOuterContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scOuterContainer.Panel1.SuspendLayout()
        Me.scOuterContainer.Panel2.SuspendLayout()
        Me.scOuterContainer.SuspendLayout()
        Me.tlpDeviceInterface.SuspendLayout()
        Me.pnlStockManagement.SuspendLayout()
        CType(Me.ugProducts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.pnlStocktake.SuspendLayout()
        CType(Me.ugScans, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.ssStatusStrip.SuspendLayout()
        Me.msMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmsDeviceContext
        '
        Me.cmsDeviceContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDeviceContextImport, Me.mnuDeviceContextDelete, Me.ToolStripSeparator1, Me.mnuDeviceContextUpdate, Me.mnuDeviceContextEditConfig, Me.ToolStripSeparator2, Me.mnuDeviceContextExit})
        Me.cmsDeviceContext.Name = "cmsDevice"
        Me.cmsDeviceContext.Size = New System.Drawing.Size(168, 126)
        '
        'mnuDeviceContextImport
        '
        Me.mnuDeviceContextImport.Name = "mnuDeviceContextImport"
        Me.mnuDeviceContextImport.Size = New System.Drawing.Size(167, 22)
        Me.mnuDeviceContextImport.Text = "&Import Device"
        '
        'mnuDeviceContextDelete
        '
        Me.mnuDeviceContextDelete.Name = "mnuDeviceContextDelete"
        Me.mnuDeviceContextDelete.Size = New System.Drawing.Size(167, 22)
        Me.mnuDeviceContextDelete.Text = "&Delete Device"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(164, 6)
        '
        'mnuDeviceContextUpdate
        '
        Me.mnuDeviceContextUpdate.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDeviceContextUpdateStocktake, Me.mnuDeviceContextUpdateStocktakeFinal, Me.ToolStripSeparator7, Me.mnuDeviceContextUpdateProducts})
        Me.mnuDeviceContextUpdate.Name = "mnuDeviceContextUpdate"
        Me.mnuDeviceContextUpdate.Size = New System.Drawing.Size(167, 22)
        Me.mnuDeviceContextUpdate.Text = "&Sync"
        '
        'mnuDeviceContextUpdateStocktake
        '
        Me.mnuDeviceContextUpdateStocktake.Name = "mnuDeviceContextUpdateStocktake"
        Me.mnuDeviceContextUpdateStocktake.Size = New System.Drawing.Size(161, 22)
        Me.mnuDeviceContextUpdateStocktake.Text = "Stocktake"
        '
        'mnuDeviceContextUpdateStocktakeFinal
        '
        Me.mnuDeviceContextUpdateStocktakeFinal.Name = "mnuDeviceContextUpdateStocktakeFinal"
        Me.mnuDeviceContextUpdateStocktakeFinal.Size = New System.Drawing.Size(161, 22)
        Me.mnuDeviceContextUpdateStocktakeFinal.Text = "Stocktake (Final)"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(158, 6)
        '
        'mnuDeviceContextUpdateProducts
        '
        Me.mnuDeviceContextUpdateProducts.Name = "mnuDeviceContextUpdateProducts"
        Me.mnuDeviceContextUpdateProducts.Size = New System.Drawing.Size(161, 22)
        Me.mnuDeviceContextUpdateProducts.Text = "Product List"
        '
        'mnuDeviceContextEditConfig
        '
        Me.mnuDeviceContextEditConfig.Name = "mnuDeviceContextEditConfig"
        Me.mnuDeviceContextEditConfig.Size = New System.Drawing.Size(167, 22)
        Me.mnuDeviceContextEditConfig.Text = "&Edit Config..."
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(164, 6)
        '
        'mnuDeviceContextExit
        '
        Me.mnuDeviceContextExit.Name = "mnuDeviceContextExit"
        Me.mnuDeviceContextExit.Size = New System.Drawing.Size(167, 22)
        Me.mnuDeviceContextExit.Text = "&Close Application"
        '
        'scOuterContainer
        '
        Me.scOuterContainer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.scOuterContainer.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.scOuterContainer.Location = New System.Drawing.Point(12, 27)
        Me.scOuterContainer.Name = "scOuterContainer"
        '
        'scOuterContainer.Panel1
        '
        Me.scOuterContainer.Panel1.Controls.Add(Me.dlbDevices)
        Me.scOuterContainer.Panel1.Controls.Add(Me.tlpDeviceInterface)
        '
        'scOuterContainer.Panel2
        '
        Me.scOuterContainer.Panel2.Controls.Add(Me.pnlStockManagement)
        Me.scOuterContainer.Panel2.Controls.Add(Me.pnlStocktake)
        Me.scOuterContainer.Size = New System.Drawing.Size(1158, 594)
        Me.scOuterContainer.SplitterDistance = 256
        Me.scOuterContainer.TabIndex = 13
        '
        'tlpDeviceInterface
        '
        Me.tlpDeviceInterface.ColumnCount = 2
        Me.tlpDeviceInterface.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.tlpDeviceInterface.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpDeviceInterface.Controls.Add(Me.lblDeviceVersion, 1, 2)
        Me.tlpDeviceInterface.Controls.Add(Me.lblDeviceNameLabel, 0, 0)
        Me.tlpDeviceInterface.Controls.Add(Me.lblDeviceVersionLabel, 0, 2)
        Me.tlpDeviceInterface.Controls.Add(Me.lblDeviceName, 1, 0)
        Me.tlpDeviceInterface.Controls.Add(Me.lblDeviceIPAddressLabel, 0, 3)
        Me.tlpDeviceInterface.Controls.Add(Me.lblDeviceIPAddress, 1, 3)
        Me.tlpDeviceInterface.Controls.Add(Me.lblDeviceIDLabel, 0, 1)
        Me.tlpDeviceInterface.Controls.Add(Me.lblDeviceID, 1, 1)
        Me.tlpDeviceInterface.Controls.Add(Me.lblDeviceStockDateLabel, 0, 5)
        Me.tlpDeviceInterface.Controls.Add(Me.lblDeviceStockDate, 1, 5)
        Me.tlpDeviceInterface.Controls.Add(Me.Label4, 0, 4)
        Me.tlpDeviceInterface.Controls.Add(Me.lblDeviceStocktake, 1, 4)
        Me.tlpDeviceInterface.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tlpDeviceInterface.Location = New System.Drawing.Point(0, 478)
        Me.tlpDeviceInterface.Name = "tlpDeviceInterface"
        Me.tlpDeviceInterface.RowCount = 7
        Me.tlpDeviceInterface.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 19.0!))
        Me.tlpDeviceInterface.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 19.0!))
        Me.tlpDeviceInterface.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 19.0!))
        Me.tlpDeviceInterface.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 19.0!))
        Me.tlpDeviceInterface.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 19.0!))
        Me.tlpDeviceInterface.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 19.0!))
        Me.tlpDeviceInterface.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpDeviceInterface.Size = New System.Drawing.Size(256, 116)
        Me.tlpDeviceInterface.TabIndex = 15
        '
        'lblDeviceVersion
        '
        Me.lblDeviceVersion.AutoSize = True
        Me.lblDeviceVersion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDeviceVersion.Location = New System.Drawing.Point(83, 38)
        Me.lblDeviceVersion.Name = "lblDeviceVersion"
        Me.lblDeviceVersion.Size = New System.Drawing.Size(170, 19)
        Me.lblDeviceVersion.TabIndex = 19
        Me.lblDeviceVersion.Text = "-"
        Me.lblDeviceVersion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDeviceNameLabel
        '
        Me.lblDeviceNameLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDeviceNameLabel.Location = New System.Drawing.Point(3, 0)
        Me.lblDeviceNameLabel.Name = "lblDeviceNameLabel"
        Me.lblDeviceNameLabel.Size = New System.Drawing.Size(74, 19)
        Me.lblDeviceNameLabel.TabIndex = 11
        Me.lblDeviceNameLabel.Text = "Name:"
        Me.lblDeviceNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDeviceVersionLabel
        '
        Me.lblDeviceVersionLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDeviceVersionLabel.Location = New System.Drawing.Point(3, 38)
        Me.lblDeviceVersionLabel.Name = "lblDeviceVersionLabel"
        Me.lblDeviceVersionLabel.Size = New System.Drawing.Size(74, 19)
        Me.lblDeviceVersionLabel.TabIndex = 18
        Me.lblDeviceVersionLabel.Text = "App Version:"
        Me.lblDeviceVersionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDeviceName
        '
        Me.lblDeviceName.AutoSize = True
        Me.lblDeviceName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDeviceName.Location = New System.Drawing.Point(83, 0)
        Me.lblDeviceName.Name = "lblDeviceName"
        Me.lblDeviceName.Size = New System.Drawing.Size(170, 19)
        Me.lblDeviceName.TabIndex = 12
        Me.lblDeviceName.Text = "-"
        Me.lblDeviceName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDeviceIPAddressLabel
        '
        Me.lblDeviceIPAddressLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDeviceIPAddressLabel.Location = New System.Drawing.Point(3, 57)
        Me.lblDeviceIPAddressLabel.Name = "lblDeviceIPAddressLabel"
        Me.lblDeviceIPAddressLabel.Size = New System.Drawing.Size(74, 19)
        Me.lblDeviceIPAddressLabel.TabIndex = 13
        Me.lblDeviceIPAddressLabel.Text = "IP Address:"
        Me.lblDeviceIPAddressLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDeviceIPAddress
        '
        Me.lblDeviceIPAddress.AutoSize = True
        Me.lblDeviceIPAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDeviceIPAddress.Location = New System.Drawing.Point(83, 57)
        Me.lblDeviceIPAddress.Name = "lblDeviceIPAddress"
        Me.lblDeviceIPAddress.Size = New System.Drawing.Size(170, 19)
        Me.lblDeviceIPAddress.TabIndex = 14
        Me.lblDeviceIPAddress.Text = "-"
        Me.lblDeviceIPAddress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDeviceIDLabel
        '
        Me.lblDeviceIDLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDeviceIDLabel.Location = New System.Drawing.Point(3, 19)
        Me.lblDeviceIDLabel.Name = "lblDeviceIDLabel"
        Me.lblDeviceIDLabel.Size = New System.Drawing.Size(74, 19)
        Me.lblDeviceIDLabel.TabIndex = 20
        Me.lblDeviceIDLabel.Text = "Device ID:"
        Me.lblDeviceIDLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDeviceID
        '
        Me.lblDeviceID.AutoEllipsis = True
        Me.lblDeviceID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDeviceID.Location = New System.Drawing.Point(83, 19)
        Me.lblDeviceID.Name = "lblDeviceID"
        Me.lblDeviceID.Size = New System.Drawing.Size(170, 19)
        Me.lblDeviceID.TabIndex = 21
        Me.lblDeviceID.Text = "-"
        Me.lblDeviceID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDeviceStockDateLabel
        '
        Me.lblDeviceStockDateLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDeviceStockDateLabel.Location = New System.Drawing.Point(3, 95)
        Me.lblDeviceStockDateLabel.Name = "lblDeviceStockDateLabel"
        Me.lblDeviceStockDateLabel.Size = New System.Drawing.Size(74, 19)
        Me.lblDeviceStockDateLabel.TabIndex = 22
        Me.lblDeviceStockDateLabel.Text = "Prod Date:"
        Me.lblDeviceStockDateLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDeviceStockDate
        '
        Me.lblDeviceStockDate.AutoSize = True
        Me.lblDeviceStockDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDeviceStockDate.Location = New System.Drawing.Point(83, 95)
        Me.lblDeviceStockDate.Name = "lblDeviceStockDate"
        Me.lblDeviceStockDate.Size = New System.Drawing.Size(170, 19)
        Me.lblDeviceStockDate.TabIndex = 23
        Me.lblDeviceStockDate.Text = "-"
        Me.lblDeviceStockDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label4.Location = New System.Drawing.Point(3, 76)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(74, 19)
        Me.Label4.TabIndex = 24
        Me.Label4.Text = "Stocktake:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDeviceStocktake
        '
        Me.lblDeviceStocktake.AutoSize = True
        Me.lblDeviceStocktake.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDeviceStocktake.Location = New System.Drawing.Point(83, 76)
        Me.lblDeviceStocktake.Name = "lblDeviceStocktake"
        Me.lblDeviceStocktake.Size = New System.Drawing.Size(170, 19)
        Me.lblDeviceStocktake.TabIndex = 25
        Me.lblDeviceStocktake.Text = "-"
        Me.lblDeviceStocktake.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlStockManagement
        '
        Me.pnlStockManagement.Controls.Add(Me.ugProducts)
        Me.pnlStockManagement.Controls.Add(Me.TableLayoutPanel1)
        Me.pnlStockManagement.Location = New System.Drawing.Point(118, 271)
        Me.pnlStockManagement.Name = "pnlStockManagement"
        Me.pnlStockManagement.Size = New System.Drawing.Size(777, 320)
        Me.pnlStockManagement.TabIndex = 7
        '
        'ugProducts
        '
        Appearance1.BackColor = System.Drawing.SystemColors.Window
        Appearance1.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.ugProducts.DisplayLayout.Appearance = Appearance1
        Me.ugProducts.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns
        UltraGridColumn10.Header.Caption = "Product Code"
        UltraGridColumn10.Header.Editor = Nothing
        UltraGridColumn10.Header.VisiblePosition = 0
        UltraGridColumn10.MaxWidth = 100
        UltraGridColumn10.MinWidth = 100
        UltraGridColumn11.Header.Editor = Nothing
        UltraGridColumn11.Header.VisiblePosition = 1
        UltraGridColumn11.Width = 159
        Appearance2.TextHAlignAsString = "Right"
        UltraGridColumn12.CellAppearance = Appearance2
        UltraGridColumn12.Format = "C2"
        Appearance3.TextHAlignAsString = "Right"
        UltraGridColumn12.Header.Appearance = Appearance3
        UltraGridColumn12.Header.Caption = "Orig Price"
        UltraGridColumn12.Header.Editor = Nothing
        UltraGridColumn12.Header.VisiblePosition = 3
        UltraGridColumn12.MaxWidth = 80
        UltraGridColumn12.MinWidth = 80
        Appearance4.TextHAlignAsString = "Right"
        UltraGridColumn13.CellAppearance = Appearance4
        Appearance5.TextHAlignAsString = "Right"
        UltraGridColumn13.Header.Appearance = Appearance5
        UltraGridColumn13.Header.Editor = Nothing
        UltraGridColumn13.Header.VisiblePosition = 4
        UltraGridColumn13.MaxWidth = 80
        UltraGridColumn13.MinWidth = 80
        UltraGridColumn13.Width = 80
        Appearance6.TextHAlignAsString = "Right"
        UltraGridColumn14.CellAppearance = Appearance6
        Appearance7.TextHAlignAsString = "Right"
        UltraGridColumn14.Header.Appearance = Appearance7
        UltraGridColumn14.Header.Caption = "Price Flag"
        UltraGridColumn14.Header.Editor = Nothing
        UltraGridColumn14.Header.VisiblePosition = 5
        UltraGridColumn14.MaxWidth = 80
        UltraGridColumn14.MinWidth = 80
        UltraGridColumn14.Width = 80
        Appearance8.TextHAlignAsString = "Right"
        UltraGridColumn15.CellAppearance = Appearance8
        UltraGridColumn15.Format = "C2"
        Appearance9.TextHAlignAsString = "Right"
        UltraGridColumn15.Header.Appearance = Appearance9
        UltraGridColumn15.Header.Caption = "Curr Price"
        UltraGridColumn15.Header.Editor = Nothing
        UltraGridColumn15.Header.VisiblePosition = 2
        UltraGridColumn15.MaxWidth = 80
        UltraGridColumn15.MinWidth = 80
        UltraGridColumn15.NullText = "-"
        UltraGridColumn15.Width = 80
        Appearance10.TextHAlignAsString = "Right"
        UltraGridColumn16.CellAppearance = Appearance10
        UltraGridColumn16.Format = "dd/MM/yyyy"
        Appearance11.TextHAlignAsString = "Right"
        UltraGridColumn16.Header.Appearance = Appearance11
        UltraGridColumn16.Header.Caption = "Promo End"
        UltraGridColumn16.Header.Editor = Nothing
        UltraGridColumn16.Header.VisiblePosition = 6
        UltraGridColumn16.MaxWidth = 80
        UltraGridColumn16.MinWidth = 80
        UltraGridColumn16.NullText = "-"
        UltraGridColumn16.Width = 80
        Appearance12.TextHAlignAsString = "Right"
        UltraGridColumn17.CellAppearance = Appearance12
        Appearance13.TextHAlignAsString = "Right"
        UltraGridColumn17.Header.Appearance = Appearance13
        UltraGridColumn17.Header.Editor = Nothing
        UltraGridColumn17.Header.VisiblePosition = 7
        UltraGridColumn17.MaxWidth = 80
        UltraGridColumn17.MinWidth = 80
        UltraGridColumn17.Width = 80
        UltraGridColumn18.Header.Editor = Nothing
        UltraGridColumn18.Header.VisiblePosition = 8
        UltraGridBand1.Columns.AddRange(New Object() {UltraGridColumn10, UltraGridColumn11, UltraGridColumn12, UltraGridColumn13, UltraGridColumn14, UltraGridColumn15, UltraGridColumn16, UltraGridColumn17, UltraGridColumn18})
        UltraGridBand1.Override.ExpansionIndicator = Infragistics.Win.UltraWinGrid.ShowExpansionIndicator.CheckOnExpand
        UltraGridColumn1.Header.Caption = "Barcode"
        UltraGridColumn1.Header.Editor = Nothing
        UltraGridColumn1.Header.VisiblePosition = 0
        UltraGridColumn1.Width = 720
        UltraGridBand2.Columns.AddRange(New Object() {UltraGridColumn1})
        Me.ugProducts.DisplayLayout.BandsSerializer.Add(UltraGridBand1)
        Me.ugProducts.DisplayLayout.BandsSerializer.Add(UltraGridBand2)
        Me.ugProducts.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.ugProducts.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        Appearance26.BackColor = System.Drawing.SystemColors.ActiveBorder
        Appearance26.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance26.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance26.BorderColor = System.Drawing.SystemColors.Window
        Me.ugProducts.DisplayLayout.GroupByBox.Appearance = Appearance26
        Appearance27.ForeColor = System.Drawing.SystemColors.GrayText
        Me.ugProducts.DisplayLayout.GroupByBox.BandLabelAppearance = Appearance27
        Me.ugProducts.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Appearance28.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance28.BackColor2 = System.Drawing.SystemColors.Control
        Appearance28.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance28.ForeColor = System.Drawing.SystemColors.GrayText
        Me.ugProducts.DisplayLayout.GroupByBox.PromptAppearance = Appearance28
        Me.ugProducts.DisplayLayout.MaxColScrollRegions = 1
        Me.ugProducts.DisplayLayout.MaxRowScrollRegions = 1
        Appearance29.BackColor = System.Drawing.SystemColors.Window
        Appearance29.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ugProducts.DisplayLayout.Override.ActiveCellAppearance = Appearance29
        Appearance30.BackColor = System.Drawing.SystemColors.Highlight
        Appearance30.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.ugProducts.DisplayLayout.Override.ActiveRowAppearance = Appearance30
        Me.ugProducts.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
        Me.ugProducts.DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinBand
        Me.ugProducts.DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.WithinBand
        Me.ugProducts.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
        Me.ugProducts.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.[False]
        Me.ugProducts.DisplayLayout.Override.AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.[False]
        Me.ugProducts.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.[False]
        Me.ugProducts.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.ugProducts.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
        Appearance31.BackColor = System.Drawing.SystemColors.Window
        Me.ugProducts.DisplayLayout.Override.CardAreaAppearance = Appearance31
        Appearance32.BorderColor = System.Drawing.Color.Silver
        Appearance32.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.ugProducts.DisplayLayout.Override.CellAppearance = Appearance32
        Me.ugProducts.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        Me.ugProducts.DisplayLayout.Override.CellPadding = 0
        Appearance33.BackColor = System.Drawing.SystemColors.Control
        Appearance33.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance33.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
        Appearance33.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance33.BorderColor = System.Drawing.SystemColors.Window
        Me.ugProducts.DisplayLayout.Override.GroupByRowAppearance = Appearance33
        Appearance34.TextHAlignAsString = "Left"
        Me.ugProducts.DisplayLayout.Override.HeaderAppearance = Appearance34
        Me.ugProducts.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Me.ugProducts.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        Me.ugProducts.DisplayLayout.Override.MergedCellStyle = Infragistics.Win.UltraWinGrid.MergedCellStyle.Always
        Appearance35.BackColor = System.Drawing.SystemColors.Window
        Appearance35.BorderColor = System.Drawing.Color.Silver
        Me.ugProducts.DisplayLayout.Override.RowAppearance = Appearance35
        Me.ugProducts.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Me.ugProducts.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.Fixed
        Me.ugProducts.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.ugProducts.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.ugProducts.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.Single
        Appearance36.BackColor = System.Drawing.SystemColors.ControlLight
        Me.ugProducts.DisplayLayout.Override.TemplateAddRowAppearance = Appearance36
        Me.ugProducts.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.ugProducts.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.ugProducts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ugProducts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ugProducts.Location = New System.Drawing.Point(0, 26)
        Me.ugProducts.Name = "ugProducts"
        Me.ugProducts.Size = New System.Drawing.Size(777, 294)
        Me.ugProducts.TabIndex = 0
        Me.ugProducts.Text = "UltraGrid1"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 7
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.butFilterApply, 6, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.txtFilterBarcode, 3, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.txtFilterProductCode, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 4, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.txtFilterDescription, 5, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(777, 26)
        Me.TableLayoutPanel1.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(85, 20)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Product Code:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'butFilterApply
        '
        Me.butFilterApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butFilterApply.Location = New System.Drawing.Point(702, 0)
        Me.butFilterApply.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.butFilterApply.Name = "butFilterApply"
        Me.butFilterApply.Size = New System.Drawing.Size(75, 20)
        Me.butFilterApply.TabIndex = 5
        Me.butFilterApply.Text = "Apply"
        Me.butFilterApply.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(248, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 20)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Barcode:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtFilterBarcode
        '
        Me.txtFilterBarcode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtFilterBarcode.Location = New System.Drawing.Point(314, 0)
        Me.txtFilterBarcode.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtFilterBarcode.Name = "txtFilterBarcode"
        Me.txtFilterBarcode.Size = New System.Drawing.Size(148, 20)
        Me.txtFilterBarcode.TabIndex = 4
        '
        'txtFilterProductCode
        '
        Me.txtFilterProductCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtFilterProductCode.Location = New System.Drawing.Point(94, 0)
        Me.txtFilterProductCode.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtFilterProductCode.Name = "txtFilterProductCode"
        Me.txtFilterProductCode.Size = New System.Drawing.Size(148, 20)
        Me.txtFilterProductCode.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(468, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(73, 20)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Description:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtFilterDescription
        '
        Me.txtFilterDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtFilterDescription.Location = New System.Drawing.Point(547, 0)
        Me.txtFilterDescription.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.txtFilterDescription.Name = "txtFilterDescription"
        Me.txtFilterDescription.Size = New System.Drawing.Size(148, 20)
        Me.txtFilterDescription.TabIndex = 7
        '
        'pnlStocktake
        '
        Me.pnlStocktake.Controls.Add(Me.ugScans)
        Me.pnlStocktake.Controls.Add(Me.TableLayoutPanel2)
        Me.pnlStocktake.Location = New System.Drawing.Point(3, 19)
        Me.pnlStocktake.Name = "pnlStocktake"
        Me.pnlStocktake.Size = New System.Drawing.Size(872, 320)
        Me.pnlStocktake.TabIndex = 9
        '
        'ugScans
        '
        Appearance37.BackColor = System.Drawing.SystemColors.Window
        Appearance37.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.ugScans.DisplayLayout.Appearance = Appearance37
        Me.ugScans.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns
        UltraGridColumn5.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
        UltraGridColumn5.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
        UltraGridColumn5.Header.Editor = Nothing
        UltraGridColumn5.Header.VisiblePosition = 0
        UltraGridColumn5.Hidden = True
        UltraGridColumn6.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
        UltraGridColumn6.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
        UltraGridColumn6.Header.Editor = Nothing
        UltraGridColumn6.Header.VisiblePosition = 1
        UltraGridColumn6.MaxWidth = 100
        UltraGridColumn6.MinWidth = 100
        UltraGridColumn6.Width = 100
        UltraGridColumn7.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
        UltraGridColumn7.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
        UltraGridColumn7.Header.Editor = Nothing
        UltraGridColumn7.Header.VisiblePosition = 2
        UltraGridColumn7.Width = 474
        UltraGridColumn8.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
        Appearance42.TextHAlignAsString = "Right"
        UltraGridColumn8.CellAppearance = Appearance42
        UltraGridColumn8.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
        UltraGridColumn8.Format = "C2"
        Appearance43.TextHAlignAsString = "Right"
        UltraGridColumn8.Header.Appearance = Appearance43
        UltraGridColumn8.Header.Editor = Nothing
        UltraGridColumn8.Header.VisiblePosition = 3
        UltraGridColumn8.MaxWidth = 80
        UltraGridColumn8.MinWidth = 80
        UltraGridColumn8.Width = 80
        UltraGridColumn2.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
        Appearance44.TextHAlignAsString = "Right"
        UltraGridColumn2.CellAppearance = Appearance44
        UltraGridColumn2.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
        Appearance45.TextHAlignAsString = "Right"
        UltraGridColumn2.Header.Appearance = Appearance45
        UltraGridColumn2.Header.Editor = Nothing
        UltraGridColumn2.Header.VisiblePosition = 4
        UltraGridColumn2.MaxWidth = 80
        UltraGridColumn2.MinWidth = 80
        UltraGridColumn2.Width = 80
        UltraGridColumn3.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
        UltraGridColumn3.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
        UltraGridColumn3.Header.Editor = Nothing
        UltraGridColumn3.Header.VisiblePosition = 5
        UltraGridColumn3.MaxWidth = 100
        UltraGridColumn3.MinWidth = 100
        UltraGridColumn3.Width = 100
        UltraGridColumn4.Header.Editor = Nothing
        UltraGridColumn4.Header.VisiblePosition = 6
        UltraGridBand3.Columns.AddRange(New Object() {UltraGridColumn5, UltraGridColumn6, UltraGridColumn7, UltraGridColumn8, UltraGridColumn2, UltraGridColumn3, UltraGridColumn4})
        UltraGridBand3.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.[False]
        UltraGridBand3.Override.ExpansionIndicator = Infragistics.Win.UltraWinGrid.ShowExpansionIndicator.CheckOnExpand
        UltraGridColumn26.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
        UltraGridColumn26.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
        UltraGridColumn26.Header.Editor = Nothing
        UltraGridColumn26.Header.VisiblePosition = 0
        UltraGridColumn26.Hidden = True
        UltraGridColumn26.Width = 198
        UltraGridColumn27.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
        UltraGridColumn27.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
        UltraGridColumn27.Header.Editor = Nothing
        UltraGridColumn27.Header.VisiblePosition = 1
        UltraGridColumn27.Width = 635
        Appearance46.TextHAlignAsString = "Right"
        UltraGridColumn28.CellAppearance = Appearance46
        UltraGridColumn28.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        Appearance47.TextHAlignAsString = "Right"
        UltraGridColumn28.Header.Appearance = Appearance47
        UltraGridColumn28.Header.Editor = Nothing
        UltraGridColumn28.Header.VisiblePosition = 2
        UltraGridColumn28.MaxWidth = 80
        UltraGridColumn28.MinWidth = 80
        UltraGridColumn28.Width = 80
        UltraGridColumn29.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
        UltraGridColumn29.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
        UltraGridColumn29.Header.Editor = Nothing
        UltraGridColumn29.Header.VisiblePosition = 3
        UltraGridColumn29.MaxWidth = 100
        UltraGridColumn29.MinWidth = 100
        UltraGridColumn29.Width = 100
        UltraGridColumn9.Header.Editor = Nothing
        UltraGridColumn9.Header.VisiblePosition = 4
        UltraGridBand4.Columns.AddRange(New Object() {UltraGridColumn26, UltraGridColumn27, UltraGridColumn28, UltraGridColumn29, UltraGridColumn9})
        UltraGridColumn30.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
        UltraGridColumn30.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
        UltraGridColumn30.Header.Editor = Nothing
        UltraGridColumn30.Header.VisiblePosition = 0
        UltraGridColumn30.Hidden = True
        UltraGridColumn30.Width = 202
        UltraGridColumn31.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
        UltraGridColumn31.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
        UltraGridColumn31.Header.Editor = Nothing
        UltraGridColumn31.Header.VisiblePosition = 1
        UltraGridColumn31.Width = 396
        UltraGridColumn_User.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
        UltraGridColumn_User.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
        UltraGridColumn_User.Header.Editor = Nothing
        UltraGridColumn_User.Header.VisiblePosition = 2
        UltraGridColumn_User.MaxWidth = 70
        UltraGridColumn_User.MinWidth = 70
        UltraGridColumn_User.Width = 70
        UltraGridColumn32.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
        UltraGridColumn32.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
        UltraGridColumn32.Format = "G"
        UltraGridColumn32.Header.Editor = Nothing
        UltraGridColumn32.Header.VisiblePosition = 3
        UltraGridColumn32.MaxWidth = 150
        UltraGridColumn32.MinWidth = 150
        UltraGridColumn32.Width = 150
        UltraGridColumn33.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
        Appearance48.TextHAlignAsString = "Right"
        UltraGridColumn33.CellAppearance = Appearance48
        UltraGridColumn33.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
        Appearance49.TextHAlignAsString = "Right"
        UltraGridColumn33.Header.Appearance = Appearance49
        UltraGridColumn33.Header.Editor = Nothing
        UltraGridColumn33.Header.VisiblePosition = 4
        UltraGridColumn33.MaxWidth = 80
        UltraGridColumn33.MinWidth = 80
        UltraGridColumn33.Width = 80
        UltraGridColumn39.CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
        UltraGridColumn39.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
        UltraGridColumn39.Header.Caption = "Is Adjustment?"
        UltraGridColumn39.Header.Editor = Nothing
        UltraGridColumn39.Header.VisiblePosition = 5
        UltraGridColumn39.MaxWidth = 100
        UltraGridColumn39.MinWidth = 100
        UltraGridColumn39.Width = 100
        UltraGridBand5.Columns.AddRange(New Object() {UltraGridColumn30, UltraGridColumn31, UltraGridColumn_User, UltraGridColumn32, UltraGridColumn33, UltraGridColumn39})
        UltraGridBand5.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.[False]
        Me.ugScans.DisplayLayout.BandsSerializer.Add(UltraGridBand3)
        Me.ugScans.DisplayLayout.BandsSerializer.Add(UltraGridBand4)
        Me.ugScans.DisplayLayout.BandsSerializer.Add(UltraGridBand5)
        Me.ugScans.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.ugScans.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        Appearance50.BackColor = System.Drawing.SystemColors.ActiveBorder
        Appearance50.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance50.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance50.BorderColor = System.Drawing.SystemColors.Window
        Me.ugScans.DisplayLayout.GroupByBox.Appearance = Appearance50
        Appearance51.ForeColor = System.Drawing.SystemColors.GrayText
        Me.ugScans.DisplayLayout.GroupByBox.BandLabelAppearance = Appearance51
        Me.ugScans.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Appearance52.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance52.BackColor2 = System.Drawing.SystemColors.Control
        Appearance52.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance52.ForeColor = System.Drawing.SystemColors.GrayText
        Me.ugScans.DisplayLayout.GroupByBox.PromptAppearance = Appearance52
        Me.ugScans.DisplayLayout.MaxColScrollRegions = 1
        Me.ugScans.DisplayLayout.MaxRowScrollRegions = 1
        Appearance53.BackColor = System.Drawing.SystemColors.Window
        Appearance53.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ugScans.DisplayLayout.Override.ActiveCellAppearance = Appearance53
        Appearance54.BackColor = System.Drawing.SystemColors.Highlight
        Appearance54.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.ugScans.DisplayLayout.Override.ActiveRowAppearance = Appearance54
        Me.ugScans.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
        Me.ugScans.DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinBand
        Me.ugScans.DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.WithinBand
        Me.ugScans.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.[False]
        Me.ugScans.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.[False]
        Me.ugScans.DisplayLayout.Override.AllowRowSummaries = Infragistics.Win.UltraWinGrid.AllowRowSummaries.[False]
        Me.ugScans.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.ugScans.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
        Appearance55.BackColor = System.Drawing.SystemColors.Window
        Me.ugScans.DisplayLayout.Override.CardAreaAppearance = Appearance55
        Appearance56.BorderColor = System.Drawing.Color.Silver
        Appearance56.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.ugScans.DisplayLayout.Override.CellAppearance = Appearance56
        Me.ugScans.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        Me.ugScans.DisplayLayout.Override.CellPadding = 0
        Appearance57.BackColor = System.Drawing.SystemColors.Control
        Appearance57.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance57.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
        Appearance57.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance57.BorderColor = System.Drawing.SystemColors.Window
        Me.ugScans.DisplayLayout.Override.GroupByRowAppearance = Appearance57
        Appearance58.TextHAlignAsString = "Left"
        Me.ugScans.DisplayLayout.Override.HeaderAppearance = Appearance58
        Me.ugScans.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Me.ugScans.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        Me.ugScans.DisplayLayout.Override.MergedCellStyle = Infragistics.Win.UltraWinGrid.MergedCellStyle.Always
        Appearance59.BackColor = System.Drawing.SystemColors.Window
        Appearance59.BorderColor = System.Drawing.Color.Silver
        Me.ugScans.DisplayLayout.Override.RowAppearance = Appearance59
        Appearance60.BackColor = System.Drawing.Color.FromArgb(CType(CType(89, Byte), Integer), CType(CType(135, Byte), Integer), CType(CType(214, Byte), Integer))
        Appearance60.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(7, Byte), Integer), CType(CType(59, Byte), Integer), CType(CType(150, Byte), Integer))
        Appearance60.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Me.ugScans.DisplayLayout.Override.RowSelectorAppearance = Appearance60
        Me.ugScans.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Me.ugScans.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.Fixed
        Me.ugScans.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.ugScans.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.ugScans.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.Single
        Appearance61.BackColor = System.Drawing.SystemColors.ControlLight
        Me.ugScans.DisplayLayout.Override.TemplateAddRowAppearance = Appearance61
        Me.ugScans.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.ugScans.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        ValueList1.Key = "BooleanYesNo"
        ValueListItem1.DataValue = False
        ValueListItem1.DisplayText = "No"
        Appearance62.FontData.BoldAsString = "True"
        ValueListItem2.Appearance = Appearance62
        ValueListItem2.DataValue = True
        ValueListItem2.DisplayText = "Yes"
        ValueList1.ValueListItems.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem1, ValueListItem2})
        Me.ugScans.DisplayLayout.ValueLists.AddRange(New Infragistics.Win.ValueList() {ValueList1})
        Me.ugScans.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ugScans.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ugScans.Location = New System.Drawing.Point(0, 26)
        Me.ugScans.Margin = New System.Windows.Forms.Padding(0, 3, 0, 3)
        Me.ugScans.Name = "ugScans"
        Me.ugScans.Size = New System.Drawing.Size(872, 294)
        Me.ugScans.TabIndex = 8
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 3
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.Controls.Add(Me.txtFilterCodeDescription, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.butRefresh, 2, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.lblFilterCodeDescription, 0, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(872, 26)
        Me.TableLayoutPanel2.TabIndex = 7
        '
        'txtFilterCodeDescription
        '
        Me.txtFilterCodeDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtFilterCodeDescription.Location = New System.Drawing.Point(102, 0)
        Me.txtFilterCodeDescription.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.txtFilterCodeDescription.Name = "txtFilterCodeDescription"
        Me.txtFilterCodeDescription.Size = New System.Drawing.Size(689, 20)
        Me.txtFilterCodeDescription.TabIndex = 7
        '
        'butRefresh
        '
        Me.butRefresh.Location = New System.Drawing.Point(797, 0)
        Me.butRefresh.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.butRefresh.Name = "butRefresh"
        Me.butRefresh.Size = New System.Drawing.Size(75, 23)
        Me.butRefresh.TabIndex = 6
        Me.butRefresh.Text = "Refresh"
        Me.butRefresh.UseVisualStyleBackColor = True
        '
        'lblFilterCodeDescription
        '
        Me.lblFilterCodeDescription.AutoSize = True
        Me.lblFilterCodeDescription.Location = New System.Drawing.Point(3, 0)
        Me.lblFilterCodeDescription.Margin = New System.Windows.Forms.Padding(3, 0, 3, 6)
        Me.lblFilterCodeDescription.Name = "lblFilterCodeDescription"
        Me.lblFilterCodeDescription.Size = New System.Drawing.Size(93, 13)
        Me.lblFilterCodeDescription.TabIndex = 6
        Me.lblFilterCodeDescription.Text = "Code/Description:"
        Me.lblFilterCodeDescription.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ssStatusStrip
        '
        Me.ssStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsslLastImport, Me.tsslCurrentStocktake, Me.tsslUpdateAvailable, Me.tsslStatus, Me.tspbProgress})
        Me.ssStatusStrip.Location = New System.Drawing.Point(0, 622)
        Me.ssStatusStrip.Name = "ssStatusStrip"
        Me.ssStatusStrip.Size = New System.Drawing.Size(1182, 24)
        Me.ssStatusStrip.TabIndex = 14
        Me.ssStatusStrip.Text = "StatusStrip1"
        '
        'tsslLastImport
        '
        Me.tsslLastImport.Name = "tsslLastImport"
        Me.tsslLastImport.Size = New System.Drawing.Size(128, 19)
        Me.tsslLastImport.Text = "Product list 01/01/1900"
        '
        'tsslCurrentStocktake
        '
        Me.tsslCurrentStocktake.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me.tsslCurrentStocktake.Name = "tsslCurrentStocktake"
        Me.tsslCurrentStocktake.Size = New System.Drawing.Size(105, 19)
        Me.tsslCurrentStocktake.Text = "Current Stocktake"
        '
        'tsslUpdateAvailable
        '
        Me.tsslUpdateAvailable.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me.tsslUpdateAvailable.Image = My.Resources.Resources.Adorner_Exclamation
        Me.tsslUpdateAvailable.Name = "tsslUpdateAvailable"
        Me.tsslUpdateAvailable.Size = New System.Drawing.Size(119, 20)
        Me.tsslUpdateAvailable.Text = "Update Available!"
        Me.tsslUpdateAvailable.Visible = False
        '
        'tsslStatus
        '
        Me.tsslStatus.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        Me.tsslStatus.Name = "tsslStatus"
        Me.tsslStatus.Size = New System.Drawing.Size(934, 19)
        Me.tsslStatus.Spring = True
        Me.tsslStatus.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tspbProgress
        '
        Me.tspbProgress.AutoSize = False
        Me.tspbProgress.Name = "tspbProgress"
        Me.tspbProgress.Size = New System.Drawing.Size(300, 19)
        Me.tspbProgress.Visible = False
        '
        'msMenu
        '
        Me.msMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuSettings, Me.mnuDevice, Me.mnuView, Me.mnuStocktake, Me.mnuReports})
        Me.msMenu.Location = New System.Drawing.Point(0, 0)
        Me.msMenu.Name = "msMenu"
        Me.msMenu.Size = New System.Drawing.Size(1182, 24)
        Me.msMenu.TabIndex = 15
        Me.msMenu.Text = "MenuStrip1"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem2, Me.mnuFileStockManagement, Me.ToolStripSeparator3, Me.mnuFileClose, Me.mnuFileExit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(37, 20)
        Me.mnuFile.Text = "&File"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileImport, Me.mnuFileExport})
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(180, 22)
        Me.ToolStripMenuItem2.Text = "&Stocktake"
        '
        'mnuFileImport
        '
        Me.mnuFileImport.Name = "mnuFileImport"
        Me.mnuFileImport.Size = New System.Drawing.Size(173, 22)
        Me.mnuFileImport.Text = "&Import Stocktake..."
        '
        'mnuFileExport
        '
        Me.mnuFileExport.Name = "mnuFileExport"
        Me.mnuFileExport.Size = New System.Drawing.Size(173, 22)
        Me.mnuFileExport.Text = "&Export Stocktake..."
        '
        'mnuFileStockManagement
        '
        Me.mnuFileStockManagement.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileStockManagementImportNow, Me.mnuFileStockManagementManualImport, Me.mnuFileStockManagementProductErrors})
        Me.mnuFileStockManagement.Name = "mnuFileStockManagement"
        Me.mnuFileStockManagement.Size = New System.Drawing.Size(180, 22)
        Me.mnuFileStockManagement.Text = "Stock &Management"
        '
        'mnuFileStockManagementImportNow
        '
        Me.mnuFileStockManagementImportNow.Name = "mnuFileStockManagementImportNow"
        Me.mnuFileStockManagementImportNow.Size = New System.Drawing.Size(162, 22)
        Me.mnuFileStockManagementImportNow.Text = "&Import Now"
        '
        'mnuFileStockManagementManualImport
        '
        Me.mnuFileStockManagementManualImport.Name = "mnuFileStockManagementManualImport"
        Me.mnuFileStockManagementManualImport.Size = New System.Drawing.Size(162, 22)
        Me.mnuFileStockManagementManualImport.Text = "&Manual Import..."
        '
        'mnuFileStockManagementProductErrors
        '
        Me.mnuFileStockManagementProductErrors.Enabled = False
        Me.mnuFileStockManagementProductErrors.Name = "mnuFileStockManagementProductErrors"
        Me.mnuFileStockManagementProductErrors.Size = New System.Drawing.Size(162, 22)
        Me.mnuFileStockManagementProductErrors.Text = "Product &Errors..."
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(177, 6)
        '
        'mnuFileClose
        '
        Me.mnuFileClose.Name = "mnuFileClose"
        Me.mnuFileClose.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F4), System.Windows.Forms.Keys)
        Me.mnuFileClose.Size = New System.Drawing.Size(180, 22)
        Me.mnuFileClose.Text = "&Close"
        '
        'mnuFileExit
        '
        Me.mnuFileExit.Name = "mnuFileExit"
        Me.mnuFileExit.Size = New System.Drawing.Size(180, 22)
        Me.mnuFileExit.Text = "E&xit"
        '
        'mnuSettings
        '
        Me.mnuSettings.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSettingsConfiguration})
        Me.mnuSettings.Name = "mnuSettings"
        Me.mnuSettings.Size = New System.Drawing.Size(61, 20)
        Me.mnuSettings.Text = "Se&ttings"
        '
        'mnuSettingsConfiguration
        '
        Me.mnuSettingsConfiguration.Name = "mnuSettingsConfiguration"
        Me.mnuSettingsConfiguration.Size = New System.Drawing.Size(157, 22)
        Me.mnuSettingsConfiguration.Text = "&Configuration..."
        '
        'mnuDevice
        '
        Me.mnuDevice.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDeviceImport, Me.mnuDeviceDelete, Me.ToolStripSeparator4, Me.mnuDeviceUpdate, Me.ToolStripSeparator5, Me.mnuDeviceEditConfig, Me.mnuDeviceExit})
        Me.mnuDevice.Name = "mnuDevice"
        Me.mnuDevice.Size = New System.Drawing.Size(54, 20)
        Me.mnuDevice.Text = "&Device"
        '
        'mnuDeviceImport
        '
        Me.mnuDeviceImport.Name = "mnuDeviceImport"
        Me.mnuDeviceImport.Size = New System.Drawing.Size(167, 22)
        Me.mnuDeviceImport.Text = "&Import Device"
        '
        'mnuDeviceDelete
        '
        Me.mnuDeviceDelete.Name = "mnuDeviceDelete"
        Me.mnuDeviceDelete.Size = New System.Drawing.Size(167, 22)
        Me.mnuDeviceDelete.Text = "&Delete Device"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(164, 6)
        '
        'mnuDeviceUpdate
        '
        Me.mnuDeviceUpdate.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDeviceUpdateStocktake, Me.mnuDeviceUpdateStocktakeFinal, Me.ToolStripMenuItem4, Me.mnuDeviceUpdateProducts})
        Me.mnuDeviceUpdate.Name = "mnuDeviceUpdate"
        Me.mnuDeviceUpdate.Size = New System.Drawing.Size(167, 22)
        Me.mnuDeviceUpdate.Text = "&Sync"
        '
        'mnuDeviceUpdateStocktake
        '
        Me.mnuDeviceUpdateStocktake.Name = "mnuDeviceUpdateStocktake"
        Me.mnuDeviceUpdateStocktake.Size = New System.Drawing.Size(161, 22)
        Me.mnuDeviceUpdateStocktake.Text = "Stocktake"
        '
        'mnuDeviceUpdateStocktakeFinal
        '
        Me.mnuDeviceUpdateStocktakeFinal.Name = "mnuDeviceUpdateStocktakeFinal"
        Me.mnuDeviceUpdateStocktakeFinal.Size = New System.Drawing.Size(161, 22)
        Me.mnuDeviceUpdateStocktakeFinal.Text = "Stocktake (Final)"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(158, 6)
        '
        'mnuDeviceUpdateProducts
        '
        Me.mnuDeviceUpdateProducts.Name = "mnuDeviceUpdateProducts"
        Me.mnuDeviceUpdateProducts.Size = New System.Drawing.Size(161, 22)
        Me.mnuDeviceUpdateProducts.Text = "Product List"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(164, 6)
        '
        'mnuDeviceEditConfig
        '
        Me.mnuDeviceEditConfig.Name = "mnuDeviceEditConfig"
        Me.mnuDeviceEditConfig.Size = New System.Drawing.Size(167, 22)
        Me.mnuDeviceEditConfig.Text = "&Edit Config..."
        '
        'mnuDeviceExit
        '
        Me.mnuDeviceExit.Name = "mnuDeviceExit"
        Me.mnuDeviceExit.Size = New System.Drawing.Size(167, 22)
        Me.mnuDeviceExit.Text = "&Close Application"
        '
        'mnuView
        '
        Me.mnuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuViewStockManagement, Me.mnuViewStocktake})
        Me.mnuView.Name = "mnuView"
        Me.mnuView.Size = New System.Drawing.Size(44, 20)
        Me.mnuView.Text = "View"
        '
        'mnuViewStockManagement
        '
        Me.mnuViewStockManagement.Checked = True
        Me.mnuViewStockManagement.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuViewStockManagement.Name = "mnuViewStockManagement"
        Me.mnuViewStockManagement.Size = New System.Drawing.Size(177, 22)
        Me.mnuViewStockManagement.Text = "Stock Management"
        '
        'mnuViewStocktake
        '
        Me.mnuViewStocktake.Name = "mnuViewStocktake"
        Me.mnuViewStocktake.Size = New System.Drawing.Size(177, 22)
        Me.mnuViewStocktake.Text = "Stocktake"
        '
        'mnuStocktake
        '
        Me.mnuStocktake.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuStocktakeSelect, Me.mnuStocktakeUnlock})
        Me.mnuStocktake.Name = "mnuStocktake"
        Me.mnuStocktake.Size = New System.Drawing.Size(70, 20)
        Me.mnuStocktake.Text = "&Stocktake"
        Me.mnuStocktake.Visible = False
        '
        'mnuStocktakeSelect
        '
        Me.mnuStocktakeSelect.Name = "mnuStocktakeSelect"
        Me.mnuStocktakeSelect.Size = New System.Drawing.Size(120, 22)
        Me.mnuStocktakeSelect.Text = "&Select..."
        '
        'mnuStocktakeUnlock
        '
        Me.mnuStocktakeUnlock.Name = "mnuStocktakeUnlock"
        Me.mnuStocktakeUnlock.Size = New System.Drawing.Size(120, 22)
        Me.mnuStocktakeUnlock.Text = "&Unlock..."
        '
        'mnuReports
        '
        Me.mnuReports.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuReportsStockLevels, Me.mnuReportsCountedBays, Me.mnuReportsStockVariance, Me.mnuReportsZeroCount})
        Me.mnuReports.Name = "mnuReports"
        Me.mnuReports.Size = New System.Drawing.Size(59, 20)
        Me.mnuReports.Text = "&Reports"
        Me.mnuReports.Visible = False
        '
        'mnuReportsStockLevels
        '
        Me.mnuReportsStockLevels.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuReportsStockLevelsItem, Me.mnuReportsStockLevelsLocationItem, Me.mnuReportsStockLevelsItemLocation})
        Me.mnuReportsStockLevels.Name = "mnuReportsStockLevels"
        Me.mnuReportsStockLevels.Size = New System.Drawing.Size(156, 22)
        Me.mnuReportsStockLevels.Text = "Stock &Levels"
        '
        'mnuReportsStockLevelsItem
        '
        Me.mnuReportsStockLevelsItem.Name = "mnuReportsStockLevelsItem"
        Me.mnuReportsStockLevelsItem.Size = New System.Drawing.Size(179, 22)
        Me.mnuReportsStockLevelsItem.Text = "&Item..."
        '
        'mnuReportsStockLevelsLocationItem
        '
        Me.mnuReportsStockLevelsLocationItem.Name = "mnuReportsStockLevelsLocationItem"
        Me.mnuReportsStockLevelsLocationItem.Size = New System.Drawing.Size(179, 22)
        Me.mnuReportsStockLevelsLocationItem.Text = "&Location and Item..."
        '
        'mnuReportsStockLevelsItemLocation
        '
        Me.mnuReportsStockLevelsItemLocation.Name = "mnuReportsStockLevelsItemLocation"
        Me.mnuReportsStockLevelsItemLocation.Size = New System.Drawing.Size(179, 22)
        Me.mnuReportsStockLevelsItemLocation.Text = "I&tem and Location..."
        '
        'mnuReportsCountedBays
        '
        Me.mnuReportsCountedBays.Name = "mnuReportsCountedBays"
        Me.mnuReportsCountedBays.Size = New System.Drawing.Size(156, 22)
        Me.mnuReportsCountedBays.Text = "Counted &Bays..."
        '
        'mnuReportsStockVariance
        '
        Me.mnuReportsStockVariance.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuReportsStockVarianceCode, Me.mnuReportsStockVarianceCount, Me.mnuReportsStockVarianceValue})
        Me.mnuReportsStockVariance.Name = "mnuReportsStockVariance"
        Me.mnuReportsStockVariance.Size = New System.Drawing.Size(156, 22)
        Me.mnuReportsStockVariance.Text = "Stock &Variance"
        '
        'mnuReportsStockVarianceCode
        '
        Me.mnuReportsStockVarianceCode.Name = "mnuReportsStockVarianceCode"
        Me.mnuReportsStockVarianceCode.Size = New System.Drawing.Size(132, 22)
        Me.mnuReportsStockVarianceCode.Text = "By Co&de..."
        '
        'mnuReportsStockVarianceCount
        '
        Me.mnuReportsStockVarianceCount.Name = "mnuReportsStockVarianceCount"
        Me.mnuReportsStockVarianceCount.Size = New System.Drawing.Size(132, 22)
        Me.mnuReportsStockVarianceCount.Text = "By &Count..."
        '
        'mnuReportsStockVarianceValue
        '
        Me.mnuReportsStockVarianceValue.Name = "mnuReportsStockVarianceValue"
        Me.mnuReportsStockVarianceValue.Size = New System.Drawing.Size(132, 22)
        Me.mnuReportsStockVarianceValue.Text = "By &Value..."
        '
        'mnuReportsZeroCount
        '
        Me.mnuReportsZeroCount.Name = "mnuReportsZeroCount"
        Me.mnuReportsZeroCount.Size = New System.Drawing.Size(156, 22)
        Me.mnuReportsZeroCount.Text = "&Zero-Count..."
        '
        'dlbDevices
        '
        Me.dlbDevices.ContextMenuStrip = Me.cmsDeviceContext
        Me.dlbDevices.CurrentAppMode = DalreLia.AppModeEnum.StockManagement
        Me.dlbDevices.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dlbDevices.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.dlbDevices.FormattingEnabled = True
        Me.dlbDevices.IntegralHeight = False
        Me.dlbDevices.ItemHeight = 36
        Me.dlbDevices.Location = New System.Drawing.Point(0, 0)
        Me.dlbDevices.Name = "dlbDevices"
        Me.dlbDevices.Size = New System.Drawing.Size(256, 478)
        Me.dlbDevices.TabIndex = 8
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1182, 646)
        Me.Controls.Add(Me.scOuterContainer)
        Me.Controls.Add(Me.ssStatusStrip)
        Me.Controls.Add(Me.msMenu)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.msMenu
        Me.Name = "frmMain"
        Me.Text = "Valtatia Product Manager"
        Me.cmsDeviceContext.ResumeLayout(False)
        Me.scOuterContainer.Panel1.ResumeLayout(False)
        Me.scOuterContainer.Panel2.ResumeLayout(False)
        CType(Me.scOuterContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scOuterContainer.ResumeLayout(False)
        Me.tlpDeviceInterface.ResumeLayout(False)
        Me.tlpDeviceInterface.PerformLayout()
        Me.pnlStockManagement.ResumeLayout(False)
        CType(Me.ugProducts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.pnlStocktake.ResumeLayout(False)
        CType(Me.ugScans, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.ssStatusStrip.ResumeLayout(False)
        Me.ssStatusStrip.PerformLayout()
        Me.msMenu.ResumeLayout(False)
        Me.msMenu.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
