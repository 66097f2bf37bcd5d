Imports System.ComponentModel
Imports VIBlend.Utilities
Imports System.Threading
Imports System.IO.Ports

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmScanner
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
        Me.components = New System.ComponentModel.Container()
        Me.MenuScanner = New System.Windows.Forms.MenuStrip()
        Me.tsmFilesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmScanMenuOpenFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmScanMenuSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmScanMenuSaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FromFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TelegramToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToCSVFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmToolsMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmScannerCOMPort = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmScannerSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.WindowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmCommunicationWindow = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmDevicesComments = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.MBusTelegramsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmShowAllTelegrams = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmAdjustToWindowHight = New System.Windows.Forms.ToolStripMenuItem()
        Me.ScannerStatusStrip = New System.Windows.Forms.StatusStrip()
        Me.tssScannerStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tssPG5Status = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SplitContainerBase = New System.Windows.Forms.SplitContainer()
        Me.SplitContainerTop = New System.Windows.Forms.SplitContainer()
        Me.tbcScanner = New System.Windows.Forms.TabControl()
        Me.tabBasic = New System.Windows.Forms.TabPage()
        Me.rbtPrimary = New System.Windows.Forms.RadioButton()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.nudScanStart = New System.Windows.Forms.NumericUpDown()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.nudScanEnd = New System.Windows.Forms.NumericUpDown()
        Me.rbtSecondary = New System.Windows.Forms.RadioButton()
        Me.rbtSecondarySpecial = New System.Windows.Forms.RadioButton()
        Me.btnScan = New System.Windows.Forms.Button()
        Me.btnStop = New System.Windows.Forms.Button()
        Me.txbAddress = New System.Windows.Forms.TextBox()
        Me.pgbScan = New System.Windows.Forms.ProgressBar()
        Me.lblCOMPortInfo = New System.Windows.Forms.Label()
        Me.lblGatewayStatus = New System.Windows.Forms.Label()
        Me.tabAdvanced = New System.Windows.Forms.TabPage()
        Me.grbReadAddress = New System.Windows.Forms.GroupBox()
        Me.rbtAddrRange = New System.Windows.Forms.RadioButton()
        Me.nudReadStart = New System.Windows.Forms.NumericUpDown()
        Me.lblToAddr = New System.Windows.Forms.Label()
        Me.nudReadEnd = New System.Windows.Forms.NumericUpDown()
        Me.txbDLMSAddress = New System.Windows.Forms.TextBox()
        Me.rbtAddrTestAddr = New System.Windows.Forms.RadioButton()
        Me.rbtAddrScanList = New System.Windows.Forms.RadioButton()
        Me.ckbSendNKE = New System.Windows.Forms.CheckBox()
        Me.ckbGetAll = New System.Windows.Forms.CheckBox()
        Me.lbl_TelInterval = New System.Windows.Forms.Label()
        Me.txbTelInterval = New System.Windows.Forms.TextBox()
        Me.btnRead = New System.Windows.Forms.Button()
        Me.btnStopRead = New System.Windows.Forms.Button()
        Me.txbReadAdd = New System.Windows.Forms.TextBox()
        Me.pgbRead = New System.Windows.Forms.ProgressBar()
        Me.lblMoreData = New System.Windows.Forms.Label()
        Me.tabSendDevice = New System.Windows.Forms.TabPage()
        Me.rbtSndPriAdd = New System.Windows.Forms.RadioButton()
        Me.txbSndPriAdd = New System.Windows.Forms.TextBox()
        Me.rbtSnd254 = New System.Windows.Forms.RadioButton()
        Me.rbtSnd255 = New System.Windows.Forms.RadioButton()
        Me.rbtSndSecAdd = New System.Windows.Forms.RadioButton()
        Me.txbSndSecAdd = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmbSndFunction = New System.Windows.Forms.ComboBox()
        Me.lblUserData1 = New System.Windows.Forms.Label()
        Me.txbSndUserData = New System.Windows.Forms.TextBox()
        Me.cmbSndBaudrate = New System.Windows.Forms.ComboBox()
        Me.ckbSndGetAll = New System.Windows.Forms.CheckBox()
        Me.btnSndData = New System.Windows.Forms.Button()
        Me.btnSndClear = New System.Windows.Forms.Button()
        Me.lblResponse = New System.Windows.Forms.Label()
        Me.tbcTelegrams = New System.Windows.Forms.TabControl()
        Me.tbpDevicesList = New System.Windows.Forms.TabPage()
        Me.lblWaitScanList = New System.Windows.Forms.Label()
        Me.dgwDevices = New System.Windows.Forms.DataGridView()
        Me.Selected = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.PrimaryAddress = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tbpTelegramsList = New System.Windows.Forms.TabPage()
        Me.lblWaitTelegramList = New System.Windows.Forms.Label()
        Me.dgvTelegrams = New System.Windows.Forms.DataGridView()
        Me.Time = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TelgramDirection = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TelegramData = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tbpGateway = New System.Windows.Forms.TabPage()
        Me.gpbGateway = New System.Windows.Forms.GroupBox()
        Me.btnOpenClose = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txbChannelNum = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txbChannelType = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txbPCD = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txbFW = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txbLibVers = New System.Windows.Forms.TextBox()
        Me.SplitCountainerDevices = New System.Windows.Forms.SplitContainer()
        Me.gpbDeviceComments = New System.Windows.Forms.GroupBox()
        Me.txbDeviceName = New System.Windows.Forms.TextBox()
        Me.txbDeviceComments = New System.Windows.Forms.TextBox()
        Me.vdgvTelegrams = New VIBlend.WinForms.DataGridView.vDataGridView()
        Me.btnClearDevValues = New VIBlend.WinForms.Controls.vButton()
        Me.lblImportError = New System.Windows.Forms.Label()
        Me.cmsDevicesContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SelectAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UnselectAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.AddDeviceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsTelegramsContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmCopyStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.csmCopyAllStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.csmClearStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsValuesContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsShowGridDetails = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.CollapsAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExpandAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GatewayTimer = New System.Windows.Forms.Timer(Me.components)
        Me.MenuScanner.SuspendLayout()
        Me.ScannerStatusStrip.SuspendLayout()
        Me.SplitContainerBase.Panel1.SuspendLayout()
        Me.SplitContainerBase.Panel2.SuspendLayout()
        Me.SplitContainerBase.SuspendLayout()
        Me.SplitContainerTop.Panel1.SuspendLayout()
        Me.SplitContainerTop.Panel2.SuspendLayout()
        Me.SplitContainerTop.SuspendLayout()
        Me.tbcScanner.SuspendLayout()
        Me.tabBasic.SuspendLayout()
        CType(Me.nudScanStart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudScanEnd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabAdvanced.SuspendLayout()
        Me.grbReadAddress.SuspendLayout()
        CType(Me.nudReadStart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudReadEnd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabSendDevice.SuspendLayout()
        Me.tbcTelegrams.SuspendLayout()
        Me.tbpDevicesList.SuspendLayout()
        CType(Me.dgwDevices, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbpTelegramsList.SuspendLayout()
        CType(Me.dgvTelegrams, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbpGateway.SuspendLayout()
        Me.gpbGateway.SuspendLayout()
        Me.SplitCountainerDevices.Panel1.SuspendLayout()
        Me.SplitCountainerDevices.Panel2.SuspendLayout()
        Me.SplitCountainerDevices.SuspendLayout()
        Me.gpbDeviceComments.SuspendLayout()
        Me.cmsDevicesContextMenu.SuspendLayout()
        Me.cmsTelegramsContextMenu.SuspendLayout()
        Me.cmsValuesContextMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuScanner
        '
        Me.MenuScanner.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmFilesToolStripMenuItem, Me.tsmToolsMenu, Me.WindowToolStripMenuItem})
        Me.MenuScanner.Location = New System.Drawing.Point(0, 0)
        Me.MenuScanner.Name = "MenuScanner"
        Me.MenuScanner.Size = New System.Drawing.Size(1000, 24)
        Me.MenuScanner.TabIndex = 0
        '
        'tsmFilesToolStripMenuItem
        '
        Me.tsmFilesToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmScanMenuOpenFile, Me.tsmScanMenuSave, Me.tsmScanMenuSaveAs, Me.ImportToolStripMenuItem, Me.ExportToolStripMenuItem, Me.ToolStripMenuItem3, Me.ExitToolStripMenuItem})
        Me.tsmFilesToolStripMenuItem.Name = "tsmFilesToolStripMenuItem"
        Me.tsmFilesToolStripMenuItem.Text = "&File"
        '
        'tsmScanMenuOpenFile
        '
        Me.tsmScanMenuOpenFile.Name = "tsmScanMenuOpenFile"
        Me.tsmScanMenuOpenFile.Text = "&Open Data File..."
        '
        'tsmScanMenuSave
        '
        Me.tsmScanMenuSave.Name = "tsmScanMenuSave"
        Me.tsmScanMenuSave.Text = "&Save to Data File"
        '
        'tsmScanMenuSaveAs
        '
        Me.tsmScanMenuSaveAs.Name = "tsmScanMenuSaveAs"
        Me.tsmScanMenuSaveAs.Text = "Save to Data File &As..."
        '
        'ImportToolStripMenuItem
        '
        Me.ImportToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FromFileToolStripMenuItem, Me.TelegramToolStripMenuItem})
        Me.ImportToolStripMenuItem.Name = "ImportToolStripMenuItem"
        Me.ImportToolStripMenuItem.Text = "&Import"
        '
        'FromFileToolStripMenuItem
        '
        Me.FromFileToolStripMenuItem.Name = "FromFileToolStripMenuItem"
        Me.FromFileToolStripMenuItem.Text = "From File..."
        '
        'TelegramToolStripMenuItem
        '
        Me.TelegramToolStripMenuItem.Name = "TelegramToolStripMenuItem"
        Me.TelegramToolStripMenuItem.Text = "Telegram..."
        '
        'ExportToolStripMenuItem
        '
        Me.ExportToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToCSVFileToolStripMenuItem})
        Me.ExportToolStripMenuItem.Name = "ExportToolStripMenuItem"
        Me.ExportToolStripMenuItem.Text = "&Export"
        '
        'ToCSVFileToolStripMenuItem
        '
        Me.ToCSVFileToolStripMenuItem.Name = "ToCSVFileToolStripMenuItem"
        Me.ToCSVFileToolStripMenuItem.Text = "To CSV File..."
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Text = "&Close"
        '
        'tsmToolsMenu
        '
        Me.tsmToolsMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmScannerCOMPort, Me.tsmScannerSettings})
        Me.tsmToolsMenu.Name = "tsmToolsMenu"
        Me.tsmToolsMenu.Text = "&Tools"
        '
        'tsmScannerCOMPort
        '
        Me.tsmScannerCOMPort.Name = "tsmScannerCOMPort"
        Me.tsmScannerCOMPort.Text = "&COM Port..."
        '
        'tsmScannerSettings
        '
        Me.tsmScannerSettings.Name = "tsmScannerSettings"
        Me.tsmScannerSettings.Text = "&Settings..."
        '
        'WindowToolStripMenuItem
        '
        Me.WindowToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmCommunicationWindow, Me.tsmDevicesComments, Me.ToolStripMenuItem1, Me.MBusTelegramsToolStripMenuItem})
        Me.WindowToolStripMenuItem.Name = "WindowToolStripMenuItem"
        Me.WindowToolStripMenuItem.Text = "&Window"
        '
        'tsmCommunicationWindow
        '
        Me.tsmCommunicationWindow.Checked = True
        Me.tsmCommunicationWindow.CheckOnClick = True
        Me.tsmCommunicationWindow.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsmCommunicationWindow.Name = "tsmCommunicationWindow"
        Me.tsmCommunicationWindow.Text = "Communication Window"
        '
        'tsmDevicesComments
        '
        Me.tsmDevicesComments.Checked = True
        Me.tsmDevicesComments.CheckOnClick = True
        Me.tsmDevicesComments.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsmDevicesComments.Name = "tsmDevicesComments"
        Me.tsmDevicesComments.Text = "Devices Comments"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        '
        'MBusTelegramsToolStripMenuItem
        '
        Me.MBusTelegramsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmShowAllTelegrams, Me.tsmAdjustToWindowHight})
        Me.MBusTelegramsToolStripMenuItem.Name = "MBusTelegramsToolStripMenuItem"
        Me.MBusTelegramsToolStripMenuItem.Text = "M-Bus Telegrams"
        '
        'tsmShowAllTelegrams
        '
        Me.tsmShowAllTelegrams.Name = "tsmShowAllTelegrams"
        Me.tsmShowAllTelegrams.Text = "Show All Telegrams"
        '
        'tsmAdjustToWindowHight
        '
        Me.tsmAdjustToWindowHight.Name = "tsmAdjustToWindowHight"
        Me.tsmAdjustToWindowHight.Text = "Adjust to Window Height"
        '
        'ScannerStatusStrip
        '
        Me.ScannerStatusStrip.AutoSize = False
        Me.ScannerStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tssScannerStatus, Me.tssPG5Status})
        Me.ScannerStatusStrip.Location = New System.Drawing.Point(0, 618)
        Me.ScannerStatusStrip.Name = "ScannerStatusStrip"
        Me.ScannerStatusStrip.Size = New System.Drawing.Size(1000, 22)
        Me.ScannerStatusStrip.TabIndex = 0
        '
        'tssScannerStatus
        '
        Me.tssScannerStatus.Name = "tssScannerStatus"
        Me.tssScannerStatus.Spring = True
        Me.tssScannerStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tssPG5Status
        '
        Me.tssPG5Status.Name = "tssPG5Status"
        '
        'SplitContainerBase
        '
        Me.SplitContainerBase.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerBase.Location = New System.Drawing.Point(0, 24)
        Me.SplitContainerBase.Name = "SplitContainerBase"
        Me.SplitContainerBase.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.SplitContainerBase.Panel1.Controls.Add(Me.SplitContainerTop)
        Me.SplitContainerBase.Panel2.Controls.Add(Me.SplitCountainerDevices)
        Me.SplitContainerBase.Size = New System.Drawing.Size(1000, 594)
        Me.SplitContainerBase.SplitterDistance = 290
        Me.SplitContainerBase.TabIndex = 0
        '
        'SplitContainerTop
        '
        Me.SplitContainerTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerTop.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainerTop.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerTop.Name = "SplitContainerTop"
        Me.SplitContainerTop.Panel1.Controls.Add(Me.tbcScanner)
        Me.SplitContainerTop.Panel2.Controls.Add(Me.tbcTelegrams)
        Me.SplitContainerTop.Size = New System.Drawing.Size(1000, 290)
        Me.SplitContainerTop.SplitterDistance = 400
        Me.SplitContainerTop.TabIndex = 0
        '
        'tbcScanner
        '
        Me.tbcScanner.Controls.Add(Me.tabBasic)
        Me.tbcScanner.Controls.Add(Me.tabAdvanced)
        Me.tbcScanner.Controls.Add(Me.tabSendDevice)
        Me.tbcScanner.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbcScanner.Location = New System.Drawing.Point(3, 3)
        Me.tbcScanner.Name = "tbcScanner"
        Me.tbcScanner.SelectedIndex = 0
        Me.tbcScanner.Size = New System.Drawing.Size(394, 284)
        Me.tbcScanner.TabIndex = 0
        '
        'tabBasic
        '
        Me.tabBasic.Controls.Add(Me.rbtPrimary)
        Me.tabBasic.Controls.Add(Me.Label12)
        Me.tabBasic.Controls.Add(Me.nudScanStart)
        Me.tabBasic.Controls.Add(Me.Label13)
        Me.tabBasic.Controls.Add(Me.nudScanEnd)
        Me.tabBasic.Controls.Add(Me.rbtSecondary)
        Me.tabBasic.Controls.Add(Me.rbtSecondarySpecial)
        Me.tabBasic.Controls.Add(Me.btnScan)
        Me.tabBasic.Controls.Add(Me.btnStop)
        Me.tabBasic.Controls.Add(Me.txbAddress)
        Me.tabBasic.Controls.Add(Me.pgbScan)
        Me.tabBasic.Controls.Add(Me.lblCOMPortInfo)
        Me.tabBasic.Controls.Add(Me.lblGatewayStatus)
        Me.tabBasic.Location = New System.Drawing.Point(4, 22)
        Me.tabBasic.Name = "tabBasic"
        Me.tabBasic.Padding = New System.Windows.Forms.Padding(3)
        Me.tabBasic.Size = New System.Drawing.Size(386, 258)
        Me.tabBasic.TabIndex = 0
        Me.tabBasic.Text = "Scan"
        Me.tabBasic.UseVisualStyleBackColor = True
        '
        'rbtPrimary
        '
        Me.rbtPrimary.AutoSize = True
        Me.rbtPrimary.Checked = True
        Me.rbtPrimary.Location = New System.Drawing.Point(10, 10)
        Me.rbtPrimary.Name = "rbtPrimary"
        Me.rbtPrimary.TabIndex = 0
        Me.rbtPrimary.TabStop = True
        Me.rbtPrimary.Text = "Primary addresses"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(30, 36)
        Me.Label12.Name = "Label12"
        Me.Label12.Text = "from"
        '
        'nudScanStart
        '
        Me.nudScanStart.Location = New System.Drawing.Point(66, 33)
        Me.nudScanStart.Maximum = New Decimal(New Integer() {250, 0, 0, 0})
        Me.nudScanStart.Name = "nudScanStart"
        Me.nudScanStart.Size = New System.Drawing.Size(47, 20)
        Me.nudScanStart.TabIndex = 2
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(122, 36)
        Me.Label13.Name = "Label13"
        Me.Label13.Text = "to"
        '
        'nudScanEnd
        '
        Me.nudScanEnd.Location = New System.Drawing.Point(142, 33)
        Me.nudScanEnd.Maximum = New Decimal(New Integer() {250, 0, 0, 0})
        Me.nudScanEnd.Name = "nudScanEnd"
        Me.nudScanEnd.Size = New System.Drawing.Size(47, 20)
        Me.nudScanEnd.TabIndex = 4
        Me.nudScanEnd.Value = New Decimal(New Integer() {250, 0, 0, 0})
        '
        'rbtSecondary
        '
        Me.rbtSecondary.AutoSize = True
        Me.rbtSecondary.Location = New System.Drawing.Point(10, 62)
        Me.rbtSecondary.Name = "rbtSecondary"
        Me.rbtSecondary.TabIndex = 5
        Me.rbtSecondary.TabStop = True
        Me.rbtSecondary.Text = "Secondary search"
        '
        'rbtSecondarySpecial
        '
        Me.rbtSecondarySpecial.AutoSize = True
        Me.rbtSecondarySpecial.Location = New System.Drawing.Point(10, 86)
        Me.rbtSecondarySpecial.Name = "rbtSecondarySpecial"
        Me.rbtSecondarySpecial.TabIndex = 6
        Me.rbtSecondarySpecial.TabStop = True
        Me.rbtSecondarySpecial.Text = "Special secondary search"
        '
        'btnScan
        '
        Me.btnScan.Location = New System.Drawing.Point(10, 116)
        Me.btnScan.Name = "btnScan"
        Me.btnScan.Size = New System.Drawing.Size(80, 24)
        Me.btnScan.TabIndex = 7
        Me.btnScan.Text = "Scan"
        '
        'btnStop
        '
        Me.btnStop.Enabled = False
        Me.btnStop.Location = New System.Drawing.Point(96, 116)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(80, 24)
        Me.btnStop.TabIndex = 8
        Me.btnStop.Text = "Stop"
        '
        'txbAddress
        '
        Me.txbAddress.ReadOnly = True
        Me.txbAddress.Location = New System.Drawing.Point(182, 118)
        Me.txbAddress.Name = "txbAddress"
        Me.txbAddress.Size = New System.Drawing.Size(50, 20)
        Me.txbAddress.TabIndex = 9
        '
        'pgbScan
        '
        Me.pgbScan.Location = New System.Drawing.Point(10, 148)
        Me.pgbScan.Name = "pgbScan"
        Me.pgbScan.Size = New System.Drawing.Size(360, 18)
        Me.pgbScan.TabIndex = 10
        '
        'lblCOMPortInfo
        '
        Me.lblCOMPortInfo.AutoSize = True
        Me.lblCOMPortInfo.Location = New System.Drawing.Point(10, 180)
        Me.lblCOMPortInfo.Name = "lblCOMPortInfo"
        Me.lblCOMPortInfo.Text = "Port settings: Tools > COM Port"
        '
        'lblGatewayStatus
        '
        Me.lblGatewayStatus.AutoSize = True
        Me.lblGatewayStatus.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblGatewayStatus.Location = New System.Drawing.Point(10, 204)
        Me.lblGatewayStatus.Name = "lblGatewayStatus"
        Me.lblGatewayStatus.Text = "PCD Gateway is Closed"
        '
        'tabAdvanced
        '
        Me.tabAdvanced.Controls.Add(Me.grbReadAddress)
        Me.tabAdvanced.Controls.Add(Me.ckbSendNKE)
        Me.tabAdvanced.Controls.Add(Me.ckbGetAll)
        Me.tabAdvanced.Controls.Add(Me.lbl_TelInterval)
        Me.tabAdvanced.Controls.Add(Me.txbTelInterval)
        Me.tabAdvanced.Controls.Add(Me.btnRead)
        Me.tabAdvanced.Controls.Add(Me.btnStopRead)
        Me.tabAdvanced.Controls.Add(Me.txbReadAdd)
        Me.tabAdvanced.Controls.Add(Me.pgbRead)
        Me.tabAdvanced.Controls.Add(Me.lblMoreData)
        Me.tabAdvanced.Location = New System.Drawing.Point(4, 22)
        Me.tabAdvanced.Name = "tabAdvanced"
        Me.tabAdvanced.Padding = New System.Windows.Forms.Padding(3)
        Me.tabAdvanced.Size = New System.Drawing.Size(386, 258)
        Me.tabAdvanced.TabIndex = 1
        Me.tabAdvanced.Text = "Read"
        Me.tabAdvanced.UseVisualStyleBackColor = True
        '
        'grbReadAddress
        '
        Me.grbReadAddress.Controls.Add(Me.rbtAddrRange)
        Me.grbReadAddress.Controls.Add(Me.nudReadStart)
        Me.grbReadAddress.Controls.Add(Me.lblToAddr)
        Me.grbReadAddress.Controls.Add(Me.nudReadEnd)
        Me.grbReadAddress.Controls.Add(Me.txbDLMSAddress)
        Me.grbReadAddress.Controls.Add(Me.rbtAddrTestAddr)
        Me.grbReadAddress.Controls.Add(Me.rbtAddrScanList)
        Me.grbReadAddress.Location = New System.Drawing.Point(6, 6)
        Me.grbReadAddress.Name = "grbReadAddress"
        Me.grbReadAddress.Size = New System.Drawing.Size(370, 94)
        Me.grbReadAddress.TabIndex = 0
        Me.grbReadAddress.TabStop = False
        Me.grbReadAddress.Text = "M-Bus Address to read"
        '
        'rbtAddrRange
        '
        Me.rbtAddrRange.AutoSize = True
        Me.rbtAddrRange.Checked = True
        Me.rbtAddrRange.Location = New System.Drawing.Point(10, 20)
        Me.rbtAddrRange.Name = "rbtAddrRange"
        Me.rbtAddrRange.TabIndex = 0
        Me.rbtAddrRange.TabStop = True
        Me.rbtAddrRange.Text = "Address"
        '
        'nudReadStart
        '
        Me.nudReadStart.Location = New System.Drawing.Point(100, 18)
        Me.nudReadStart.Maximum = New Decimal(New Integer() {254, 0, 0, 0})
        Me.nudReadStart.Name = "nudReadStart"
        Me.nudReadStart.Size = New System.Drawing.Size(47, 20)
        Me.nudReadStart.TabIndex = 1
        '
        'lblToAddr
        '
        Me.lblToAddr.AutoSize = True
        Me.lblToAddr.Location = New System.Drawing.Point(152, 21)
        Me.lblToAddr.Name = "lblToAddr"
        Me.lblToAddr.Text = "to"
        '
        'nudReadEnd
        '
        Me.nudReadEnd.Location = New System.Drawing.Point(175, 18)
        Me.nudReadEnd.Maximum = New Decimal(New Integer() {254, 0, 0, 0})
        Me.nudReadEnd.Name = "nudReadEnd"
        Me.nudReadEnd.Size = New System.Drawing.Size(47, 20)
        Me.nudReadEnd.TabIndex = 3
        '
        'txbDLMSAddress
        '
        Me.txbDLMSAddress.Visible = False
        Me.txbDLMSAddress.Location = New System.Drawing.Point(100, 18)
        Me.txbDLMSAddress.Name = "txbDLMSAddress"
        Me.txbDLMSAddress.Size = New System.Drawing.Size(150, 20)
        Me.txbDLMSAddress.TabIndex = 4
        '
        'rbtAddrTestAddr
        '
        Me.rbtAddrTestAddr.AutoSize = True
        Me.rbtAddrTestAddr.Location = New System.Drawing.Point(10, 44)
        Me.rbtAddrTestAddr.Name = "rbtAddrTestAddr"
        Me.rbtAddrTestAddr.TabIndex = 5
        Me.rbtAddrTestAddr.TabStop = True
        Me.rbtAddrTestAddr.Text = "Test address 254"
        '
        'rbtAddrScanList
        '
        Me.rbtAddrScanList.AutoSize = True
        Me.rbtAddrScanList.Enabled = False
        Me.rbtAddrScanList.Location = New System.Drawing.Point(10, 68)
        Me.rbtAddrScanList.Name = "rbtAddrScanList"
        Me.rbtAddrScanList.TabIndex = 6
        Me.rbtAddrScanList.TabStop = True
        Me.rbtAddrScanList.Text = "Checked devices of the list"
        '
        'ckbSendNKE
        '
        Me.ckbSendNKE.AutoSize = True
        Me.ckbSendNKE.Location = New System.Drawing.Point(10, 108)
        Me.ckbSendNKE.Name = "ckbSendNKE"
        Me.ckbSendNKE.TabIndex = 1
        Me.ckbSendNKE.Text = "SND_NKE before reading"
        '
        'ckbGetAll
        '
        Me.ckbGetAll.AutoSize = True
        Me.ckbGetAll.Location = New System.Drawing.Point(200, 108)
        Me.ckbGetAll.Name = "ckbGetAll"
        Me.ckbGetAll.TabIndex = 2
        Me.ckbGetAll.Text = "Get all telegrams"
        '
        'lbl_TelInterval
        '
        Me.lbl_TelInterval.AutoSize = True
        Me.lbl_TelInterval.Location = New System.Drawing.Point(10, 136)
        Me.lbl_TelInterval.Name = "lbl_TelInterval"
        Me.lbl_TelInterval.Text = "Telegram interval (ms)"
        '
        'txbTelInterval
        '
        Me.txbTelInterval.Location = New System.Drawing.Point(150, 133)
        Me.txbTelInterval.Name = "txbTelInterval"
        Me.txbTelInterval.Size = New System.Drawing.Size(50, 20)
        Me.txbTelInterval.TabIndex = 4
        '
        'btnRead
        '
        Me.btnRead.Location = New System.Drawing.Point(10, 162)
        Me.btnRead.Name = "btnRead"
        Me.btnRead.Size = New System.Drawing.Size(80, 24)
        Me.btnRead.TabIndex = 5
        Me.btnRead.Text = "Read"
        '
        'btnStopRead
        '
        Me.btnStopRead.Enabled = False
        Me.btnStopRead.Location = New System.Drawing.Point(96, 162)
        Me.btnStopRead.Name = "btnStopRead"
        Me.btnStopRead.Size = New System.Drawing.Size(80, 24)
        Me.btnStopRead.TabIndex = 6
        Me.btnStopRead.Text = "Stop"
        '
        'txbReadAdd
        '
        Me.txbReadAdd.ReadOnly = True
        Me.txbReadAdd.Location = New System.Drawing.Point(182, 164)
        Me.txbReadAdd.Name = "txbReadAdd"
        Me.txbReadAdd.Size = New System.Drawing.Size(80, 20)
        Me.txbReadAdd.TabIndex = 7
        '
        'pgbRead
        '
        Me.pgbRead.Location = New System.Drawing.Point(10, 194)
        Me.pgbRead.Name = "pgbRead"
        Me.pgbRead.Size = New System.Drawing.Size(360, 18)
        Me.pgbRead.TabIndex = 8
        '
        'lblMoreData
        '
        Me.lblMoreData.AutoSize = True
        Me.lblMoreData.Location = New System.Drawing.Point(10, 220)
        Me.lblMoreData.Name = "lblMoreData"
        Me.lblMoreData.Text = ""
        '
        'tabSendDevice
        '
        Me.tabSendDevice.Controls.Add(Me.rbtSndPriAdd)
        Me.tabSendDevice.Controls.Add(Me.txbSndPriAdd)
        Me.tabSendDevice.Controls.Add(Me.rbtSnd254)
        Me.tabSendDevice.Controls.Add(Me.rbtSnd255)
        Me.tabSendDevice.Controls.Add(Me.rbtSndSecAdd)
        Me.tabSendDevice.Controls.Add(Me.txbSndSecAdd)
        Me.tabSendDevice.Controls.Add(Me.Label5)
        Me.tabSendDevice.Controls.Add(Me.cmbSndFunction)
        Me.tabSendDevice.Controls.Add(Me.lblUserData1)
        Me.tabSendDevice.Controls.Add(Me.txbSndUserData)
        Me.tabSendDevice.Controls.Add(Me.cmbSndBaudrate)
        Me.tabSendDevice.Controls.Add(Me.ckbSndGetAll)
        Me.tabSendDevice.Controls.Add(Me.btnSndData)
        Me.tabSendDevice.Controls.Add(Me.btnSndClear)
        Me.tabSendDevice.Controls.Add(Me.lblResponse)
        Me.tabSendDevice.Location = New System.Drawing.Point(4, 22)
        Me.tabSendDevice.Name = "tabSendDevice"
        Me.tabSendDevice.Padding = New System.Windows.Forms.Padding(3)
        Me.tabSendDevice.Size = New System.Drawing.Size(386, 258)
        Me.tabSendDevice.TabIndex = 2
        Me.tabSendDevice.Text = "Send"
        Me.tabSendDevice.UseVisualStyleBackColor = True
        '
        'rbtSndPriAdd
        '
        Me.rbtSndPriAdd.AutoSize = True
        Me.rbtSndPriAdd.Location = New System.Drawing.Point(10, 10)
        Me.rbtSndPriAdd.Name = "rbtSndPriAdd"
        Me.rbtSndPriAdd.TabIndex = 0
        Me.rbtSndPriAdd.TabStop = True
        Me.rbtSndPriAdd.Text = "Primary address"
        '
        'txbSndPriAdd
        '
        Me.txbSndPriAdd.Location = New System.Drawing.Point(150, 8)
        Me.txbSndPriAdd.Name = "txbSndPriAdd"
        Me.txbSndPriAdd.Size = New System.Drawing.Size(60, 20)
        Me.txbSndPriAdd.TabIndex = 1
        '
        'rbtSnd254
        '
        Me.rbtSnd254.AutoSize = True
        Me.rbtSnd254.Location = New System.Drawing.Point(10, 34)
        Me.rbtSnd254.Name = "rbtSnd254"
        Me.rbtSnd254.TabIndex = 2
        Me.rbtSnd254.TabStop = True
        Me.rbtSnd254.Text = "Test address 254"
        '
        'rbtSnd255
        '
        Me.rbtSnd255.AutoSize = True
        Me.rbtSnd255.Location = New System.Drawing.Point(10, 58)
        Me.rbtSnd255.Name = "rbtSnd255"
        Me.rbtSnd255.TabIndex = 3
        Me.rbtSnd255.TabStop = True
        Me.rbtSnd255.Text = "Broadcast 255"
        '
        'rbtSndSecAdd
        '
        Me.rbtSndSecAdd.AutoSize = True
        Me.rbtSndSecAdd.Location = New System.Drawing.Point(10, 82)
        Me.rbtSndSecAdd.Name = "rbtSndSecAdd"
        Me.rbtSndSecAdd.TabIndex = 4
        Me.rbtSndSecAdd.TabStop = True
        Me.rbtSndSecAdd.Text = "Secondary address"
        '
        'txbSndSecAdd
        '
        Me.txbSndSecAdd.Location = New System.Drawing.Point(150, 80)
        Me.txbSndSecAdd.Name = "txbSndSecAdd"
        Me.txbSndSecAdd.Size = New System.Drawing.Size(100, 20)
        Me.txbSndSecAdd.TabIndex = 5
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(10, 112)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Function"
        '
        'cmbSndFunction
        '
        Me.cmbSndFunction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSndFunction.FormattingEnabled = True
        Me.cmbSndFunction.Items.AddRange(New Object() {"SND_NKE", "Application reset (CI 50)", "Set baud rate", "Set primary address", "SND_UD user data (CI 51)", "REQ_UD2"})
        Me.cmbSndFunction.Location = New System.Drawing.Point(150, 108)
        Me.cmbSndFunction.Name = "cmbSndFunction"
        Me.cmbSndFunction.Size = New System.Drawing.Size(200, 21)
        Me.cmbSndFunction.TabIndex = 7
        '
        'lblUserData1
        '
        Me.lblUserData1.AutoSize = True
        Me.lblUserData1.Location = New System.Drawing.Point(10, 140)
        Me.lblUserData1.Name = "lblUserData1"
        Me.lblUserData1.Text = ""
        '
        'txbSndUserData
        '
        Me.txbSndUserData.Location = New System.Drawing.Point(150, 136)
        Me.txbSndUserData.Name = "txbSndUserData"
        Me.txbSndUserData.Size = New System.Drawing.Size(60, 20)
        Me.txbSndUserData.TabIndex = 9
        '
        'cmbSndBaudrate
        '
        Me.cmbSndBaudrate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSndBaudrate.FormattingEnabled = True
        Me.cmbSndBaudrate.Items.AddRange(New Object() {"300", "600", "1200", "2400", "4800", "9600", "19200", "38400"})
        Me.cmbSndBaudrate.Visible = False
        Me.cmbSndBaudrate.Location = New System.Drawing.Point(150, 136)
        Me.cmbSndBaudrate.Name = "cmbSndBaudrate"
        Me.cmbSndBaudrate.Size = New System.Drawing.Size(80, 21)
        Me.cmbSndBaudrate.TabIndex = 10
        '
        'ckbSndGetAll
        '
        Me.ckbSndGetAll.AutoSize = True
        Me.ckbSndGetAll.Visible = False
        Me.ckbSndGetAll.Location = New System.Drawing.Point(150, 138)
        Me.ckbSndGetAll.Name = "ckbSndGetAll"
        Me.ckbSndGetAll.TabIndex = 11
        Me.ckbSndGetAll.Text = "Get all telegrams"
        '
        'btnSndData
        '
        Me.btnSndData.Location = New System.Drawing.Point(10, 168)
        Me.btnSndData.Name = "btnSndData"
        Me.btnSndData.Size = New System.Drawing.Size(80, 24)
        Me.btnSndData.TabIndex = 12
        Me.btnSndData.Text = "Send"
        '
        'btnSndClear
        '
        Me.btnSndClear.Enabled = False
        Me.btnSndClear.Location = New System.Drawing.Point(96, 168)
        Me.btnSndClear.Name = "btnSndClear"
        Me.btnSndClear.Size = New System.Drawing.Size(80, 24)
        Me.btnSndClear.TabIndex = 13
        Me.btnSndClear.Text = "Clear log"
        '
        'lblResponse
        '
        Me.lblResponse.AutoSize = True
        Me.lblResponse.Location = New System.Drawing.Point(182, 173)
        Me.lblResponse.Name = "lblResponse"
        Me.lblResponse.Text = ""
        '
        'tbcTelegrams
        '
        Me.tbcTelegrams.Controls.Add(Me.tbpDevicesList)
        Me.tbcTelegrams.Controls.Add(Me.tbpTelegramsList)
        Me.tbcTelegrams.Controls.Add(Me.tbpGateway)
        Me.tbcTelegrams.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbcTelegrams.Location = New System.Drawing.Point(3, 3)
        Me.tbcTelegrams.Name = "tbcTelegrams"
        Me.tbcTelegrams.SelectedIndex = 0
        Me.tbcTelegrams.Size = New System.Drawing.Size(580, 284)
        Me.tbcTelegrams.TabIndex = 1
        '
        'tbpDevicesList
        '
        Me.tbpDevicesList.Controls.Add(Me.lblWaitScanList)
        Me.tbpDevicesList.Controls.Add(Me.dgwDevices)
        Me.tbpDevicesList.Location = New System.Drawing.Point(4, 22)
        Me.tbpDevicesList.Name = "tbpDevicesList"
        Me.tbpDevicesList.Size = New System.Drawing.Size(572, 258)
        Me.tbpDevicesList.TabIndex = 0
        Me.tbpDevicesList.Text = "M-Bus Devices"
        Me.tbpDevicesList.UseVisualStyleBackColor = True
        '
        'lblWaitScanList
        '
        Me.lblWaitScanList.AutoSize = True
        Me.lblWaitScanList.BackColor = System.Drawing.SystemColors.Info
        Me.lblWaitScanList.Visible = False
        Me.lblWaitScanList.Location = New System.Drawing.Point(20, 40)
        Me.lblWaitScanList.Name = "lblWaitScanList"
        Me.lblWaitScanList.Text = "Please wait..."
        '
        'dgwDevices
        '
        Me.dgwDevices.AllowUserToAddRows = False
        Me.dgwDevices.AllowUserToDeleteRows = False
        Me.dgwDevices.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgwDevices.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Selected, Me.PrimaryAddress, Me.DataGridViewTextBoxColumn2, Me.DataGridViewTextBoxColumn3, Me.DataGridViewTextBoxColumn4, Me.DataGridViewTextBoxColumn5, Me.DataGridViewTextBoxColumn6})
        Me.dgwDevices.ContextMenuStrip = Me.cmsDevicesContextMenu
        Me.dgwDevices.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgwDevices.Location = New System.Drawing.Point(0, 0)
        Me.dgwDevices.Name = "dgwDevices"
        Me.dgwDevices.RowHeadersVisible = False
        Me.dgwDevices.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgwDevices.Size = New System.Drawing.Size(572, 258)
        Me.dgwDevices.TabIndex = 1
        '
        'Selected
        '
        Me.Selected.HeaderText = "Sel"
        Me.Selected.TrueValue = True
        Me.Selected.FalseValue = False
        Me.Selected.Width = 30
        Me.Selected.Name = "Selected"
        '
        'PrimaryAddress
        '
        Me.PrimaryAddress.HeaderText = "Address"
        Me.PrimaryAddress.ReadOnly = True
        Me.PrimaryAddress.Width = 60
        Me.PrimaryAddress.Name = "PrimaryAddress"
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.HeaderText = "ID"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.HeaderText = "Manufacturer"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.HeaderText = "Version"
        Me.DataGridViewTextBoxColumn4.ReadOnly = True
        Me.DataGridViewTextBoxColumn4.Width = 60
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.HeaderText = "Medium"
        Me.DataGridViewTextBoxColumn5.ReadOnly = True
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        '
        'DataGridViewTextBoxColumn6
        '
        Me.DataGridViewTextBoxColumn6.HeaderText = "Fabrication No."
        Me.DataGridViewTextBoxColumn6.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn6.ReadOnly = True
        Me.DataGridViewTextBoxColumn6.Name = "DataGridViewTextBoxColumn6"
        '
        'tbpTelegramsList
        '
        Me.tbpTelegramsList.Controls.Add(Me.lblWaitTelegramList)
        Me.tbpTelegramsList.Controls.Add(Me.dgvTelegrams)
        Me.tbpTelegramsList.Location = New System.Drawing.Point(4, 22)
        Me.tbpTelegramsList.Name = "tbpTelegramsList"
        Me.tbpTelegramsList.Size = New System.Drawing.Size(572, 258)
        Me.tbpTelegramsList.TabIndex = 1
        Me.tbpTelegramsList.Text = "Telegrams"
        Me.tbpTelegramsList.UseVisualStyleBackColor = True
        '
        'lblWaitTelegramList
        '
        Me.lblWaitTelegramList.AutoSize = True
        Me.lblWaitTelegramList.BackColor = System.Drawing.SystemColors.Info
        Me.lblWaitTelegramList.Visible = False
        Me.lblWaitTelegramList.Location = New System.Drawing.Point(20, 40)
        Me.lblWaitTelegramList.Name = "lblWaitTelegramList"
        Me.lblWaitTelegramList.Text = "Please wait..."
        '
        'dgvTelegrams
        '
        Me.dgvTelegrams.AllowUserToAddRows = False
        Me.dgvTelegrams.AllowUserToDeleteRows = False
        Me.dgvTelegrams.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvTelegrams.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Time, Me.TelgramDirection, Me.TelegramData})
        Me.dgvTelegrams.ContextMenuStrip = Me.cmsTelegramsContextMenu
        Me.dgvTelegrams.DefaultCellStyle.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!)
        Me.dgvTelegrams.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvTelegrams.Location = New System.Drawing.Point(0, 0)
        Me.dgvTelegrams.Name = "dgvTelegrams"
        Me.dgvTelegrams.ReadOnly = True
        Me.dgvTelegrams.RowHeadersVisible = False
        Me.dgvTelegrams.Size = New System.Drawing.Size(572, 258)
        Me.dgvTelegrams.TabIndex = 1
        '
        'Time
        '
        Me.Time.HeaderText = "Time"
        Me.Time.Width = 60
        Me.Time.Name = "Time"
        '
        'TelgramDirection
        '
        Me.TelgramDirection.HeaderText = "Dir"
        Me.TelgramDirection.Width = 60
        Me.TelgramDirection.Name = "TelgramDirection"
        '
        'TelegramData
        '
        Me.TelegramData.HeaderText = "Telegram"
        Me.TelegramData.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.TelegramData.Name = "TelegramData"
        '
        'tbpGateway
        '
        Me.tbpGateway.Controls.Add(Me.gpbGateway)
        Me.tbpGateway.Location = New System.Drawing.Point(4, 22)
        Me.tbpGateway.Name = "tbpGateway"
        Me.tbpGateway.Size = New System.Drawing.Size(572, 258)
        Me.tbpGateway.TabIndex = 2
        Me.tbpGateway.Text = "PCD Gateway"
        Me.tbpGateway.UseVisualStyleBackColor = True
        '
        'gpbGateway
        '
        Me.gpbGateway.Controls.Add(Me.btnOpenClose)
        Me.gpbGateway.Controls.Add(Me.Label4)
        Me.gpbGateway.Controls.Add(Me.txbChannelNum)
        Me.gpbGateway.Controls.Add(Me.Label9)
        Me.gpbGateway.Controls.Add(Me.txbChannelType)
        Me.gpbGateway.Controls.Add(Me.Label6)
        Me.gpbGateway.Controls.Add(Me.txbPCD)
        Me.gpbGateway.Controls.Add(Me.Label7)
        Me.gpbGateway.Controls.Add(Me.txbFW)
        Me.gpbGateway.Controls.Add(Me.Label8)
        Me.gpbGateway.Controls.Add(Me.txbLibVers)
        Me.gpbGateway.Location = New System.Drawing.Point(6, 6)
        Me.gpbGateway.Name = "gpbGateway"
        Me.gpbGateway.Size = New System.Drawing.Size(360, 186)
        Me.gpbGateway.TabIndex = 0
        Me.gpbGateway.TabStop = False
        Me.gpbGateway.Text = "PCD Gateway"
        '
        'btnOpenClose
        '
        Me.btnOpenClose.Enabled = False
        Me.btnOpenClose.Location = New System.Drawing.Point(10, 20)
        Me.btnOpenClose.Name = "btnOpenClose"
        Me.btnOpenClose.Size = New System.Drawing.Size(150, 24)
        Me.btnOpenClose.TabIndex = 0
        Me.btnOpenClose.Text = "Open PCD Gateway"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(10, 56)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Channel"
        '
        'txbChannelNum
        '
        Me.txbChannelNum.ReadOnly = True
        Me.txbChannelNum.Location = New System.Drawing.Point(110, 53)
        Me.txbChannelNum.Name = "txbChannelNum"
        Me.txbChannelNum.Size = New System.Drawing.Size(230, 20)
        Me.txbChannelNum.TabIndex = 2
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(10, 82)
        Me.Label9.Name = "Label9"
        Me.Label9.Text = "Channel type"
        '
        'txbChannelType
        '
        Me.txbChannelType.ReadOnly = True
        Me.txbChannelType.Location = New System.Drawing.Point(110, 79)
        Me.txbChannelType.Name = "txbChannelType"
        Me.txbChannelType.Size = New System.Drawing.Size(230, 20)
        Me.txbChannelType.TabIndex = 4
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(10, 108)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "PCD"
        '
        'txbPCD
        '
        Me.txbPCD.ReadOnly = True
        Me.txbPCD.Location = New System.Drawing.Point(110, 105)
        Me.txbPCD.Name = "txbPCD"
        Me.txbPCD.Size = New System.Drawing.Size(230, 20)
        Me.txbPCD.TabIndex = 6
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(10, 134)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "Firmware"
        '
        'txbFW
        '
        Me.txbFW.ReadOnly = True
        Me.txbFW.Location = New System.Drawing.Point(110, 131)
        Me.txbFW.Name = "txbFW"
        Me.txbFW.Size = New System.Drawing.Size(230, 20)
        Me.txbFW.TabIndex = 8
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(10, 160)
        Me.Label8.Name = "Label8"
        Me.Label8.Text = "Driver version"
        '
        'txbLibVers
        '
        Me.txbLibVers.ReadOnly = True
        Me.txbLibVers.Location = New System.Drawing.Point(110, 157)
        Me.txbLibVers.Name = "txbLibVers"
        Me.txbLibVers.Size = New System.Drawing.Size(230, 20)
        Me.txbLibVers.TabIndex = 10
        '
        'SplitCountainerDevices
        '
        Me.SplitCountainerDevices.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitCountainerDevices.Location = New System.Drawing.Point(0, 0)
        Me.SplitCountainerDevices.Name = "SplitCountainerDevices"
        Me.SplitCountainerDevices.Panel1.Controls.Add(Me.gpbDeviceComments)
        Me.SplitCountainerDevices.Panel2.Controls.Add(Me.vdgvTelegrams)
        Me.SplitCountainerDevices.Panel2.Controls.Add(Me.btnClearDevValues)
        Me.SplitCountainerDevices.Panel2.Controls.Add(Me.lblImportError)
        Me.SplitCountainerDevices.Size = New System.Drawing.Size(1000, 300)
        Me.SplitCountainerDevices.SplitterDistance = 220
        Me.SplitCountainerDevices.TabIndex = 1
        '
        'gpbDeviceComments
        '
        Me.gpbDeviceComments.Controls.Add(Me.txbDeviceName)
        Me.gpbDeviceComments.Controls.Add(Me.txbDeviceComments)
        Me.gpbDeviceComments.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gpbDeviceComments.Location = New System.Drawing.Point(0, 0)
        Me.gpbDeviceComments.Name = "gpbDeviceComments"
        Me.gpbDeviceComments.Size = New System.Drawing.Size(220, 300)
        Me.gpbDeviceComments.TabIndex = 0
        Me.gpbDeviceComments.TabStop = False
        Me.gpbDeviceComments.Text = "Counter Name / Comment"
        '
        'txbDeviceName
        '
        Me.txbDeviceName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbDeviceName.Location = New System.Drawing.Point(6, 19)
        Me.txbDeviceName.Name = "txbDeviceName"
        Me.txbDeviceName.Size = New System.Drawing.Size(208, 20)
        Me.txbDeviceName.TabIndex = 0
        '
        'txbDeviceComments
        '
        Me.txbDeviceComments.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbDeviceComments.Location = New System.Drawing.Point(6, 45)
        Me.txbDeviceComments.Multiline = True
        Me.txbDeviceComments.Name = "txbDeviceComments"
        Me.txbDeviceComments.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txbDeviceComments.Size = New System.Drawing.Size(208, 249)
        Me.txbDeviceComments.TabIndex = 1
        '
        'vdgvTelegrams
        '
        Me.vdgvTelegrams.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.vdgvTelegrams.ContextMenuStrip = Me.cmsValuesContextMenu
        Me.vdgvTelegrams.Location = New System.Drawing.Point(3, 3)
        Me.vdgvTelegrams.Name = "vdgvTelegrams"
        Me.vdgvTelegrams.Size = New System.Drawing.Size(770, 264)
        Me.vdgvTelegrams.TabIndex = 1
        '
        'btnClearDevValues
        '
        Me.btnClearDevValues.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnClearDevValues.Location = New System.Drawing.Point(3, 272)
        Me.btnClearDevValues.Name = "btnClearDevValues"
        Me.btnClearDevValues.Size = New System.Drawing.Size(100, 24)
        Me.btnClearDevValues.TabIndex = 2
        Me.btnClearDevValues.Text = "Clear Values"
        '
        'lblImportError
        '
        Me.lblImportError.AutoSize = True
        Me.lblImportError.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblImportError.ForeColor = System.Drawing.Color.Red
        Me.lblImportError.Visible = False
        Me.lblImportError.Location = New System.Drawing.Point(110, 277)
        Me.lblImportError.Name = "lblImportError"
        Me.lblImportError.Text = ""
        '
        'cmsDevicesContextMenu
        '
        Me.cmsDevicesContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SelectAllToolStripMenuItem, Me.UnselectAllToolStripMenuItem, Me.ToolStripSeparator2, Me.AddDeviceToolStripMenuItem})
        Me.cmsDevicesContextMenu.Name = "cmsDevicesContextMenu"
        Me.cmsDevicesContextMenu.Size = New System.Drawing.Size(180, 104)
        '
        'SelectAllToolStripMenuItem
        '
        Me.SelectAllToolStripMenuItem.Name = "SelectAllToolStripMenuItem"
        Me.SelectAllToolStripMenuItem.Text = "Select All"
        '
        'UnselectAllToolStripMenuItem
        '
        Me.UnselectAllToolStripMenuItem.Name = "UnselectAllToolStripMenuItem"
        Me.UnselectAllToolStripMenuItem.Text = "Select None"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        '
        'AddDeviceToolStripMenuItem
        '
        Me.AddDeviceToolStripMenuItem.Name = "AddDeviceToolStripMenuItem"
        Me.AddDeviceToolStripMenuItem.Text = "Add Device..."
        '
        'cmsTelegramsContextMenu
        '
        Me.cmsTelegramsContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmCopyStripMenuItem, Me.csmCopyAllStripMenuItem, Me.csmClearStripMenuItem})
        Me.cmsTelegramsContextMenu.Name = "cmsTelegramsContextMenu"
        Me.cmsTelegramsContextMenu.Size = New System.Drawing.Size(180, 78)
        '
        'tsmCopyStripMenuItem
        '
        Me.tsmCopyStripMenuItem.Name = "tsmCopyStripMenuItem"
        Me.tsmCopyStripMenuItem.Text = "Copy"
        '
        'csmCopyAllStripMenuItem
        '
        Me.csmCopyAllStripMenuItem.Name = "csmCopyAllStripMenuItem"
        Me.csmCopyAllStripMenuItem.Text = "Copy All"
        '
        'csmClearStripMenuItem
        '
        Me.csmClearStripMenuItem.Name = "csmClearStripMenuItem"
        Me.csmClearStripMenuItem.Text = "Clear"
        '
        'cmsValuesContextMenu
        '
        Me.cmsValuesContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsShowGridDetails, Me.ToolStripSeparator1, Me.CollapsAllToolStripMenuItem, Me.ExpandAllToolStripMenuItem})
        Me.cmsValuesContextMenu.Name = "cmsValuesContextMenu"
        Me.cmsValuesContextMenu.Size = New System.Drawing.Size(180, 104)
        '
        'cmsShowGridDetails
        '
        Me.cmsShowGridDetails.Name = "cmsShowGridDetails"
        Me.cmsShowGridDetails.Text = "Show Details..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        '
        'CollapsAllToolStripMenuItem
        '
        Me.CollapsAllToolStripMenuItem.Name = "CollapsAllToolStripMenuItem"
        Me.CollapsAllToolStripMenuItem.Text = "Collapse All"
        '
        'ExpandAllToolStripMenuItem
        '
        Me.ExpandAllToolStripMenuItem.Name = "ExpandAllToolStripMenuItem"
        Me.ExpandAllToolStripMenuItem.Text = "Expand All"
        '
        'GatewayTimer
        '
        Me.GatewayTimer.Interval = 1000
        '
        'frmScanner
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1000, 640)
        Me.Controls.Add(Me.SplitContainerBase)
        Me.Controls.Add(Me.ScannerStatusStrip)
        Me.Controls.Add(Me.MenuScanner)
        Me.MainMenuStrip = Me.MenuScanner
        Me.Name = "frmScanner"
        Me.Text = "M-Bus Scanner"
        Me.cmsValuesContextMenu.ResumeLayout(False)
        Me.cmsTelegramsContextMenu.ResumeLayout(False)
        Me.cmsDevicesContextMenu.ResumeLayout(False)
        Me.gpbDeviceComments.ResumeLayout(False)
        Me.gpbDeviceComments.PerformLayout()
        Me.SplitCountainerDevices.Panel1.ResumeLayout(False)
        Me.SplitCountainerDevices.Panel2.ResumeLayout(False)
        Me.SplitCountainerDevices.ResumeLayout(False)
        Me.gpbGateway.ResumeLayout(False)
        Me.gpbGateway.PerformLayout()
        Me.tbpGateway.ResumeLayout(False)
        Me.tbpGateway.PerformLayout()
        CType(Me.dgvTelegrams, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbpTelegramsList.ResumeLayout(False)
        Me.tbpTelegramsList.PerformLayout()
        CType(Me.dgwDevices, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbpDevicesList.ResumeLayout(False)
        Me.tbpDevicesList.PerformLayout()
        Me.tbcTelegrams.ResumeLayout(False)
        Me.tabSendDevice.ResumeLayout(False)
        Me.tabSendDevice.PerformLayout()
        CType(Me.nudReadEnd, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudReadStart, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grbReadAddress.ResumeLayout(False)
        Me.grbReadAddress.PerformLayout()
        Me.tabAdvanced.ResumeLayout(False)
        Me.tabAdvanced.PerformLayout()
        CType(Me.nudScanEnd, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudScanStart, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabBasic.ResumeLayout(False)
        Me.tabBasic.PerformLayout()
        Me.tbcScanner.ResumeLayout(False)
        Me.SplitContainerTop.Panel1.ResumeLayout(False)
        Me.SplitContainerTop.Panel2.ResumeLayout(False)
        Me.SplitContainerTop.ResumeLayout(False)
        Me.SplitContainerBase.Panel1.ResumeLayout(False)
        Me.SplitContainerBase.Panel2.ResumeLayout(False)
        Me.SplitContainerBase.ResumeLayout(False)
        Me.ScannerStatusStrip.ResumeLayout(False)
        Me.ScannerStatusStrip.PerformLayout()
        Me.MenuScanner.ResumeLayout(False)
        Me.MenuScanner.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    ''' <summary>
    ''' The DesignerGenerated attribute marks this list as maintained by the Windows Forms designer.
    ''' Hand edits here can be overwritten when the form is saved in the designer, so change
    ''' controls through the designer.
    ''' </summary>
    Friend WithEvents MenuScanner As System.Windows.Forms.MenuStrip
    Friend WithEvents tsmToolsMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmScannerCOMPort As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmFilesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmScanMenuSaveAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmScanMenuOpenFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VStripsRenderer1 As VIBlend.WinForms.Controls.vStripsRenderer
    Friend WithEvents cmsTelegramsContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmCopyStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents csmCopyAllStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents csmClearStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SplitContainerBase As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainerTop As System.Windows.Forms.SplitContainer
    Friend WithEvents tbcScanner As System.Windows.Forms.TabControl
    Friend WithEvents tbcTelegrams As System.Windows.Forms.TabControl
    Friend WithEvents tbpDevicesList As System.Windows.Forms.TabPage
    Friend WithEvents lblWaitScanList As System.Windows.Forms.Label
    Friend WithEvents dgwDevices As System.Windows.Forms.DataGridView
    Friend WithEvents tbpTelegramsList As System.Windows.Forms.TabPage
    Friend WithEvents dgvTelegrams As System.Windows.Forms.DataGridView
    Friend WithEvents cmsValuesContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents gpbDevicesValues As System.Windows.Forms.GroupBox
    Friend WithEvents gpbDeviceComments As System.Windows.Forms.GroupBox
    Friend WithEvents txbDeviceComments As System.Windows.Forms.TextBox
    Friend WithEvents WindowToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmCommunicationWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmDevicesComments As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MBusTelegramsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmShowAllTelegrams As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmAdjustToWindowHight As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A Windows Forms timer ticks on the UI thread. Its handler can update controls directly, but
    ''' the form stops responding while a tick handler runs.
    ''' </summary>
    Friend WithEvents GatewayTimer As System.Windows.Forms.Timer
    Friend WithEvents tbpGateway As System.Windows.Forms.TabPage
    Friend WithEvents gpbGateway As System.Windows.Forms.GroupBox
    Friend WithEvents btnOpenClose As System.Windows.Forms.Button
    Friend WithEvents txbChannelType As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txbLibVers As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txbFW As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txbPCD As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txbChannelNum As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblGatewayStatus As System.Windows.Forms.Label
    Friend WithEvents lblCOMPortInfo As System.Windows.Forms.Label
    Friend WithEvents ScannerStatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents tssScannerStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tssScannerStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tssPG5StatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tssPG5Status As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FromFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TelegramToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmScanMenuSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblImportError As System.Windows.Forms.Label
    Friend WithEvents btnClearDevValues As VIBlend.WinForms.Controls.vButton
    Friend WithEvents tabAdvanced As System.Windows.Forms.TabPage
    Friend WithEvents lblMoreData As System.Windows.Forms.Label
    Friend WithEvents txbReadAdd As System.Windows.Forms.TextBox
    Friend WithEvents pgbRead As System.Windows.Forms.ProgressBar
    Friend WithEvents btnRead As System.Windows.Forms.Button
    Friend WithEvents btnStopRead As System.Windows.Forms.Button
    Friend WithEvents lblTelInterval As System.Windows.Forms.Label
    Friend WithEvents txbTelInterval As System.Windows.Forms.TextBox
    Friend WithEvents ckbGetAll As System.Windows.Forms.CheckBox
    Friend WithEvents ckbSendNKE As System.Windows.Forms.CheckBox
    Friend WithEvents tabSendDevice As System.Windows.Forms.TabPage
    Friend WithEvents btnSndData As System.Windows.Forms.Button
    Friend WithEvents ckbSndGetAll As System.Windows.Forms.CheckBox
    Friend WithEvents btnSndClear As System.Windows.Forms.Button
    Friend WithEvents lblResponse As System.Windows.Forms.Label
    Friend WithEvents cmbSndBaudrate As System.Windows.Forms.ComboBox
    Friend WithEvents rbtSndPriAdd As System.Windows.Forms.RadioButton
    Friend WithEvents rbtSnd255 As System.Windows.Forms.RadioButton
    Friend WithEvents rbtSnd254 As System.Windows.Forms.RadioButton
    Friend WithEvents lblUserData As System.Windows.Forms.Label
    Friend WithEvents txbSndUserData As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmbSndFunction As System.Windows.Forms.ComboBox
    Friend WithEvents txbSndPriAdd As System.Windows.Forms.TextBox
    Friend WithEvents tabBasic As System.Windows.Forms.TabPage
    Friend WithEvents rbtSecondarySpecial As System.Windows.Forms.RadioButton
    Friend WithEvents txbAddress As System.Windows.Forms.TextBox
    Friend WithEvents pgbScan As System.Windows.Forms.ProgressBar
    Friend WithEvents btnScan As System.Windows.Forms.Button
    Friend WithEvents btnStop As System.Windows.Forms.Button
    Friend WithEvents rbtSecondary As System.Windows.Forms.RadioButton
    Friend WithEvents rbtPrimary As System.Windows.Forms.RadioButton
    Friend WithEvents List As System.Windows.Forms.TabPage
    Friend WithEvents lblDevicesList As System.Windows.Forms.Label
    Friend WithEvents Range As System.Windows.Forms.TabPage
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents nudEnd As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents nudStart As System.Windows.Forms.NumericUpDown
    Friend WithEvents tabDevice As System.Windows.Forms.TabPage
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txbDeviceAdd As System.Windows.Forms.TextBox
    Friend WithEvents lblUserData1 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents lbl_TelInterval As System.Windows.Forms.Label
    Friend WithEvents cmsShowGridDetails As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents grbReadAddress As System.Windows.Forms.GroupBox
    Friend WithEvents nudReadEnd As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudReadStart As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblToAddr As System.Windows.Forms.Label
    Friend WithEvents nudScanEnd As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudScanStart As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txbDeviceName As System.Windows.Forms.TextBox
    Friend WithEvents tsmScannerSettings As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Grid column fields are reachable by name only. Reordering or removing them in the designer
    ''' changes the column indexes that other code may use.
    ''' </summary>
    Friend WithEvents Time As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TelgramDirection As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TelegramData As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents txbDLMSAddress As System.Windows.Forms.TextBox
    Friend WithEvents rbtSndSecAdd As System.Windows.Forms.RadioButton
    Friend WithEvents txbSndSecAdd As System.Windows.Forms.TextBox
    Friend WithEvents ExportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToCSVFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CollapsAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExpandAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmsDevicesContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents SelectAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UnselectAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AddDeviceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Selected As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents PrimaryAddress As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lblWaitTelegramList As System.Windows.Forms.Label
    Friend WithEvents rbtAddrScanList As System.Windows.Forms.RadioButton
    Friend WithEvents rbtAddrTestAddr As System.Windows.Forms.RadioButton
    Friend WithEvents rbtAddrRange As System.Windows.Forms.RadioButton

    Private Rec As MBusRecord
    Public Type As Integer
    Private scanNum As Integer
    Private stopRead As Boolean
    Private resetGRid As Boolean
    Private lockComment As Boolean
    Private ChannelOpeningOrClosing As Boolean
    Private n As Integer
    Private devInd As Integer
    Private datIndex As Integer
    Private stopScan As Boolean
    Private closeScan As Boolean
    ''' <summary>
    ''' Handles clauses on these dialog fields fire only for the instance currently assigned.
    ''' Assigning a new form detaches the old one, and assigning Nothing stops all its events.
    ''' </summary>
    Private WithEvents comSettings As frmCOMPort
    Private WithEvents advSettings As frmAdvSettings

    Private importsCounters As frmImports
    ''' <summary>
    ''' A Visual Basic Collection is 1-based, so the first item is Records(1). Adding an item with a
    ''' key that is already present throws an ArgumentException.
    ''' </summary>
    Private Records As Collection
    Private myTabIndex As Integer

    ''' <summary>
    ''' Without WithEvents, no Handles clause can reach this gateway's events.
    ''' </summary>
    Private pg5Gate As PG5Gateway

    Private WithEvents DLMSChannel As ClassDLMS
    ''' <summary>
    ''' SerialPort raises DataReceived and ErrorReceived on a secondary thread, not the UI thread. A
    ''' handler for those events must marshal to the form with Invoke or BeginInvoke before it
    ''' touches any control.
    ''' </summary>
    Private WithEvents DLMSPort As System.IO.Ports.SerialPort
    Private DLMSPortOpen As Boolean

    ''' <summary>
    ''' Strings are immutable, so each append builds a new copy. When data is read from a secondary
    ''' thread, appending to this buffer and consuming it need the same synchronisation.
    ''' </summary>
    Private DLMSReadBuffer As String
End Class
