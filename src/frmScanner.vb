Imports System.ComponentModel
Imports VIBlend.Utilities
Imports System.Threading
Imports System.IO.Ports

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmScanner
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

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
